// Stand-in for a Solid Edge draft's drawing views (the host is not rebuilt): a <DrawingView> on a <Sheet> names the
// model it shows (a file relative to the draft's folder, or absolute); the draft's model links are those models:
//   <Sheet Name="Sheet1" Active="true"><DrawingView Name="Front" Model="Gearbox.asm"/></Sheet>
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Xml.Linq;
using SolidEdgeDraft_VALRETIA;

namespace SolidEdge.StandIn
{
    public class StandInDrawingViews : StandInCollection<StandInDrawingView>, DrawingViews
    {
        public StandInDrawingViews(IEnumerable<StandInDrawingView> items) : base(items) { }

        public new DrawingView Item(object Index) => base.Item(Index);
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

        /// <summary>The link to the model the view shows, null for a view without one.</summary>
        public object ModelLink => Node.Attribute("Model") == null ? null : new StandInModelLink(Draft, (string)Node.Attribute("Model"));
    }

    public class StandInModelLinks : StandInCollection<StandInModelLink>, ModelLinks
    {
        public StandInModelLinks(IEnumerable<StandInModelLink> items) : base(items) { }

        public new ModelLink Item(object Index) => base.Item(Index);
    }

    /// <summary>A draft's link to a model file; its document is loaded when asked for (null when the file is missing).</summary>
    public class StandInModelLink : ModelLink
    {
        private readonly StandInDocument _draft;

        public StandInModelLink(StandInDocument draft, string file)
        {
            _draft = draft;
            FileName = Path.GetFullPath(Path.Combine(draft.Path, StandInDocument.LocalPath(file)));
        }

        /// <summary>The model's full file name.</summary>
        public string FileName { get; }

        /// <summary>By the file's extension: .par 1, .asm 3, .psm 4.</summary>
        public ModelLinkTypeConstants ModelType =>
            (ModelLinkTypeConstants)Array.IndexOf(new[] { "", ".par", "", ".asm", ".psm" }, Path.GetExtension(FileName).ToLowerInvariant());

        public object ModelDocument => _draft.StandInApplication.StandInDocuments.LoadComponent(FileName);
    }
}
