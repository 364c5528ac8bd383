using System.Collections.Generic;

namespace MessenPP.Hexagon
{
    public static class HexagonDaten
    {
        public static bool prüfeEingabe;

        public static string Name = string.Empty;
        public static string CadFilePfad = string.Empty;
        public static bool IsElektrodenWerkstück;

        public static List<string> UntermassListe = new List<string>();
        public static List<string> TasterTipListe = new List<string>();
        public static string gewähltesUntermass = "0";
        public static string gewählteTasterTip = string.Empty;

        public static string ChukRefX = "0";
        public static string ChukRefY = "0";
        public static string ChukRefZ = "0";

        public static double zNominal_PresetPlane;
        public static double Rectangle_X_mm;
        public static double Rectangle_Y_mm;
    }
}
