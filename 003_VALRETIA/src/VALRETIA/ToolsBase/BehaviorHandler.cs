using System;
using System.Linq;

namespace VALRETIA.ToolsBase
{
    /// <summary>Runs the steps of a command's behaviour (StandardCommandBehavior) and shows its dialogs.</summary>
    public class BehaviorHandler
    {
        /// <summary>The result of a step.</summary>
        public enum EStateResult
        {
            /// <summary>The command waits in the step.</summary>
            ESTAY,
            /// <summary>The step has passed on to the next one.</summary>
            ESWITCHED,
            /// <summary>The command ends.</summary>
            ESTOP
        }

        /// <summary>How SwitchState moves.</summary>
        public enum ESwitchTransition
        {
            /// <summary>The given step is done: on at once to the step that follows it.</summary>
            ESWITCH_IMMEDIATE,
            /// <summary>To the given step, whatever step the command is in.</summary>
            ESWITCH_FORCE,
            /// <summary>A dialog was closed: the command ends.</summary>
            CloseDialog,
            /// <summary>The user aborts: the command ends.</summary>
            S_E_ABORT,
            /// <summary>A command chosen in a dialog (CommandHandler.ECommandIDs): to the step of that id.</summary>
            S_E_CMD_choice
        }

        private readonly int[] _steps;

        internal BehaviorHandler(CommandHandler parent, StandardCommandBehavior behavior)
        {
            Parent = parent;
            ToolCommandBehavior = behavior;
            _steps = Enum.GetValues(behavior.StepStatesType).Cast<object>().Select(Convert.ToInt32).Distinct().OrderBy(s => s).ToArray();
        }

        public CommandHandler Parent { get; }
        public StandardCommandBehavior ToolCommandBehavior { get; }
        private string _userPrompt = "";

        /// <summary>The prompt of the current step, shown in the status bar; a message in ExtraPrompt stands before it.</summary>
        public string UserPrompt
        {
            get => string.IsNullOrEmpty(ExtraPrompt) ? _userPrompt : ExtraPrompt + " " + _userPrompt;
            set => _userPrompt = value ?? "";
        }

        /// <summary>A message of the last event (e.g. why a click did nothing), shown before the prompt.</summary>
        public string ExtraPrompt { get; set; } = "";
        /// <summary>ActivateDialog hides the dialog instead of showing it.</summary>
        public bool FormHiddenBySteps { get; set; }
        public int CurrentStep { get; private set; } = -1;
        internal int IdleStep => _steps.Length > 0 ? _steps[0] : 0;

        /// <summary>Shows dialog i of the command (creating it the first time), or hides it when FormHiddenBySteps is set.</summary>
        public void ActivateDialog(int DialogIndex)
        {
            Parent.ShowDialog(DialogIndex, !FormHiddenBySteps);
        }

        /// <summary>SwitchState from the current step.</summary>
        public EStateResult SwitchState(ESwitchTransition Transition)
        {
            return SwitchState(Transition, CurrentStep);
        }

        public EStateResult SwitchState(ESwitchTransition Transition, int Step)
        {
            if (Parent.Terminated) return EStateResult.ESTOP;
            switch (Transition)
            {
                case ESwitchTransition.ESWITCH_IMMEDIATE:
                    return EnterStep(NextStep(Step));
                case ESwitchTransition.CloseDialog:
                case ESwitchTransition.S_E_ABORT:
                    Parent.TerminateCommand();
                    return EStateResult.ESTOP;
                default:
                    return EnterStep(Step);
            }
        }

        /// <summary>The step after step in the enum's order, -1 after the last.</summary>
        private int NextStep(int step)
        {
            int next = Array.FindIndex(_steps, s => s > step);
            return next < 0 ? -1 : _steps[next];
        }

        private EStateResult EnterStep(int step)
        {
            while (step >= 0 && !Parent.Terminated)
            {
                CurrentStep = step;
                int switchTo = NextStep(step);
                EStateResult result = ToolCommandBehavior.SwitchFunction(this, step, ref switchTo);
                if (result == EStateResult.ESTAY) return result;
                if (result == EStateResult.ESTOP) break;
                step = switchTo;
            }
            Parent.TerminateCommand();
            return EStateResult.ESTOP;
        }

        /// <summary>The end of the command: the idle step cleans up.</summary>
        internal void EnterIdleStep()
        {
            if (CurrentStep == IdleStep) return;
            CurrentStep = IdleStep;
            int switchTo = -1;
            ToolCommandBehavior.SwitchFunction(this, IdleStep, ref switchTo);
        }
    }
}
