// Stand-in for the VISI CAD API (VISICAD): wire elements, attributes and the element database of the open workspace.
using System;

namespace VISICAD
{
    public class VISIElement
    {
        private object data;
        internal int Key;

        /// <summary>Element type (1 point, 2 segment, 4 circle, 5 arc, as CadConstants.DB_*).</summary>
        public int Type { get; set; }

        /// <summary>The geometry; points and segments are taken as the element's own copy.</summary>
        public dynamic Data
        {
            get { return data; }
            set { data = CopyGeometry(value); }
        }

        public VISIMatrix WorkMatrix { get; set; }

        /// <summary>Transforms Data in place by WorkMatrix.</summary>
        public void ApplyMatrix()
        {
            if (WorkMatrix == null) return;
            if (data is VISIPoint p) WorkMatrix.Transform(p);
            else if (data is VISISegment s) { WorkMatrix.Transform(s.P1); WorkMatrix.Transform(s.P2); }
            else if (data is VISICircle c)
            {
                WorkMatrix.Transform(c.Center);
                WorkMatrix.TransformVector(c.Axis);
                WorkMatrix.TransformVector(c.Start);
            }
        }

        public double Length
        {
            get
            {
                if (data is VISISegment s) return V3.Len(V3.Sub(s.P2.A, s.P1.A));
                if (data is VISICircle c) return 2 * Math.PI * c.Radius;
                return 0;
            }
        }

        public VISIPoint StartPoint { get { return EndOf(true); } }
        public VISIPoint EndPoint { get { return EndOf(false); } }

        private VISIPoint EndOf(bool start)
        {
            if (data is VISIPoint p) return p.Clone();
            if (data is VISISegment s) return (start ? s.P1 : s.P2).Clone();
            if (data is VISICircle c) return VISIPoint.Of(V3.Add(c.Center.A, V3.Mul(c.Start.A, c.Radius)));
            return null;
        }

        internal VISIElement Copy()
        {
            var e = new VISIElement { Type = Type, Key = Key, WorkMatrix = WorkMatrix };
            e.Data = data;
            return e;
        }

        private static object CopyGeometry(object value)
        {
            if (value is VISIPoint p) return p.Clone();
            if (value is VISISegment s)
            {
                var c = new VISISegment();
                c.P1.Put(s.P1.X, s.P1.Y, s.P1.Z);
                c.P2.Put(s.P2.X, s.P2.Y, s.P2.Z);
                return c;
            }
            return value;
        }
    }

    public class VISIAttribute
    {
        public void Init(int elementType) { ColorIndex = 0; DrawStyle = 0; }
        public int ColorIndex { get; set; }
        public int DrawStyle { get; set; }
        public string Name { get; set; }

        internal VISIAttribute Copy() { return (VISIAttribute)MemberwiseClone(); }
    }

    /// <summary>Work-record access to the element database: set WorkDBKey / WorkElement / WorkAttribute / WorkMatrix, then call.</summary>
    public class VISIDatabase
    {
        public int WorkDBKey { get; set; }
        public VISIElement WorkElement { get; set; }
        public VISIAttribute WorkAttribute { get; set; }
        public VISIMatrix WorkMatrix { get; set; }
        public int LastError { get; private set; }

        /// <summary>Stores a copy of WorkElement (with WorkAttribute) under a new key, left in WorkDBKey.</summary>
        public void AppendElement()
        {
            if (WorkElement == null) { LastError = 202; return; } // cadErrorCodes.VDB_MISSWORKELEMENT
            var rec = new VisiHost.ElementRecord { Element = WorkElement.Copy(), Attribute = WorkAttribute?.Copy() };
            WorkDBKey = VisiHost.Store(rec);
            rec.Element.Key = WorkDBKey;
            LastError = 0;
        }

        /// <summary>Loads the element stored under WorkDBKey into WorkElement / WorkAttribute.</summary>
        public void GetElement()
        {
            var rec = Record();
            if (rec == null) return;
            WorkElement = rec.Element.Copy();
            WorkAttribute = rec.Attribute?.Copy();
        }

        /// <summary>Writes WorkElement back under WorkDBKey, moved by WorkMatrix when one is set.</summary>
        public void UpdateElement()
        {
            var rec = Record();
            if (rec == null) return;
            if (WorkElement == null) { LastError = 202; return; }
            var e = WorkElement.Copy();
            e.Key = WorkDBKey;
            if (WorkMatrix != null) { e.WorkMatrix = WorkMatrix; e.ApplyMatrix(); }
            rec.Element = e;
            if (WorkAttribute != null) rec.Attribute = WorkAttribute.Copy();
        }

        public void DeleteElement()
        {
            if (Record() != null) VisiHost.Entities.Remove(WorkDBKey);
        }

        /// <summary>Reads the key and attribute of WorkElement (0 when it is not stored).</summary>
        public void GetAttribute()
        {
            int key = WorkElement == null ? 0 : WorkElement.Key;
            WorkDBKey = key;
            var rec = Record();
            WorkAttribute = rec?.Attribute?.Copy();
        }

        public void Draw() { }

        public void HighLight(int on) { }

        private VisiHost.ElementRecord Record()
        {
            VisiHost.Entities.TryGetValue(WorkDBKey, out object o);
            var rec = o as VisiHost.ElementRecord;
            LastError = rec == null ? 200 : 0; // cadErrorCodes.VDB_BADDBKEY
            return rec;
        }
    }
}
