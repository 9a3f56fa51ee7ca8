using System;

using System.Windows.Forms;
using SolidEdgeFramework_VALRETIA;
using SolidEdgeConstants_VALRETIA;

using VALRETIA.ToolsBase;
using VALRETIA.ToolsBase.UtilityClasses;

using Helper = VALRETIA.ToolsBase.ToolBaseFunctions;

namespace VALRETIA.SETool.CamModeler
{
    /// <summary>
    /// An instance of a ToolBehavior handles most of the interaction with SolidEdge (and partly with the user).
    /// It implements a finite state machine. The INITState member implements the entry state, and defines at least one transition to next state.
    /// The state members Func<ToolBehavior, String, Boolean> correspond to states the tool may be in. Each of those has into methods implemented,
    /// the ActivateMethod which senses any incoming events, i.e. references selected in 3D window, and the DoItMethod which implements the tool functionality.
    /// 
    /// The solidedge framework library may call back for several events including, but not limited to: selection events, mouse drag events, solidedge move events etc. 
    /// These are directed towards the ToolBehavior, which may redirect them further to the current state function (if exists). 
    /// The result state of DoItMethod is checked for triggering a transition to the next state.
    /// 
    /// Other important methods and members are:
    /// - (re-)ActivateEventFunction: is called when the command/tool is reactivated
    /// - InitFunction: this is implicitly called when the ToolBehavior is initialized (typically at the begin of a command). It implements the call to the initialization state.
    /// - OnButtonActivate, OnChangeComboMethod: these are called when the user takes action on one of the commands buttons or (if existing) lists (i.e. list boxes, combo boxes)
    /// - SetActivation: is called whenever any key (other than linear mouse movement) is clicked. Returns an activation for the command buttons. Usually this calls the BehaviorHandler.SetCommandButtonActivation method.
    /// - InitDialog: is called before (and also while) a modeless dialog shows up. It usually customizes the dialog position and icon.
    /// If dialogs are superimposed, place all (superimposed be orderer the same way as {REGKEY}\Tools\VALRETIA\ToolDemoDialogs\Options\Dialogs!
    /// - PreDialogFunction: is called before a modal dialog shows up. It should set the ForceRelease property of the dialog to TRUE, if a modeless dialog cannot be overview while the modal dialog
    /// is active (e.g. SE educational version version dialogs cannot be viewed at all while any command is in progress).
    /// - ExternalFunction: This is the callback function for implementing additional commands accessible from this ribbon command. The ribbon command behavior is synchronized to the external command
    /// (all toolbars are closed except the ribbon toolbar).
    /// </summary>
    class ToolBehavior_CamForm : StandardCommandBehavior
    {
        #region Own enums
        // allowed values for the CommandBehavior.Step:
        public enum ECommandStepStates { STEP_Idle, ShowForm, ShowShortForm };
        // Names of the DialogInformation instances used in this ToolBehavior
        public enum EForm { MainForm, InfoForm };
        #endregion

        #region Local variable
        private BehaviorHandler _bHandler = null;
        internal SolidEdgePart_VALRETIA.PartDocument SEPartDoc;
        internal SolidEdgeAssembly_VALRETIA.AssemblyDocument SEAsmDoc;
        internal SEHighlight Highlight;
        #endregion

        #region Methods
        #region static
        public override Type StepStatesType
        {
            get
            {
                return (typeof(ECommandStepStates));
            }
        }
        #endregion

