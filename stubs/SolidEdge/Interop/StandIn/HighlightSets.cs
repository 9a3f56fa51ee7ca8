// Stand-in for Solid Edge's highlight sets (the host is not rebuilt): sets of objects drawn in a colour, kept in
// memory per open document.
using System.Collections.Generic;
using SolidEdgeFramework_VALRETIA;

namespace SolidEdge.StandIn
{
    public class StandInHighlightSets : HighlightSets
    {
        private readonly List<StandInHighlightSet> _sets = new List<StandInHighlightSet>();

        public int Count => _sets.Count;

        public HighlightSet Add()
        {
            var set = new StandInHighlightSet(this);
            _sets.Add(set);
            return set;
        }

        /// <summary>By 1-based index.</summary>
        public HighlightSet Item(object Index) => _sets[System.Convert.ToInt32(Index) - 1];

        internal void Remove(StandInHighlightSet set) => _sets.Remove(set);
    }

    public class StandInHighlightSet : HighlightSet
    {
        private readonly StandInHighlightSets _owner;

        internal StandInHighlightSet(StandInHighlightSets owner) => _owner = owner;

        /// <summary>The highlighted objects (dimensions, features ...).</summary>
        public List<object> Items { get; } = new List<object>();
        /// <summary>The items as last drawn.</summary>
        public object[] Drawn { get; private set; } = new object[0];

        public int Count => Items.Count;
        public int Color { get; set; }

        public void AddItem(object Item) => Items.Add(Item);
        public void RemoveAll() => Items.Clear();
        public void Draw() => Drawn = Items.ToArray();
        public void Delete() => _owner.Remove(this);
    }
}
