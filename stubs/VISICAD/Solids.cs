// Stand-in for the VISI CAD API (VISICAD): solids. No solid kernel: a body is a set of simple shapes
// (box, cylinder, sphere) with a placement; faces, loops and edges are derived from them, and
// bounding-box and intersection questions are answered from the shapes' boxes.
using System;
using System.Collections.Generic;
using System.Linq;

namespace VISICAD
{
    /// <summary>
    /// Each solid keeps a list of shapes and is stored in VisiHost under its key. Faces and edges
    /// are addressed by a shape plus an integer index. Box face 2·axis+side lies at coordinate 0
    /// when side is 0 and at the box size when side is 1. Box edge e runs along axis e/4. On a
    /// cylinder, face 0 is the base, face 1 the top and face 2 the side, while edge 0 is the base
    /// circle and edge 1 the top circle. Every shape takes fresh face and edge keys from
    /// VisiHost.NewKey when it is built, so Copy gets new keys too. Extent grows per-axis minima
    /// and maxima of projections, with a half-width for circles and spheres. Body calls first check
    /// that the solid is still stored under its key, and otherwise set LastError to 200.
    /// </summary>
    internal enum ShapeKind { Box, Cylinder, Sphere }

    /// <summary>One simple shape: box [0,A]x[0,B]x[0,C], cylinder (radius A, height B, base at 0, axis Z) or sphere (radius A); Frame: local to absolute.</summary>
    internal class Shape
    {
        public ShapeKind Kind;
        public double A, B, C;
        public VISIMatrix Frame;
        public int[] FaceKeys, EdgeKeys;

        public Shape(ShapeKind kind, double a, double b, double c, VISIMatrix frame)
        {
            Kind = kind; A = a; B = b; C = c; Frame = frame;
            FaceKeys = NewKeys(kind == ShapeKind.Box ? 6 : kind == ShapeKind.Cylinder ? 3 : 1);
            EdgeKeys = NewKeys(kind == ShapeKind.Box ? 12 : kind == ShapeKind.Cylinder ? 2 : 0);
        }

        public Shape Copy() { return new Shape(Kind, A, B, C, Frame.Times(new VISIMatrix())); }

        private static int[] NewKeys(int n) { return Enumerable.Range(0, n).Select(i => VisiHost.NewKey()).ToArray(); }

        public double[] World(double[] local) { return Frame.Apply(local); }
        public double[] Dir(double[] local) { return Frame.Rotate(local); }
        public double[] Local(double[] world) { return Frame.InverseRigid().Apply(world); }

        public double[] Corner(int c) { return new[] { (c & 1) * A, ((c >> 1) & 1) * B, ((c >> 2) & 1) * C }; }

        /// <summary>Box edges: the two corners (edge e runs along axis e/4).</summary>
        public int[] EdgeCorners(int e)
        {
            int d = e / 4, k = e % 4, c = 0, bit = 0;
            for (int a = 0; a < 3; a++) if (a != d) { if (((k >> bit++) & 1) == 1) c |= 1 << a; }
            return new[] { c, c | (1 << d) };
        }

        public int BoxEdge(int c1, int c2)
        {
            for (int e = 0; e < 12; e++) { var cc = EdgeCorners(e); if ((cc[0] == c1 && cc[1] == c2) || (cc[0] == c2 && cc[1] == c1)) return e; }
            return -1;
        }

        /// <summary>Adds the shape's outline (points, circles, spheres) in absolute coordinates.</summary>
        public void Outline(Extent ext)
        {
            if (Kind == ShapeKind.Box) for (int c = 0; c < 8; c++) ext.Point(World(Corner(c)));
            else if (Kind == ShapeKind.Cylinder) { ext.Circle(this, 0); ext.Circle(this, B); }
            else ext.Sphere(World(new double[3]), A);
        }
    }

    /// <summary>Extent of geometry along three axes (bounding box in a given frame).</summary>
    internal class Extent
    {
        private readonly double[][] axes;
        public double[] Min = { double.MaxValue, double.MaxValue, double.MaxValue };
        public double[] Max = { double.MinValue, double.MinValue, double.MinValue };
        public bool Empty = true;

        public Extent(double[][] axes) { this.axes = axes; }
        public static Extent World() { return new Extent(new[] { new double[] { 1, 0, 0 }, new double[] { 0, 1, 0 }, new double[] { 0, 0, 1 } }); }

        private void Add(double[] c, Func<double[], double> half)
        {
            Empty = false;
            for (int i = 0; i < 3; i++)
            {
                double m = V3.Dot(c, axes[i]), h = half(axes[i]);
                Min[i] = Math.Min(Min[i], m - h);
                Max[i] = Math.Max(Max[i], m + h);
            }
        }

