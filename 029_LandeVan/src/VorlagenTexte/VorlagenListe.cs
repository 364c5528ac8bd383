using System.Collections.Generic;
using System.IO;
using System.Text;
using LandeVan.Modell;

namespace LandeVan.VorlagenTexte
{
    /// <summary>
    /// Vorlagentexte (Header, Footer, ToolCall, Plane, Zyklen ...) je Steuerung.
    /// Gelesen aus der Textdatei Vorlagen.txt neben der Assembly: eine Zeile "[Steuerung.VorlagenArt]" beginnt eine Vorlage,
    /// die folgenden Zeilen (leere ausgenommen) sind ihr Text.
    /// </summary>
    public class VorlagenListe
    {
        private const string Dateiname = "Vorlagen.txt";

        private static VorlagenListe liste;

        private readonly Dictionary<string, List<string>> vorlagen = new Dictionary<string, List<string>>();

        public static VorlagenListe Liste
        {
            get
            {
                if (liste == null)
                    liste = new VorlagenListe(Path.Combine(Path.GetDirectoryName(typeof(VorlagenListe).Assembly.Location), Dateiname));
                return liste;
            }
        }

        private VorlagenListe(string datei)
        {
            List<string> aktuelleVorlage = null;
            foreach (string zeile in File.ReadAllLines(datei, Encoding.UTF8))
            {
                if (zeile.StartsWith("[") && zeile.EndsWith("]"))
                {
                    aktuelleVorlage = new List<string>();
                    vorlagen[zeile.Substring(1, zeile.Length - 2)] = aktuelleVorlage;
                }
                else if (aktuelleVorlage != null && zeile.Trim().Length > 0)
                {
                    aktuelleVorlage.Add(zeile);
                }
            }
        }

        /// <summary>
        /// Gibt eine Kopie der Vorlagenzeilen zurück (die Aufrufer ersetzen darin die Platzhalter)
        /// </summary>
        public string[] getText(PPS steuerung, VorlagenArt art)
        {
            List<string> zeilen;
            if (vorlagen.TryGetValue(steuerung + "." + art, out zeilen))
                return zeilen.ToArray();
            return new string[0];
        }
    }
}
