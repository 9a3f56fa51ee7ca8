// Stand-in for Solid Edge's constants interop (renamed SolidEdgeConstants_VALRETIA): only the types and enum
// names the project's code uses.
namespace SolidEdgeConstants_VALRETIA
{
    /// <summary>Which variables Variables.Query returns; flags: 1 dimensions, 2 other variables (the stand-in holds dimensions only), 4 PMI dimensions.</summary>
    public enum VariableVarType { SeVariableVarTypeDimension = 1, SeVariableVarTypeBoth = 3 }
}
