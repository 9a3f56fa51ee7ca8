// Stand-in for Solid Edge's assembly interop (renamed SolidEdgeAssembly_VALRETIA): the types and members the
// project's code uses. AssemblyDocument and Occurrences come from 003_VALRETIA/src/SolidEdgeAssembly_VALRETIA.
namespace SolidEdgeAssembly_VALRETIA
{
    public interface Occurrence
    {
        string Name { get; }
        /// <summary>The component's full file name; an internal component has none (throws).</summary>
        string OccurrenceFileName { get; }
        /// <summary>The component's document, loaded on demand; null when it is suppressed or its file is missing.</summary>
        object OccurrenceDocument { get; }
        bool Subassembly { get; }
        bool Visible { get; set; }
        bool IsInternalComponent { get; }
        InternalComponent InternalComponent { get; }
        bool HasBodyOverride { get; }
        bool IsNongraphic { get; }
        bool HasNongraphicQuantity { get; }
        double NongraphicQuantity { get; }
        string NongraphicDescription { get; }
        /// <summary>The user-defined quantity (BOM).</summary>
        int Quantity { get; }
        int ItemNumber { get; }
        bool IncludeInBom { get; }
        bool DisplayInSubAssembly { get; }
        bool DisplayAsReference { get; }
        bool DisplayInDrawings { get; }
        bool IncludeInPhysicalProperties { get; }
        bool IncludeInInterference { get; }
        bool Locatable { get; }
        bool IsStructuralFrameItem { get; }
        bool IsPipeFitting { get; }
        bool IsPipeSegment { get; }
        bool IsTube();
        /// <summary>The value of an occurrence property (AssemblyProperties.DefaultCustomOccurrenceProperties); null when not set.</summary>
        string CustomPropertyValue(string Name);
        /// <summary>A subassembly's components as seen from the top-level assembly; empty for a part.</summary>
        SubOccurrences SubOccurrences { get; }
        AssemblyDocument TopLevelDocument { get; }
        object Application { get; }
    }

    public interface InternalComponent
    {
        string Name { get; }
    }

    /// <summary>A component of a subassembly, reached from a top-level assembly; the flags are those of its occurrence
    /// in the subassembly, negated where the name says Exclude or Hide.</summary>
    public interface SubOccurrence
    {
        string Name { get; }
        string SubOccurrenceFileName { get; }
        object SubOccurrenceDocument { get; }
        bool Subassembly { get; }
        /// <summary>Shown in the top-level assembly (kept there, not in the subassembly).</summary>
        bool Visible { get; set; }
        bool IsInternalComponent { get; }
        InternalComponent InternalComponent { get; }
        bool HasBodyOverride { get; }
        bool ExcludeFromReports { get; }
        bool HideInSubassembly { get; }
        bool DisplayAsDraftReference { get; }
        bool HideInDrawing { get; }
        bool ExcludeFromPhysicalProperties { get; }
        bool ExcludeFromInterference { get; }
        bool Locatable { get; }
        int ItemNumber { get; }
        /// <summary>The occurrence in the subassembly's own document.</summary>
        Occurrence ThisAsOccurrence { get; }
        SubOccurrences SubOccurrences { get; }
        AssemblyDocument TopLevelDocument { get; }
        object Application { get; }
    }

    public interface SubOccurrences : System.Collections.IEnumerable
    {
        int Count { get; }
    }

    public interface AssemblyProperties
    {
        /// <summary>The occurrence properties every occurrence of the assembly may carry.</summary>
        AssemblyPropertyList DefaultCustomOccurrenceProperties { get; }
    }

    public interface AssemblyPropertyList : System.Collections.IEnumerable
    {
        int Count { get; }
        AssemblyProperty Item(object Index);
    }

    /// <summary>The definition of one occurrence property: named items (Name, Description, PropertyBehavior ...), 1-based.</summary>
    public interface AssemblyProperty
    {
        int Count { get; }
        string GetNameByIndex(int Index);
        object GetItemValue(string Name);
        /// <summary>The item's variant type (8 text).</summary>
        int GetItemType(string Name);
    }

    /// <summary>Mass, volume and area of an assembly in kg, m³, m².</summary>
    public interface AssemblyPhysicalProperties
    {
        bool IsUpToDate { get; }
        void GetAssemblyPhysicalProperties(out double Mass, out double Volume, out double Area, ref double[] CenterOfGravity,
            ref double[] CenterOfVolume, ref double[] GlobalMoments, ref double[] PrincipalAxis1, ref double[] PrincipalAxis2,
            ref double[] PrincipalAxis3, ref double[] PrincipalMoments, ref double[] RadiiOfGyration, out bool UserDefined, out bool UpToDate);
    }
}
