// Stand-in for the VISI CAD API (VISICAD): points, vectors, matrices and wire geometry. Units are metres.
using System;

namespace VISICAD
{
    public class VISIPoint
    {
        public double X { get; set; }
        public double Y { get; set; }
        public double Z { get; set; }

        public void Put(double x, double y, double z) { X = x; Y = y; Z = z; }
        public VISIPoint Clone() { return At(X, Y, Z); }

        internal static VISIPoint At(double x, double y, double z) { var p = new VISIPoint(); p.Put(x, y, z); return p; }
        internal double[] A { get { return new[] { X, Y, Z }; } }
        internal static VISIPoint Of(double[] a) { return At(a[0], a[1], a[2]); }
    }

    public class VISIVector
    {
        public double CX { get; set; }
        public double CY { get; set; }
        public double CZ { get; set; }

        public void Put(double cx, double cy, double cz) { CX = cx; CY = cy; CZ = cz; }

        internal static VISIVector Of(double[] a) { var v = new VISIVector(); v.Put(a[0], a[1], a[2]); return v; }
        internal double[] A { get { return new[] { CX, CY, CZ }; } }
    }

    /// <summary>Affine transform: rotation R (3x3) and translation T, p' = R p + T.</summary>
    public class VISIMatrix
    {
        internal double[,] R = new double[3, 3];
        internal double[] T = new double[3];

        public VISIMatrix() { SetIdentity(); }

        public void SetIdentity()
        {
            R = new double[3, 3] { { 1, 0, 0 }, { 0, 1, 0 }, { 0, 0, 1 } };
            T = new double[3];
        }

        /// <summary>Turns the direction in place (rotation part only).</summary>
        public void TransformVector(VISIVector vectorInOut)
        {
            var r = Rotate(vectorInOut.A);
            vectorInOut.Put(r[0], r[1], r[2]);
        }

        internal double[] Rotate(double[] v)
        {
            var r = new double[3];
            for (int i = 0; i < 3; i++) r[i] = R[i, 0] * v[0] + R[i, 1] * v[1] + R[i, 2] * v[2];
            return r;
        }

        internal double[] Apply(double[] p)
        {
            var r = Rotate(p);
            for (int i = 0; i < 3; i++) r[i] += T[i];
            return r;
        }

        internal void Transform(VISIPoint p) { var r = Apply(p.A); p.Put(r[0], r[1], r[2]); }

        /// <summary>this * m (m applied first).</summary>
        internal VISIMatrix Times(VISIMatrix m)
        {
            var res = new VISIMatrix();
            for (int i = 0; i < 3; i++)
            {
                for (int j = 0; j < 3; j++) res.R[i, j] = R[i, 0] * m.R[0, j] + R[i, 1] * m.R[1, j] + R[i, 2] * m.R[2, j];
                res.T[i] = R[i, 0] * m.T[0] + R[i, 1] * m.T[1] + R[i, 2] * m.T[2] + T[i];
            }
            return res;
        }

        /// <summary>Frame with the given axes (columns) and origin: local to world.</summary>
        internal static VISIMatrix Frame(double[] o, double[] x, double[] y, double[] z)
        {
            var m = new VISIMatrix();
            for (int i = 0; i < 3; i++) { m.R[i, 0] = x[i]; m.R[i, 1] = y[i]; m.R[i, 2] = z[i]; m.T[i] = o[i]; }
            return m;
        }

        /// <summary>Inverse of a rigid transform: R^T, -R^T T.</summary>
        internal VISIMatrix InverseRigid()
        {
            var m = new VISIMatrix();
            for (int i = 0; i < 3; i++) for (int j = 0; j < 3; j++) m.R[i, j] = R[j, i];
            var t = m.Rotate(T);
            for (int i = 0; i < 3; i++) m.T[i] = -t[i];
            return m;
        }

        internal double[] Column(int j) { return new[] { R[0, j], R[1, j], R[2, j] }; }

        internal static VISIMatrix Translation(double[] d) { var m = new VISIMatrix(); m.T = (double[])d.Clone(); return m; }
    }

    public class VISISegment
    {
        public VISIPoint P1 { get; } = new VISIPoint();
        public VISIPoint P2 { get; } = new VISIPoint();
    }

    public class VISICircle
    {
        public VISIPoint Center { get; set; } = new VISIPoint();
        public double Radius { get; set; }
        internal VISIVector Axis = VISIVector.Of(new double[] { 0, 0, 1 });
        internal VISIVector Start = VISIVector.Of(new double[] { 1, 0, 0 });
    }

    public class VISIArc : VISICircle
    {
    }

    internal static class V3
    {
        public const double Tol = 1e-7;
        public static double[] Add(double[] a, double[] b) { return new[] { a[0] + b[0], a[1] + b[1], a[2] + b[2] }; }
        public static double[] Sub(double[] a, double[] b) { return new[] { a[0] - b[0], a[1] - b[1], a[2] - b[2] }; }
        public static double[] Mul(double[] a, double s) { return new[] { a[0] * s, a[1] * s, a[2] * s }; }
        public static double Dot(double[] a, double[] b) { return a[0] * b[0] + a[1] * b[1] + a[2] * b[2]; }
        public static double[] Cross(double[] a, double[] b) { return new[] { a[1] * b[2] - a[2] * b[1], a[2] * b[0] - a[0] * b[2], a[0] * b[1] - a[1] * b[0] }; }
        public static double Len(double[] a) { return Math.Sqrt(Dot(a, a)); }
        public static double[] Norm(double[] a) { double l = Len(a); return l < 1e-15 ? a : Mul(a, 1 / l); }
    }
}
