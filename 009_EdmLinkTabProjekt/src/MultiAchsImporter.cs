/*
 * Reads a Multiaxes XML file as a list of MyWorkPlane and passes it, together with the workpieces
 * of the loaded data, to Functions.berechnenDerWinkel to adjust their angles. It returns whether
 * the file existed, and a missing file also clears the shared five-axis flag.
 */
using EDM_Datenmodell;
using System.Collections.Generic;
using System.IO;
using System.Xml;
using System.Xml.Serialization;

namespace EdmLinkTabProjekt
{
    internal static class MultiAchsImporter
    {
        /// <summary>
        /// Deserialization errors are not caught here and reach the caller.
        /// </summary>
        public static bool erzeuge5Achsen(string filename, DatenAusVisi currentDaten)
        {
            if (File.Exists(filename))
            {
                //Winkel lesen und ablegen, Anpassen der Werkstuecke (Winkel)
                List<MyWorkPlane> myWorkPlListe = new List<MyWorkPlane>();
                myWorkPlListe = multiAxesRead(filename);

                Functions.berechnenDerWinkel(currentDaten.myWerkstueckNeutralListe, myWorkPlListe);

                return true;
            }
            else
            {
                Functions.myEnvrionment.fuenfAchsenJaNein = false;
                return false;
            }
        }

        private static List<MyWorkPlane> multiAxesRead(string filename)
        {
            List<MyWorkPlane> myWorkPlListe = new List<MyWorkPlane>();

            StreamReader sr = new StreamReader(filename);
            // DTDs are ignored and no resolver is set, so no external document is fetched while
            // reading.
            XmlReaderSettings settings = new XmlReaderSettings { DtdProcessing = DtdProcessing.Ignore, XmlResolver = null };
            XmlSerializer ser = new XmlSerializer(typeof(List<MyWorkPlane>));
            using (XmlReader reader = XmlReader.Create(sr, settings))
                myWorkPlListe = (List<MyWorkPlane>)ser.Deserialize(reader);
            // An XmlReader created over a TextReader does not close it by default, so the
            // StreamReader is closed separately.
            sr.Close();

            return myWorkPlListe;
        }
    }
}
