/*
 * Holds a workpiece CAD body plus its public minimum and maximum coordinates per axis.
 */
using ZENLELIN.Utility;
using VISICAD;

namespace DatenModell
{
    public class Werkstück
    {
        
        public VISIBody body;

        public double Xmax, Ymax, Zmax, Xmin, Ymin, Zmin;

        public Werkstück()
        {

        }
}
}
