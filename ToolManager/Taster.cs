namespace ToolManager
{
    /// <summary>
    /// Gemeinsame Daten aller Taster
    /// </summary>
    public abstract class Taster : ITaster
    {
        public string TasterName { get; set; } = "Standard";
        public double Tasterradius_in_mm { get; set; } = 1.5;
        public double Tasterradius_in_Meter => Tasterradius_in_mm / 1000d;
        public double TasterToleranzMin { get; set; }
        public double TasterToleranzMax { get; set; }
    }

    /// <summary>
    /// Taster aus Parametern: Kugel, Schaft und optional ein Halter (TasterFactory erzeugt daraus die Körper im VISI)
    /// </summary>
    public class Taster_Userdefined : Taster
    {
        public int TasterKugelFarbe { get; set; } = 2;
        public int TasterFarbe { get; set; } = 9;
        public double TasterSchaftRadius_in_mm { get; set; } = 0.75;
        public double TasterSchaftRadius_in_Meter => TasterSchaftRadius_in_mm / 1000d;
        public double TasterLaenge_in_Meter { get; set; } = 0.05;
        public bool TasterHalterOn { get; set; }
        public double TasterHalterRadius_in_mm { get; set; } = 20;
        public double TasterHalterHoehe_in_mm { get; set; } = 30;
    }

    /// <summary>
    /// Taster, dessen Körper aus einer VISI-Datei (.wkf) am Tasterpunkt eingefügt werden
    /// </summary>
    public class Taster_MitCAD : Taster
    {
        public string FullNameToTasterWkf { get; set; }
    }
}
