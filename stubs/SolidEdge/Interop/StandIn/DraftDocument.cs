// Stand-in for a Solid Edge draft document (the host is not rebuilt): a document of Type="Draft" with its
// dimension styles and its sheets, each sheet holding dimensions (Dimension.cs, Dimension.Draft.cs):
//   <SolidEdgeDocument Type="Draft">
//     <DimensionStyles><DimensionStyle Name="ISO" TerminatorType="TriangleFilled"/></DimensionStyles>
//     <Sheet Name="Sheet1"><Dimension .../></Sheet>
//   </SolidEdgeDocument>
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using System.Xml.Linq;
using SolidEdgeDraft_VALRETIA;
using SolidEdgeFrameworkSupport_VALRETIA;

namespace SolidEdge.StandIn
{
    public class StandInDraftDocument : StandInDocument, DraftDocument
    {
        internal StandInDraftDocument(StandInApplication app, XDocument xml, string fullName) : base(app, xml, fullName)
        {
        }

        public object DimensionStyles => new StandInDimensionStyles(this);

        public IList<StandInSheet> Sheets => Root.Elements("Sheet").Select(s => new StandInSheet(this, s)).ToList();

        /// <summary>The sheet with Active="true", else the first.</summary>
        public Sheet ActiveSheet => Sheets.FirstOrDefault(s => (bool?)s.Node.Attribute("Active") ?? false) ?? Sheets.FirstOrDefault();

        public ModelLinks ModelLinks => new StandInModelLinks(Root.Elements("Sheet").Elements("DrawingView").Select(v => (string)v.Attribute("Model"))
            .Where(m => m != null).Select(m => new StandInModelLink(this, m)).GroupBy(l => l.FileName, StringComparer.OrdinalIgnoreCase).Select(g => g.First()));
    }

    public class StandInSheet : Sheet
    {
        public StandInSheet(StandInDocument document, XElement node)
        {
            Document = document;
            Node = node;
        }

        public StandInDocument Document { get; }
        public XElement Node { get; }
        public string Name => (string)Node.Attribute("Name") ?? "";

        public IList<StandInDimension> Dimensions => Node.Elements("Dimension").Select(d => new StandInDimension(Document, d)).ToList();
        public DrawingViews DrawingViews => new StandInDrawingViews(Node.Elements("DrawingView").Select(v => new StandInDrawingView(Document, v)));
    }

    /// <summary>The document's table of dimension styles, the &lt;DimensionStyle&gt; elements of &lt;DimensionStyles&gt;.</summary>
    public class StandInDimensionStyles : DimensionStyles
    {
        private readonly StandInDocument _document;

        public StandInDimensionStyles(StandInDocument document) => _document = document;

        public IEnumerator GetEnumerator() =>
            _document.Root.Elements("DimensionStyles").Elements("DimensionStyle").Select(s => new StandInDimensionStyle(s)).GetEnumerator();
    }

    public class StandInDimensionStyle : DimensionStyle
    {
        public StandInDimensionStyle(XElement node) => Node = node;

        public XElement Node { get; }
        public string Name => (string)Node.Attribute("Name") ?? "";
        public DimTermTypeConstants TerminatorType => XmlEnum.GetEnum(Node, "TerminatorType", "ig", DimTermTypeConstants.igTriangleFilled);
    }
}
