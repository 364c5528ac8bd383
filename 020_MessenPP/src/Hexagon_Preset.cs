using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Windows.Forms;
using DatenModell;
using MessenPP.Hexagon;

namespace MessenPP
{
    public class Hexagon_Preset : IPP
    {
        /// <summary>
        /// Filled by ermitteleParameter from the project's first measuring point and from
        /// HexagonDaten; export only reads them, so ermitteleParameter has to run before the lines
        /// are built, as it does here.
        /// </summary>
        string clearplane;
        string prehit;
        string retract;
        string untermass;
        string tasterName;
        string obereToleranz;
        string rectangleX;
        string rectangleY;
        string cHuckXHelp;
        string cHuckYHelp;
        string cHuckZHelp;

        #region IPP-Methoden

        public void export(string filename, MessProjekt data)
        {
            // When the input check flag is not set, nothing is computed and no file is written or
            // replaced.
            if (!HexagonDaten.prüfeEingabe)
                return;

            ermitteleParameter(filename, data);

            List<string> ausgabe = new List<string>();

            ausgabe.Add("PROBE=" + ToDot(tasterName));
            // Falls back to the fixed tip entry below whenever reading the first configured tip
            // throws, for example when the tip list is empty.
            try
            {
                string tmp_TasterTip = globalConfigHexagon.ListeTasterTip[0];
                ausgabe.Add("TIP=" + tmp_TasterTip);
            }
            catch (Exception)
            {
                ausgabe.Add("TIP=T1A0B0");
            }
            ausgabe.Add("SAFETY_PLANE=" + ToDot(clearplane));
            ausgabe.Add("MOVE_SAFETY=1");
            ausgabe.Add("PREHIT_DISTANCE=" + ToDot(prehit));
            ausgabe.Add("SPARKGAP=" + untermass);
            ausgabe.Add("TOLERANCE=" + obereToleranz);

            ausgabe.Add("HELP_X=" + cHuckXHelp);
            ausgabe.Add("HELP_Y=" + cHuckYHelp);
            ausgabe.Add("HELP_Z=" + cHuckZHelp);

            // Indexes 0 to 2 are written as the Z1, Z2 and Z3 points without normal vectors, so
            // the project needs at least three points; the numbered points that follow start again
            // at 1 with the fourth point.
            for (int i = 0; i < 3; i++)
            {
                int tmp = i + 1;
                ausgabe.Add("POINT_" + "Z" + tmp + "_X=" + ToDot(data.MesspunktListe[i].X_FlächenPunktRelInMillimeter.ToString("F" + globalConfigSystem.AnzahlKommastellenBeiMilimeter)));
                ausgabe.Add("POINT_" + "Z" + tmp + "_Y=" + ToDot(data.MesspunktListe[i].Y_FlächenPunktRelInMillimeter.ToString("F" + globalConfigSystem.AnzahlKommastellenBeiMilimeter)));
                ausgabe.Add("POINT_" + "Z" + tmp + "_Z=" + ToDot(data.MesspunktListe[i].Z_FlächenPunktRelInMillimeter.ToString("F" + globalConfigSystem.AnzahlKommastellenBeiMilimeter)));
            }

            ausgabe.Add("RECTANGLE_X=" + ToDot(rectangleX));
            ausgabe.Add("RECTANGLE_Y=" + ToDot(rectangleY));

            int zaehler = 1;
            for (int i = 3; i < data.MesspunktListe.Count; i++)
            {
                ausgabe.Add("POINT_" + zaehler + "_X=" + ToDot(data.MesspunktListe[i].X_FlächenPunktRelInMillimeter.ToString("F" + globalConfigSystem.AnzahlKommastellenBeiMilimeter)));
                ausgabe.Add("POINT_" + zaehler + "_Y=" + ToDot(data.MesspunktListe[i].Y_FlächenPunktRelInMillimeter.ToString("F" + globalConfigSystem.AnzahlKommastellenBeiMilimeter)));
                ausgabe.Add("POINT_" + zaehler + "_Z=" + ToDot(data.MesspunktListe[i].Z_FlächenPunktRelInMillimeter.ToString("F" + globalConfigSystem.AnzahlKommastellenBeiMilimeter)));
                ausgabe.Add("VECTOR_" + zaehler + "_X=" + ToDot(data.MesspunktListe[i].X_NormVector_Rel.ToString("F" + globalConfigSystem.AnzahlKommastellenBeiMilimeter)));
                ausgabe.Add("VECTOR_" + zaehler + "_Y=" + ToDot(data.MesspunktListe[i].Y_NormVector_Rel.ToString("F" + globalConfigSystem.AnzahlKommastellenBeiMilimeter)));
                ausgabe.Add("VECTOR_" + zaehler + "_Z=" + ToDot(data.MesspunktListe[i].Z_NormVector_Rel.ToString("F" + globalConfigSystem.AnzahlKommastellenBeiMilimeter)));
                zaehler++;
            }

            ausgabe.Add("MOVE_X=0.000");
            ausgabe.Add("MOVE_Y=0.000");
            ausgabe.Add("MOVE_Z=0.000");

            // A failed write is reported only through a message box; no exception reaches the
            // caller.
            try
            {
                File.WriteAllLines(filename, ausgabe.ToArray());
            }
            catch (Exception)
            {
                MessageBox.Show("Der Export ist fehlgeschlagen!");
            }
        }

