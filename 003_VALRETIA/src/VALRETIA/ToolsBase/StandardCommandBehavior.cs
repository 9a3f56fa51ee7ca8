using System;

namespace VALRETIA.ToolsBase
{
    /// <summary>
    /// The behaviour of a tool command: a state machine whose steps are the values of the enum StepStatesType
    /// names. The first step (value 0) is the idle step: the command is entered there when it ends, to clean up.
    /// InitStep runs when the command starts; SwitchFunction runs for each step that is entered.
    /// </summary>
    public abstract class StandardCommandBehavior
    {
        /// <summary>The enum of the command's steps.</summary>
        public abstract Type StepStatesType { get; }

        /// <summary>Starts the command; ESTOP ends it at once.</summary>
        public abstract BehaviorHandler.EStateResult InitStep(BehaviorHandler BHandler);

        /// <summary>
        /// Enters the step NewStep. ESTAY: the command waits in it; ESWITCHED: it goes on to SwitchToStep (the step that
        /// follows NewStep unless changed); ESTOP: the command ends.
        /// </summary>
        public virtual BehaviorHandler.EStateResult SwitchFunction(BehaviorHandler BHandler, int NewStep, ref int SwitchToStep)
        {
            return BehaviorHandler.EStateResult.ESTAY;
        }

        /// <summary>Called when a dialog is created, before it is shown: sets its place (CmdHandler.Dialogs[DialogIndex]).</summary>
        public virtual void InitDialog(CommandHandler CmdHandler, int DialogIndex)
        {
        }

        /// <summary>Called when the command ends, for each dialog it showed: stores its place.</summary>
        public virtual void SaveDialog(CommandHandler CmdHandler, int DialogIndex, IDialog.DialogDisplayInformation DialogInfo)
        {
        }

        public virtual void InitCommandBar(CommandHandler CmdHandler)
        {
        }

        /// <summary>
        /// A click in Solid Edge's window while the command runs (CommandDefinition.DoMouseEvents): sButton 1 left, 2 right;
        /// sShift 1 Shift, 2 Ctrl, 4 Alt; pGraphicDispatch the element the mouse located, or null.
        /// </summary>
        public virtual BehaviorHandler.EStateResult MouseClickFunction(BehaviorHandler BHandler, short sButton, short sShift,
            double dX, double dY, double dZ, int lKeyPointType, object pGraphicDispatch)
        {
            return BehaviorHandler.EStateResult.ESTAY;
        }

        /// <summary>The command is interrupted by another one.</summary>
        public virtual void DeactivateEventFunction(BehaviorHandler BHandler)
        {
        }

        /// <summary>The command goes on after an interruption.</summary>
        public virtual void ReactivateEventFunction(BehaviorHandler BHandler)
        {
        }
    }
}
