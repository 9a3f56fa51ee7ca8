// Stand-in for Solid Edge's draft interop (renamed SolidEdgeDraft_VALRETIA): only the types and members the
// project's code uses. The classes behind them are in StandIn/.
namespace SolidEdgeDraft_VALRETIA
{
    public interface DraftDocument
    {
        /// <summary>A SolidEdgeFrameworkSupport_VALRETIA.DimensionStyles.</summary>
        object DimensionStyles { get; }
    }
}
