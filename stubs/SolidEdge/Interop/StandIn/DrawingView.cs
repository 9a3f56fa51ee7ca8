// Stand-in for a Solid Edge draft's drawing views (the host is not rebuilt): the <DrawingView> elements of a <Sheet>:
//   <Sheet Name="Sheet1"><DrawingView Name="Front"/></Sheet>
using System.Collections.Generic;
using System.Xml.Linq;
using SolidEdgeDraft_VALRETIA;

namespace SolidEdge.StandIn
{
    public class StandInDrawingViews : StandInCollection<StandInDrawingView>, DrawingViews
    {
        public StandInDrawingViews(IEnumerable<StandInDrawingView> items) : base(items) { }
    }

    public class StandInDrawingView : DrawingView
    {
        public StandInDrawingView(StandInDocument draft, XElement node)
        {
            Draft = draft;
            Node = node;
        }

        public StandInDocument Draft { get; }
        public XElement Node { get; }
        public string Name => (string)Node.Attribute("Name") ?? "";
    }
}
