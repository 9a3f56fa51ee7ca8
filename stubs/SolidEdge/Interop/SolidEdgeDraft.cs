// Stand-in for Solid Edge's draft interop (renamed SolidEdgeDraft_VALRETIA): only the types and members the
// project's code uses. The classes behind them are in StandIn/.
namespace SolidEdgeDraft_VALRETIA
{
    public interface DraftDocument
    {
        /// <summary>A SolidEdgeFrameworkSupport_VALRETIA.DimensionStyles.</summary>
        object DimensionStyles { get; }
        /// <summary>The sheet the user works on.</summary>
        Sheet ActiveSheet { get; }
        /// <summary>The SheetGroups: 1 the working sheets, 2 the background sheets.</summary>
        object SheetGroups { get; }
    }

    public enum SheetSectionTypeConstants { igWorkingSection = 0, igBackgroundSection = 1 }

    public interface Sheet
    {
        string Name { get; }
        /// <summary>A key of the sheet that stays when it is renamed; a copied sheet gets a new one.</summary>
        string Key { get; }
        SheetSectionTypeConstants SectionType { get; }
        /// <summary>IsAttributeSetPresent[name]: the sheet carries the attribute set of that name.</summary>
        AttributeSetPresence IsAttributeSetPresent { get; }
        DrawingViews DrawingViews { get; }
    }

    /// <summary>The COM property IsAttributeSetPresent with its argument, the set's name.</summary>
    public interface AttributeSetPresence
    {
        bool this[string Name] { get; }
    }

    public interface SheetGroups
    {
        SheetGroup Item(object Index);
    }

    public interface SheetGroup
    {
        Sheets Sheets { get; }
    }

    public interface Sheets : System.Collections.IEnumerable
    {
    }

    public interface DrawingViews : System.Collections.IEnumerable
    {
    }

    public interface DrawingView
    {
    }
}
