/*
 * Maps each Formattyp to a file extension and to a file-dialog filter fragment, and assembles the
 * full filter for a combination of V-Check levels. GetExtension and GetFilterString are switch
 * tables: some entries are fixed literals, others read extension properties from global config
 * classes at call time, so their output follows those settings. The ...ByInt wrappers check an
 * integer against the enum before delegating. getCompleteFilterString joins fragments and fills
 * validFormats in lockstep, so each filter position maps to the list entry at the same position.
 */
using System;
using System.Collections.Generic;
using DatenModell;

namespace vCheckTabProjekt.Formate
{
	/*
	 * Diese Klasse bzw. ihre Methoden geben nur generalisierte Strings mit den Endungen und
	 * Filterangaben bei fest hinterlegten Formaten zurück
	 */
	public static class FormatFilter
	{
		/// <summary>
		/// Returns the extension including its leading dot, e.g. VisiStep gives ".stp". Several
		/// formats share one extension, so a result cannot be mapped back to a single Formattyp.
		/// Alias members of the enum carry the same value as their base member and land in the same
		/// case.
		/// </summary>
		public static String GetExtension(this Formattyp format)
		{
			switch (format)
			{
				case Formattyp.HeidenHain530:
				case Formattyp.HeidenHain530Zyklus3:
				case Formattyp.HeidenHain640:
				case Formattyp.HeidenHain640CYC444:
				case Formattyp.HHMatrixGenerator530:
				case Formattyp.HHMatrixGenerator640:
				case Formattyp.HeidenHainKalibrierKugel530:
				case Formattyp.HeidenHainKalibrierKugel640:
				case Formattyp.HeidenHainMatrixPP530:
				case Formattyp.HeidenHainMatrixPP640:
					// All ten Heidenhain variants share the configured extension, so changing that
					// setting changes it for every one of them.
					return globalConfigHeidenhain.DateiendungHeidenhain;
				case Formattyp.VisiIges:
					return ".igs";
				case Formattyp.VisiStep:
					return ".stp";
				case Formattyp.VisiSat:
					return ".sat";
				case Formattyp.RoedersText:
					return ".txt";
				case Formattyp.RoedersCALYPSO:
				case Formattyp.RoedersUSOFT:
					return ".xml";
				case Formattyp.RoedersNCTyp2:
				case Formattyp.RoedersNCTyp4:
					return globalConfigRoeders.DateiendungRoeders;
				case Formattyp.Csv:
					return ".csv";
				case Formattyp.Calypso:
					return ".csv";
				case Formattyp.Calypso2019:
				case Formattyp.Zimmer_Welrelin_Preset:
					return ".xml";
				case Formattyp.Erowa:
					return ".txt";
				case Formattyp.AndronicSplit:
				case Formattyp.Andronic:
				case Formattyp.AndronicEDM:
					return globalConfigAndronic.DateiendungAndronic;
				case Formattyp.Makino:
					return ".nc";
				case Formattyp.Hexagon:
					return ".ini";
				case Formattyp.HexagonPreset:
					return ".txt";
				case Formattyp.Wenzel:
					return ".csv";
				case Formattyp.Mitutoyo:
					return ".csv";
				case Formattyp.Zimmer_Welrelin:
					return globalConfigZimmer_Welrelin.DateiendungZimmer_Welrelin;
				case Formattyp.WenzelDmis:
					return ".dmi";
				case Formattyp.Quindos:
					return ".txt";
				case Formattyp.Sinumeric:
				case Formattyp.SinumericMatrixGenerator:
					return globalConfigSinumeric.DateiendungSinumeric;
				case Formattyp.MessProjektExport:
					return ".nmp";

				default:
					// Reached for any value without a case, including the declared members
					// MessProjekt, V5MessProjekt and BestFitAusgabe and any undeclared integer
					// cast into the enum; the parameter name is passed so the exception identifies
					// the argument.
					throw new ArgumentException("Unexpected Formattyp " + format, "format");
			}
		}

