/*
 * Turns lines of a measurement text export into an ErgebnisListe. Each line containing "G800" is
 * joined with the line after it, cut to start at "G80", and split into numbers by turning signs
 * into separators and axis letters into spaces. Fixed token positions give the nominal point, a
 * direction vector, the actual point and a further value. The actual point is then shifted along
 * the vector by the untermass amount, and the tolerances come from the global evaluation config.
 */
using ZENLELIN.BaseGeo;
using System;
using System.Globalization;
using System.Collections.Generic;
using System.Linq;



namespace Messergebnisse
{
    internal static class HHAusPowerInspectToErgListParser
    {
        //   "CIRCLE                         0800_001: G800X1.14037Y54.73195Z43.54162I-.82812J.27726K-.48139L0.0109R0.4865O11.59388X45.16393Y64.3352Z42.78122T0.0572000800       0.0109     0.1851",

        internal static ErgebnisListe parse(String[] textzeilen_File1, double untermass)
        {

            // A fresh NumberFormatInfo with '.' as separator makes parsing independent of the
            // current culture.
            NumberFormatInfo nf = new NumberFormatInfo();
            nf.NumberDecimalSeparator = ".";

            List<String> myPunkteLinesFile1 = getPunkteLinesAusHHFile(textzeilen_File1);

            ErgebnisListe erg = new ErgebnisListe();
            for (int i = 0; i < myPunkteLinesFile1.Count; i++)
            {
                // For the sample line above, token 0 is G800. Tokens 1-3 are 1.14037, 54.73195 and
                // 43.54162, and tokens 4-6 are -.82812, .27726 and -.48139. Tokens 10-12 are
                // 45.16393, 64.3352 and 42.78122, and token 13 is 0.0572000800. Inserting a space
                // before each sign first keeps joined values such as I-.82812 apart once the
                // letters are blanked.
                String curLine = myPunkteLinesFile1[i].Substring(myPunkteLinesFile1[i].IndexOf("G80")).Replace("-", " -").Replace("+", " +").Replace(",", ".")
                    .Replace("O", " ").Replace("X", " ").Replace("Y", " ").Replace("Z", " ").Replace("I", " ").Replace("J", " ").Replace("K", " ").Replace("o", " ").Replace("L", " ").Replace("U", " ").Replace("R", " ").Replace("T", " ");

                String[] curParts = curLine.Split((char[])null, StringSplitOptions.RemoveEmptyEntries);

                Punkt3D istPunkt = new Punkt3D();
                Punkt3D sollPunkt = new Punkt3D();

                istPunkt.X = double.Parse(curParts[10], nf);
                istPunkt.Y = double.Parse(curParts[11], nf);
                istPunkt.Z = double.Parse(curParts[12], nf);

                sollPunkt.X = double.Parse(curParts[1], nf);
                sollPunkt.Y = double.Parse(curParts[2], nf);
                sollPunkt.Z = double.Parse(curParts[3], nf);

                double vektI = double.Parse(curParts[4], nf);
                double vektJ = double.Parse(curParts[5], nf);
                double vektK = double.Parse(curParts[6], nf);

                double Caeschen = double.Parse(curParts[13], nf);

                double tolUnten = DatenModell.globalConfigAuswertung.ToleranzMin;
                double tolOben = DatenModell.globalConfigAuswertung.ToleranzMax;

                // Both branches move the point by the absolute untermass along the vector: u =
                // -0.1 subtracts -0.1 * I, and u = 0.1 adds 0.1 * I, which is the same change. u =
                // 0 leaves the point unchanged.
                if (untermass < 0)
                {
                    istPunkt.X -= untermass * vektI;
                    istPunkt.Y -= untermass * vektJ;
                    istPunkt.Z -= untermass * vektK;
                }

                if (untermass > 0)
                {
                    istPunkt.X += untermass * vektI;
                    istPunkt.Y += untermass * vektJ;
                    istPunkt.Z += untermass * vektK;
                }

                erg.Add(new Ergebnis(istPunkt, sollPunkt, true, tolOben, tolUnten, new Vektor(vektI, vektJ, vektK), Caeschen));
            }

            return erg;
        }


        private static List<String> getPunkteLinesAusHHFile(String[] textzeilen_File1)
        {
            List<String> PunkteListe = new List<String>();

            for (int i = 0; i < textzeilen_File1.Length; i++)
            {
                if (textzeilen_File1[i].Contains("G800"))
                {
                    // Needs a following line; a "G800" on the last line makes i + 1 out of range.
                    string _curLine = textzeilen_File1[i] + " " + textzeilen_File1[i + 1];
                    PunkteListe.Add(_curLine);
                }
            }
            return PunkteListe;
        }

    }
}
