// Stand-in for the VISI CAD API (VISICAD): workplanes (origin and axes in absolute metres), stored by key and name.
using System;

namespace VISICAD
{
    public class VISIWorkPlane
    {
        private double[] o = { 0, 0, 0 }, x = { 1, 0, 0 }, y = { 0, 1, 0 }, z = { 0, 0, 1 };

        public int DBKey { get; set; }
        public string Name { get; set; } = "";
        public int LastError { get; private set; }

        public VISIPoint Origin { get { return VISIPoint.Of(o); } }
        public VISIVector XAxis { get { return VISIVector.Of(x); } }
        public VISIVector YAxis { get { return VISIVector.Of(y); } }
        public VISIVector ZAxis { get { return VISIVector.Of(z); } }

        /// <summary>Loads the active workplane of the workspace.</summary>
        public void GetDefault()
        {
            if (VisiHost.CurrentWorkPlane == null) SetAbsolute();
            else Load(VisiHost.CurrentWorkPlane);
        }

        /// <summary>Loads the absolute (world) system.</summary>
        public void SetAbsolute()
        {
            Load(new VISIWorkPlane());
            Name = "";
        }

        public void GetByName(string name)
        {
            foreach (var e in VisiHost.Entities.Values)
            {
                if (e is VISIWorkPlane wp && wp.Name == name) { Load(wp); return; }
            }
            LastError = 6; // cadErrorCodes.V_NORESULT
        }

        /// <summary>Loads the workplane stored under DBKey.</summary>
        public void UpdateData()
        {
            VisiHost.Entities.TryGetValue(DBKey, out object e);
            if (e is VISIWorkPlane wp) Load(wp);
            else LastError = 200; // cadErrorCodes.VDB_BADDBKEY
        }

        /// <summary>From three points (origin, point on X, point in the XY plane) or from one plane face (Z = face normal).</summary>
        public void Create(VISIList definingItems)
        {
            LastError = 4; // cadErrorCodes.V_BADPARAMETER
            if (definingItems.Count == 1 && definingItems.Item(1) is VISIFace face)
            {
                if (!face.PlaneFrame(out double[] fo, out double[] fx, out double[] fz)) return;
                Set(fo, fx, V3.Add(fo, V3.Cross(fz, fx)));
            }
            else if (definingItems.Count == 3)
            {
                VISIPoint p1 = definingItems.Item(1), p2 = definingItems.Item(2), p3 = definingItems.Item(3);
                Set(p1.A, V3.Sub(p2.A, p1.A), p3.A);
            }
            else return;
            if (V3.Len(z) < 0.5) return;
            DBKey = 0;
            Name = "";
            LastError = 0;
        }

        private void Set(double[] origin, double[] xDir, double[] pointY)
        {
            o = origin;
            x = V3.Norm(xDir);
            z = V3.Norm(V3.Cross(x, V3.Sub(pointY, origin)));
            y = V3.Cross(z, x);
        }

        /// <summary>Names the workplane and keeps it in the workspace.</summary>
        public void SetName(string name)
        {
            Name = name;
            Keep();
        }

        /// <summary>Makes this workplane the active one.</summary>
        public void Activate()
        {
            Keep();
            VisiHost.CurrentWorkPlane = (VISIWorkPlane)VisiHost.Entities[DBKey];
        }

        /// <summary>first: absolute into this workplane; second: this workplane into absolute.</summary>
        public void WorkPlaneWorld(out VISIMatrix first, out VISIMatrix second)
        {
            second = VISIMatrix.Frame(o, x, y, z);
            first = second.InverseRigid();
        }

        private void Keep()
        {
            var copy = (VISIWorkPlane)MemberwiseClone();
            if (DBKey == 0 || !VisiHost.Entities.ContainsKey(DBKey)) DBKey = copy.DBKey = VisiHost.Store(copy);
            else VisiHost.Entities[DBKey] = copy;
            LastError = 0;
        }

        private void Load(VISIWorkPlane wp)
        {
            o = wp.o; x = wp.x; y = wp.y; z = wp.z;
            Name = wp.Name;
            DBKey = wp.DBKey;
            LastError = 0;
        }
    }
}
