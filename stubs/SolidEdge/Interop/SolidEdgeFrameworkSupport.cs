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
        /// <summary>The variable name, as Variables.Translate finds it.</summary>
        string Name { get; }
        string Formula { get; set; }
        /// <summary>True: a driving dimension, false: a driven one.</summary>
        bool Constraint { get; set; }
        DimStatusConstants StatusOfDimension { get; }
        /// <summary>A PMI dimension (of the synchronous model).</summary>
        bool IsPMI { get; }
        bool HidePMI { get; }
        void SetComment(string Comment);
    }

    public interface Dimensions : System.Collections.IEnumerable
    {
        int Count { get; }
        Dimension Item(object Index);
    }

    public enum DimStatusConstants
    {
        igDimNormal = 1, igDimInformation, igDimGeneratedLimits, igDimValidated, igDimProposed, igDimCorrupt,
        igDimCrossPart, igDimDetached, igDimOrphaned
    }

    /// <summary>The dimension style a dimension is drawn with.</summary>
    public interface DimStyle
    {
        bool PrimaryTrailingZeros { set; }
        /// <summary>Linear display unit: 1 ft-in, 2 m, 3 mm, 4 cm, 5 in, 6 ft.</summary>
        int LinearUnits { get; }
        /// <summary>Angular display unit: 1 deg-min-sec, 2 radians, 3 degrees.</summary>
        int AngularUnits { get; }
    }
}