        public void Point(double[] p) { Add(p, e => 0); }
        public void Sphere(double[] c, double r) { Add(c, e => r); }

        /// <summary>Circle of the cylinder shape at local height z.</summary>
        public void Circle(Shape s, double z)
        {
            double[] u = s.Dir(new double[] { 1, 0, 0 }), v = s.Dir(new double[] { 0, 1, 0 });
            Add(s.World(new[] { 0, 0, z }), e => s.A * Math.Sqrt(Math.Pow(V3.Dot(u, e), 2) + Math.Pow(V3.Dot(v, e), 2)));
        }

        public bool Overlaps(Extent other)
        {
            for (int i = 0; i < 3; i++) if (Min[i] >= other.Max[i] - V3.Tol || other.Min[i] >= Max[i] - V3.Tol) return false;
            return true;
        }
    }

    /// <summary>A solid of the workspace, kept under its key.</summary>
    internal class Solid
    {
        public int Key;
        public List<Shape> Shapes = new List<Shape>();
        public string Name = "";
        public int ColorIndex;

        public Extent Box()
        {
            var ext = Extent.World();
            foreach (var s in Shapes) s.Outline(ext);
            return ext;
        }

        public static VISIBody Add(IEnumerable<Shape> shapes, string name = "")
        {
            var solid = new Solid { Name = name };
            solid.Shapes.AddRange(shapes);
            solid.Key = VisiHost.Store(solid);
            return new VISIBody { S = solid };
        }
    }

    public class VISIBody
    {
        internal Solid S;
        private VISIAttribute attribute;

        public int LastError { get; private set; }

        public VISIAttribute Attribute { get { if (attribute == null) GetAttrib(); return attribute; } }

        public void GetAttrib()
        {
            attribute = new VISIAttribute();
            attribute.Init(16); // CadConstants.DB_SOLID
            if (!Check()) return;
            attribute.Name = S.Name;
            attribute.ColorIndex = S.ColorIndex;
        }

        public void UpdateAttribute()
        {
            if (!Check() || attribute == null) return;
            S.Name = attribute.Name;
            S.ColorIndex = attribute.ColorIndex;
        }

        public VISIList Faces
        {
            get
            {
                var faces = new List<object>();
                if (Check())
                    foreach (var s in S.Shapes)
                        for (int f = 0; f < s.FaceKeys.Length; f++) faces.Add(new VISIFace(S, s, f));
                return VISIList.From(faces);
            }
        }

        public void GetBodyFromID(int dbKey)
        {
            VisiHost.Entities.TryGetValue(dbKey, out object o);
            S = o as Solid;
            attribute = null;
            Check();
        }

        public void GetBodyID(ref int dbKey) { dbKey = Check() ? S.Key : 0; }

        public void HighLight(int on) { }

        private bool Check()
        {
            bool ok = S != null && VisiHost.Entities.TryGetValue(S.Key, out object o) && o == S;
            LastError = ok ? 0 : 200; // cadErrorCodes.VDB_BADDBKEY
            return ok;
        }
    }

    public class VISIFace
    {
        internal Solid S;
        internal Shape Sh;
        internal int F;

        public VISIFace() { }
        internal VISIFace(Solid s, Shape sh, int f) { S = s; Sh = sh; F = f; }

        public int ColorIndex { get; set; }

        public void GetFaceID(ref int dbKey) { dbKey = Sh == null ? 0 : Sh.FaceKeys[F]; }

        public void HighLight(int on) { }

        private bool IsSide { get { return Sh.Kind == ShapeKind.Cylinder && F == 2; } }
        private bool IsPlane { get { return Sh.Kind == ShapeKind.Box || (Sh.Kind == ShapeKind.Cylinder && F < 2); } }
        private int Axis { get { return Sh.Kind == ShapeKind.Box ? F / 2 : 2; } }

        /// <summary>Plane faces: a point of the face, its X direction and its outward normal (absolute).</summary>
        internal bool PlaneFrame(out double[] origin, out double[] xDir, out double[] normal)
        {
            origin = xDir = normal = null;
            if (Sh == null || !IsPlane) return false;
            int a = Axis, u = (a + 1) % 3;
            var lo = new double[3];
            if (Sh.Kind == ShapeKind.Box) lo[a] = F % 2 == 1 ? Size(a) : 0;
            else lo[2] = F == 1 ? Sh.B : 0;
            var ln = new double[3];
            ln[a] = (Sh.Kind == ShapeKind.Box ? F % 2 == 1 : F == 1) ? 1 : -1;
            var lx = new double[3];
            lx[u] = 1;
            origin = Sh.World(lo); xDir = Sh.Dir(lx); normal = Sh.Dir(ln);
            return true;
        }

