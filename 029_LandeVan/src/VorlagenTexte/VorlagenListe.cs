using System.Collections.Generic;
using System.IO;
using System.Linq;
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
        private readonly string datei;

        public static VorlagenListe Liste
        {
            get
            {
                if (liste == null)
                    liste = new VorlagenListe(Path.Combine(Path.GetDirectoryName(typeof(VorlagenListe).Assembly.Location), Dateiname));
                return liste;
            }
        }

        internal VorlagenListe(string datei)
        {
            this.datei = datei;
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

        /// <summary>
        /// Ersetzt die Vorlage (VorlagenForm; leere Zeilen fallen wie beim Lesen weg); wirksam für danach erzeugte Elemente, gespeichert mit speichern()
        /// </summary>
        public void setText(PPS steuerung, VorlagenArt art, string[] zeilen)
        {
            vorlagen[steuerung + "." + art] = zeilen.Where(z => z.Trim().Length > 0).ToList();
        }

        /// <summary>
        /// Schreibt alle Vorlagen in die Datei zurück, aus der sie gelesen wurden
        /// </summary>
        public void speichern()
        {
            var zeilen = new List<string>();
            foreach (var vorlage in vorlagen)
            {
                zeilen.Add("[" + vorlage.Key + "]");
                zeilen.AddRange(vorlage.Value);
            }
            File.WriteAllLines(datei, zeilen, Encoding.UTF8);
        }
    }
}
