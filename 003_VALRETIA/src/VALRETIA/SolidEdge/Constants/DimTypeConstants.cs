/*
 * Lists the kinds of measurement a Solid Edge dimension can report in its DimType value.
 */
namespace VALRETIA.SolidEdge.Constants
{
    /// <summary>What a dimension measures (SEDimInfo.DimType).</summary>
    public enum DimTypeConstants
    {
        igLinearDim,
        igCoordinateDim,
        igOrdinateDim,
        igRadialDim,
        igDiameterDim,
        igFixedDiameterDim,
        igAngularDim
    }
}
