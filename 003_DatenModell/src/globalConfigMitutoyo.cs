/*
 * Default settings for the type mapped to ConfigMitutoyo.xml, held as public static fields and
 * saved to and read from that file by ConfigReaderWriterVCheck.
 */
using System;


namespace DatenModell
{
    [Serializable ]
    public static class globalConfigMitutoyo
    {
        // Mitutoyo 2012
        public static string DateiendungMessen = ".txt";  //messprog

        //************************************************************************
        // Vchek-Dateien schreiben
        //***********************************************************************
        public static Boolean CADModelSchreibenIGES = false;
        /// <summary>
        /// All three CAD format flags are off here by default.
        /// </summary>
        public static Boolean CADModelSchreibenStep = false;
        public static Boolean CADModelSchreibenSat = false;

        public static Boolean FlaechenpunktMitBezeichner = true;
    }
}
