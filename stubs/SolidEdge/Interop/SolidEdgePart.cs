// Stand-in for Solid Edge's part interop (renamed SolidEdgePart_VALRETIA): only the types and members the
// project's code uses.
namespace SolidEdgePart_VALRETIA
{
    public interface PartDocument
    {
        /// <summary>A SolidEdgeFrameworkSupport_VALRETIA.DimensionStyles.</summary>
        object DimensionStyles { get; }
    }

    public interface SheetMetalDocument
    {
        /// <summary>A SolidEdgeFrameworkSupport_VALRETIA.DimensionStyles.</summary>
        object DimensionStyles { get; }
    }
}