        private double Size(int axis) { return axis == 0 ? Sh.A : axis == 1 ? Sh.B : Sh.C; }

        /// <summary>Projection in shape coordinates: foot point, normal, u, v.</summary>
        private double[] ProjectLocal(double[] p, out double[] n, out double u, out double v)
        {
            var q = (double[])p.Clone();
            if (IsPlane)
            {
                int a = Axis;
                q[a] = Sh.Kind == ShapeKind.Box ? (F % 2 == 1 ? Size(a) : 0) : (F == 1 ? Sh.B : 0);
                n = new double[3];
                n[a] = q[a] > 0 ? 1 : -1;
                u = q[(a + 1) % 3]; v = q[(a + 2) % 3];
                return q;
            }
            var d = IsSide ? new[] { p[0], p[1], 0 } : (double[])p.Clone();
            n = V3.Len(d) < 1e-15 ? new double[] { 1, 0, 0 } : V3.Norm(d);
            q = V3.Mul(n, Sh.A);
            if (IsSide) q[2] = p[2];
            u = Math.Atan2(n[1], n[0]);
            v = IsSide ? p[2] : Math.Asin(Math.Max(-1, Math.Min(1, n[2])));
            return q;
        }

        private bool InsideLocal(double[] q)
        {
            double t = V3.Tol;
            if (Sh.Kind == ShapeKind.Box)
            {
                int u = (Axis + 1) % 3, v = (Axis + 2) % 3;
                return q[u] >= -t && q[u] <= Size(u) + t && q[v] >= -t && q[v] <= Size(v) + t;
            }
            if (Sh.Kind == ShapeKind.Cylinder) return IsSide ? q[2] >= -t && q[2] <= Sh.B + t : q[0] * q[0] + q[1] * q[1] <= Sh.A * Sh.A + t;
            return true;
        }

        public void ProjectPointOntoFace(VISIPoint point, out double u, out double v, out VISIVector normal, out VISIPoint projected)
        {
            var q = ProjectLocal(Sh.Local(point.A), out double[] n, out u, out v);
            normal = VISIVector.Of(Sh.Dir(n));
            projected = VISIPoint.Of(Sh.World(q));
        }

        /// <summary>isOnFace 1 when the point lies on the surface (and, unless confineMode is CONFINE_EXTENDED, inside the face), else 0.</summary>
        public void IsPointOnFace(VISIPoint point, int confineMode, ref short isOnFace)
        {
            var p = Sh.Local(point.A);
            var q = ProjectLocal(p, out _, out _, out _);
            bool on = V3.Len(V3.Sub(p, q)) < 1e-6 && (confineMode == (int)VISIConstants.VISIConfinePoint.CONFINE_EXTENDED || InsideLocal(q));
            isOnFace = (short)(on ? 1 : 0);
        }

        public VISIVector GetNormal(ref VISIPoint point)
        {
            ProjectLocal(Sh.Local(point.A), out double[] n, out _, out _);
            return VISIVector.Of(Sh.Dir(n));
        }

        /// <summary>surfaceType as CadConstants.FT_SURF*; cylinder/sphere: radius1, point = axis base/centre, axis1 = axis, axis2 = start direction; plane: point of the face, axis1 = normal, axis2 = X direction.</summary>
        public void GetDataEx(out int surfaceType, out double radius1, out double radius2, out double angle1, out double angle2,
            out VISIPoint point, out VISIVector axis1, out VISIVector axis2)
        {
            radius2 = 0; angle1 = 0; angle2 = 2 * Math.PI;
            if (IsPlane)
            {
                PlaneFrame(out double[] o, out double[] x, out double[] n);
                surfaceType = (int)VISI_SHAPTYPES.ST_PLANE;
                radius1 = 0; angle2 = 0;
                point = VISIPoint.Of(o); axis1 = VISIVector.Of(n); axis2 = VISIVector.Of(x);
                return;
            }
            surfaceType = IsSide ? (int)VISI_SHAPTYPES.ST_CYLINDER : (int)VISI_SHAPTYPES.ST_SPHERE;
            radius1 = Sh.A;
            point = VISIPoint.Of(Sh.World(new double[3]));
            axis1 = VISIVector.Of(Sh.Dir(new double[] { 0, 0, 1 }));
            axis2 = VISIVector.Of(Sh.Dir(new double[] { 1, 0, 0 }));
        }

