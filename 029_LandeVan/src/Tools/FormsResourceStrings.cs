namespace Tools
{
    public enum ResourceString { MessZyklusFehler, Fehlerbericht, PD_anhaehngen }

    /// <summary>
    /// Texte der Dialoge und Menüs
    /// </summary>
    public static class FormsResourceStrings
    {
        public static string Get(ResourceString key)
        {
            switch (key)
            {
                case ResourceString.MessZyklusFehler: return "Beim Erzeugen des Messzyklus ist ein Fehler aufgetreten:\n\n";
                case ResourceString.Fehlerbericht: return "Fehlerbericht";
                case ResourceString.PD_anhaehngen: return "anhängen";
            }
            return key.ToString();
        }
    }

    /// <summary>
    /// Flags für TopMostMessageBox.MessageBox (Win32 MessageBox)
    /// </summary>
    public enum MessageBoxButtons : uint { OK = 0x0, SYSTEMMODAL = 0x1000 }
}
