// Stand-in for Solid Edge's framework support interop (renamed SolidEdgeFrameworkSupport_VALRETIA): only the
// types, members and enum names the project's code uses. The classes behind them are in StandIn/.
namespace SolidEdgeFrameworkSupport_VALRETIA
{
    public enum DimTypeConstants
    {
        igDimTypeLinear = 1, igDimTypeRadial, igDimTypeRadialDiameter, igDimTypeAngular, igDimTypeCoordinate,
        igDimTypeSymmetricDiameter, igDimTypeCircularDiameter, igDimTypeArcLength, igDimTypeArcAngle
    }

    public enum DimDispTypeConstants
    {
        igDimDisplayDefault = 1, igDimDisplayTypeNominal, igDimDisplayUnilateral, igDimDisplayLimit, igStackedTolerance,
        igDimDisplayToleranceClass, igDimDisplayStandardLimitAndFit, igDimDisplayCombinedUnilateralAndNormal,
        igDimDisplayAlphaNumeric, igDimDisplayBasic, igDimDisplayReference, igDimDisplayInspection,
        igDimDisplayEquivalent, igDimDisplayHoleCallout, igDimDisplayInterference, igDimDisplayTransition
    }

    /// <summary>A dimension of a part, sheet-metal part, assembly or draft.</summary>
    public interface Dimension
    {
        string SystemName { get; }
        DimTypeConstants DimensionType { get; }
        /// <summary>In database units: metres, radians.</summary>
        double Value { get; set; }
        DimDispTypeConstants DisplayType { get; set; }
        /// <summary>Tolerance texts in display units (mm, degrees), signed, "" when none.</summary>
        string PrimaryUpperTolerance { get; set; }
        string PrimaryLowerTolerance { get; set; }
        string PrimaryToleranceSymbol { get; set; }
        string HoleClassString { get; set; }
        string ShaftClassString { get; set; }
        bool UseStandardLimitAndFitTolerance { get; set; }
        DimStyle Style { get; }
    }

    /// <summary>The dimension style a dimension is drawn with.</summary>
    public interface DimStyle
    {
    }
}
