namespace VALRETIA.ToolsBase.UtilityClasses
{
    /// <summary>
    /// Work a tool does after its Solid Edge command has ended (in the application's AfterCommandRun event), as
    /// saving and opening documents cannot be done while the command runs. BeforeCommandRun remembers the command
    /// that starts; when that command has ended, IsPostActionsNeeded says so; DoPostAction says the work is wanted.
    /// </summary>
    public class PostActionInfo
    {
        /// <summary>The id of the command that started last, 0 when none.</summary>
        private int CommandID { get; set; }

        public bool DoPostAction { get; set; }

        /// <summary>The drafts to open after the command.</summary>
        public System.Collections.Generic.List<string> DraftsToOpen { get; } = new System.Collections.Generic.List<string>();

        public virtual void ClearActions()
        {
            CommandID = 0;
            DraftsToOpen.Clear();
        }

        public void BeforeCommandRun(int commandId)
        {
            CommandID = commandId;
        }

        /// <summary>True when the command that ended is the one whose start was seen.</summary>
        public virtual bool IsPostActionsNeeded(int lastCommandId)
        {
            return CommandID != 0 && lastCommandId == CommandID;
        }

        public override string ToString()
        {
            return $"Post actions of command {CommandID} (do: {DoPostAction})";
        }
    }
}
