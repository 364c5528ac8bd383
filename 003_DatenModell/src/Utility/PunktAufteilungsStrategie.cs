/*
 * Defines a strategy that turns a list of VISI elements into a list of points.
 */
using System.Collections.Generic;
using VISICAD;

namespace DatenModell.Utility
{
    public interface PunktAufteilungsStrategie
    {
        List<VISIPoint> punkteAufteilen(List<VISIElement> elementListe);
    }
}
