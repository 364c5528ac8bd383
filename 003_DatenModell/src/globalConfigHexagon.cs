/*
 * Default settings for the type mapped to ConfigHexagon.xml, held as public static fields and
 * saved to and read from that file by ConfigReaderWriterVCheck.
 */
using System;

namespace DatenModell
{
    [Serializable ]
    public static class globalConfigHexagon
    {
        // Hexagon 2012
        public static string DateiendungMessen = ".ini";  //messprog
        /// <summary>
        /// Preset files get a different extension from measuring files.
        /// </summary>
        public static string DateiendungPreset = ".txt";  //Preset

        //************************************************************************
        // Vchek-Dateien schreiben
        //************************************************************************
        public static Boolean CADModelSchreibenIGES = false;
        public static Boolean CADModelSchreibenStep = true;
        public static Boolean CADModelSchreibenSat = false;

        public static Boolean VerwendeStandartTasterName = false;

        /// <summary>
        /// Six default tip names, Tip1 to Tip6.
        /// </summary>
        public static string[] ListeTasterTip = new string[] { "Tip1", "Tip2", "Tip3", "Tip4", "Tip5", "Tip6" };         
    }
}
