using System;

namespace DatenModell
{
    [Serializable]
    public static class globalConfigHeidenhain
    {
        /// <summary>
        /// Settet standardmäßig den Ordner auf dem die TNC-Zyklen standardmäßig abgelegt werden sollen
        /// </summary>
        public static string FesterTncOrdnerDerZyklen = @"TNC:\MESSEN\";

        public static string DateiendungHeidenhain = ".h";

        public static bool SchreibeStepZusätzlich = true;

        public static bool PpAusgabeAchsenNullstellen = false;

        public static bool PpAusgabePlanResetTurn = false;

        public static string TasterOrientierungM19oderM20 = "M19";

        public static bool WerkzeugNameBeiDoppeltemToolCall = false;

        public static bool ErgebnissAusgabeInTabOderText = false;

        public static bool ErgebnissausgabeAufMaschinenMonitor = false;


        /// <summary>
        /// Zyklus DATUM SET
        /// </summary>
        public static bool VerwendePreset = false;

        public static int PresetNummer = 61;

        /// <summary>
        /// Schaltet Nutzung der automatisierten Messergebnis-Übergabe an Nutzer-Variablen (R10xx) ein.
        /// </summary>
        public static bool MessergebnisseSendenFuerAutomation = false;

        public static string FileWatcherPfad = @"H:\FileWatcher\";

        public static bool Erzeuge2CYCL_CALL = false;

        /// <summary>
        /// bei zertifiziertem Visualtaster 100mm/Sek.
        /// Automatische Erzeugung Drehzahl-Anpassung in Abhängigkeit
        /// vom Anfahrpunkt bezogen auf die Taster-Mitte
        /// </summary>
        public static double ErzeugeDrezahl = 100;

        /// <summary>
        /// + Kalibrierung Eckenmessung 
        /// mit Visualtaster: max. Tiefe 3.2mm bei 8mm Taster, 
        /// max. Tiefe 10mm bei 25mm Taster
        /// mind. 50% der Stiftlänge muss im Eingriff sein, 
        /// </summary>
        public static double KalibrierKugelRadius = 12.5;

        public static int KalibrierKugelMitteNullpunktNr = 61;

        /// <summary>
        /// Hoirzontale Winkelschritte in 360°
        /// </summary>
        public static int KalibrierKugelHorizontalePunkte = 16;

        /// <summary>
        /// Vertikale Winkelschritte in 180°
        /// </summary>
        public static int KalibrierKugelVertikalePunkte = 16;

        public static string MatrixKalibrierenTabellenName = "MatrixTab";

        public static string KugelKalibrierenTabellenName = "KugelTab";

    }
}
