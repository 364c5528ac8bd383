/*
 * Builds an ErgebnisListe from two table files read in parallel. From each file only the lines
 * after the header row are taken. The n-th point line of the first file supplies actual and
 * nominal coordinates, while the n-th line of the second supplies a vector, a further value and
 * optional tolerances. Points are matched purely by position, so the second file needs at least as
 * many point lines as the first. Index and number-format errors become German messages naming the
 * file that failed.
 */
using ZENLELIN.BaseGeo;
using System;
using System.Globalization;
using System.Collections.Generic;
using System.IO;
using System.Linq;



namespace Messergebnisse
{
    internal static class HHToErgebnisListParser
    {
        internal static ErgebnisListe parse(String fullFileNameTab, String fullFileNameCalc)
        {

            NumberFormatInfo nf = new NumberFormatInfo();
            nf.NumberDecimalSeparator = ".";

            String[] textzeilen_File1 = File.ReadAllLines(fullFileNameTab);
            String[] textzeilen_File2 = File.ReadAllLines(fullFileNameCalc);

            List<String> myPunkteLinesFile1 = getPunkteLinesAusHHFile(textzeilen_File1);
            List<String> myPunkteLinesFile2 = getPunkteLinesAusHHFile(textzeilen_File2);

            ErgebnisListe erg = new ErgebnisListe();
            for (int i = 0; i < myPunkteLinesFile1.Count; i++)
            {
                // Spaces before signs split values written together, so "1 10.5-3.2" becomes "1
                // 10.5 -3.2", and commas become decimal points. Splitting with a null separator
                // array splits on any white space.
                String curLine = myPunkteLinesFile1[i].Replace("-", " -").Replace("+", " +").Replace(",", ".");
                String[] curParts = curLine.Split((char[])null, StringSplitOptions.RemoveEmptyEntries);

                Punkt3D istPunkt = new Punkt3D();
                Punkt3D sollPunkt = new Punkt3D();

                try
                {
                    // Field 0 is skipped; fields 1-3 are the actual point and fields 4-6 the
                    // nominal point.
                    istPunkt.X = double.Parse(curParts[1], nf);
                    istPunkt.Y = double.Parse(curParts[2], nf);
                    istPunkt.Z = double.Parse(curParts[3], nf);

                    sollPunkt.X = double.Parse(curParts[4], nf);
                    sollPunkt.Y = double.Parse(curParts[5], nf);
                    sollPunkt.Z = double.Parse(curParts[6], nf);
                }
                catch (IndexOutOfRangeException)
                {
                    throw new Exception("Die Punkteliste des .Tab-Files ist nicht vollständig gefüllt. Punkte konnten nicht ausgelesen werden!");
                }
                catch (FormatException)
                {
                    throw new Exception("In der Punkteliste des .Tab-Files konnten nicht alle Werte als Zahlen erkannt werden. Bitte prüfen!"
                        + "\nAls Dezimaltrennzeichen wird ein '.' vorrausgesetzt.");
                }



                // Read by the same index i. List indexing past the end throws
                // ArgumentOutOfRangeException, which the catches below do not cover.
                String curLine2 = myPunkteLinesFile2[i].Replace("-", " -").Replace("+", " +").Replace(",", ".");
                String[] curParts2 = curLine2.Split((char[])null, StringSplitOptions.RemoveEmptyEntries);

                double tolUnten = DatenModell.globalConfigAuswertung.ToleranzMin;
                double tolOben = DatenModell.globalConfigAuswertung.ToleranzMax;
                Vektor istVektor;
                double casheku;

                try
                {
                    // The vector from fields 1-3 is negated, so (0, 0, 1) in the file becomes (0,
                    // 0, -1). Field 7 is passed as the last Ergebnis argument.
                    double vektX = (double.Parse(curParts2[1], nf) * -1);
                    double vektY = (double.Parse(curParts2[2], nf) * -1);
                    double vektZ = (double.Parse(curParts2[3], nf) * -1);
                    casheku = double.Parse(curParts2[7], nf);
                    istVektor = new Vektor(vektX, vektY, vektZ);

                    // Per-point tolerances from fields 8 and 9 replace the global ones only when
                    // the line has at least 10 fields.
                    if (curParts2.Length >= 10)
                    {
                        tolUnten = double.Parse(curParts2[8], nf);
                        tolOben = double.Parse(curParts2[9], nf);
                    }
                }
                catch (IndexOutOfRangeException)
                {
                    throw new Exception("Die Punkteliste des _calc.Tab-Files ist nicht vollständig gefüllt. Punkte konnten nicht ausgelesen werden!");
                }
                catch (FormatException)
                {
                    throw new Exception("In der Punkteliste des _calc.Tab-Files konnten nicht alle Werte als Zahlen erkannt werden. Bitte prüfen!"
                        + "\nAls Dezimaltrennzeichen wird ein '.' vorrausgesetzt.");
                }

                // tolOben precedes tolUnten in this constructor call, as in the other parsers.
                erg.Add(new Ergebnis(istPunkt, sollPunkt, false, tolOben, tolUnten, istVektor, casheku));
            }

            return erg;
        }


        private static List<String> getPunkteLinesAusHHFile(String[] textzeilen_File1)
        {
            //"BOX                           175:  BOX1X19.99985Z12.74971D2B37.7577700904785YC X0Y25.145742D-2.2504P4B1   1 X  19.99985  X199.937 X  2.1100 X      175X  0.0000       -9  Z  12.74971  Z239.537 Z  0.0000 Z      175Z  0.0000  175    0       138          0.1418 0.1760"
            //"BOX                           175:  BOXF1R U-256O   10.0000   I  0.0000   J  0.0000   K  0.1979 C0.600 I   0.00000 X    -0.11050 Y 13.792217F   1.196S   0.00000 E   0.00000 A   0.00000A   0.00000 D2B37.7562200904785YC X0Y25.145742D-2.2504P4B1   1X  20.00017X193.303 X   0.0000 X      175X  0.0000       -9Z  12.75632Z239.537 Z   0.0000 Z      175Z  0.0000  175    0           7         1.496    1.532 1"

            List<String> PunkteListe = new List<String>();
            // Stays false until a header row is seen; the header itself is not collected because
            // the check runs after the add step.
            bool _zeileUebernehmen = false;
            foreach (String curZeile in textzeilen_File1)
            {
                if (_zeileUebernehmen)
                {
                    // Lines containing [END] are skipped but do not stop collection, so any later
                    // lines still count as points.
                    if (!curZeile.Contains("[END]"))
                    {
                        PunkteListe.Add(curZeile);
                    }
                }

                //Überschriftzeile gefunden?
                if (curZeile.Contains("XI") & curZeile.Contains("YI") & curZeile.Contains("ZI") ||
                    curZeile.Contains("XV") & curZeile.Contains("YV") & curZeile.Contains("ZV"))
                {
                    // Reached when a line has XI, YI and ZI, or XV, YV and ZV, because & binds
                    // tighter than ||. Once set, the flag is never cleared.
                    _zeileUebernehmen = true;
                }
            }
            return PunkteListe;
        }

    }
}
