using System.Collections.Generic;
using VALRETIA.Framework.Text;
using VALRETIA.ToolsBase.UtilityClasses;

namespace VALRETIA.ToolsBase
{
    /// <summary>
    /// The commands of a tool (CommandDefinitions, filled by the tool) and the Solid Edge environments they belong to;
    /// starts a command (one at a time) and holds the work to do after it (ToolPostActionInfo).
    /// </summary>
    public abstract class ToolCommandsBase
    {
        protected List<CommandDefinition> _CommandDefinitions = new List<CommandDefinition>();
        protected List<EnvCommands> _Environments = new List<EnvCommands>();

        public List<CommandDefinition> CommandDefinitions => _CommandDefinitions;
        public List<EnvCommands> Environments => _Environments;
        public string HelpFile { get; set; } = "";
        public PostActionInfo ToolPostActionInfo { get; set; } = new PostActionInfo();
        /// <summary>GetActivation tests whether a command can run; else every command is enabled.</summary>
        public bool TestActivation { get; set; }
        /// <summary>The command that runs, null when none.</summary>
        internal CommandHandler RunningCommand { get; private set; }

        /// <summary>1: the command is enabled, 0: disabled.</summary>
        public virtual int GetActivation(int CmdId, SolidEdgeFramework_VALRETIA.Application SEApplication)
        {
            return 1;
        }

        /// <summary>Starts command CmdIndex as a Solid Edge command, ending the one of this tool that runs.</summary>
        /// <param name="modal">false in all tools: the command runs with modeless dialogs.</param>
        public void StartCommand(int CmdIndex, SolidEdgeFramework_VALRETIA.Application SEApplication, NLS ToolNls, ToolOptions ToolOptions, bool modal)
        {
            TerminateCommand();
            RunningCommand = new CommandHandler(this, _CommandDefinitions[CmdIndex], SEApplication, ToolNls, ToolOptions);
            RunningCommand.Start();
        }

        /// <summary>Ends the command that runs.</summary>
        public void TerminateCommand()
        {
            RunningCommand?.TerminateCommand();
        }

        internal void CommandEnded(CommandHandler command)
        {
            if (RunningCommand == command) RunningCommand = null;
        }
    }
}
