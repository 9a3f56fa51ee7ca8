// Stand-in for Solid Edge's part interop (renamed SolidEdgePart_VALRETIA): only the types, members and enum
// names the project's code uses. The classes behind them are in StandIn/.
using System;
using System.Collections;
using SolidEdgeFramework_VALRETIA;

namespace SolidEdgePart_VALRETIA
{
    public enum ModelingModeConstants { seModelingModeSynchronous = 1, seModelingModeOrdered = 2 }

    public enum FeaturePropertyConstants { igDepth = 1, igThreaded, igCounterbored, igCounterdrilled }

    public enum HoleToleranceTypeConstants { igHoleClassTolerance = 1, igUnitTolerance }

    public enum HoleDataUnitsConstants { igHoleDataUnitsMetric = 0, igHoleDataUnitsEnglish }

    /// <summary>How a part's physical properties are known (0: not computed).</summary>
    public enum PhysicalPropertiesStatusConstants { igPhysicalPropertiesModelBased = 1, igPhysicalPropertiesUserDefined = 2 }

    public enum PartGlobalConstants { igMaterialName = 1 }

    public enum SheetMetalGlobalConstants { igSheetMetalInBetweenThickness = 2 }

    public interface PartDocument
    {
        string FullName { get; }
        /// <summary>The folder of the document's file.</summary>
        string Path { get; }
        Application Application { get; }
        ModelingModeConstants ModelingMode { get; }
        DesignEdgebarFeatures DesignEdgebarFeatures { get; }
        Models Models { get; }
        RefPlanes RefPlanes { get; }
        ProfileSets ProfileSets { get; }
        Windows Windows { get; }
        /// <summary>The document's PropertySets.</summary>
        object Properties { get; }
        /// <summary>A SolidEdgeFrameworkSupport_VALRETIA.DimensionStyles.</summary>
        object DimensionStyles { get; }
        void Activate();
        void SaveCopyAs(string NewName);
        bool HardwareFile { get; }
        PhysicalPropertiesStatusConstants PhysicalPropertiesStatus { get; }
        /// <summary>The user-defined values: m³, m², kg.</summary>
        void GetUserPhysicalProperties(out double Volume, out double Area, out double Mass, ref double[] CenterOfGravity,
            ref double[] CenterOfVolume, ref double[] GlobalMoments, ref double[] PrincipalAxes, ref double[] PrincipalMoments,
            ref double[] RadiiOfGyration);
        void GetGlobalParameter(PartGlobalConstants Parameter, ref object Value);
        /// <summary>
        /// Omitted arguments arrive as null in this stub, whereas through Solid Edge's interop an
        /// omitted optional argument is passed as Type.Missing.
        /// </summary>
        void Close(object SaveChanges = null, object FileName = null, object RouteWorkbook = null);
        void MoveToSynchronous(object pFeatureUnk, bool bIgnoreWarnings, bool bExtendSelection, ref int NumberOfFeaturesCausingError,
            ref Array ErrorMessageArray, ref int NumberOfFeaturesCausingWarning, ref Array WarningMessageArray, ref double VolumeDifference);
    }

    /// <summary>The features of the edge bar: the reference planes, then the model's features.</summary>
    public interface DesignEdgebarFeatures : IEnumerable
    {
        int Count { get; }
        object Item(object Index);
    }

    public interface Models : IEnumerable
    {
        int Count { get; }
        Model Item(object Index);
    }

    public interface Model
    {
        Holes Holes { get; }
        UserDefinedPatterns UserDefinedPatterns { get; }
        Features Features { get; }
        /// <summary>Status 1: computed from the model (volume, area; mass from the material's density), else 0.</summary>
        void GetPhysicalProperties(out int Status, out double Density, out double Accuracy, out double Volume, out double Area,
            out double Mass, ref double[] CenterOfGravity, ref double[] CenterOfVolume, ref double[] GlobalMoments,
            ref double[] PrincipalMoments, ref double[] PrincipalAxes, ref double[] RadiiOfGyration, double RelativeAccuracy);
    }

    public interface Features : IEnumerable
    {
        object Item(object Index);
    }

    public interface CopiedPart
    {
        ModelingModeConstants ModelingModeType { get; }
    }

    public interface Holes : IEnumerable
    {
        int Count { get; }
    }

    public interface Hole
    {
        string SystemName { get; }
        string Name { get; }
        string DisplayName { get; }
        object HoleData { get; }
        double Depth { get; set; }
        FeaturePropertyConstants ExtentType { get; }
        bool Suppress { get; }
        ModelingModeConstants ModelingModeType { get; }
        object Profile { get; }
    }

    public interface UserDefinedPatterns : IEnumerable
    {
        int Count { get; }
    }

    public interface UserDefinedPattern
    {
        string SystemName { get; }
        string Name { get; }
        string DisplayName { get; }
        bool Suppress { get; }
        object PatternPlane { get; }
        void GetInputFeatures(ref Array InputFeatures);
    }

    public interface RefPlanes : IEnumerable
    {
    }

