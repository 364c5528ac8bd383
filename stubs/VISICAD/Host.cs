// Stand-in for the VISI CAD API (VISICAD): the application, picking, export, assembly manager, CAM origins
// and electrodes. VisiHost holds what the host program keeps (workspace entities, active workplane) and lets
// a test or example play the user (queued picks) and load the workspace.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;

namespace VISICAD
{
    /// <summary>Stand-in only: state of the host program, and the hooks through which a test plays the user.</summary>
    public static class VisiHost
    {
        internal class ElementRecord
        {
            public VISIElement Element;
            public VISIAttribute Attribute;
        }

        /// <summary>What the next VISIPick.Pick() returns; null = the user cancels.</summary>
        public class PickAnswer
        {
            public VISIBody Body;
            public VISIFace Face;
            public VISIPoint Point;
            public VISIVector Vector;
            public VISIList Bodies, Faces, Edges;
        }

        /// <summary>Electrode project, workpiece, group or set: name, file content, children.</summary>
        public class ElectrodeNode
        {
            public string Name;
            public string Content = "";
            public List<ElectrodeNode> Children = new List<ElectrodeNode>();
        }

        private static int lastKey;
        internal static Dictionary<int, object> Entities = new Dictionary<int, object>();
        internal static VISIWorkPlane CurrentWorkPlane;

        public static Queue<PickAnswer> Picks = new Queue<PickAnswer>();
        public static string WkfFile = "";
        /// <summary>Workspaces that VISIApplication.MergeFileEx can merge: file name to the bodies it holds.</summary>
        public static Dictionary<string, List<VISIBody>> WkfModels = new Dictionary<string, List<VISIBody>>(StringComparer.OrdinalIgnoreCase);
        public static List<ElectrodeNode> ElectrodeProjects = new List<ElectrodeNode>();
        public static Dictionary<int, VDC_AM_BODYTYPES> AssemblyBodyTypes = new Dictionary<int, VDC_AM_BODYTYPES>();
        /// <summary>Assembly manager fields per solid key: (key, (int)VDC_AM_FIELDS) to value.</summary>
        public static Dictionary<Tuple<int, int>, string> AssemblyValues = new Dictionary<Tuple<int, int>, string>();

        /// <summary>An empty workspace in the absolute system.</summary>
        public static void Reset()
        {
            Entities.Clear();
            CurrentWorkPlane = null;
            Picks.Clear();
            WkfFile = "";
            WkfModels.Clear();
            ElectrodeProjects.Clear();
            AssemblyBodyTypes.Clear();
            AssemblyValues.Clear();
        }

        /// <summary>Adds a box body with the given absolute corners (edges along the absolute axes).</summary>
        public static VISIBody AddBox(VISIPoint min, VISIPoint max)
        {
            var d = V3.Sub(max.A, min.A);
            return Solid.Add(new[] { new Shape(ShapeKind.Box, d[0], d[1], d[2], VISIMatrix.Translation(min.A)) });
        }

        internal static int NewKey() { return ++lastKey; }

        internal static int Store(object entity)
        {
            int key = NewKey();
            Entities[key] = entity;
            return key;
        }
    }

    public class VISIApplication
    {
        public int Visible { get; set; }
        public int Handle { get { return 0; } }

        public string GetWkfFile() { return VisiHost.WkfFile; }

        public int OpenFile(string fileName, int mode)
        {
            if (!File.Exists(fileName)) return 1; // cadErrorCodes.V_INTERNALERROR
            VisiHost.WkfFile = fileName;
            return 0;
        }

        public int SaveFile(string fileName, int mode)
        {
            var exp = new VISIExport { FileName = fileName, FileType = "WKF", TopolList = AllBodies() };
            exp.Export();
            if (exp.LastError == 0) VisiHost.WkfFile = fileName;
            return exp.LastError;
        }

        public VISIBody GetBodyFromID(int dbKey)
        {
            var body = new VISIBody();
            body.GetBodyFromID(dbKey);
            return body;
        }

        public void InitVeroIDData() { }

        /// <summary>Merges the bodies of a workspace known to VisiHost.WkfModels, moved by insertPoint.</summary>
        public void MergeFileEx(string fileName, VISIPoint insertPoint, double scale, double angle, int flags)
        {
            if (!VisiHost.WkfModels.TryGetValue(fileName, out List<VISIBody> bodies)) return;
            var sf = new VISISolidFactory { WorkMatrix = VISIMatrix.Translation(insertPoint.A) };
            var copies = new VISIList();
            foreach (var b in bodies) { sf.Copy(b); copies.AddItem(sf.Result); }
            sf.ApplyMatrix(copies);
        }

        /// <summary>Display only: nothing is shown here.</summary>
        public void SetVisibleEntities(VISIList categories, VISIList types) { }

        public void ResetBlankedEntities() { }

        public void UpdateSolidsOnScreen() { }

        /// <summary>Saves the view as a PNG; nothing is rendered here, so the image is blank.</summary>
        public void SaveImage(string fileName, int width, int height)
        {
            using (var bmp = new System.Drawing.Bitmap(width, height))
            {
                System.Drawing.Graphics.FromImage(bmp).Clear(System.Drawing.Color.White);
                using (var fs = File.Create(fileName)) bmp.Save(fs, System.Drawing.Imaging.ImageFormat.Png); // managed stream: MONO_IOMAP maps the path
            }
        }

        private static VISIList AllBodies()
        {
            var sf = new VISISolidFactory();
            sf.ReadAllSolids();
            return sf.ResultList;
        }
    }

    public class VISIPick
    {
        private VisiHost.PickAnswer answer;

