using System;
using System.Collections.Generic;
using VALRETIA.ToolsBase;
using SolidEdgeFramework_VALRETIA;

namespace VALRETIA.SETool.CamModeler
{
    /// <summary>
    /// An instance of a ToolCommands class defines and initializes the command buttons and their environment.
    /// The entries of the first CommandDefinitions array fetch the language and environment specific values from the tool package files (.lang, .rcl, .strings).
    /// In the second CommandDefinitions array the system variables are assigned to the command buttons. They are used to define specific options (e.g., show combo box, show/hide textbox,..)
    /// See SolidEdge (R) Software Development kit (API) for the symbol meaning. 
    /// Afterwards the environments (i.e., ribbon toolbars, toolbars, CommandManager, .., ) are assigned to the command definitions.
    /// </summary>
    class ToolCommands : ToolCommandsBase
    {
        #region Object initialization methods
        /// <summary>
        /// Init tool commands for all environments.
        /// </summary>
        /// <returns></returns>
        private List<CommandDefinition> InitCommandList()
        {
            Boolean FoundError = false;
            List<CommandDefinition> definitions = new List<CommandDefinition>();

            // 1. init arrays with defined values
            TestActivation = true; //GetActivation is called at end of command!
            foreach (ToolBase.ECommandId id in Enum.GetValues(typeof(ToolBase.ECommandId)))
            {
                CommandDefinition NewCommand = new CommandDefinition((int)id);

                // Get command properties from NLS file or init with default values.
                NewCommand.CommandText = GetLangText(NewCommand, "CmdText", ref FoundError);
                NewCommand.CommandToolTip = GetLangText(NewCommand, "CmdToolTip", ref FoundError);
                NewCommand.CommandGroup = GetLangText(NewCommand, "CmdGroup", ref FoundError);
                NewCommand.CommandIcon = GetLangText(NewCommand, "CmdIcon", ref FoundError);
                NewCommand.CommandStyle = GetLangInt(NewCommand, "CmdStyle", ref FoundError);
                NewCommand.CommandStatusText = GetLangText(NewCommand, "CmdStatusText", ref FoundError);
                definitions.Add(NewCommand);
            }

            // 2. now add the new commands to the tool. NOTE: the ToolCommands definitions must have been initialized!
            //    Behavior initializations are application specific, they can be customized in do subclass ToolBehaviorStates.cs

            // DoIt Command - starts CAM Model generation.
            definitions[0].RunAndTerminate = false;
            definitions[0].Behavior = new ToolBehavior_CamForm();
            definitions[0].DialogTypes.Add(typeof(MainForm)); //main form
            definitions[0].DialogTypes.Add(typeof(InfoDialog)); //info form
            definitions[0].DoDialog = true;

            return definitions;
        }
        /// <summary>
        /// All environments (specific Ribbontoolbar,CommandManager,..) are initialized here.
        /// </summary>
        /// <returns></returns>
        private List<EnvCommands> InitEnvironmentList()
        {
            List<EnvCommands> environments = new List<EnvCommands>();
            if (CommandDefinitions.Count > 0)
            {
                #region Ribbon special
                environments.Add(new EnvCommands
                {
                    Catid = "{26618396-09D6-11d1-BA07-080036230602}".ToLower(),
                    CommandIDs = new System.Collections.ObjectModel.Collection<int> { (Int32)(ToolBase.ECommandId.IdCam) }
                });

                environments.Add(new EnvCommands
                {
                    Catid = "{D9B0BB85-3A6C-4086-A0BB-88A1AAD57A58}".ToLower(),
                    CommandIDs = new System.Collections.ObjectModel.Collection<int> { (Int32)(ToolBase.ECommandId.IdCam) }
                });
                #endregion
            }
            return environments;
        }
        #endregion

        #region Helper methods
        private string GetLangText(CommandDefinition CDef, string name, ref Boolean FoundError)
        {
            int RC = 0;
            string Tip = String.Format("{0}.{1}", CDef.CommandNLSSection, name);
            string Val = VALRETIATool.ToolNls.GetNLString(Tip, ref RC);
            FoundError |= ShowLangFileError(RC, Tip);
            return Val;
        }
        private int GetLangInt(CommandDefinition CDef, string name, ref bool FoundError)
        {
            int RC = 0;
            string Tip = String.Format("{0}.{1}", CDef.CommandNLSSection, name);
            int Val = VALRETIATool.ToolNls.GetNLInt(Tip, ref RC);
            FoundError |= ShowLangFileError(RC, Tip);
            return Val;
        }

        private Boolean ShowLangFileError(int RC, string Tip)
        {
            Boolean Error = false;
            string ErrText = "";

            if (RC != 0)
            {
                if (RC == (int)ToolBaseFunctions.NLSError.NLS_NOT_FOUND)
                {
                    ErrText = "Key: " + Tip + " not found";
                }
                else if (RC == (int)ToolBaseFunctions.NLSError.NLS_SUBTITUDE_ERROR)
                {
                    ErrText = "Substitute error: " + Tip;
                }
                else if (RC == (int)ToolBaseFunctions.NLSError.NLS_VALUE_ERROR)
                {
                    ErrText = "Value error: " + Tip;
                }

                System.Windows.Forms.MessageBox.Show(ErrText, "CamMod",
                         System.Windows.Forms.MessageBoxButtons.OK,
                         System.Windows.Forms.MessageBoxIcon.Warning);

                Error = true;
            }
            return Error;
        }
        #endregion

        #region Methods
        /// <summary>
        /// Commands initialized.
        /// </summary>
        internal ToolCommands()
        {
            _CommandDefinitions = InitCommandList();
            _Environments = InitEnvironmentList();
        }

        /// <summary>
        /// Validates if commands are active or inactive. 
        /// </summary>
        /// <param name="CmdId"></param>
        /// <param name="SEAppl"></param>
        /// <returns></returns>
        public override int GetActivation(int CmdId, SolidEdgeFramework_VALRETIA.Application SEAppl)
        {
            int res = 0;

            if (TestActivation == false)
                return 1;

            if (CmdId == (int)ToolBase.ECommandId.IdCam)
            {
                return 1;
            }

            return res;
        }
        #endregion
    }
}
