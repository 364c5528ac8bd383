namespace edmLink_Configuration
{
    /// <summary>
    /// Konfigurationsdaten für Arbeitsplanausführung
    /// </summary>
    public static class globalConfigZKGenius
    {
        public static string OrderName = ""; //NCNAME oder ELEKTRODENNAME im 3D-CAM
        public static string ProjektName = ""; //ORDERNAME im 3D-CAM
        public static int ProjektNameLinksLaenge = 0; //0 für nicht verwendend oder Anzahl der Stellen von links für ProjektName
    }
}
