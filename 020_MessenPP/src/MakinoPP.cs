using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using DatenModell;

namespace MessenPP
{
    /// <summary>
    /// Messprogramm für Makino (Fanuc-G-Code): je Messpunkt ein G31-Tastweg entlang der Flächennormalen,
    /// die Tastposition (#5061-#5063, Tasterzentrum) wird mit DPRNT ausgegeben.
    /// </summary>
    public class MakinoPP : IPP
    {
        public void export(string filename, MessProjekt data)
        {
            NumberFormatInfo nbfi = new NumberFormatInfo();
            nbfi.NumberDecimalSeparator = ".";
            string format = "F" + globalConfigSystem.AnzahlKommastellenBeiMilimeter;
            string name = Path.GetFileNameWithoutExtension(filename);
            Messpunkt ersterMesspunkt = data.MesspunktListe[0];
            string sicherheitsebene = (ersterMesspunkt.Werkstueck.Zmax + ersterMesspunkt.SicherheitsEbene).ToString(format, nbfi);

            List<string> zeilen = new List<string>();
            zeilen.Add("(MESSEN 3D " + name + ")");
            zeilen.Add("G90 G17 G40 G49 G80");
            zeilen.Add("G54");
            zeilen.Add("POPEN");

            string tasterName = null;
            int nr = 1;
            foreach (Messpunkt m in data.MesspunktListe)
            {
                double r = m.CurrentTaster.Tasterradius_in_mm;
                if (m.CurrentTaster.TasterName != tasterName)
                {
                    tasterName = m.CurrentTaster.TasterName;
                    zeilen.Add("(TASTER " + tasterName + " RADIUS " + r.ToString(format, nbfi) + ")");
                    zeilen.Add("T" + tasterName + " M06");
                    zeilen.Add("G43 H" + tasterName + " G00 Z" + sicherheitsebene);
                }

                // Start: Anfahrlänge über der Fläche; Ende: so weit hinter dem Berührpunkt wie der Start davor liegt
                string[] start = punkt(m, m.Anfahrlaenge_mm, format, nbfi);
                string[] ende = punkt(m, 2 * r - m.Anfahrlaenge_mm, format, nbfi);

                zeilen.Add("(MESSPUNKT NR" + nr + " " + string.Join(" ", punkt(m, 0, format, nbfi)) + " TOL" + m.MyTolerance.ToleranzMin.ToString(format, nbfi) + "/" + m.MyTolerance.ToleranzMax.ToString(format, nbfi) + ")");
                zeilen.Add("G00 " + start[0] + " " + start[1]);
                zeilen.Add("G00 " + start[2]);
                zeilen.Add("G31 " + string.Join(" ", ende) + " F100");
                zeilen.Add("DPRNT[MP" + nr + "*X#5061[44]*Y#5062[44]*Z#5063[44]]");
                zeilen.Add("G00 " + string.Join(" ", start));
                zeilen.Add("G00 Z" + sicherheitsebene);
                nr++;
            }

            zeilen.Add("PCLOS");
            zeilen.Add("M30");

            List<string> programm = new List<string>() { "%", "O0001" };
            programm.AddRange(ReNumberfanuc.reNumber(zeilen.ToArray(), 10, 10).Select(z => "N" + z));
            programm.Add("%");
            File.WriteAllLines(filename, programm);
        }

        // Punkt im Abstand "abstand" (mm) entlang der Normalen über dem Flächenpunkt, als X.. Y.. Z..
        private static string[] punkt(Messpunkt m, double abstand, string format, NumberFormatInfo nbfi)
        {
            return new string[]
            {
                "X" + (m.X_FlächenPunktRelInMillimeter + m.X_NormVector_Rel * abstand).ToString(format, nbfi),
                "Y" + (m.Y_FlächenPunktRelInMillimeter + m.Y_NormVector_Rel * abstand).ToString(format, nbfi),
                "Z" + (m.Z_FlächenPunktRelInMillimeter + m.Z_NormVector_Rel * abstand).ToString(format, nbfi)
            };
        }
    }
}
