/*
 * Holds the name-building settings and the electrode material list for the Vision machine.
 */
namespace edmLink_Configuration
{
    /// <summary>
    /// Konfigurationsdaten für EDM-Maschine Vision
    /// </summary>
    public static class globalConfigVision
    {
        public static string NamenZusatzWork_Trennung = ":";
        public static bool NamenZusatzEndeErzeugen = false;
        /// <summary>
        /// Verbatim string of two characters, a backslash and the digit zero, not a null character.
        /// </summary>
        public static string NamenZusatzEnde = @"\0";
        public static string JE_CreateQualityNamenzusatz = "Zenlelin ";

        /// <summary>
        /// These trailing comments count from 1: "Kupfer" sits at index 3 but is commented 4.
        /// </summary>
        public static string[] EdmMaterial =
        {
            "Graphite 1 (Körnung < 3µm)", //1
            "Graphite 2 (Körnung 3..10 µm)", //2
            "Graphite 3 (Körnung >10 µm)", //3
            "Kupfer", //4
            "75% Wolfram 25% Kupfer", //5
            "Stahl (Warmarbeitsstahl)", //6
            "Gusseisen", //7
            "Hartmetall", //8
            "Wolfram" //9
        };
    }
}
