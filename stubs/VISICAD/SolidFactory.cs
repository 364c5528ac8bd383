// Stand-in for the VISI CAD API (VISICAD): solid factory and geometric operations on the simple shapes of Solids.cs.
using System;
using System.Collections.Generic;
using System.Linq;

namespace VISICAD
{
    public class VISISolidFactory
    {
        private VISIList resultList = new VISIList();

        public VISIBody Result { get; private set; }

        /// <summary>A new list on every read.</summary>
        public VISIList ResultList { get { return VISIList.From(resultList.Items); } }

        public VISIMatrix WorkMatrix { get; set; }
        public int ManualUndo { get; set; }
        public int LastError { get; private set; }

        public void CreateSphere(double radius, VISIPoint center, VISIVector xAxis, VISIVector zAxis)
        {
            Result = Solid.Add(new[] { new Shape(ShapeKind.Sphere, radius, 0, 0, Frame(center, xAxis, zAxis)) });
        }

        public void CreateCylinder(double radius, double height, VISIPoint basePoint, VISIVector xAxis, VISIVector zAxis)
        {
            Result = Solid.Add(new[] { new Shape(ShapeKind.Cylinder, radius, height, 0, Frame(basePoint, xAxis, zAxis)) });
        }

        private static VISIMatrix Frame(VISIPoint o, VISIVector x, VISIVector z)
        {
            var zz = V3.Norm(z.A);
            var yy = V3.Norm(V3.Cross(zz, x.A));
            return VISIMatrix.Frame(o.A, V3.Cross(yy, zz), yy, zz);
        }

        public void Copy(VISIBody body)
        {
            Result = body.S == null ? null : Solid.Add(body.S.Shapes.Select(s => s.Copy()), body.S.Name);
        }

        /// <summary>One body from all bodies of the list (their shapes side by side); the list's bodies leave the workspace.</summary>
        public void Unite(VISIList bodies)
        {
            var solids = Bodies(bodies).ToList();
            foreach (var s in solids) VisiHost.Entities.Remove(s.Key);
            Result = Solid.Add(solids.SelectMany(s => s.Shapes));
        }

        public void Delete(object body)
        {
            var s = (body as VISIBody)?.S;
            if (s != null) VisiHost.Entities.Remove(s.Key);
        }

        public void ApplyMatrix(VISIList bodies)
        {
            if (WorkMatrix == null) { LastError = 207; return; } // cadErrorCodes.VDB_MISSINWORKMATRIX
            foreach (var s in Bodies(bodies)) foreach (var sh in s.Shapes) sh.Frame = WorkMatrix.Times(sh.Frame);
            LastError = 0;
        }

        public void TranslateBodies(VISIList bodies, VISIVector direction, double distance)
        {
            var m = VISIMatrix.Translation(V3.Mul(V3.Norm(direction.A), distance));
            foreach (var s in Bodies(bodies)) foreach (var sh in s.Shapes) sh.Frame = m.Times(sh.Frame);
        }

        /// <summary>All solids of the workspace into ResultList.</summary>
        public void ReadAllSolids()
        {
            resultList = VISIList.From(VisiHost.Entities.Values.OfType<Solid>().OrderBy(s => s.Key).Select(s => (object)new VISIBody { S = s }));
        }

        /// <summary>Answered from bounding boxes: one curve (the diagonal of the common box) per tool that meets the body.</summary>
        public void IntersectionCurves(VISIBody body, VISIList tools)
        {
            resultList = new VISIList();
            if (body.S == null) { LastError = 4; return; } // cadErrorCodes.V_BADPARAMETER
            var box = body.S.Box();
            foreach (var t in Bodies(tools))
            {
                var tb = t.Box();
                if (!box.Overlaps(tb)) continue;
                var seg = new VISISegment();
                seg.P1.Put(Math.Max(box.Min[0], tb.Min[0]), Math.Max(box.Min[1], tb.Min[1]), Math.Max(box.Min[2], tb.Min[2]));
                seg.P2.Put(Math.Min(box.Max[0], tb.Max[0]), Math.Min(box.Max[1], tb.Max[1]), Math.Min(box.Max[2], tb.Max[2]));
                resultList.AddItem(new VISIElement { Type = 2, Data = seg });
            }
            LastError = 0;
        }

        private static IEnumerable<Solid> Bodies(VISIList list)
        {
            return list.Items.OfType<VISIBody>().Where(b => b.S != null).Select(b => b.S).Distinct();
        }
    }

    /// <summary>Geometric operations; only the bounding box (VISIConstants.GeometricOperationCode.GEO_OP_BOUNDINGBOX) is done.</summary>
    public class VISIGeo
    {
        public int OperationCode { get; set; }
        public VISIList ElementList { get; set; }
        public VISIList BodyList { get; set; }
        public VISIList Result { get; private set; } = new VISIList();
        public int LastError { get; private set; }

        /// <summary>Bounding box: Result holds two point elements, the minimum and maximum corner (absolute).</summary>
        public void Execute()
        {
            Result = new VISIList();
            if (OperationCode != (int)VISIConstants.GeometricOperationCode.GEO_OP_BOUNDINGBOX) { LastError = 3; return; } // V_NOTIMPLEMENTED
            var ext = Extent.World();
            foreach (var b in (BodyList?.Items ?? new List<object>()).OfType<VISIBody>())
                if (b.S != null) foreach (var s in b.S.Shapes) s.Outline(ext);
            foreach (var e in (ElementList?.Items ?? new List<object>()).OfType<VISIElement>())
            {
                if (e.StartPoint != null) ext.Point(e.StartPoint.A);
                if (e.EndPoint != null) ext.Point(e.EndPoint.A);
            }
            if (ext.Empty) { LastError = 6; return; } // cadErrorCodes.V_NORESULT
            Result.AddItem(new VISIElement { Type = 1, Data = VISIPoint.Of(ext.Min) });
            Result.AddItem(new VISIElement { Type = 1, Data = VISIPoint.Of(ext.Max) });
            LastError = 0;
        }
    }
}
