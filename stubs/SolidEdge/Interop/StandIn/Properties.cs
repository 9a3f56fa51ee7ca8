// Stand-in for a Solid Edge document's property sets (the host is not rebuilt), kept in the document's XML as
//   <PropertySet Name="Custom"><Property Name="CAM Comment" Value="..."/></PropertySet>
// (StandInValueSet, Attributes.cs). A set that is asked for and not there yet is added.
using System.Linq;
using System.Xml.Linq;
using SolidEdgeFramework_VALRETIA;

namespace SolidEdge.StandIn
{
    public class StandInPropertySets : PropertySets
    {
        private readonly StandInDocument _doc;

        public StandInPropertySets(StandInDocument doc) => _doc = doc;

        public Properties Item(object Index)
        {
            string name = Index.ToString();
            XElement set = _doc.Root.Elements("PropertySet").FirstOrDefault(e => (string)e.Attribute("Name") == name);
            if (set == null) _doc.Root.Add(set = new XElement("PropertySet", new XAttribute("Name", name)));
            return new StandInValueSet(_doc, set, "Property");
        }
    }
}
