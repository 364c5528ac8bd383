namespace edmLink_Configuration
{
    /// <summary>
    /// Konfigurationsdaten für HMI-Datensatz
    /// </summary>
    public static class globalConfigHmi
    {
        public static bool NamenZusatzErzeugen = true; // Default: true/ ELEKTRODE NAME+"+"+ REFNUMMER
        public static bool FlushingOnAtStart = true;
        public static bool TankEmptyingAtEnd = true;
        public static bool FlushingOffAtEnd = true;
        public static bool UnloadToolAtEnd = true;
        public static bool UnloadPalletAtEnd = true;
    }
}
