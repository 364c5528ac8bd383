/*
 * Holds the report column names: Spalten is the default set, and moeglicheSpaltenEintraege is
 * every selectable entry, adding ProjektName and FormplattenName.
 */
namespace edmLink_Configuration
{
    /// <summary>
    /// Konfigurationsdaten für Bilanzierung
    /// </summary>
    public static class ConfigReport
    {
        public static string[] Spalten = {"Benennung", "Abmessung", "Material", "Untermaß", "Ref Ursprung", "Notiz", "Sandstr.", "OK"};

        public static string[] moeglicheSpaltenEintraege = {"Benennung", "ProjektName", "FormplattenName", "Abmessung", "Material", "Untermaß", "Ref Ursprung", "Notiz", "Sandstr.", "OK"};
    }
}
