// Stand-in for Solid Edge's variable table (the host is not rebuilt): the document's <Dimension> elements,
// wherever they stand, found by name (Query with * and ? wildcards, Translate by exact name).
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using System.Text.RegularExpressions;
using System.Xml.Linq;
using SolidEdgeFramework_VALRETIA;
using SolidEdgeFrameworkSupport_VALRETIA;

namespace SolidEdge.StandIn
{
    public class StandInVariables : Variables
    {
        private readonly StandInDocument _doc;

        public StandInVariables(StandInDocument doc) => _doc = doc;

        private IEnumerable<StandInDimension> Dimensions =>
            _doc.Root.Descendants("Dimension").Select(node => new StandInDimension(_doc, node));

        /// <summary>VarType flags (VariableVarType or an int): 1 dimensions, 4 PMI dimensions; none: all.</summary>
        public object Query(string pFindCriterium, object NamedBy = null, object VarType = null, bool CaseInsensitive = false)
        {
            int flags = VarType == null ? 5 : Convert.ToInt32(VarType);
            var pattern = new Regex("^" + Regex.Escape(pFindCriterium).Replace("\\*", ".*").Replace("\\?", ".") + "$",
                CaseInsensitive ? RegexOptions.IgnoreCase : RegexOptions.None);
            return new StandInVariableList(Dimensions.Where(d => pattern.IsMatch(d.Name)
                && (d.IsPMI ? (flags & 4) != 0 : (flags & 1) != 0)).Cast<object>());
        }

        /// <summary>The dimension of that name, null when there is none.</summary>
        public object Translate(string VariableName) => Dimensions.FirstOrDefault(d => d.Name == VariableName);
    }

    /// <summary>A 1-based list of the stand-in's objects, as Solid Edge's collections are.</summary>
    public class StandInCollection<T> : IEnumerable
    {
        protected readonly List<T> Items;

        public StandInCollection(IEnumerable<T> items) => Items = items.ToList();

        public int Count => Items.Count;
        public T Item(object Index) => Items[Convert.ToInt32(Index) - 1];
        public IEnumerator GetEnumerator() => Items.GetEnumerator();
    }

    public class StandInVariableList : StandInCollection<object>, VariableList
    {
        public StandInVariableList(IEnumerable<object> items) : base(items) { }
    }

    public class StandInDimensions : StandInCollection<Dimension>, Dimensions
    {
        public StandInDimensions(StandInDocument doc, XElement owner)
            : base(owner.Elements("Dimension").Select(node => (Dimension)new StandInDimension(doc, node))) { }
    }
}
