using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;

namespace VALRETIA.ToolsBase
{
    /// <summary>One command of a tool: its ribbon texts (from the tool's language file), its behaviour and dialogs.</summary>
    public class CommandDefinition
    {
        public CommandDefinition(int id)
        {
            CommandID = id;
        }

        public int CommandID { get; }
        /// <summary>The language file's section of the command's texts: Cmd1 for command 0, Cmd2 for 1 ...</summary>
        public string CommandNLSSection => "Cmd" + (CommandID + 1);

        public string CommandText { get; set; } = "";
        public string CommandToolTip { get; set; } = "";
        public string CommandGroup { get; set; } = "";
        /// <summary>The file name of the ribbon button's image (in the add-in's Images folder).</summary>
        public string CommandIcon { get; set; } = "";
        public string CommandStatusText { get; set; } = "";
        public int CommandStyle { get; set; }

        /// <summary>The command ends as soon as its behaviour's first step has run.</summary>
        public bool RunAndTerminate { get; set; }
        public StandardCommandBehavior Behavior { get; set; }
        /// <summary>The dialogs (forms implementing IDialog) the command creates when DoDialog is set.</summary>
        public List<Type> DialogTypes { get; } = new List<Type>();
        public bool DoDialog { get; set; }
        /// <summary>The command's mouse clicks go to its behaviour (StandardCommandBehavior.MouseClickFunction).</summary>
        public bool DoMouseEvents { get; set; }
        public bool DoKeyboardEvents { get; set; }
        public bool DoCommandBar { get; set; }
    }

    /// <summary>The commands a tool offers in one Solid Edge environment (by its CATID, lower case).</summary>
    public class EnvCommands
    {
        public string Catid { get; set; }
        public Collection<int> CommandIDs { get; set; }
    }
}
