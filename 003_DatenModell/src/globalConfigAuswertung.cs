/*
 * Default display and report settings for the type mapped to ConfigAuswertung.xml, held as public
 * static fields. ConfigReaderWriterVCheck saves them to that file and reads them back.
 */
using System;
using System.Drawing;


namespace DatenModell
{
    [Serializable ]
    public static class globalConfigAuswertung
    {
        //*****************************************************************
        //*****************************************************************
        //**************Einstellungen für die Ausgabe auf der Steuerung********
        //*****************************************************************
        //*****************************************************************

        
        //Graphische Ausgabe an der Maschine
            //alle Texte bzw. Größen
        public static double TextGroesse = 1d;
        public static bool FaehnchenNachX = true;
        /// <summary>
        /// Symmetric band by default: from -0.01 to +0.01.
        /// </summary>
        public static double ToleranzMin = -0.01;
        public static double ToleranzMax = +0.01;

        public static double AbstandZumWerkstueck = 15d;
        
        /// <summary>
        /// Each colour is stored twice, as a short index and as a System.Drawing.Color. These are
        /// separate fields, so changing one does not change the other.
        /// </summary>
        public static short FarbeAußerhalbBauteil = 10;//YellowGreen;
        public static Color FarbeAußerhalbRGB = Color.YellowGreen;
        
        /// <summary>
        /// Inside and outside use the same defaults, index 10 and YellowGreen, so both cases look
        /// alike until one is changed.
        /// </summary>
        public static short FarbeInnerhalbBauteil = 10;//YellowGreen;
        public static Color FarbeInnerhalbRGB = Color.YellowGreen;
        
        public static short FarbeNichtInToleranz = 27;//Red;
        public static Color FarbeNichtInToleranzRGB = Color.Red;

        //Ergebnis-Report
        public static int AnzahlNachkommastellenFürReport = 4;

        public static Boolean ErzeugeReportBild = true;
        /// <summary>
        /// 1080 by 720 gives a 3:2 aspect ratio.
        /// </summary>
        public static int Bildbreite = 1080;
        public static int BildHoehe = 720;

    }
}