        /// <summary>
        /// The InitState (BehaviorHandler.Step == 0) is called by the subhandler (in the handler implementation of the ICommandSubProcessing interface) 
        /// as soon as all command buttons are added to the environment command bar (i.e., (Ribbon-) Toolbar, CommandManager, ..) and before the first commandsdialog is shown.
        /// - It is recommended to return a value of BehaviorHandler.EStateResult.ESWITCHED to avoid the BehaviorHandler to call ButtonActivate right away.
        /// - Any dialogs or commands should be initialized in the main handler InitFunction. Called when BehaviorHandler.InitFunction is called. 
        /// The ToolBehavior class may have dialogs/actions which should not be initialized (e.g. if a different ToolBehavior is prepared for doing these).
        /// - also check SolidEdgeFramework Activation..
        /// - test for the ActiveSEDoc
        /// </summary>
        /// <param name="BHandler"></param>
        /// <returns></returns>
        public override BehaviorHandler.EStateResult InitStep(BehaviorHandler BHandler)
        {
            _bHandler = BHandler;
            _bHandler.UserPrompt = "";
            bool showInfo;
            SolidEdgeFramework_VALRETIA.DocumentTypeConstants seDocType = _bHandler.Parent.SEApplication.ActiveDocumentType;

            MyProgramOptions toolOptions = _bHandler.Parent.ToolOptions as MyProgramOptions;

            toolOptions.ModelConfig.InitFromGlobal(toolOptions.GlobalConfig);
            toolOptions.ModelConfig.InitLocalizedArrays(_bHandler.Parent.ToolNls);

            showInfo = toolOptions.GlobalConfig.ShowInfoForm;

            toolOptions.ModelConfig.GenerateMode = CAM.CamWorker.EModelGenerateMode.GenerateNewModelFile;

            if (toolOptions.ModelConfig.TeamcenterOn || seDocType == DocumentTypeConstants.igAssemblyDocument)
            {
                toolOptions.ModelConfig.GenerateMode = CAM.CamWorker.EModelGenerateMode.GenerateInPlace;
                showInfo = false;
            }

            VALRETIA.SETool.Common.Messages _messages = new Common.Messages(_bHandler.Parent.ToolNls);
            _messages.MessageCaption = "CAM Modeler";
            _messages.DoMessageForm = true;

            if (seDocType == SolidEdgeFramework_VALRETIA.DocumentTypeConstants.igPartDocument
                || seDocType == SolidEdgeFramework_VALRETIA.DocumentTypeConstants.igSyncPartDocument)
            {
                SEPartDoc = _bHandler.Parent.SEApplication.ActiveDocument as SolidEdgePart_VALRETIA.PartDocument;
                try
                {
                    if (SEPartDoc != null)
                    {
                        if (toolOptions.ModelConfig.GenerateMode == CAM.CamWorker.EModelGenerateMode.GenerateNewModelFile 
                            && CAM.CamWorker.IsPartCopyModel(SEPartDoc))
                        {
                            toolOptions.ModelConfig.GenerateMode = CAM.CamWorker.EModelGenerateMode.GenerateFromPartCopy;
                            toolOptions.ModelConfig.ProcessSynchDimensions = true;
                        }

                        VALRETIATool.CamModelWorker = new CAM.CamWorker(toolOptions, _bHandler.Parent.ToolNls, _messages).
                            WithDocument(SEPartDoc).
                            AddToleranceReader(new CAM.PartDimToleranceReader(toolOptions.ModelConfig)).
                            AddToleranceReader(new CAM.PartHoleDimToleranceReader(toolOptions.ModelConfig)).
                            AddToleranceReader(new CAM.PartHoleToleranceReader(toolOptions.ModelConfig));

                        VALRETIATool.CamModelWorker.ReadTolerances(SEPartDoc as SolidEdgeFramework_VALRETIA.SolidEdgeDocument);
                    }
                }
                catch (Exception ex)
                {
                    System.Windows.Forms.MessageBox.Show(ex.Message, "CAM Modeler", MessageBoxButtons.OK, MessageBoxIcon.Hand);
                    return BehaviorHandler.EStateResult.ESTOP;
                }
                Highlight = new SEHighlight();
                Highlight.InitHighlight(_bHandler.Parent.SEApplication);
            }
            else if (seDocType == SolidEdgeFramework_VALRETIA.DocumentTypeConstants.igAssemblyDocument)
            {
                // Not implemented yet. Dimensions are created as free dimensions for now, dim values are inherited from model dimensions.
                SEAsmDoc = _bHandler.Parent.SEApplication.ActiveDocument as SolidEdgeAssembly_VALRETIA.AssemblyDocument;

                try
                {
                    if (SEAsmDoc != null)
                    {
                        VALRETIATool.CamModelWorker = new CAM.CamWorker(toolOptions, _bHandler.Parent.ToolNls, _messages).
                            WithDocument(SEAsmDoc).
                            AddToleranceReader(new CAM.PartDimToleranceReader(toolOptions.ModelConfig));

                        VALRETIATool.CamModelWorker.ReadTolerances(SEAsmDoc as SolidEdgeFramework_VALRETIA.SolidEdgeDocument);
                    }
                }
                catch (Exception ex)
                {

                }

                return BehaviorHandler.EStateResult.ESTOP;
            }
            else
            {
                System.Windows.Forms.MessageBox.Show("Not implemented for this document type");
                return BehaviorHandler.EStateResult.ESTOP;
            }


            showInfo = ValidateTolerances(VALRETIATool.CamModelWorker, _bHandler.Parent.ToolNls, showInfo);

            if (showInfo)
            {
                return _bHandler.SwitchState(BehaviorHandler.ESwitchTransition.ESWITCH_FORCE, (int)ECommandStepStates.ShowShortForm);
            }
            else
            {
                return _bHandler.SwitchState(BehaviorHandler.ESwitchTransition.ESWITCH_IMMEDIATE, (int)ECommandStepStates.STEP_Idle);
            }
        }

        private static bool ValidateTolerances(CAM.CamWorker camWorker, VALRETIA.Framework.Text.NLS toolNLS, bool showInfo)
        {
            if (camWorker.UsableTolerancesCount == 0)
            {
                showInfo = true;
            }

            if (camWorker.IsCAMModel)
            {
                System.Windows.Forms.MessageBox.Show(toolNLS.NLTranslate("Messages", "IsAlreadyCamModel"), "CAM Modeler", MessageBoxButtons.OK, MessageBoxIcon.Warning);
                showInfo = false;
            }

            if (camWorker.ToleranceErrorsFound)
            {
                System.Windows.Forms.MessageBox.Show(toolNLS.NLTranslate("Messages", "ErrorInvalidDimensions"), "CAM Modeler", MessageBoxButtons.OK, MessageBoxIcon.Hand);
                showInfo = false;
            }

            return showInfo;
        }

