// Stand-in for a Solid Edge command that an add-in creates (Application.CreateCommand; the host is not rebuilt):
// Start makes it the running command (ending the one that ran) and raises BeforeCommandRun; setting Done ends it:
// its Terminate event, then AfterCommandRun, both with its command id. Its Mouse (Mouse.cs) raises the clicks.
// After Start the command is the active one: its Activate event follows BeforeCommandRun.
using SolidEdgeFramework_VALRETIA;

namespace SolidEdge.StandIn
{
    public class StandInCommand : Command
    {
        private readonly StandInApplication _app;
        private bool _done;

        internal StandInCommand(StandInApplication app, int commandId)
        {
            _app = app;
            CommandID = commandId;
        }

        public int CommandID { get; }
        public bool Running { get; private set; }
        /// <summary>The command's mouse; Click plays a click in Solid Edge's window.</summary>
        public StandInMouse StandInMouse { get; } = new StandInMouse();
        public Mouse Mouse => StandInMouse;

        public event ISECommandEvents_TerminateEventHandler Terminate;
        public event ISECommandEvents_ActivateEventHandler Activate;
#pragma warning disable CS0067 // raised by Solid Edge for what the stand-in does not play: another command on top, idle time, keys
        public event ISECommandEvents_DeactivateEventHandler Deactivate;
        public event ISECommandEvents_IdleEventHandler Idle;
        public event ISECommandEvents_KeyPressEventHandler KeyPress;
#pragma warning restore CS0067

        public void Start()
        {
            if (_app.RunningCommand != null) _app.RunningCommand.Done = true;
            _app.RunningCommand = this;
            Running = true;
            _app.Events.RaiseBeforeCommandRun(CommandID);
            Activate?.Invoke();
        }

        public bool Done
        {
            get => _done;
            set
            {
                if (!value || _done) return;
                _done = true;
                if (!Running) return;
                Running = false;
                if (_app.RunningCommand == this) _app.RunningCommand = null;
                Terminate?.Invoke();
                _app.Events.RaiseAfterCommandRun(CommandID);
            }
        }
    }
}
