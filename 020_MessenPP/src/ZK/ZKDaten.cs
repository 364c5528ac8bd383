using System.Collections.Generic;
using DatenModell;

namespace MessenPP.ZK
{
    public static class ZKDaten
    {
        public static bool prüfeEingabe;

        public static string ProjektName = string.Empty;
        public static string OrderName = string.Empty;
        public static string Name = string.Empty;
        public static string CadFilePfad = string.Empty;

        public static int AnzahlSchrupp;
        public static int AnzahlVorschlicht;
        public static int AnzahlSchlicht;
        public static int AnzahlPolier;

        public static string UntermassSchrupp = string.Empty;
        public static string UntermassVorschlicht = string.Empty;
        public static string UntermassSchlicht = string.Empty;
        public static string UntermassPolier = string.Empty;

        public static List<string> UntermassListe = new List<string>();
        public static List<string> TasterTipListe = new List<string>();
        public static List<string> MeasureProgListe = new List<string>();

        public static string gewählteTasterTip = string.Empty;
        public static string gewählteMeasureProg = string.Empty;
        public static string gewähltesMaterial = string.Empty;
        public static string EdgeDistance = "0";

        public static bool IsElektrode;
        public static bool topFaceIstRund;
        public static double Rectangle_X_mm;
        public static double Rectangle_Y_mm;

        public static List<MesspunktVisi> PresetPunkteListe = new List<MesspunktVisi>();
    }
}