        public override void InitDialog(CommandHandler CmdHandler, Int32 DialogIndex)
        {
            base.InitDialog(CmdHandler, DialogIndex);

            MyProgramOptions toolOptions = CmdHandler.ToolOptions as MyProgramOptions;
            VALRETIA.SETool.CamModeler.ToolPrivateOptions privateOptions = toolOptions.PrivateConfig;
            CommandHandler.DialogInformation dialogInfo = CmdHandler.Dialogs[DialogIndex] as CommandHandler.DialogInformation;

            if (DialogIndex == (int)EForm.MainForm)
            {
                dialogInfo.DialogFloating = privateOptions.FormFloating;
                dialogInfo.Left = privateOptions.Left;
                dialogInfo.Top = privateOptions.Top;
                dialogInfo.Width = privateOptions.Width;
                dialogInfo.Height = privateOptions.Height;
            }
            else if (DialogIndex == (int)EForm.InfoForm)
            {
                dialogInfo.DialogFloating = privateOptions.Form2Floating;
                dialogInfo.Left = privateOptions.Left2;
                dialogInfo.Top = privateOptions.Top2;
            }
        }

        public override void SaveDialog(CommandHandler CmdHandler, Int32 DialogIndex, IDialog.DialogDisplayInformation DialogInfo)
        {
            base.SaveDialog(CmdHandler, DialogIndex, DialogInfo);

            MyProgramOptions toolOptions = CmdHandler.ToolOptions as MyProgramOptions;
            VALRETIA.SETool.CamModeler.ToolPrivateOptions privateOptions = toolOptions.PrivateConfig;
            CommandHandler.DialogInformation dialogInfo = CmdHandler.Dialogs[DialogIndex] as CommandHandler.DialogInformation;

            if (DialogIndex == (int)EForm.MainForm)
            {
                privateOptions.FormFloating = dialogInfo.DialogFloating;
                privateOptions.Left = dialogInfo.Left;
                privateOptions.Top = dialogInfo.Top;
                privateOptions.Width = dialogInfo.Width;
                privateOptions.Height = dialogInfo.Height;
            }
            else if (DialogIndex == (int)EForm.InfoForm)
            {
                privateOptions.Left2 = dialogInfo.Left;
                privateOptions.Top2 = dialogInfo.Top;
            }
        }

        public override void InitCommandBar(CommandHandler CmdHandler)
        {
            base.InitCommandBar(CmdHandler);
        }

        public override BehaviorHandler.EStateResult SwitchFunction(BehaviorHandler BHandler, int NewStep, ref int SwitchToStep)
        {
            BehaviorHandler.EStateResult res = BehaviorHandler.EStateResult.ESTAY;

            switch (NewStep)
            {
                case (int)ECommandStepStates.ShowForm:
                    BHandler.FormHiddenBySteps = true;
                    BHandler.ActivateDialog((int)EForm.InfoForm);
                    BHandler.FormHiddenBySteps = false;
                    BHandler.ActivateDialog((int)EForm.MainForm);
                    BHandler.UserPrompt = BHandler.Parent.ToolNls.NLTranslate("Messages", "UserPromptForm");
                    Helper.SetStatusBar(BHandler.Parent.SEApplication, BHandler.UserPrompt);
                    break;
                case (int)ECommandStepStates.ShowShortForm:
                    BHandler.FormHiddenBySteps = true;
                    BHandler.ActivateDialog((int)EForm.MainForm);
                    BHandler.FormHiddenBySteps = false;
                    BHandler.ActivateDialog((int)EForm.InfoForm);
                    BHandler.UserPrompt = BHandler.Parent.ToolNls.NLTranslate("Messages", "UserPromptInfo");
                    Helper.SetStatusBar(BHandler.Parent.SEApplication, BHandler.UserPrompt);
                    break;
                case (int)ECommandStepStates.STEP_Idle:
                    BHandler.FormHiddenBySteps = true;
                    BHandler.UserPrompt = "";
                    Helper.SetStatusBar(BHandler.Parent.SEApplication, BHandler.UserPrompt);
                    Highlight?.DeleteHighlight();
                    res = BehaviorHandler.EStateResult.ESWITCHED;
                    break;
                default:
                    break;
            }

            return res;
        }

        public override void DeactivateEventFunction(BehaviorHandler BHandler)
        {
            Highlight.HideHighlight();
        }

        public override void ReactivateEventFunction(BehaviorHandler BHandler)
        {
            Helper.SetStatusBar(BHandler.Parent.SEApplication, BHandler.UserPrompt);
        }

        void Options_Click(System.Object sender, System.EventArgs e) //DoIt_Click
        {
            System.Windows.Forms.MessageBox.Show("Options Button clicked");
        }

        void DoIt_Click(System.Object sender, System.EventArgs e)
        {
            System.Windows.Forms.MessageBox.Show("DoIt  Button clicked");
            _bHandler.Parent.TerminateCommand(); // any CommandTermination 
        }
        #endregion
    }
}
