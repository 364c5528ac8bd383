// Stand-in for the VISI CAD API (VISICAD): the 1-based list that carries keys, points, elements, bodies, faces and edges.
using System.Collections.Generic;

namespace VISICAD
{
    public class VISIList
    {
        internal readonly List<object> Items = new List<object>();
        internal int ItemType;

        /// <summary>Empties the list; size is only a hint, itemType the list type code (CadConstants.LTYPE_*).</summary>
        public void Init(int size, int itemType) { Items.Clear(); ItemType = itemType; }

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
