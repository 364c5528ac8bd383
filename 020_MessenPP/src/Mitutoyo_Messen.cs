using System;
using System.Collections.Generic;
using System.IO;
using DatenModell;
using System.Windows.Forms;
using System.Globalization;
using ZENLELIN.Utility;

namespace MessenPP
{
    /// <summary>
    /// PP für Mitutoyo MessMaschine. Es wird eine Punktliste mit Kopfzeilen erstellt.
    /// </summary>
    public class Mitutoyo_Messen : IPP
    {
        string clearplane;
        string prehit;
        string retract;
        string preset_plane;
        string tasterName;

        /// <summary>
        /// These three fields are filled by ermitteleParameter and read in the header, so that call
        /// must run before the header is built.
        /// </summary>
        string dateTimeNow;
        string teileName;
        string userName;

        /// <summary>
        /// Hier wird der PP-Code für Mitutoyo erzeugt
        /// </summary>
        /// <param name="filename">Name des Projekts bzw. des erstellten PP-Programms</param>
        /// <param name="data">Datenmodell</param>
        public void export(string filename, MessProjekt data)
        {
            // This must run first because the header lines below read teileName, userName and
            // dateTimeNow.
            ermitteleParameter(filename, data);

            List<string> allelines = new List<string>();
            // Den Header erzeugen
            allelines.Add("*--------------------------------------------------");
            allelines.Add("*  Measurementplan: " + teileName);
            allelines.Add("*  Project        : " + teileName + " User:" + userName);
            allelines.Add("*  Version        : ");
            allelines.Add("*  Taster Namen   : " + data.CurrentTaster.TasterName + " TD:" + (data.CurrentTaster.Tasterradius_in_mm * 2).ToString());
            allelines.Add("*--------------------------------------------------");
            allelines.Add("*  Date:" + dateTimeNow);
            allelines.Add("*--------------------------------------------------");

          
            int pointIndex =1;

            // Nun jeden Messpunkt ausgeben
            foreach (Messpunkt p in data.getMesspunkte())
            {
                string X = ToDot(p.X_FlächenPunktRelInMillimeter.ToString("F" + DatenModell.globalConfigSystem.AnzahlKommastellenBeiMilimeter));
                string Y = ToDot(p.Y_FlächenPunktRelInMillimeter.ToString("F" + DatenModell.globalConfigSystem.AnzahlKommastellenBeiMilimeter));
                string Z = ToDot(p.Z_FlächenPunktRelInMillimeter.ToString("F" + DatenModell.globalConfigSystem.AnzahlKommastellenBeiMilimeter));
                string I = ToDot(p.X_NormVector_Rel.ToString("F" + DatenModell.globalConfigSystem.AnzahlKommastellenBeiMilimeter));
                string J = ToDot(p.Y_NormVector_Rel.ToString("F" + DatenModell.globalConfigSystem.AnzahlKommastellenBeiMilimeter));
                string K = ToDot(p.Z_NormVector_Rel.ToString("F" + DatenModell.globalConfigSystem.AnzahlKommastellenBeiMilimeter));
                string measure_tolmin = ToDot(p.MyTolerance.ToleranzMin.ToString("F" + DatenModell.globalConfigSystem.AnzahlKommastellenBeiMilimeter));
                string measure_tolmax = ToDot(p.MyTolerance.ToleranzMax.ToString("F" + DatenModell.globalConfigSystem.AnzahlKommastellenBeiMilimeter));


                // When FlaechenpunktMitBezeichner is true, each line gets a four-digit index with
                // an S suffix, for example "0001S,".
                if (DatenModell.globalConfigMitutoyo.FlaechenpunktMitBezeichner)
                {
                    // Indexausgabe
                    string index = pointIndex.ToString("0000") + "S,";

                    allelines.Add(index + X + "," + Y + "," + Z + "," + I + "," + J + "," + K );
                    
                   

                }
                // This is the exact complement of the check above, so each point produces exactly
                // one line.
                if (DatenModell.globalConfigMitutoyo.FlaechenpunktMitBezeichner == false)
                {
                    allelines.Add(X + "," + Y + "," + Z + "," + I + "," + J + "," + K);

                }

                pointIndex++;
            }

            // Only the file write is guarded; the user sees a message box and the method returns
            // normally.
            try
            {
                File.WriteAllLines(filename, allelines.ToArray());
            }
            catch (Exception)
            {
                MessageBox.Show("Der Export ist fehlgeschlagen!");
            }
        }

        private void ermitteleParameter(string filename, MessProjekt data)
        {
            // Liest Systemparameter und schreibt sie dann in eigene Variablen
            System.DateTime currentTime = System.DateTime.Now;
            // The date is always formatted with German conventions, whatever the machine's
            // culture.
            var myCultureInfo = new System.Globalization.CultureInfo("de-DE");

            dateTimeNow = currentTime.ToString(myCultureInfo);
            // The part name is the file name without directory or extension, for example
            // "Teil1.mpf" gives "Teil1".
            teileName = Path.GetFileNameWithoutExtension(filename);

            // Reads the first point, so the list must not be empty.
            clearplane = data.MesspunktListe[0].SicherheitsEbene.ToString("F" + DatenModell.globalConfigSystem.AnzahlKommastellenBeiMilimeter);
            prehit = data.MesspunktListe[0].Anfahrlaenge_mm.ToString("F" + DatenModell.globalConfigSystem.AnzahlKommastellenBeiMilimeter);
            retract = data.MesspunktListe[0].Anfahrlaenge_mm.ToString("F" + DatenModell.globalConfigSystem.AnzahlKommastellenBeiMilimeter);
            preset_plane = data.MesspunktListe[0].Werkstueck.Zmax.ToString("F" + DatenModell.globalConfigSystem.AnzahlKommastellenBeiMilimeter);
            tasterName = data.CurrentTaster.TasterName;


            // Environment.UserName is the name of the logged-in Windows user.
            userName = Environment.UserName;
        }

        private void exportGeometrieFallsNötig()
        {
        }

        /// <summary>
        /// Ersetzt den Dezimaltrenner Komm durch Punkt
        /// </summary>
        /// <param name="ZahlMitKomma">Zahl (datatype double)</param>
        /// <returns>Zahl mit char Komma</returns>
        string ToDot(string ZahlMitKomma)
        {
            // Every comma is replaced, so the input must not contain any comma other than the
            // decimal separator.
            return ZahlMitKomma.Replace(",", ".");
        }
    }
}
