// Stand-in for a Solid Edge sheet-metal part (the host is not rebuilt): a document of Type="SheetMetal" with its
// <Model> (its measured volume and area, PhysicalProperties.cs), its <Material> with Gage and Thickness, and what
// every document has (dimensions, PMI display, attribute sets, Document.cs; properties, Document.Properties.cs).
using System.Linq;
using System.Xml.Linq;
using SolidEdgePart_VALRETIA;

namespace SolidEdge.StandIn
{
    public class StandInSheetMetalDocument : StandInDocument, SheetMetalDocument
    {
        internal StandInSheetMetalDocument(StandInApplication app, XDocument xml, string fullName) : base(app, xml, fullName) { }

        /// <summary>The models, for their physical properties (a sheet-metal model holds no part features here).</summary>
        public Models Models => new StandInModels(Root.Elements("Model").Select(m => (Model)new StandInModel(null, m)));
        public object DimensionStyles => new StandInDimensionStyles(this);
    }
}
