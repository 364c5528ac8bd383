namespace ToolManager
{
    /// <summary>
    /// Ein Messtaster des Magazins, wie ihn Messpunkte, Postprozessoren und Zyklen verwenden
    /// </summary>
    public interface ITaster
    {
        string TasterName { get; set; }
        double Tasterradius_in_mm { get; set; }
        double Tasterradius_in_Meter { get; }
        double TasterToleranzMin { get; }
        double TasterToleranzMax { get; }
    }
}
