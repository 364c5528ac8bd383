/*
 * Declares what a measuring point exposes: its current probe, tolerance field, approach length,
 * safety plane, workpiece, and its relative normal-vector, surface-point and probe-centre
 * coordinates.
 */
using VISICAD;
using ToleranzManager;
using ToolManager;

namespace DatenModell
{
    public interface Messpunkt
    {
        /// <summary>
        /// deleteTaster and highlightTaster act on the point's probe representation; implementers
        /// define what the index refers to.
        /// </summary>
        void deleteTaster();
        void highlightTaster(int i);

        ITaster CurrentTaster { get; }
        Toleranzfeld MyTolerance { get; set; }
        double Anfahrlaenge_mm { get; }
        double SicherheitsEbene { get; }
        Werkstück Werkstueck { get; }
        double X_NormVector_Rel { get; }
        double Y_NormVector_Rel { get; }
        double Z_NormVector_Rel { get; }
        double X_FlächenPunktRelInMillimeter { get; }
        double Y_FlächenPunktRelInMillimeter { get; }
        double Z_FlächenPunktRelInMillimeter { get; }
        double X_TasterZentrumRelinMillimeter { get; }
        double Y_TasterZentrumRelinMillimeter { get; }
        double Z_TasterZentrumRelinMillimeter { get; }
    }
}