        private void ermitteleParameter(string filename, MessProjekt data)
        {
            // The safety plane is the workpiece top plus the first point's safety distance, e.g.
            // Zmax 20 and SicherheitsEbene 5 give "25.000" at three decimals.
            double zMax = data.MesspunktListe[0].Werkstueck.Zmax;
            double zSicher = data.MesspunktListe[0].SicherheitsEbene;
            clearplane = (zMax + zSicher)
                .ToString("F" + globalConfigSystem.AnzahlKommastellenBeiMilimeter);
            // Prehit is the approach length minus the probe radius, e.g. 5 minus 1.5 gives 3.5;
            // retract takes the same text.
            prehit = (data.MesspunktListe[0].Anfahrlaenge_mm - data.MesspunktListe[0].CurrentTaster.Tasterradius_in_mm).ToString("F" + globalConfigSystem.AnzahlKommastellenBeiMilimeter);
            retract = prehit;

            NumberFormatInfo provider = new NumberFormatInfo();
            provider.NumberDecimalSeparator = ".";
            Double temp = 0;
            // Parses with a period separator and no sign allowed; on failure temp stays 0. The
            // value is then negated, so an undersize of "0.15" is written as -0.150 at three
            // decimals.
            Double.TryParse(HexagonDaten.gewähltesUntermass, NumberStyles.AllowDecimalPoint, provider, out temp);
            temp *= -1;
            untermass = ToDot(temp.ToString("F" + globalConfigSystem.AnzahlKommastellenBeiMilimeter));

            // Only the first point's upper tolerance is exported, for all points.
            obereToleranz = ToDot(data.MesspunktListe[0].MyTolerance.ToleranzMax.ToString("F" + globalConfigSystem.AnzahlKommastellenBeiMilimeter));

            // The probe name comes from the project's current probe, not from the first point.
            tasterName = data.CurrentTaster.TasterName;
            rectangleX = HexagonDaten.Rectangle_X_mm.ToString("F" + globalConfigSystem.AnzahlKommastellenBeiMilimeter);
            rectangleY = HexagonDaten.Rectangle_Y_mm.ToString("F" + globalConfigSystem.AnzahlKommastellenBeiMilimeter);

            cHuckXHelp = HexagonDaten.ChukRefX;
            cHuckYHelp = HexagonDaten.ChukRefY;
            cHuckZHelp = HexagonDaten.ChukRefZ;
        }

        #endregion

        /// <summary>
        /// Turns decimal commas from culture-dependent ToString into periods, e.g. "12,500" becomes
        /// "12.500".
        /// </summary>
        private string ToDot(string ZahlMitKomma)
        {
            return ZahlMitKomma.Replace(",", ".");
        }
    }
}