        public int Filter { get; set; }
        public string Message { get; set; }
        public int MoreElements { get; set; }
        public int SearchAggregates { get; set; }
        public int PickEdgesOption { get; set; }
        public VISIPoint VectorPoint { get; set; }

        /// <summary>-1 when the user picked something (the next queued answer), 0 when cancelled.</summary>
        public short Pick()
        {
            answer = VisiHost.Picks.Count > 0 ? VisiHost.Picks.Dequeue() : null;
            return (short)(answer == null ? 0 : -1);
        }

        public void ClearSelection() { }

        public VISIPoint PickedPoint { get { return answer?.Point; } }
        public VISIVector PickedVector { get { return answer?.Vector; } }
        public VISIBody PickedBody { get { return answer?.Body; } }
        public VISIFace PickedFace { get { return answer?.Face; } }
        public VISIList PickedBodies { get { return answer?.Bodies; } }
        public VISIList PickedFaces { get { return answer?.Faces; } }
        public VISIList PickedEdges { get { return answer?.Edges; } }
    }

    /// <summary>Writes the bodies of TopolList as a plain text listing (shape kinds and boxes), not a real exchange format.</summary>
    public class VISIExport
    {
        public VISIList TopolList { get; set; }
        public string FileName { get; set; }
        /// <summary>A VEP_TYPES value (the enum is defined in the tree).</summary>
        public object FileType { get; set; }
        public int LastError { get; private set; }

        public void Export()
        {
            if (string.IsNullOrEmpty(FileName) || TopolList == null) { LastError = 4; return; } // V_BADPARAMETER
            var lines = new List<string> { "VISI stand-in export " + FileType };
            foreach (var b in TopolList.Items.OfType<VISIBody>().Where(b => b.S != null))
            {
                var box = b.S.Box();
                lines.Add(string.Format(System.Globalization.CultureInfo.InvariantCulture, "BODY {0} {1} {2} min {3} {4} {5} max {6} {7} {8}",
                    b.S.Key, b.S.Name, string.Join("+", b.S.Shapes.Select(s => s.Kind)), box.Min[0], box.Min[1], box.Min[2], box.Max[0], box.Max[1], box.Max[2]));
            }
            try { File.WriteAllLines(FileName, lines); LastError = 0; }
            catch (Exception) { LastError = 1; } // V_INTERNALERROR
        }
    }

    public class VISIAssemblyManager
    {
        public void GetTypeBySolidEntity1(int solidDbKey, out VDC_AM_BODYTYPES bodyType)
        {
            if (!VisiHost.AssemblyBodyTypes.TryGetValue(solidDbKey, out bodyType)) bodyType = VDC_AM_BODYTYPES.AM_BODY_OTHER;
        }

        /// <summary>field: a VDC_AM_FIELDS value (the enum is defined in the tree).</summary>
        public void GetValueBySolidEntity(int solidDbKey, object field, out string value)
        {
            if (!VisiHost.AssemblyValues.TryGetValue(Tuple.Create(solidDbKey, Convert.ToInt32(field)), out value)) value = "";
        }
    }

    public class VISICam
    {
        /// <summary>Keys of the workplanes kept in the workspace.</summary>
        public void GetOrigins(out VISIList originDbKeys)
        {
            originDbKeys = VISIList.From(VisiHost.Entities.Where(e => e.Value is VISIWorkPlane).Select(e => (object)e.Key).OrderBy(k => (int)k));
        }
    }

    /// <summary>Electrode projects of VisiHost.ElectrodeProjects; a project is its 1-based number, the others are nodes.</summary>
    public class VISIElectrode
    {
        public int LastError { get; private set; }

        public void GetAllProjects(out VISIList projects)
        {
            projects = VISIList.From(Enumerable.Range(1, VisiHost.ElectrodeProjects.Count).Cast<object>());
        }

        public void GetProjectName(int project, out string name) { name = Project(project)?.Name; }
        public void GetWorkpiecesByProject(int project, out VISIList workpieces) { workpieces = Children(Project(project)); }
        public void GetWorkpieceName(object workpiece, out string name) { name = Node(workpiece)?.Name; }
        public void GetGroupsByWorkpiece(object workpiece, out VISIList groups) { groups = Children(Node(workpiece)); }
        public void GetGroupName(object group, out string name) { name = Node(group)?.Name; }
        public void GetSetsByGroup(object group, out VISIList sets) { sets = Children(Node(group)); }

        /// <summary>Writes the project's content to folder\name.xml.</summary>
        public void SaveProjectXML(int project, string folder) { Write(Project(project), folder, ".xml"); }

        /// <summary>Writes the set's content to folder\name.html.</summary>
        public void ExportSetHTML(object set, string folder, int option) { Write(Node(set), folder, ".html"); }

        private VisiHost.ElectrodeNode Project(int project)
        {
            bool ok = project >= 1 && project <= VisiHost.ElectrodeProjects.Count;
            LastError = ok ? 0 : 4; // V_BADPARAMETER
            return ok ? VisiHost.ElectrodeProjects[project - 1] : null;
        }

        private VisiHost.ElectrodeNode Node(object item)
        {
            var n = item as VisiHost.ElectrodeNode;
            LastError = n == null ? 4 : 0;
            return n;
        }

        private static VISIList Children(VisiHost.ElectrodeNode n)
        {
            return VISIList.From(n == null ? Enumerable.Empty<object>() : n.Children);
        }

        private void Write(VisiHost.ElectrodeNode n, string folder, string extension)
        {
            if (n == null) return;
            try
            {
                Directory.CreateDirectory(folder);
                File.WriteAllText(Path.Combine(folder, n.Name + extension), n.Content);
                LastError = 0;
            }
            catch (Exception) { LastError = 1; } // V_INTERNALERROR
        }
    }
}
