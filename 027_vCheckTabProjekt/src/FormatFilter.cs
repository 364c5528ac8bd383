using System;
using System.Collections.Generic;
using DatenModell;

namespace vCheckTabProjekt
{
	/*
	 * Diese Klasse bzw. ihre Methoden geben nur generalisierte Strings mit den Endungen und
	 * Filterangaben bei fest hinterlegten Formaten zurück
	 */
	public static class FormatFilter
	{
		public static String GetExtension(this Formattyp format)
		{
			switch (format)
			{
				case Formattyp.HeidenHain530:
				case Formattyp.HeidenHain530Zyklus3:
				case Formattyp.HeidenHain640:
				case Formattyp.HeidenHain640CYC444:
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
				case Formattyp.Erowa:
					return ".txt";
				case Formattyp.AndronicSplit:
				case Formattyp.Andronic:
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

				default:
					throw new ArgumentException("Unexpected Formattyp " + format, "format");
			}
		}

		public static String GetFilterString(this Formattyp format)
		{
			switch (format)
			{
				case Formattyp.HeidenHain530:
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

				default:
					throw new ArgumentException("Unexpected Formattyp " + format, "format");
			}
		}

		public static String getFilterStringByInt(Int32 formatInteger)
		{
			if (Enum.IsDefined(typeof(Formattyp), formatInteger))
				return GetFilterString((Formattyp) formatInteger);
			else
			{
				var ex = new ArgumentException("Integer ungültig, kein passendes Format gefunden.");
				throw ex;
			}
		}

		public static String getCompleteFilterString(bool hatVCheck_I, bool hatVCheck_II, ref List<Formattyp> validFormats)
		{
			var FilterString = "";

			//I
			if (hatVCheck_I) //V-Check I Formate
			{
				FilterString += GetFilterString(Formattyp.Calypso);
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

			FilterString += GetFilterString(Formattyp.VisiStep);
			validFormats.Add(Formattyp.VisiStep);
			FilterString += GetFilterString(Formattyp.VisiIges);
			validFormats.Add(Formattyp.VisiIges);
			FilterString += GetFilterString(Formattyp.VisiSat);
			validFormats.Add(Formattyp.VisiSat);

			if (FilterString.EndsWith("|"))
				FilterString = FilterString.TrimEnd('|');

			return FilterString;
		}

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
