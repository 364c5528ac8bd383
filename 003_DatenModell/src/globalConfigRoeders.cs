using System;


namespace DatenModell
{
    [Serializable ]
    public static class globalConfigRoeders
    {
        // RÖDERS 2014

        public static string DateiendungRoeders = ".tab";

        public static bool SchreibeStepZusätzlich = true;

        //wenn positiv, darf kein negativer Wert in der Steuerung eingetragen werden!
        public static bool PpAusgabeAchsenNullstellen = false;
    
        public static double KalibrierkugelRadius = 9.5d;

        //Ergebnissausgabe in der Maschinenhauptseite einfügen.
        public static bool ErgebnissausgabeAufMaschinenMonitor = false;

        public static bool ErzeugeBildbeiPp = false;

        public static string NullPunktName = "ITS_50";

        public static int TasterRadiusRundung_DezimalstellenTyp2 = 1;


        public static Boolean MessergebnisseSendenFuerAutomation  = true;
        public static string FileWatcherPfad = @"H:\FileWatcher\";
    }
}
