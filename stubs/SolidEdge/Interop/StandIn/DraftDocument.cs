// Stand-in for a Solid Edge draft document (the host is not rebuilt): a document of Type="Draft" with its
// dimension styles and its sheets, each sheet holding dimensions (Dimension.cs, Dimension.Draft.cs) and drawing views
// (DrawingView.cs); a sheet's SectionType is a SheetSectionTypeConstants member without "ig" (default WorkingSection),
// its Key stays when it is renamed (made when first asked for), Active="true" marks the active sheet (else the first):
//   <SolidEdgeDocument Type="Draft">
//     <DimensionStyles><DimensionStyle Name="ISO" TerminatorType="TriangleFilled"/></DimensionStyles>
//     <Sheet Name="Sheet1" Key="..." Active="true" SectionType="WorkingSection"><Dimension .../></Sheet>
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

        public object SheetGroups => new StandInSheetGroups(this);
    }

    /// <summary>Group 1: the working sheets, group 2: the background sheets.</summary>
    public class StandInSheetGroups : SheetGroups
    {
        private readonly StandInDraftDocument _draft;

        public StandInSheetGroups(StandInDraftDocument draft) => _draft = draft;

        public SheetGroup Item(object Index) => new StandInSheetGroup(_draft.Sheets.Where(s => s.SectionType ==
            (Convert.ToInt32(Index) == 1 ? SheetSectionTypeConstants.igWorkingSection : SheetSectionTypeConstants.igBackgroundSection)));
    }

    public class StandInSheetGroup : SheetGroup, Sheets
    {
        private readonly List<StandInSheet> _sheets;

        public StandInSheetGroup(IEnumerable<StandInSheet> sheets) => _sheets = sheets.ToList();

        public Sheets Sheets => this;
        public IEnumerator GetEnumerator() => _sheets.GetEnumerator();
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

        public string Key
        {
            get
            {
                if (Node.Attribute("Key") == null) Node.SetAttributeValue("Key", Guid.NewGuid().ToString("B").ToUpperInvariant());
                return (string)Node.Attribute("Key");
            }
        }

        public SheetSectionTypeConstants SectionType => XmlEnum.GetEnum(Node, "SectionType", "ig", SheetSectionTypeConstants.igWorkingSection);
        public StandInAttributeSets AttributeSets => new StandInAttributeSets(Document, Node);
        public AttributeSetPresence IsAttributeSetPresent => new SetPresence(Node);
        public DrawingViews DrawingViews => new StandInDrawingViews(Node.Elements("DrawingView").Select(v => new StandInDrawingView(Document, v)));

        private class SetPresence : AttributeSetPresence
        {
            private readonly XElement _node;

            public SetPresence(XElement node) => _node = node;

            public bool this[string Name] => _node.Elements("AttributeSet").Any(a => (string)a.Attribute("Name") == Name);
        }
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
