/*
 * Holds process-wide system settings as public mutable static fields, read and written directly
 * without locking or change notification.
 */
using System;

namespace DatenModell
{
    /// <summary>
    /// Static fields are never part of a serialized object, so Serializable and NonSerialized do
    /// not affect these values.
    /// </summary>
    [Serializable]
    public static class globalConfigSystem
    {
        public static int SpeicherIndex = 1;

        [NonSerialized]
        public static string Speicherort = "";

        public static int AnzahlKommastellenBeiMilimeter = 4;

        public static double defaultAnfahrlaenge = 5;

        public static double ZueberWerkstueck = 15;

        public static bool ZeichneSimulationsGeo = true;


        public static bool MessprojektAutomatischExportieren = false;

        public static string PP_Export_NamingPrefix = " ";

        public static string PP_Export_NamingPostfix = " ";


    }


}