		/// <summary>
		/// Returns one description|pattern pair in file-dialog filter syntax, ending in '|' so
		/// fragments can be concatenated directly; getCompleteFilterString strips the final
		/// separator. The description repeats the pattern in brackets, e.g. Makino gives "Makino
		/// (*.nc)|*.nc|".
		/// </summary>
		public static String GetFilterString(this Formattyp format)
		{
			switch (format)
			{
				case Formattyp.HeidenHain530:
					// Heidenhain fragments are rebuilt on each call from the configured extension;
					// with an extension of ".h" this yields "Heidenhain TNC530 (*.h)|*.h|".
					return "Heidenhain TNC530 (*" + globalConfigHeidenhain.DateiendungHeidenhain + ")|*" + globalConfigHeidenhain.DateiendungHeidenhain + "|"; 
				case Formattyp.HeidenHain530Zyklus3:
					return "Heidenhain TNC430-530 (*" + globalConfigHeidenhain.DateiendungHeidenhain + ")|*" + globalConfigHeidenhain.DateiendungHeidenhain + "|";
				case Formattyp.HeidenHain640:
					return "Heidenhain TNC640 (*" + globalConfigHeidenhain.DateiendungHeidenhain + ")|*" + globalConfigHeidenhain.DateiendungHeidenhain + "|"; 
				case Formattyp.HeidenHain640CYC444:
					return "Heidenhain TNC640 Probe444 (*" + globalConfigHeidenhain.DateiendungHeidenhain + ")|*" + globalConfigHeidenhain.DateiendungHeidenhain+ "|"; 
				case Formattyp.VisiStep:
					return "STEP USOFT (*.stp)|*.stp|";
				case Formattyp.VisiIges:
					return "IGES USOFT (*.igs)|*.igs|";
				case Formattyp.VisiSat:
					return "SAT USOFT (*.sat)|*.sat|";
				case Formattyp.Calypso:
					return "Calypso Zeiss (*.csv)|*.csv|";
				case Formattyp.RoedersText:
					return "Röders-Text (*.txt)|*.txt|";
				case Formattyp.RoedersUSOFT:
					return "Röders-Usoft (*.xml)|*.xml|";
				case Formattyp.RoedersCALYPSO:
					return "Röders-Calypso (*.xml)|*.xml|";
				case Formattyp.RoedersNCTyp4:
					return "Röders Typ4 (*" + globalConfigRoeders.DateiendungRoeders + ")|*"+globalConfigRoeders.DateiendungRoeders+ "|";
				case Formattyp.RoedersNCTyp2:
					return "Röders Typ2 (*" + globalConfigRoeders.DateiendungRoeders + ")|*" + globalConfigRoeders.DateiendungRoeders + "|";
				case Formattyp.Csv:
					return "Excel files (*.csv)|*.csv|";
				case Formattyp.Andronic:
					return "Andronic (*"+globalConfigAndronic.DateiendungAndronic+")|*" + globalConfigAndronic.DateiendungAndronic + "|";
				case Formattyp.AndronicSplit:
					return "Andronic Split (*"+globalConfigAndronic.DateiendungAndronic+ ")|*" + globalConfigAndronic.DateiendungAndronic+"|";
				case Formattyp.Makino:
					return "Makino (*.nc)|*.nc|";
				case Formattyp.Hexagon:
					return "Hexagon (*"+globalConfigHexagon.DateiendungMessen + ")| *" + globalConfigHexagon.DateiendungMessen + "|";
				case Formattyp.HexagonPreset:
					return "Hexagon Preset (*" + globalConfigHexagon.DateiendungPreset + ")| *" + globalConfigHexagon.DateiendungPreset + "|";
				case Formattyp.Wenzel:
					return "Wenzel Daimler Audi (*" + globalConfigWenzel.DateiendungMessen + ")| *" + globalConfigWenzel.DateiendungMessen + "|";
				case Formattyp.Mitutoyo:
					return "Mitutoyo (*" + globalConfigMitutoyo.DateiendungMessen + ")| *" + globalConfigMitutoyo.DateiendungMessen + "|";
				case Formattyp.Erowa:
					return "Erowa (*.txt)|*.txt|";
				case Formattyp.Zimmer_Welrelin:
					return "Zimmer_Welrelin(*" + globalConfigZimmer_Welrelin.DateiendungZimmer_Welrelin + ")|*" + globalConfigZimmer_Welrelin.DateiendungZimmer_Welrelin + "|";
				case Formattyp.Zimmer_Welrelin_Preset:
					return "Zimmer_Welrelin Preset (*.xml)|*.xml|";
				case Formattyp.Calypso2019:
					return "Calypso Zeiss 2019 (*.xml)|*.xml|";
				case Formattyp.AndronicEDM:
					return "Andronic EDM (*" + globalConfigAndronic.DateiendungAndronic + ")|*" + globalConfigAndronic.DateiendungAndronic + "|";
				case Formattyp.WenzelDmis:
					return "Wenzel DMIS (*.dmi)|*.dmi|";
				case Formattyp.Quindos:
					return "Quindos (*.txt)|*.txt|";
				case Formattyp.HHMatrixGenerator530:
					return "Heidenhain TNC530 Matrix-Generator (*" + globalConfigHeidenhain.DateiendungHeidenhain + ")|*" + globalConfigHeidenhain.DateiendungHeidenhain + "|";
				case Formattyp.HHMatrixGenerator640:
					return "Heidenhain TNC640 Matrix-Generator (*" + globalConfigHeidenhain.DateiendungHeidenhain + ")|*" + globalConfigHeidenhain.DateiendungHeidenhain + "|";
				case Formattyp.HeidenHainKalibrierKugel530:
					return "Heidenhain TNC530 Kalibrieren Kugel (*" + globalConfigHeidenhain.DateiendungHeidenhain + ")|*" + globalConfigHeidenhain.DateiendungHeidenhain + "|";
				case Formattyp.HeidenHainKalibrierKugel640:
					return "Heidenhain TNC640 Kalibrieren Kugel (*" + globalConfigHeidenhain.DateiendungHeidenhain + ")|*" + globalConfigHeidenhain.DateiendungHeidenhain + "|";
				case Formattyp.HeidenHainMatrixPP530:
					return "Heidenhain TNC530 Kalibrieren Matrix (*" + globalConfigHeidenhain.DateiendungHeidenhain + ")|*" + globalConfigHeidenhain.DateiendungHeidenhain + "|";
				case Formattyp.HeidenHainMatrixPP640:
					return "Heidenhain TNC640 Kalibrieren Matrix (*" + globalConfigHeidenhain.DateiendungHeidenhain + ")|*" + globalConfigHeidenhain.DateiendungHeidenhain + "|";
				case Formattyp.Sinumeric:
					return "Sinumerik (*" + globalConfigSinumeric.DateiendungSinumeric + ")|*" + globalConfigSinumeric.DateiendungSinumeric + "|";
				case Formattyp.SinumericMatrixGenerator:
					return "Sinumerik Matrix-Generator (*" + globalConfigSinumeric.DateiendungSinumeric + ")|*" + globalConfigSinumeric.DateiendungSinumeric + "|";
				case Formattyp.MessProjektExport:
					return "Messprojekt (*.nmp)|*.nmp|";

				default:
					throw new ArgumentException("Unexpected Formattyp " + format, "format");
			}
		}

