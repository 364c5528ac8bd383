/*
 * Exports the measuring points as semicolon-separated text, one line per point. Each line holds a
 * 1-based number, the surface point, three empty fields, the normal, a generated point name, the
 * fixed word Kontur, the upper tolerance and the probe name. All numbers have four decimals, with
 * any decimal comma replaced by a point.
 */
using DatenModell;
using System;
using System.Collections.Generic;
using System.IO;
using System.Windows.Forms;

namespace MessenPP
{
    public class RoedersExportText : IPP
    {
        public void export(string filename, MessProjekt data)
        {
            List<string> output = new List<string>();
            int iPointCounter = 1;

            foreach (Messpunkt P in data.MesspunktListe)
            {
                double antastpunktX = P.X_FlächenPunktRelInMillimeter;
                double antastpunktY = P.Y_FlächenPunktRelInMillimeter;
                double antastpunktZ = P.Z_FlächenPunktRelInMillimeter;

                double kugelmittelpunktX = P.X_TasterZentrumRelinMillimeter;
                double kugelmittelpunktY = P.Y_TasterZentrumRelinMillimeter;
                double kugelmittelpunktZ = P.Z_TasterZentrumRelinMillimeter;

                double xAbstand = kugelmittelpunktX - antastpunktX;
                double yAbstand = kugelmittelpunktY - antastpunktY;
                double zAbstand = kugelmittelpunktZ - antastpunktZ;

                double c2 = Math.Sqrt(Math.Pow(xAbstand, 2) + Math.Pow(yAbstand, 2) + Math.Pow(zAbstand, 2));

                double WinkelSpindelachseDesTasters = Math.Round(Math.Acos(zAbstand / c2) * 180 / Math.PI, 2);
                double WinkelSpindelachseDesTasterskg = Math.Acos(zAbstand / c2);

                double xyLaenge = Math.Round(Math.Atan(yAbstand / xAbstand) * 180 / Math.PI, 2);
                double xyLaengeTest = Math.Atan(yAbstand / xAbstand);

                // Example line:
                // 1;10.0000;0.0000;5.0000;;;;0.0000;0.0000;1.0000;Messpunkt1;Kontur;0.0500;
                // followed by the probe name.
                string txt = iPointCounter.ToString();

                // F4 follows the current culture; replacing ',' with '.' gives the same output on
                // German and English systems.
                txt += ";" + antastpunktX.ToString("F4").Replace(",", ".");
                txt += ";" + antastpunktY.ToString("F4").Replace(",", ".");
                txt += ";" + antastpunktZ.ToString("F4").Replace(",", ".");

                // These three semicolons, plus the one before each normal value, leave three empty
                // columns, so the normal lands in columns 8 to 10.
                txt += ";";
                txt += ";";
                txt += ";";

                txt += ";" + P.X_NormVector_Rel.ToString("F4").Replace(",", ".");
                txt += ";" + P.Y_NormVector_Rel.ToString("F4").Replace(",", ".");
                txt += ";" + P.Z_NormVector_Rel.ToString("F4").Replace(",", ".");

                txt += ";" + "Messpunkt" + iPointCounter.ToString();
                txt += ";" + "Kontur";
                // Only ToleranzMax is taken from MyTolerance.
                txt += ";" + P.MyTolerance.ToleranzMax.ToString("F4").Replace(",", ".");

                txt += ";" + P.CurrentTaster.TasterName.ToString();

                output.Add(txt);
                iPointCounter++;
            }

            File.WriteAllLines(filename, output.ToArray());

        }
    }
}
