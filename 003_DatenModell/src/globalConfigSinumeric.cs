/*
 * Default settings for the type mapped to ConfigSinumeric.xml, held as public static fields and
 * saved to and read from that file by ConfigReaderWriterVCheck.
 */
using System;

namespace DatenModell
{
    [Serializable ]
    public static class globalConfigSinumeric
    {
        //****************************************************************************
        //Überweg beim Anfahren ----> für NP 
        //****************************************************************************
        public static double Überfahrlänge = 0.5d;
        public static int anzahlDezimalStellen = 6;

        public static double KalibrierKugelRadius = 16.5d;
        /// <summary>
        /// With 16 points over 360° and even spacing, the step is 22.5°; the 16 points over 180°
        /// give 11.25°.
        /// </summary>
        public static int KalibrierKugelHorizontalePunkte = 16;  //in 360°
        public static int KalibrierKugelVertikalePunkte = 16;  //in 180° z-Achse

        public static string DateiendungSinumeric = ".mpf";  //messprog

    }
}
