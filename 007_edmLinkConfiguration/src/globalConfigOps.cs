namespace edmLink_Configuration
{
    /// <summary>
    /// Konfigurationsdaten für OPS
    /// </summary>
    public static class globalConfigOps
    {
        public static string NamenZusatzAnfang = "";
        public static int ZaehlerFuerElektrode = 0;
        public static int ZaehlerFuerElektrodenDB = 1; // Addition des Ganzzahlige Wert
        public static int ElektrodenMaterialNr = 1; //Kupfer : 1 Graphite: 2 Wolfram 3 Stahl 4 Andere Zulässigkeit

        public static string NamenZusatzFuerEle_Schlichten = "-F-";
        public static string NamenZusatzFuerEle_VorSchlichten = "-SF-";
        public static string NamenZusatzFuerEle_Schruppen = "-R-";
        public static string NamenZusatzFuerEle_Polieren = "-P-";

        public static string EdmPriority = "0";
    }
}
