using System;
using ZENLELIN.BaseGeo;
using ZENLELIN.Utility;

namespace LandeVan.SinumerikSchnittstelle
{
    /// <summary>
    /// Raumwinkel einer Arbeitsebene in der Drehfolge Z-Y'-X'' (R = Rz(C) * Ry(B) * Rx(A), Spalten von R = X-, Y-, Z-Achse der Ebene)
    /// </summary>
    internal static class SinumericPlaneCalculator
    {
        /// <summary>
        /// Gibt die Winkel A (um X), B (um Y) und C (um Z) in Grad zurück
        /// </summary>
        public static Tuple<double, double, double> CalculateZYX(WorkPlane plane)
        {
            double b = -Math.Asin(Math.Max(-1, Math.Min(1, plane.xcz)));
            double a, c;
            if (Math.Abs(plane.xcz) < 1 - 1e-9)
            {
                a = Math.Atan2(plane.ycz, plane.zcz);
                c = Math.Atan2(plane.xcy, plane.xcx);
            }
            else
            {
                //B = +-90°: nur A+C oder A-C ist bestimmt, A wird 0 gesetzt
                a = 0;
                c = Math.Atan2(-plane.ycx, plane.ycy);
            }
            return Tuple.Create(DoubleThings.ToDegree(a), DoubleThings.ToDegree(b), DoubleThings.ToDegree(c));
        }
    }
}
