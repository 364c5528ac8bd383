/*
 * Holds the settings for the Exeron output: name suffixes for each machining stage, how the Z
 * start is treated, and the selection lists for workpiece material, electrode material and
 * planetary cycle. All fields are static and mutable, and ConfigReaderWirterEdmLink reads and
 * writes them through ConfigExeron.xml.
 */
namespace edmLink_Configuration
{
    /// <summary>
    /// Konfigurationsdaten für EdmCad-Ausgabe (Exeron)
    /// </summary>
    public static class globalConfigExeron
    {
        /// <summary>
        /// These suffixes have no trailing hyphen, unlike the matching fields in globalConfigOps
        /// ("-F" here, "-F-" there).
        /// </summary>
        public static string NamenZusatzFuerEle_Schlichten = "-F";
        public static string NamenZusatzFuerEle_VorSchlichten = "-SF";
        public static string NamenZusatzFuerEle_Schruppen = "-R";
        public static string NamenZusatzFuerEle_Polieren = "-P";

        public static bool Verwende_ZStartAls0 = true;
        public static double Z_Abstand_Relativ = 2.0;

        public static string[] WerkstueckMaterial =
        {
            "Stahl", //0
            "Aluminium", //1
            "Hartmetall", //2
            "Ampcoloy", //3
            "Kupfer" //4
        };

        public static string[] ElektrodenMaterial =
        {
            "Kupfer", //0
            "Graphit 3-7µm", //1
            "Graphit 1-2µm", //2
            "Graphit 7-12µm", //3
            "Wolfram Kupfer", //4
            "Stahl" //5
        };

        /// <summary>
        /// The trailing comments give each entry's zero-based array index, so index 3 selects "2.0
        /// Sternförmig aufweiten".
        /// </summary>
        public static string[] PlanetaerZyklen =
        {
            "kein Planetärzyklus", //0
            "1.0 Zirkular aufweiten", //1
            "1.1 Zirkular aufweiten", //2
            "2.0 Sternförmig aufweiten", //3
            "2.0-1 Sternförmig aufweiten", //4
            "2.1 Vieleck aufweiten", //5
            "2.1-1 Vieleck aufweiten", //6
            "3.0 Eine Ecke aufweiten", //7
            "4.0 Rechteck aufweiten", //8
            "5.0 Konus unten schließend", //9
            "5.1 Konus unten schließend", //10
            "6.0 Konus unten öffnend", //11
            "7.0 Kugel unten schließend",//12
            "7.0-1 Kugel unten schließend aufweiten", //13
            "8.0 Kugel unten öffnend"//14
        };
    }
}
