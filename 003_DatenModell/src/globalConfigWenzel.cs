/*
 * Default settings for the type mapped to ConfigWenzel.xml, held as public static fields and saved
 * to and read from that file by ConfigReaderWriterVCheck.
 */
using System;


namespace DatenModell
{
    [Serializable ]
    public static class globalConfigWenzel
    {
        //****************************************************************************
        // Wenzel Messprogramm
        //****************************************************************************

        public static string DateiendungMessen = ".csv";  //messprog

        /// <summary>
        /// The two extensions differ in type: the ID extension is text, while the tolerance
        /// extension is an integer.
        /// </summary>
        public static string MesspunktIDErweiterung = "ID";
        public static int MesspunktToleranzErweiterung = 1;

        //************************************************************************
        // Vchek-Dateien schreiben
        //***********************************************************************
        public static Boolean CADModelSchreibenIGES = false;
        /// <summary>
        /// Of the three CAD format flags, only Step is on by default.
        /// </summary>
        public static Boolean CADModelSchreibenStep = true;
        public static Boolean CADModelSchreibenSat = false;

    }
}
