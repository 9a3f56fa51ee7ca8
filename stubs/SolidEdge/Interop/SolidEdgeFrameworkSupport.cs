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
        /// <summary>Name as the COM property with its optional argument (Type.Missing).</summary>
        string get_Name(object Index);
        string Formula { get; set; }
        /// <summary>True: a driving dimension, false: a driven one.</summary>
        bool Constraint { get; set; }
        DimStatusConstants StatusOfDimension { get; }
        /// <summary>A PMI dimension (of the synchronous model).</summary>
        bool IsPMI { get; }
        bool HidePMI { get; set; }
        void SetComment(string Comment);
        /// <summary>The document the dimension is in.</summary>
        object Document { get; }
        bool TerminatorPosition { get; set; }
        DimBreakPositionConstants BreakPosition { get; set; }
        /// <summary>In database units (metres).</summary>
        double BreakDistance { get; set; }
        bool DisplayHalf { get; }
        string PrefixString { get; set; }
        string SuffixString { get; set; }
        string SuperfixString { get; set; }
        string SubfixString { get; set; }
        string SubfixString2 { get; set; }
        string OverrideString { get; set; }
        bool Inspection { get; set; }
        void BringToFront();
        DisplayData GetDisplayData();
    }

    /// <summary>The PMI (model) annotations of a part, sheet-metal part or assembly: ShowDimensions shows its 3D dimensions.</summary>
    public interface PMI
    {
        bool ShowDimensions { get; set; }
    }

    public interface Dimensions : System.Collections.IEnumerable
    {
        int Count { get; }
        Dimension Item(object Index);
    }

    public enum DimStatusConstants
    {
        igDimNormal = 1, igDimInformation, igDimGeneratedLimits, igDimValidated, igDimProposed, igDimCorrupt,
        igDimCrossPart, igDimDetached, igDimOrphaned,
        igDimDriving, igDimDriven, igPMIDriven, igDimDrivenByAssemblyRel, igDimDrivenByAssemblyConnect, igDimDrivenByTemplate
    }

    /// <summary>The dimension style a dimension is drawn with.</summary>
    public interface DimStyle
    {
        bool PrimaryTrailingZeros { set; }
        /// <summary>Linear display unit: 1 ft-in, 2 m, 3 mm, 4 cm, 5 in, 6 ft.</summary>
        int LinearUnits { get; }
        /// <summary>Angular display unit: 1 deg-min-sec, 2 radians, 3 degrees.</summary>
        int AngularUnits { get; }
        string Name { get; }
        DimTermDisplayTypeConstants TerminatorDisplay { get; set; }
        DimProjDisplayTypeConstants ProjectionLineDisplay { get; set; }
        DimProjDisplayTypeConstants ProjectionLineDisplayForIntersectionPoint { get; set; }
        DimTermTypeConstants OriginTerminatorType { get; set; }
        DimTermTypeConstants TerminatorType { get; set; }
        DimTextOrientationConstants TextOrientation { get; set; }
        bool LineConnect { get; set; }
        bool TextAutoFillBackground { get; set; }
        bool AutoSuppressDiameter { get; set; }
        bool SuppressSymmetricDiameterSymbol { get; set; }
        /// <summary>Text height in database units (metres).</summary>
        double Height { get; }
        DimSymbolPositionConstants SymbolPosition { get; set; }
        DimNTSTypeConstants NTSSymbol { get; set; }
    }

    public enum DimTermDisplayTypeConstants { igDimTermDisplayDefault, igDimTermDisplayInside, igDimTermDisplayOutside }

    public enum DimProjDisplayTypeConstants { igDimProjDisplayDefault, igDimProjDisplayHide, igDimProjDisplayNormal, igDimProjDisplayShow }

    public enum DimTermTypeConstants { igTriangleFilled, igStroke }

    public enum DimBreakPositionConstants { igDimBreakTextCenter, igDimBreakTextLeft, igDimBreakTextRight }

    public enum DimTextOrientationConstants { igDimTextOrientationHorizontal, igDimTextOrientationBentHorizontal }

    public enum DimNTSTypeConstants { igNormalText }

    public enum DimSymbolPositionConstants { igDimSymbolPositionEitherSideOfNumericValue }

    /// <summary>A dimension style of a document (its styles table).</summary>
    public interface DimensionStyle
    {
        string Name { get; }
        DimTermTypeConstants TerminatorType { get; }
    }

    public interface DimensionStyles : System.Collections.IEnumerable
    {
    }

    /// <summary>What a dimension draws: its terminators.</summary>
    public interface DisplayData
    {
        int GetTerminatorCount();
        void GetTerminatorAtIndex(int Index, out DimTermTypeConstants Type, out bool IsBroken, out double x, out double y, out double z,
            out double OriginX, out double OriginY, out double OriginZ, out double ViewX, out double ViewY, object Reserved1, object Reserved2);
    }
}
