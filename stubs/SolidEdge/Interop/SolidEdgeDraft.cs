// Stand-in for Solid Edge's draft interop (renamed SolidEdgeDraft_VALRETIA): only the types and members the
// project's code uses. The classes behind them are in StandIn/.
namespace SolidEdgeDraft_VALRETIA
{
    public interface DraftDocument
    {
        /// <summary>A SolidEdgeFrameworkSupport_VALRETIA.DimensionStyles.</summary>
        object DimensionStyles { get; }
        string Name { get; }
        /// <summary>The sheet the user works on.</summary>
        Sheet ActiveSheet { get; }
        /// <summary>The models the drawing views show, each once, in the order the views name them.</summary>
        ModelLinks ModelLinks { get; }
    }

    public interface Sheet
    {
        DrawingViews DrawingViews { get; }
    }

    public interface DrawingViews : System.Collections.IEnumerable
    {
        int Count { get; }
        DrawingView Item(object Index);
    }

    public interface DrawingView
    {
        /// <summary>The ModelLink of the model the view shows.</summary>
        object ModelLink { get; }
    }

    public interface ModelLinks : System.Collections.IEnumerable
    {
        int Count { get; }
        ModelLink Item(object Index);
    }

    public interface ModelLink
    {
        /// <summary>The linked model's full file name.</summary>
        string FileName { get; }
        ModelLinkTypeConstants ModelType { get; }
        /// <summary>The linked model's document, loaded on demand.</summary>
        object ModelDocument { get; }
    }

    /// <summary>The kind of a linked model (the document type's number: 1 part, 3 assembly, 4 sheet metal).</summary>
    public enum ModelLinkTypeConstants { igModelTypeAssembly = 3 }
}
