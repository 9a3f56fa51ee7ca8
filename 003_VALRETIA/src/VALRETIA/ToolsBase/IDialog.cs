namespace VALRETIA.ToolsBase
{
    /// <summary>
    /// A dialog (form) of a tool command. The command's CommandHandler creates it, hands it its position and size
    /// (SetDialogInfo) before showing it; the dialog keeps them up to date, and the behaviour stores them when the
    /// command ends (StandardCommandBehavior.SaveDialog).
    /// </summary>
    public interface IDialog
    {
        void SetDialogInfo(CommandHandler CHandler, DialogDisplayInformation DInfo);
        DialogDisplayInformation GetDialogInfo(CommandHandler CHandler);
        /// <summary>Refills the dialog.</summary>
        void UpdateFormDisplay();

        /// <summary>Where a dialog stands: floating or docked to Solid Edge's window, position and size.</summary>
        public class DialogDisplayInformation
        {
            public bool DialogFloating { get; set; }
            public int Left { get; set; }
            public int Top { get; set; }
            public int Width { get; set; }
            public int Height { get; set; }
        }
    }
}
