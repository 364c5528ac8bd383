namespace edmLink_Configuration
{
    /// <summary>
    /// Konfigurationsdaten für System
    /// </summary>
    public static class globalConfigSystem
    {
        public static int SpeicherIndex = 1;
    }
}
