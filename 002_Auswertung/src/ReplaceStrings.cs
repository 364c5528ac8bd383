namespace Auswertung
{
    /// <summary>
    /// Platzhalter in der HTML-Vorlage (Template.htm), die der HtmlTextParser ersetzt
    /// </summary>
    public enum ReplaceStrings
    {
        _zenlelin_filename,
        _zenlelin_datetime,
        _zenlelin_status,
        _zenlelin_ergebnistabelle,
        _zenlelin_bild
    }
}
