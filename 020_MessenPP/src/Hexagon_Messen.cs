using System.Collections.Generic;
using System.Globalization;
using System.IO;
using DatenModell;
using MessenPP.Hexagon;

namespace MessenPP
{
    /// <summary>
    /// Hexagon-Messprogramm (.ini): Kopfdaten aus HexagonDaten, danach ein Abschnitt je Messpunkt.
    /// </summary>
    public class Hexagon_Messen : IPP
    {
        public void export(string filename, MessProjekt data)
        {
            if (!HexagonDaten.prüfeEingabe)
                return;

            string format = "F" + globalConfigSystem.AnzahlKommastellenBeiMilimeter;
            CultureInfo punkt = CultureInfo.InvariantCulture;
            Messpunkt ersterMesspunkt = data.MesspunktListe[0];

            double untermass = 0;
            double.TryParse(HexagonDaten.gewähltesUntermass, NumberStyles.Float, punkt, out untermass);

            List<string> ausgabe = new List<string>();
            ausgabe.Add("[INSPECTION]");
            ausgabe.Add("NAME=" + HexagonDaten.Name);
            ausgabe.Add("TYPE=" + (HexagonDaten.IsElektrodenWerkstück ? "ELECTRODE" : "WORKPIECE"));
            ausgabe.Add("CAD_FILE=" + HexagonDaten.CadFilePfad);
            ausgabe.Add("PROBE=" + data.CurrentTaster.TasterName);
            ausgabe.Add("TIP=" + HexagonDaten.gewählteTasterTip);
            ausgabe.Add("SAFETY_PLANE=" + (ersterMesspunkt.Werkstueck.Zmax + ersterMesspunkt.SicherheitsEbene).ToString(format, punkt));
            ausgabe.Add("PREHIT_DISTANCE=" + (ersterMesspunkt.Anfahrlaenge_mm - ersterMesspunkt.CurrentTaster.Tasterradius_in_mm).ToString(format, punkt));
            ausgabe.Add("SPARKGAP=" + (-untermass).ToString(format, punkt));
            ausgabe.Add("Z_NOMINAL=" + HexagonDaten.zNominal_PresetPlane.ToString(format, punkt));
            ausgabe.Add("POINTS=" + data.MesspunktListe.Count);

            for (int i = 0; i < data.MesspunktListe.Count; i++)
            {
                Messpunkt m = data.MesspunktListe[i];
                ausgabe.Add("[POINT_" + (i + 1) + "]");
                ausgabe.Add("X=" + m.X_FlächenPunktRelInMillimeter.ToString(format, punkt));
                ausgabe.Add("Y=" + m.Y_FlächenPunktRelInMillimeter.ToString(format, punkt));
                ausgabe.Add("Z=" + m.Z_FlächenPunktRelInMillimeter.ToString(format, punkt));
                ausgabe.Add("I=" + m.X_NormVector_Rel.ToString(format, punkt));
                ausgabe.Add("J=" + m.Y_NormVector_Rel.ToString(format, punkt));
                ausgabe.Add("K=" + m.Z_NormVector_Rel.ToString(format, punkt));
                ausgabe.Add("TOL_MIN=" + m.MyTolerance.ToleranzMin.ToString(format, punkt));
                ausgabe.Add("TOL_MAX=" + m.MyTolerance.ToleranzMax.ToString(format, punkt));
            }

            File.WriteAllLines(filename, ausgabe.ToArray());
        }
    }
}
