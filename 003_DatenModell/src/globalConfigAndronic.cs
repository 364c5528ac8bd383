/*
 * Default settings for the type mapped to ConfigAndronic.xml, kept as public static fields so
 * every part of the program sees the same values. ConfigReaderWriterVCheck saves them to that file
 * and reads them back.
 */
using System;

namespace DatenModell
{
    [Serializable ]
    public static class globalConfigAndronic
    {
        //Pfade-------------------------------------------------------
        public static string FesterAusgabePfad = @"C:\Andron\";

        //  ND_Time 2012
        public static string DateiendungAndronic = ".PRB";
        public static bool SchreibeStepZusätzlich = false;
        public static bool ErzeugeBildbeiPp = false;

        public static bool PpAusgabeAchsenNullstellen = true;

        /// <summary>
        /// The three feed values fall from rapid to measuring: 4000, 2000, 300.
        /// </summary>
        public static double VorschubEilgang = 4000d;
        public static double VorschubAnfahren = 2000d;
        public static double VorschubMessen = 300d;

        public static double KalibrierkugelRadius = 15d;
        public static double MessSuchWeg = 1d;

        /// <summary>
        /// Held as strings, not numbers, so they are used as written.
        /// </summary>
        public static string KalibrierkugelNP_G = "54";
        public static string Kalibrierkugel_P = "5";

        public static string WerkstueckNP_G = "59";
        public static string WerkstueckNP_P = "2";
        public static Boolean AutomatischeNullpunktaufnahmeKalibrierKugel = true;

        /// <summary>
        /// Equal to 1e-4; multiplying 12345 by it gives 1.2345.
        /// </summary>
        public static double NachkommastellenMultiplikator = 0.0001;
    }
}
