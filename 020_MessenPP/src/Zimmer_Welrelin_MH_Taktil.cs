/*
 * Turns a measurement project into two files for a tactile measuring run: a command file at the
 * given path and a semicolon-separated point table with the extension .ndf beside it. The export
 * method first writes a pass over every point on the calibration sphere, then a pass over the same
 * points on the workpiece, and then writes one table row per point. Sphere radius, tip output and
 * zero-point names come from the static globalConfigZimmer_Welrelin settings. The first point
 * supplies the probe name and the safety plane, so the list must hold at least one point.
 */
using System;
using System.Linq;
using System.Xml.Serialization;
using System.Collections.Generic;
using System.Windows.Forms;
using System.Globalization;
using System.IO;
using DatenModell;

namespace MessenPP
{
	public class Zimmer_Welrelin_MH_Taktil : IPP
	{
		#region IPP Members

		/// <summary>
		/// Builds and writes the command file before the table, so an exception in the workpiece
		/// loop leaves neither file written.
		/// </summary>
		public void export(string filename, MessProjekt data)
		{
			// A fixed "." decimal separator keeps numbers in the command file independent of the
			// current culture.
			NumberFormatInfo f = new System.Globalization.NumberFormatInfo();
			f.NumberDecimalSeparator = ".";

			Messpunkt mp = data.MesspunktListe[0];
			// Only this first point's probe is allowed, and the workpiece loop checks every point
			// against it.
			string TasterName = mp.CurrentTaster.TasterName;

			string FName = Path.GetFileNameWithoutExtension(filename);

			string format = "F4";
			string PalName = globalConfigZimmer_Welrelin.NullPunktNameKalibrierkugel;
			string WckName = globalConfigZimmer_Welrelin.NullPunktNameWerkstueck;

			// An empty configured name falls back to the file's base name; for example, "part.txt"
			// gives "part_Kugel" for the sphere and "part" for the workpiece.
			if (PalName == "")
				PalName = FName + "_Kugel";
			if (WckName == "")
				WckName = FName;

			#region Export Config-Datei
			List<string> lines = new List<string>();


			lines.Add("VALIDITY 0815");
			lines.Add("REQUEST_PALETTE " + PalName);

			// Taster messen auf Kugel 
			foreach (Messpunkt MP in data.MesspunktListe)
			{
				// hole Variablen aus Datenmodell
				double Anfahrlaenge = MP.Anfahrlaenge_mm;

				// Berechnungen auf der Kalibrierkugel
				double X_Kug = MP.X_NormVector_Rel * globalConfigZimmer_Welrelin.KalibrierkugelRadius; //X_Ber * Kugelradius
				double Y_Kug = MP.Y_NormVector_Rel * globalConfigZimmer_Welrelin.KalibrierkugelRadius; //Y_Ber * Kugelradius
				double Z_Kug;
				// The approach point lies on the normal at sphere radius plus approach length from
				// the sphere centre.
				double Z_vK = MP.Z_NormVector_Rel * (globalConfigZimmer_Welrelin.KalibrierkugelRadius + Anfahrlaenge);		// Z_Ber * ( KugelRadius + Anfahrlaenge ) 
				// X_vK is built from the Y normal and Y_vK from the X normal, but the MOVE and
				// MEASURE lines write Y_vK after "X" and X_vK after "Y", so the X word still
				// carries the X component.
				double X_vK = MP.Y_NormVector_Rel * (globalConfigZimmer_Welrelin.KalibrierkugelRadius + Anfahrlaenge);		// Y_Ber * ( KugelRadius + Anfahrlaenge )
				double Y_vK = MP.X_NormVector_Rel * (globalConfigZimmer_Welrelin.KalibrierkugelRadius + Anfahrlaenge);		// X_Ber * ( KugelRadius + Anfahrlaenge )
				double Z_vY = globalConfigZimmer_Welrelin.KalibrierkugelRadius + Anfahrlaenge;								// Z Verfahrweg über dem Mittelpunkt der Kugel

				// With tip output only the contact Z drops by the probe radius; the approach and
				// retract heights stay unchanged.
				if (globalConfigZimmer_Welrelin.TasterspitzeAusgabe)	// Taster-Radius beachten !! 
				{
					Z_Kug = MP.Z_NormVector_Rel * globalConfigZimmer_Welrelin.KalibrierkugelRadius - MP.CurrentTaster.Tasterradius_in_mm;
				}
				else
				{
					Z_Kug = MP.Z_NormVector_Rel * globalConfigZimmer_Welrelin.KalibrierkugelRadius;
				}

				// Bewegung in den Leerraum
				lines.Add("MOVE Z" + Z_vY.ToString(format, f));
				// Example: radius 12.5, approach 2, normal (0,0,1) gives MOVE Z14.5000, MOVE
				// X0.0000 Y0.0000, then MEASURE from Z14.5000 to contact Z12.5000 (11.5000 with
				// tip output and probe radius 1), retracting to Z14.5000.
				lines.Add("MOVE X" + Y_vK.ToString(format, f) + " Y" + X_vK.ToString(format, f));

				// Anfahrt an den Kugel-Messpunkt
				lines.Add("MEASURE X" + Y_vK.ToString(format, f) + " Y" + X_vK.ToString(format, f) + " Z" + Z_vK.ToString(format, f) + " C0 X" + X_Kug.ToString(format, f) + " Y" + Y_Kug.ToString(format, f) + " Z" + Z_Kug.ToString(format, f) + " C0 Z" + Z_vY.ToString(format, f));
			}

			// The safety plane is taken from the first point only: its workpiece Zmax plus its
			// safety distance, used for the first move and for every retract below.
			double SiEb = (data.MesspunktListe[0].Werkstueck.Zmax + data.MesspunktListe[0].SicherheitsEbene);
			lines.Add("RELEASE_PALETTE ");
			lines.Add("REQUEST_WORKPIECE " + WckName);
			lines.Add("MOVE Z" + SiEb.ToString(format, f));

			// Messung an der Platte
			foreach (Messpunkt MP in data.MesspunktListe)
			{
				// hole Variablen aus Datenmodell
				double Anfahrlaenge_mm = MP.Anfahrlaenge_mm;

				// The approach point is the surface point moved outward along the normal by the
				// approach length; both branches below assign it again.
				double z_vP = MP.Z_FlächenPunktRelInMillimeter + (MP.Z_NormVector_Rel * Anfahrlaenge_mm);

				double x_p = MP.X_FlächenPunktRelInMillimeter;
				double y_p = MP.Y_FlächenPunktRelInMillimeter;
				double z_p;
				double x_vY = MP.X_FlächenPunktRelInMillimeter + (MP.X_NormVector_Rel * Anfahrlaenge_mm); //Von Unrel in den Leerraum
				double y_vY = MP.Y_FlächenPunktRelInMillimeter + (MP.Y_NormVector_Rel * Anfahrlaenge_mm);

				if (globalConfigZimmer_Welrelin.TasterspitzeAusgabe)	// Taster-Radius beachten !!
				{
					// With tip output both the approach Z and the contact Z drop by the probe
					// radius, while X and Y stay on the surface point.
					z_vP = MP.Z_FlächenPunktRelInMillimeter + (MP.Z_NormVector_Rel * Anfahrlaenge_mm) - MP.CurrentTaster.Tasterradius_in_mm;
					z_p = MP.Z_FlächenPunktRelInMillimeter - MP.CurrentTaster.Tasterradius_in_mm;
				}
				else
				{
					z_vP = MP.Z_FlächenPunktRelInMillimeter + (MP.Z_NormVector_Rel * Anfahrlaenge_mm);
					z_p = MP.Z_FlächenPunktRelInMillimeter;
				}

				string TasterNameP = MP.CurrentTaster.TasterName;
				if (TasterName != TasterNameP)
				{
					// Thrown before any file is written, so a probe change aborts the whole
					// export.
					throw (new Exception("Tasterwechsel bei diesem Postprozessor nicht erlaubt"));
				}

				lines.Add("MOVE X" + x_vY.ToString(format, f) + " Y" + y_vY.ToString(format, f));
				lines.Add("MEASURE X" + x_vY.ToString(format, f) + " Y" + y_vY.ToString(format, f) + " Z" + z_vP.ToString(format, f) + " C0 X" + x_p.ToString(format, f) + " Y" + y_p.ToString(format, f) + " Z" + z_p.ToString(format, f) + " C0 Z" + SiEb.ToString(format, f));
			}

			lines.Add("RELEASE_TOOL");

			File.WriteAllLines(filename, lines.ToArray());
			#endregion


			#region Export CsvDatei

			List<string> CsvList = new List<string>();
			int Nr = 1;
			string onlyFilename = Path.GetFileNameWithoutExtension(filename);
			string path = Path.GetDirectoryName(filename);


			// The table goes into the same folder with the same base name and the extension .ndf.
			string Completefilename = path + "\\" + onlyFilename + ".ndf";


			foreach (Messpunkt mp2 in data.MesspunktListe)
			{
				double X_vK_2 = mp2.X_FlächenPunktRelInMillimeter;
				double Y_vK_2 = mp2.Y_FlächenPunktRelInMillimeter;
				double X_Kug_2 = mp2.X_NormVector_Rel * globalConfigZimmer_Welrelin.KalibrierkugelRadius;
				double Y_Kug_2 = mp2.Y_NormVector_Rel * globalConfigZimmer_Welrelin.KalibrierkugelRadius;

				double Z_vK;
				double Z_vP;
				// Here Z_vK holds the surface Z and Z_vP the sphere Z; the row puts the sphere
				// value in the C group and the surface value in the M group.
				if (globalConfigZimmer_Welrelin.TasterspitzeAusgabe)
				{
					Z_vK = mp2.Z_FlächenPunktRelInMillimeter - mp2.CurrentTaster.Tasterradius_in_mm;
					Z_vP = mp2.Z_NormVector_Rel * globalConfigZimmer_Welrelin.KalibrierkugelRadius - mp2.CurrentTaster.Tasterradius_in_mm;
				}
				else
				{
					Z_vK = mp2.Z_FlächenPunktRelInMillimeter;
					Z_vP = mp2.Z_NormVector_Rel * globalConfigZimmer_Welrelin.KalibrierkugelRadius;
				}

				// Row layout: number; C group with sphere point and normal; M group with surface
				// point and normal; T group with probe name, tolerances and radius; then "top" or
				// "center". Numbers use the current culture, and commas become dots.
				string newLine = Nr.ToString();
				newLine += ";C" + Nr.ToString();
				newLine += ";" + X_Kug_2.ToString("F4").Replace(",", ".");
				newLine += ";" + Y_Kug_2.ToString("F4").Replace(",", ".");
				newLine += ";" + Z_vP.ToString("F4").Replace(",", ".");
				newLine += ";" + mp2.X_NormVector_Rel.ToString("F4").Replace(",", ".");
				newLine += ";" + mp2.Y_NormVector_Rel.ToString("F4").Replace(",", ".");
				newLine += ";" + mp2.Z_NormVector_Rel.ToString("F4").Replace(",", ".");

				newLine += ";M" + Nr.ToString();
				newLine += ";" + X_vK_2.ToString("F4").Replace(",", ".");
				newLine += ";" + Y_vK_2.ToString("F4").Replace(",", ".");
				newLine += ";" + Z_vK.ToString("F4").Replace(",", ".");
				newLine += ";" + mp2.X_NormVector_Rel.ToString("F4").Replace(",", ".");
				newLine += ";" + mp2.Y_NormVector_Rel.ToString("F4").Replace(",", ".");
				newLine += ";" + mp2.Z_NormVector_Rel.ToString("F4").Replace(",", ".");

				newLine += ";T";
				newLine += ";" + mp2.CurrentTaster.TasterName.ToString();
				newLine += ";" + mp2.CurrentTaster.TasterToleranzMin.ToString("F4").Replace(",", ".");
				newLine += ";" + mp2.CurrentTaster.TasterToleranzMax.ToString("F4").Replace(",", ".");
				newLine += ";" + (mp2.CurrentTaster.Tasterradius_in_mm).ToString("F4").Replace(",", ".");

				if (globalConfigZimmer_Welrelin.TasterspitzeAusgabe)
					newLine += ";top";
				if (!globalConfigZimmer_Welrelin.TasterspitzeAusgabe)
					newLine += ";center";

				CsvList.Add(newLine);
				// Rows are numbered from 1 in list order, and each row uses the same number for
				// its C and M labels.
				Nr++;
			}

			File.WriteAllLines(Completefilename, CsvList.ToArray());
			#endregion
		}
		#endregion
	}

}