        /// <summary>Box of the face aligned with the workplane; the corners are returned in absolute coordinates.</summary>
        public void GetBoundingBox(VISIWorkPlane workPlane, out VISIPoint min, out VISIPoint max)
        {
            workPlane.WorkPlaneWorld(out VISIMatrix toWp, out VISIMatrix toAbs);
            var ext = new Extent(new[] { toAbs.Column(0), toAbs.Column(1), toAbs.Column(2) });
            if (Sh.Kind == ShapeKind.Box)
            {
                foreach (var l in Loops.Items.Cast<VISILoop>())
                    foreach (var e in l.Edges.Items.Cast<VISIEdge>()) ext.Point(e.WireElement.StartPoint.A);
            }
            else if (Sh.Kind == ShapeKind.Sphere) ext.Sphere(Sh.World(new double[3]), Sh.A);
            else
            {
                if (F != 1) ext.Circle(Sh, 0);
                if (F != 0) ext.Circle(Sh, Sh.B);
            }
            // extents are measured along the workplane axes from the absolute origin
            min = VISIPoint.Of(toAbs.Rotate(ext.Min));
            max = VISIPoint.Of(toAbs.Rotate(ext.Max));
        }

        public VISIList Loops
        {
            get
            {
                var loops = new List<object>();
                if (Sh.Kind == ShapeKind.Box)
                {
                    int a = Axis, u = (a + 1) % 3, v = (a + 2) % 3, s = F % 2 == 1 ? 1 << a : 0;
                    int[] c = { s, s | 1 << u, s | 1 << u | 1 << v, s | 1 << v };
                    loops.Add(new VISILoop(VLOOP_TYPES.LT_OUTER, Enumerable.Range(0, 4).Select(i => new VISIEdge(S, Sh, Sh.BoxEdge(c[i], c[(i + 1) % 4])))));
                }
                else if (Sh.Kind == ShapeKind.Cylinder)
                {
                    if (F != 0) loops.Add(new VISILoop(VLOOP_TYPES.LT_OUTER, new[] { new VISIEdge(S, Sh, 1) }));
                    if (F != 1) loops.Add(new VISILoop(F == 2 ? VLOOP_TYPES.LT_INNER : VLOOP_TYPES.LT_OUTER, new[] { new VISIEdge(S, Sh, 0) }));
                }
                return VISIList.From(loops);
            }
        }
    }

    public class VISILoop
    {
        internal VISILoop(VLOOP_TYPES type, IEnumerable<VISIEdge> edges) { Type = type; Edges = VISIList.From(edges); }
        public VLOOP_TYPES Type { get; private set; }
        public VISIList Edges { get; private set; }
    }

    public class VISIEdge
    {
        private readonly Solid s;
        private readonly Shape sh;
        private readonly int e;

        internal VISIEdge(Solid s, Shape sh, int e) { this.s = s; this.sh = sh; this.e = e; }

        public int GetEdgeID() { return sh.EdgeKeys[e]; }

        /// <summary>The two faces that meet at the edge.</summary>
        public VISIList Faces
        {
            get
            {
                var faces = new List<object>();
                if (sh.Kind == ShapeKind.Cylinder) { faces.Add(new VISIFace(s, sh, e)); faces.Add(new VISIFace(s, sh, 2)); }
                else
                {
                    int c = sh.EdgeCorners(e)[0], d = e / 4;
                    for (int a = 0; a < 3; a++) if (a != d) faces.Add(new VISIFace(s, sh, 2 * a + ((c >> a) & 1)));
                }
                return VISIList.From(faces);
            }
        }

        /// <summary>Segment (Type 2) for box edges, circle (Type 4) for cylinder edges; absolute coordinates.</summary>
        public VISIElement WireElement
        {
            get
            {
                var el = new VISIElement { Key = GetEdgeID() };
                if (sh.Kind == ShapeKind.Box)
                {
                    var cc = sh.EdgeCorners(e);
                    var seg = new VISISegment();
                    var p1 = sh.World(sh.Corner(cc[0])); var p2 = sh.World(sh.Corner(cc[1]));
                    seg.P1.Put(p1[0], p1[1], p1[2]); seg.P2.Put(p2[0], p2[1], p2[2]);
                    el.Type = (int)VISI_WIRETYPES.WT_VISISEGMENT;
                    el.Data = seg;
                }
                else
                {
                    el.Type = (int)VISI_WIRETYPES.WT_VISICIRCLE;
                    el.Data = new VISICircle
                    {
                        Center = VISIPoint.Of(sh.World(new[] { 0, 0, e == 1 ? sh.B : 0 })),
                        Radius = sh.A,
                        Axis = VISIVector.Of(sh.Dir(new double[] { 0, 0, 1 })),
                        Start = VISIVector.Of(sh.Dir(new double[] { 1, 0, 0 }))
                    };
                }
                return el;
            }
        }
    }
}
