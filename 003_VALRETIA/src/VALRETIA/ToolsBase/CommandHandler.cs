using System;
using System.Collections.Generic;
using System.Windows.Forms;
using VALRETIA.Framework.Text;

namespace VALRETIA.ToolsBase
{
    /// <summary>
    /// One run of a tool command: a Solid Edge command (Application.CreateCommand), the behaviour's steps
    /// (BehaviorHnd) and the dialogs. When the Solid Edge command ends, the idle step cleans up, each dialog's place
    /// is stored (SaveDialog) and the dialogs are closed; Solid Edge then raises AfterCommandRun.
    /// </summary>
    public class CommandHandler
    {
        /// <summary>The commands a dialog can choose (BehaviorHandler.ESwitchTransition.S_E_CMD_choice); the value is the step.</summary>
        public enum ECommandIDs
        {
            SHOW_CAMDIMENSIONS = 1
        }

        /// <summary>A dialog of the command: its place and, once created, its form.</summary>
        public class DialogInformation : IDialog.DialogDisplayInformation
        {
            public Form Form { get; internal set; }
        }

        private SolidEdgeFramework_VALRETIA.Command _seCommand;

        internal CommandHandler(ToolCommandsBase parent, CommandDefinition definition, SolidEdgeFramework_VALRETIA.Application application,
            NLS nls, ToolOptions options)
        {
            Parent = parent;
            CmdDefinition = definition;
            SEApplication = application;
            ToolNls = nls;
            ToolOptions = options;
            foreach (Type unused in definition.DoDialog ? definition.DialogTypes : new List<Type>())
                Dialogs.Add(new DialogInformation());
        }

        public ToolCommandsBase Parent { get; }
        public CommandDefinition CmdDefinition { get; }
        public SolidEdgeFramework_VALRETIA.Application SEApplication { get; }
        public NLS ToolNls { get; }
        public ToolOptions ToolOptions { get; }
        public BehaviorHandler BehaviorHnd { get; private set; }
        /// <summary>The mouse of the Solid Edge command when CmdDefinition.DoMouseEvents is set, else null.</summary>
        public SolidEdgeFramework_VALRETIA.Mouse SEMouse { get; private set; }
        public List<DialogInformation> Dialogs { get; } = new List<DialogInformation>();
        /// <summary>The command has ended (or is ending).</summary>
        internal bool Terminated { get; private set; }

        /// <summary>Starts the Solid Edge command and the behaviour's first step.</summary>
        internal void Start()
        {
            BehaviorHnd = new BehaviorHandler(this, CmdDefinition.Behavior);
            if (SEApplication != null)
            {
                _seCommand = SEApplication.CreateCommand(CmdDefinition.DoDialog ? SolidEdgeFramework_VALRETIA.CmdType.igCmdDlgBar
                                                                                : SolidEdgeFramework_VALRETIA.CmdType.igCmd);
                _seCommand.Terminate += OnTerminate;
                if (CmdDefinition.DoMouseEvents)
                {
                    SEMouse = _seCommand.Mouse;
                    SEMouse.MouseClick += OnMouseClick;
                }
                _seCommand.Start();
            }
            BehaviorHandler.EStateResult result = CmdDefinition.Behavior.InitStep(BehaviorHnd);
            if (result == BehaviorHandler.EStateResult.ESTOP || CmdDefinition.RunAndTerminate)
                TerminateCommand();
        }

        /// <summary>Ends the command: Solid Edge ends its command, which cleans up (OnTerminate).</summary>
        public void TerminateCommand()
        {
            if (Terminated) return;
            if (_seCommand != null)
                _seCommand.Done = true;
            else
                OnTerminate();
        }

        private void OnTerminate()
        {
            if (Terminated) return;
            Terminated = true;
            if (_seCommand != null) _seCommand.Terminate -= OnTerminate;
            if (SEMouse != null) SEMouse.MouseClick -= OnMouseClick;
            BehaviorHnd.EnterIdleStep();
            for (int i = 0; i < Dialogs.Count; i++)
            {
                Form form = Dialogs[i].Form;
                if (form == null) continue;
                form.Hide();
                CmdDefinition.Behavior.SaveDialog(this, i, Dialogs[i]);
                if (!form.IsDisposed) form.Close();
                Dialogs[i].Form = null;
            }
            ToolBaseFunctions.SetStatusBar(SEApplication, "");
            Parent.CommandEnded(this);
        }

        private void OnMouseClick(short sButton, short sShift, double dX, double dY, double dZ, object pWindowDispatch, int lKeyPointType,
            object pGraphicDispatch)
        {
            if (!Terminated)
                CmdDefinition.Behavior.MouseClickFunction(BehaviorHnd, sButton, sShift, dX, dY, dZ, lKeyPointType, pGraphicDispatch);
        }

        /// <summary>Shows dialog i (created and placed the first time) or hides it.</summary>
        internal void ShowDialog(int index, bool show)
        {
            if (Terminated) return;
            DialogInformation info = Dialogs[index];
            if (info.Form == null)
            {
                if (!show) return;
                info.Form = (Form)Activator.CreateInstance(CmdDefinition.DialogTypes[index], true);
                CmdDefinition.Behavior.InitDialog(this, index);
                ((IDialog)info.Form).SetDialogInfo(this, info);
            }
            if (show)
            {
                info.Form.Show();
                info.Form.Activate();
            }
            else
            {
                info.Form.Hide();
            }
        }
    }
}
