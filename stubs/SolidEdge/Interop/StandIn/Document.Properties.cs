// Stand-in for a Solid Edge document's properties (the host is not rebuilt), read from its XML: the property sets
// (<PropertySet Name="..."><Property Name="..." Value="..."/></PropertySet>, Properties.cs) every document has.
namespace SolidEdge.StandIn
{
    public partial class StandInDocument
    {
        public object Properties => new StandInPropertySets(this);
    }
}
