// Stand-in for the VISI CAD API (VISICAD): the 1-based list that carries keys, points, elements, bodies, faces and edges.
using System.Collections.Generic;

namespace VISICAD
{
    public class VISIList
    {
        internal readonly List<object> Items = new List<object>();

        /// <summary>Empties the list; size and itemType (CadConstants.LTYPE_*) are not needed here.</summary>
        public void Init(int size, int itemType) { Items.Clear(); }

        public void AddItem(object item) { Items.Add(item); }

        public int Count { get { return Items.Count; } }

        public dynamic Item(int oneBasedIndex) { return Items[oneBasedIndex - 1]; }

        internal static VISIList From(IEnumerable<object> items)
        {
            var l = new VISIList();
            l.Items.AddRange(items);
            return l;
        }
    }
}