		public static String getFilterStringByInt(Int32 formatInteger)
		{
			// Enum.IsDefined accepts only integers equal to a declared member value, so 101
			// resolves to HeidenHain530 while 100 throws here; a declared value without a switch
			// case, such as 1402, passes this check and then throws inside GetFilterString.
			if (Enum.IsDefined(typeof(Formattyp), formatInteger))
				return GetFilterString((Formattyp) formatInteger);
			else
			{
				var ex = new ArgumentException("Integer ungültig, kein passendes Format gefunden.");
				throw ex;
			}
		}

		/// <summary>
		/// Builds the combined dialog filter for the enabled V-Check levels and appends each
		/// included format to validFormats in the same order, so the n-th filter entry matches the
		/// n-th element added (the dialog's 1-based FilterIndex minus one, if the list started
		/// empty). validFormats must be non-null and is not cleared, so earlier entries stay in
		/// front. The USOFT and Messprojekt entries are added whatever the flags; with all flags
		/// false the list gains 4 entries, with all true 7 + 9 + 15 + 4 + 2 = 37.
		/// </summary>
		public static String getCompleteFilterString(bool hatVCheck_I, bool hatVCheck_II, bool hatVCheck_III, ref List<Formattyp> validFormats)
		{
			var FilterString = "";

			//I
			if (hatVCheck_I) //V-Check I Formate
			{
				FilterString += GetFilterString(Formattyp.Calypso);
				// Each Add directly follows its fragment; adding one without the other breaks the
				// index mapping.
				validFormats.Add(Formattyp.Calypso);
				FilterString += GetFilterString(Formattyp.Csv);
				validFormats.Add(Formattyp.Csv);
				FilterString += GetFilterString(Formattyp.Hexagon);
				validFormats.Add(Formattyp.Hexagon);
				FilterString += GetFilterString(Formattyp.HexagonPreset);
				validFormats.Add(Formattyp.HexagonPreset);
				FilterString += GetFilterString(Formattyp.Wenzel);
				validFormats.Add(Formattyp.Wenzel);
				FilterString += GetFilterString(Formattyp.Mitutoyo);
				validFormats.Add(Formattyp.Mitutoyo);
				FilterString += GetFilterString(Formattyp.Erowa);
				validFormats.Add(Formattyp.Erowa);
			}

			//II
			if (hatVCheck_II) //V-Check II Formate
			{
				FilterString += GetFilterString(Formattyp.HeidenHain530);
				validFormats.Add(Formattyp.HeidenHain530);
				FilterString += GetFilterString(Formattyp.HeidenHain640);
				validFormats.Add(Formattyp.HeidenHain640);
				FilterString += GetFilterString(Formattyp.RoedersUSOFT);
				validFormats.Add(Formattyp.RoedersUSOFT);
				FilterString += GetFilterString(Formattyp.RoedersText);
				validFormats.Add(Formattyp.RoedersText);
				FilterString += GetFilterString(Formattyp.RoedersNCTyp4);
				validFormats.Add(Formattyp.RoedersNCTyp4);
				FilterString += GetFilterString(Formattyp.RoedersNCTyp2);
				validFormats.Add(Formattyp.RoedersNCTyp2);
				FilterString += GetFilterString(Formattyp.RoedersCALYPSO);
				validFormats.Add(Formattyp.RoedersCALYPSO);
				FilterString += GetFilterString(Formattyp.Andronic);
				validFormats.Add(Formattyp.Andronic);
				FilterString += GetFilterString(Formattyp.AndronicSplit);
				validFormats.Add(Formattyp.AndronicSplit);
			}

			//III
			if (hatVCheck_III) //V-Check III Formate
			{
				// Level III formats are added in this array's order; inserting a new one here
				// shifts the position of every later entry.
				foreach (Formattyp format in new[] { Formattyp.Calypso2019, Formattyp.Quindos, Formattyp.WenzelDmis, Formattyp.Makino,
					Formattyp.AndronicEDM, Formattyp.Zimmer_Welrelin, Formattyp.Zimmer_Welrelin_Preset, Formattyp.Sinumeric, Formattyp.SinumericMatrixGenerator,
					Formattyp.HHMatrixGenerator530, Formattyp.HHMatrixGenerator640, Formattyp.HeidenHainKalibrierKugel530,
					Formattyp.HeidenHainKalibrierKugel640, Formattyp.HeidenHainMatrixPP530, Formattyp.HeidenHainMatrixPP640 })
				{
					FilterString += GetFilterString(format);
					validFormats.Add(format);
				}
			}

			FilterString += GetFilterString(Formattyp.VisiStep);
			validFormats.Add(Formattyp.VisiStep);
			FilterString += GetFilterString(Formattyp.VisiIges);
			validFormats.Add(Formattyp.VisiIges);
			FilterString += GetFilterString(Formattyp.VisiSat);
			validFormats.Add(Formattyp.VisiSat);
			FilterString += GetFilterString(Formattyp.MessProjektExport);
			validFormats.Add(Formattyp.MessProjektExport);

			//III: Heidenhain mit Zyklus 3 und Probe 444 hinten angefügt, damit der gespeicherte SpeicherIndex der übrigen gleich bleibt
			if (hatVCheck_III)
			{
				// With all three levels enabled these become entries 36 and 37.
				foreach (Formattyp format in new[] { Formattyp.HeidenHain530Zyklus3, Formattyp.HeidenHain640CYC444 })
				{
					FilterString += GetFilterString(format);
					validFormats.Add(format);
				}
			}

			// Removes the separator left by the last fragment so the string ends with a pattern;
			// the Messprojekt fragment is always added, so the string is never empty here.
			if (FilterString.EndsWith("|"))
				FilterString = FilterString.TrimEnd('|');

			return FilterString;
		}

		/// <summary>
		/// Mirrors getFilterStringByInt for extensions: undeclared integers throw here with a
		/// German message, declared ones without a case throw inside GetExtension.
		/// </summary>
		public static String getExtensionStringByInt(Int32 formatInteger)
		{
			if (Enum.IsDefined(typeof(Formattyp), formatInteger))
				return GetExtension((Formattyp) formatInteger);
			else
			{
				var ex = new ArgumentException("Integer ungültig, kein passendes Format gefunden.");
				throw ex;
			}
		}
	}
}
