/*
 * Holds the settings for Vision with the OS2 control: the name-building fields and material list
 * of globalConfigVision, plus safe height, automatic reference and magazine values.
 */
namespace edmLink_Configuration
{
    /// <summary>
    /// Konfigurationsdaten für EDM-Maschine Vision V mit OS2
    /// </summary>
    public static class globalConfigVisionOs2
    {
        public static string NamenZusatzWork_Trennung = ":";
        public static bool NamenZusatzEndeErzeugen = false;
        public static string NamenZusatzEnde = @"\0";

        /// <summary>
        /// Whether SichereHoehe is used depends on this flag.
        /// </summary>
        public static bool VerwendeSichereHoehe = true;
        public static double SichereHoehe = 150.000;
        public static double ID_AUTO_REF = 30.0000;

        public static string JE_CreateQualityNamenzusatz = "Zenlelin ";

        public static bool AutoMagazinNummer = true;
        public static int ELW_Magazin = 2; //1:Graphit 2: Kupfer 3: Stahl 4: Wolfram 5: Andere

        /// <summary>
        /// This list and its 1-based comments match globalConfigVision, but it is a separate array,
        /// so changing one does not change the other.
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
