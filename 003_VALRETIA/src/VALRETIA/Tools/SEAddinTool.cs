/*
 * Holds what the add-in learned about one tool DLL: its description, its flags and the commands
 * copied from the tool object. SEAddinTools fills in the description when it finds the DLL and
 * then sets the licence and enable flags. It calls ReadCommands only after the tool has
 * initialised, and from then on the command lists hold one entry per command at the same index.
 * GetCurrentToolTexts asks the live tool again for texts that may have changed since.
 */
using System.Collections.Generic;
using VALRETIATool.VALRETIAToolInterfaces1;

namespace VALRETIA.Tools
{
    /// <summary>One tool the add-in loaded from its Tools folder, with its description and commands.</summary>
    public class SEAddinTool
    {
        /// <summary>The tool's VALRETIATool object (interface version 1 or 2).</summary>
        public object Tool { get; internal set; }
        /// <summary>
        /// Is 1 or 2, and decides whether the tool is initialised with the application or with the
        /// add-in object.
        /// </summary>
        public int InterfaceVersion { get; internal set; }
        public string FileName { get; internal set; } = "";
        public string ToolShortName { get; internal set; } = "";
        public string ToolName { get; internal set; } = "";
        public string ToolDescription { get; internal set; } = "";
        public int ToolIndex { get; internal set; }
        public string ToolKey { get; internal set; } = "";
        public int ToolSEVersion { get; internal set; }
        public string ToolHelpFile { get; internal set; } = "";
        public string AsmVersionNumber { get; internal set; } = "0.0.0.0";

        public bool IsInitalised { get; internal set; }
        public bool Enabled { get; internal set; }
        public bool IsLicensed { get; internal set; }

        // Per command, by command index.
        public List<string> Commands { get; } = new List<string>();
        public List<string> StatusBarTexts { get; } = new List<string>();
        public List<string> ToolTipTexts { get; } = new List<string>();
        public List<string> Icons { get; } = new List<string>();
        public List<string> Groups { get; } = new List<string>();
        public List<int> CommandStyles { get; } = new List<int>();
        public List<int> HelpContexts { get; } = new List<int>();

        /// <summary>Asks the tool for a command's texts as they are now; false when the tool is not initialised.</summary>
        public bool GetCurrentToolTexts(short i, ref string caption, ref string tooltip, ref string statusBar, ref string icon)
        {
            if (!IsInitalised) return false;
            // Both interface versions are reached through the version 1 interface, which every
            // tool found by SEAddinTools implements.
            var tool = (IPBUTool)Tool;
            caption = tool.GetCommandText(i);
            tooltip = tool.GetCommandDescription(i);
            statusBar = tool.GetCommandStatusBar(i);
            icon = tool.GetCommandIconFile(i);
            return true;
        }

        /// <summary>Reads the initialised tool's commands.</summary>
        internal void ReadCommands()
        {
            var tool = (IPBUTool)Tool;
            // Each of the seven lists gets one entry per command, so index i means command i in
            // all of them.
            int count = tool.GetCommandCount();
            for (short i = 0; i < count; i++)
            {
                Commands.Add(tool.GetCommandText(i));
                ToolTipTexts.Add(tool.GetCommandDescription(i));
                StatusBarTexts.Add(tool.GetCommandStatusBar(i));
                Groups.Add(tool.GetCommandGroup(i));
                Icons.Add(tool.GetCommandIconFile(i));
                CommandStyles.Add(tool.GetCommandStyle(i));
                HelpContexts.Add(tool.GetHelpContext(i));
            }
            // The help file is asked of command 0, and a tool without commands gets "".
            ToolHelpFile = count > 0 ? tool.GetHelpFile(0) : "";
        }

        public override string ToString()
        {
            // Gives the one line that LoadPBUSETools logs for each tool it adds.
            return $"{ToolName} ({ToolShortName}, index {ToolIndex}, v{InterfaceVersion}, {AsmVersionNumber}): " +
                   $"initialised {IsInitalised}, enabled {Enabled}, licensed {IsLicensed}, {Commands.Count} commands";
        }
    }
}
