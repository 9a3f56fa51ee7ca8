namespace VALRETIA.ToolsBase
{
    /// <summary>The state of a command's button (ToolCommandsBase.GetActivation).</summary>
    public enum Activation
    {
        Disabled = 0,
        Enabled = 1
    }
}
