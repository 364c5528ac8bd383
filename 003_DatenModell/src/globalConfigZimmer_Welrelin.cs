/*
 * Default settings for the type mapped to ConfigZimmer_Welrelin.xml, held as public static fields
 * and saved to and read from that file by ConfigReaderWriterVCheck.
 */
using System;


namespace DatenModell
{
    [Serializable ]
    public static class globalConfigZimmer_Welrelin
    {
        //****************************************************************************
        // Z&K Messprogramm
        //****************************************************************************
        public static string DateiendungZimmer_Welrelin = ".txt";  //messprog
        public static bool SchreibeStepZusätzlich = true;

        public static double KalibrierkugelRadius = 15d;
        /// <summary>
        /// Workpiece and calibration sphere zero points are named separately.
        /// </summary>
        public static string NullPunktNameWerkstueck = "WKST_Null";
        public static string NullPunktNameKalibrierkugel = "Kal_Kugel";


        public static bool TasterspitzeAusgabe = true;
        /// <summary>
        /// Three decimal places by default.
        /// </summary>
        public static int AnzahlNachkommaStellen = 3;
    
    }
}
