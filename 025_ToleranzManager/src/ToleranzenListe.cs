using System;
using System.Collections.Generic;

namespace ToleranzManager
{
    /// <summary>
    /// Alle Toleranzfelder des Anwenders, gespeichert in vCheckConfigs\ToleranzenListe.xml
    /// </summary>
    [Serializable]
    public class ToleranzenListe
    {
        private static ToleranzenListe liste;

        /// <summary>
        /// true, wenn die Datei nicht gelesen werden konnte: sie wird dann nicht überschrieben
        /// </summary>
        public static bool speichern_NotAus = false;

        public List<Toleranzfeld> Toleranzen { get; set; } = new List<Toleranzfeld>();

        public static ToleranzenListe LoadAndGet
        {
            get
            {
                if (liste == null)
                {
                    liste = laden();
                }
                return liste;
            }
        }

        public static Toleranzfeld getStandardTol()
        {
            return new Toleranzfeld();
        }

        public void AddToleranz(Toleranzfeld tol)
        {
            Toleranzen.Add(tol);
        }

        public void RemoveToleranz(Toleranzfeld tol)
        {
            Toleranzen.Remove(tol);
        }

        private static ToleranzenListe laden()
        {
            if (ToleranzenSerialisierer.Tol_File_Exists())
            {
                try
                {
                    return ToleranzenSerialisierer.Deserialize();
                }
                catch (Exception)
                {
                    ToleranzenSerialisierer.createToleranzenBackUp();
                    speichern_NotAus = true;
                }
            }
            ToleranzenListe neueListe = new ToleranzenListe();
            neueListe.AddToleranz(getStandardTol());
            neueListe.speichereToleranzenInXml();
            return neueListe;
        }
    }
}
