namespace VALRETIA.ToolsBase
{
    /// <summary>A block of a tool's options, stored as XML.</summary>
    public interface IToolOptions<T>
    {
        /// <summary>A block of the global (administrator's) preferences, else of the user's.</summary>
        bool IsGlobal { get; }
        string ToXML();
        T FromXML(string serialString);
        T ShallowCopy();
    }
}
