// Stand-in for a Solid Edge sheet-metal part (the host is not rebuilt): a document of Type="SheetMetal" with what
// every document has (dimensions, PMI display, attribute and property sets, Document.cs).
using System.Xml.Linq;
using SolidEdgePart_VALRETIA;

namespace SolidEdge.StandIn
{
    public class StandInSheetMetalDocument : StandInDocument, SheetMetalDocument
    {
        internal StandInSheetMetalDocument(StandInApplication app, XDocument xml, string fullName) : base(app, xml, fullName) { }

        public object DimensionStyles => new StandInDimensionStyles(this);
    }
}