    public interface RefPlane
    {
        bool Visible { get; set; }
    }

    public interface ProfileSets : IEnumerable
    {
    }

    public interface ProfileSet
    {
        Profiles Profiles { get; }
    }

    public interface Profiles : IEnumerable
    {
    }

    public interface Profile
    {
        object Dimensions { get; }
        object Plane { get; }
    }

    /// <summary>A hole's data: values in metres; for each tolerance prefix whether a tolerance is applied, its type,
    /// the hole class with its limits, and the unit tolerances (metres).</summary>
    public interface HoleData
    {
        HoleDataUnitsConstants Units { get; }
        FeaturePropertyConstants HoleType { get; }
        FeaturePropertyConstants TreatmentType { get; }
        double HoleDiameter { get; set; }
        double CounterboreDiameter { get; set; }
        double CounterboreDepth { get; set; }
        double CountersinkDiameter { get; set; }
        double HeadClearance { get; set; }
        double ThreadDepth { get; set; }

        int IsHoleDiameterToleranceApplied { get; set; }
        HoleToleranceTypeConstants HoleDiameterToleranceType { get; }
        string HoleDiameterToleranceHoleClassName { get; }
        double HoleDiameterToleranceHoleClassUpper { get; }
        double HoleDiameterToleranceHoleClassLower { get; }
        double HoleDiameterUnitToleranceUpper { get; }
        double HoleDiameterUnitToleranceLower { get; }

        int IsHoleDepthToleranceApplied { get; set; }
        HoleToleranceTypeConstants HoleDepthToleranceType { get; }
        string HoleDepthToleranceHoleClassName { get; }
        double HoleDepthToleranceHoleClassUpper { get; }
        double HoleDepthToleranceHoleClassLower { get; }
        double HoleDepthUnitToleranceUpper { get; }
        double HoleDepthUnitToleranceLower { get; }

        int IsCounterBoreDepthToleranceApplied { get; set; }
        HoleToleranceTypeConstants CounterBoreDepthToleranceType { get; }
        string CounterBoreDepthToleranceHoleClassName { get; }
        double CounterBoreDepthToleranceHoleClassUpper { get; }
        double CounterBoreDepthToleranceHoleClassLower { get; }
        double CounterBoreDepthUnitToleranceUpper { get; }
        double CounterBoreDepthUnitToleranceLower { get; }

        int IsCounterBoreDiameterToleranceApplied { get; set; }
        HoleToleranceTypeConstants CounterBoreDiameterToleranceType { get; }
        string CounterBoreDiameterToleranceHoleClassName { get; }
        double CounterBoreDiameterToleranceHoleClassUpper { get; }
        double CounterBoreDiameterToleranceHoleClassLower { get; }
        double CounterBoreDiameterUnitToleranceUpper { get; }
        double CounterBoreDiameterUnitToleranceLower { get; }

        int IsHeadClearanceToleranceApplied { get; set; }
        HoleToleranceTypeConstants HeadClearanceToleranceType { get; }
        string HeadClearanceToleranceHoleClassName { get; }
        double HeadClearanceToleranceHoleClassUpper { get; }
        double HeadClearanceToleranceHoleClassLower { get; }
        double HeadClearanceUnitToleranceUpper { get; }
        double HeadClearanceUnitToleranceLower { get; }

        int IsCounterSinkDiameterToleranceApplied { get; set; }
        HoleToleranceTypeConstants CounterSinkDiameterToleranceType { get; }
        string CounterSinkDiameterToleranceHoleClassName { get; }
        double CounterSinkDiameterToleranceHoleClassUpper { get; }
        double CounterSinkDiameterToleranceHoleClassLower { get; }
        double CounterSinkDiameterUnitToleranceUpper { get; }
        double CounterSinkDiameterUnitToleranceLower { get; }

        int IsThreadTaperDepthToleranceApplied { get; set; }
        HoleToleranceTypeConstants ThreadTaperDepthToleranceType { get; }
        string ThreadTaperDepthToleranceHoleClassName { get; }
        double ThreadTaperDepthToleranceHoleClassUpper { get; }
        double ThreadTaperDepthToleranceHoleClassLower { get; }
        double ThreadTaperDepthUnitToleranceUpper { get; }
        double ThreadTaperDepthUnitToleranceLower { get; }
    }

    public interface SheetMetalDocument
    {
        /// <summary>A SolidEdgeFrameworkSupport_VALRETIA.DimensionStyles.</summary>
        object DimensionStyles { get; }
        string FullName { get; }
        Models Models { get; }
        bool HardwareFile { get; }
        PhysicalPropertiesStatusConstants PhysicalPropertiesStatus { get; }
        void GetUserPhysicalProperties(out double Volume, out double Area, out double Mass, ref double[] CenterOfGravity,
            ref double[] CenterOfVolume, ref double[] GlobalMoments, ref double[] PrincipalAxes, ref double[] PrincipalMoments,
            ref double[] RadiiOfGyration);
        void GetGlobalParameter(SheetMetalGlobalConstants Parameter, ref object Value);
    }
}
