/*
 * Default settings for the type mapped to ConfigZimmer_Welrelin_Preset.xml, held as public static
 * fields that ConfigReaderWriterVCheck writes to and reads from that file.
 */
using System;

namespace DatenModell
{
    [Serializable ]
    public static class globalConfigZK_Preset
    {
        //************************************************************************
        // Vchek-Dateien schreiben
        //************************************************************************
        public static bool CADModelSchreibenIGES = false;
        /// <summary>
        /// Of the three CAD format flags, only Step is on by default.
        /// </summary>
        public static bool CADModelSchreibenStep = true;
        public static bool CADModelSchreibenSat = false;

        public static int AnzahlPresetPunkte_Ebene = 3;

        public static string[] ListeTasterTip = new string[] { "Tip1", "Tip2", "Tip3", "Tip4", "Tip5", "Tip6" };
        public static string[] ListeMeasureProg = new string[] { "ESVierkant", "ESRund", "ESGeo" };
        /// <summary>
        /// Kept as text rather than numbers, with a dot as decimal separator.
        /// </summary>
        public static string[] ListeUntermasse = new string[] { "0.1", "0.12", "0.15", "0.2" };

    }
}
