/*
 * Drives the tolerance command: the dialog is created, a dimension is picked with the mouse, and
 * the matching range of the current general tolerance table is written to that dimension. InitStep
 * activates dialog 0, whose InitDialog identifies the active document, loads the tables and
 * restores the last table and class from the private options. SaveDialog writes the dialog
 * geometry and the selection back. SwitchFunction sets up each step, enabling a dimension-only
 * mouse locate and, in 3D, showing dimensions. MouseClickFunction handles each pick and then
 * restarts at step 0, and a right click aborts.
 */
using VALRETIA.CAD.GeneralTolerances;
using VALRETIA.Framework.Text;
using VALRETIA.ToolsBase;
using SolidEdgeAssembly_VALRETIA;
using SolidEdgeDraft_VALRETIA;
using SolidEdgeFramework_VALRETIA;
using SolidEdgeFrameworkSupport_VALRETIA;
using SolidEdgePart_VALRETIA;
using System;
using System.IO;
using System.Text;
using System.Windows.Forms;

namespace VALRETIA.SETool.GeneralTol
{
    internal class ToolBehavior_FormAndMouse : StandardCommandBehavior
    {
        // ====================================================================================

        private log4net.ILog _logger;

        private DraftDocument _SEDraftDoc = null;
        private AssemblyDocument _SEAsmDoc = null;
        private PartDocument _SEParDoc = null;
        private SheetMetalDocument _SEPsmDoc = null;
        /// <summary>
        /// True for part, sheet metal and assembly documents. It is passed to ViewTableData and
        /// decides whether 3D dimensions are made visible.
        /// </summary>
        private bool _Is3DDocument = false;
        /// <summary>
        /// Set when this command turned the 3D dimension display on, so EndCommand turns it off
        /// only in that case.
        /// </summary>
        private bool _ChangedSelectedDimensionDisplay = false;

        /// <summary>
        /// Rebuilt for each picked dimension.
        /// </summary>
        private DimensionChanger _DimChanger = null;

        /// <summary>
        /// Built in InitDialog. InitStep, SaveDialog and MouseClickFunction use these fields
        /// afterwards and expect them to exist.
        /// </summary>
        private ToleranceTableData _ConfiguredToleranceData = null;
        private ViewTableData _CurrentTolViewTable = null;
        private SavedToleranceStandard _SavedStandard = null;

        // ====================================================================================

        private const int LeftButton = 1;
        private const int RightButton = 2;
        private const int MiddleButton = 3;

        /// <summary>
        /// Modifier values combine as bits (Shift 1, Ctrl 2, Alt 4), so Shift+Alt is 5.
        /// MouseClickFunction compares sShift to KeyboardAlt exactly.
        /// </summary>
        private const int KeyboardNoShift = 0;
        private const int KeyboardShift = 1;
        private const int KeyboardCtrl = 2;
        private const int KeyboardShiftCtrl = 3;
        private const int KeyboardAlt = 4;
        private const int KeyboardShiftAlt = 5;
        private const int KeyboardCtrlAlt = 6;
        private const int KeyboardShiftCtrlAlt = 7;


        /// <summary>
        /// Tells the base class which enum names the steps that SwitchFunction handles.
        /// </summary>
        public override Type StepStatesType { get { return typeof(ECommandStepStates); } }

        public override BehaviorHandler.EStateResult InitStep(BehaviorHandler BHandler)
        {
            _logger = log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType);
            
            BHandler.UserPrompt = "";

            // if this is a second dialog step, dialog will be set to hidden suddenly
            // so always show it here and make it active
            BHandler.FormHiddenBySteps = false;

            BHandler.ActivateDialog(0); // hier wird indirekt InitDialog() aufgerufen (wenn Instanz erzeugt wird)

            // Must come after ActivateDialog, because the table data exists only once InitDialog
            // has built it. All load errors are shown in one box.
            ShowErrors(_ConfiguredToleranceData, BHandler.Parent.ToolNls);

            // With no tables the command ends at once instead of entering the selection step.
            if (_ConfiguredToleranceData.ToleranceTables.Count == 0)
                return BehaviorHandler.EStateResult.ESTOP;

            // Enters step index 0 at once; that step is set up in SwitchFunction.
            return BHandler.SwitchState(
                BehaviorHandler.ESwitchTransition.ESWITCH_IMMEDIATE,
                  0);
        }

        /// <summary>
        /// Records which document is active and builds a SavedToleranceStandard for it. It returns
        /// ESTAY for a supported document and ESTOP for anything else, and InitDialog checks that
        /// result.
        /// </summary>
        private BehaviorHandler.EStateResult GetDocument(CommandHandler cmdHandler)
        {
            _Is3DDocument = false;

            // control current opened file
            if (cmdHandler.SEApplication.ActiveDocumentType == DocumentTypeConstants.igAssemblyDocument ||
                cmdHandler.SEApplication.ActiveDocumentType == DocumentTypeConstants.igPartDocument ||
                cmdHandler.SEApplication.ActiveDocumentType == DocumentTypeConstants.igSheetMetalDocument)
            {
                // Each cast yields null unless the document is of that type, so only the matching
                // field gets a value and it supplies the SavedToleranceStandard.
                _SEAsmDoc = cmdHandler.SEApplication.ActiveDocument as AssemblyDocument;
                _SEParDoc = cmdHandler.SEApplication.ActiveDocument as PartDocument;
                _SEPsmDoc = cmdHandler.SEApplication.ActiveDocument as SheetMetalDocument;
                _Is3DDocument = true;

                if (_SEParDoc != null)
                {
                    _SavedStandard = new SavedToleranceStandard(_SEParDoc);
                }
                if (_SEPsmDoc != null)
                {
                    _SavedStandard = new SavedToleranceStandard(_SEPsmDoc);
                }
                if (_SEAsmDoc != null)
                {
                    _SavedStandard = new SavedToleranceStandard(_SEAsmDoc);
                }

                return BehaviorHandler.EStateResult.ESTAY;
            }
            else if (cmdHandler.SEApplication.ActiveDocumentType == DocumentTypeConstants.igDraftDocument)
            {
                _SEDraftDoc = cmdHandler.SEApplication.ActiveDocument as DraftDocument;

                // _Is3DDocument is already false
                _SavedStandard = new SavedToleranceStandard(_SEDraftDoc);

                return BehaviorHandler.EStateResult.ESTAY;
            }
            else
            {
                // For any other document type, InitDialog skips loading the dialog settings and
                // tables.
                return BehaviorHandler.EStateResult.ESTOP;
            }
        }

        /// <summary>
        /// when dialog is created get current preference position and size
        /// </summary>
        public override void InitDialog(CommandHandler CmdHandler, int DialogIndex)
        {
            base.InitDialog(CmdHandler, DialogIndex);

            // set Document components
            if (GetDocument(CmdHandler) != BehaviorHandler.EStateResult.ESTAY)
                return;
            // get current configuration data
            ToolPrivateOptions options = (CmdHandler.ToolOptions as MyProgramOptions).PrivateConfig;

            CommandHandler.DialogInformation actDialog = CmdHandler.Dialogs[DialogIndex];

            // Geometry and table data are set up only for dialog 0, the tolerance form.
            if (DialogIndex == 0)
            {
                actDialog.DialogFloating = options.FormTolerancesFloating;
                actDialog.Left = options.FormTolerancesLeft;
                actDialog.Top = options.FormTolerancesTop;
                actDialog.Width = options.FormTolerancesWidth;
                actDialog.Height = options.FormTolerancesHeight;

                // Tables come from the global tool path, and the saved standard built in
                // GetDocument is handed over for later reads and saves.
                _ConfiguredToleranceData = new ToleranceTableData(CmdHandler.ToolOptions.GlobalPath, _SavedStandard, CmdHandler.ToolNls);

                FormTolerances currentForm = CmdHandler.Dialogs[0].Form as FormTolerances;
                _CurrentTolViewTable = new ViewTableData(_ConfiguredToleranceData, _Is3DDocument, options, CmdHandler.ToolNls);
                // restore last used index
                _CurrentTolViewTable.SelectTableByNameAndType(options.LastTableName, options.LastDimensionType);
                // Only class 0 is restored; classes 1 and 2 start empty each time the dialog is
                // created.
                _CurrentTolViewTable.CurrentClass0Index = options.LastClassIndex;
                _CurrentTolViewTable.CurrentClass1Index = null;
                _CurrentTolViewTable.CurrentClass2Index = null;

                // The view data reaches the form only after the restored selection has been
                // applied to it.
                currentForm.ViewToleranceData = _CurrentTolViewTable;
            }
        }

        /// <summary>
        /// when dialog is closed/hidden store current position & size
        /// </summary>
        public override void SaveDialog(CommandHandler CmdHandler, int DialogIndex, IDialog.DialogDisplayInformation DialogInfo)
        {
            base.SaveDialog(CmdHandler, DialogIndex, DialogInfo);

            ToolPrivateOptions options = (CmdHandler.ToolOptions as MyProgramOptions).PrivateConfig;

            CommandHandler.DialogInformation actDialog = CmdHandler.Dialogs[DialogIndex];

            if (DialogIndex == 0)
            {
                options.FormTolerancesFloating = actDialog.DialogFloating;
                options.FormTolerancesLeft = actDialog.Left;
                options.FormTolerancesTop = actDialog.Top;
                options.FormTolerancesWidth = actDialog.Width;
                options.FormTolerancesHeight = actDialog.Height;
            }

            // These lines run for any dialog index, so the last table, type and class 0 are stored
            // whenever any dialog is saved.
            options.LastTableName = _CurrentTolViewTable.CurrentToleranceStandard;
            options.LastDimensionType = _CurrentTolViewTable.CurrentTableType;
            options.LastClassIndex = _CurrentTolViewTable.CurrentClass0Index;
        }

        public override BehaviorHandler.EStateResult SwitchFunction(BehaviorHandler BHandler, int NewStep, ref int SwitchToStep)
        {
            BehaviorHandler.EStateResult result = BehaviorHandler.EStateResult.ESTAY;

            switch (NewStep)
            {
                case (int)ECommandStepStates.EndCommand:
                    // The 3D dimension display is switched off only if this command switched it
                    // on.
                    if (_ChangedSelectedDimensionDisplay)
                    {
                        DimensionChanger.Visibility3DDimensions(BHandler.Parent.SEApplication, false);
                    }
                    _ChangedSelectedDimensionDisplay = false;

                    // Hides the form and clears the status bar prompt before the command stops.
                    BHandler.FormHiddenBySteps = true;
                    BHandler.UserPrompt = "";
                    ToolBaseFunctions.SetStatusBar(BHandler.Parent.SEApplication, BHandler.UserPrompt);
                    result = BehaviorHandler.EStateResult.ESTOP;
                    break;
                case (int)ECommandStepStates.SelectDimension:
                    BHandler.FormHiddenBySteps = false;
                    BHandler.UserPrompt = BHandler.Parent.ToolNls.NLTranslate(
                        "PromptMessages", // "language catalog" name, that part must be not translated
                        "SelectDim"); // "table entry name", that part must be not translated

                    // The OR keeps the flag true once any entry into this step changed the
                    // display, so re-entering the step cannot clear it before EndCommand.
                    if ( (_Is3DDocument) && (IsInBase3DEnvironment(BHandler.Parent.SEApplication)) )
                    {
                        _ChangedSelectedDimensionDisplay |= DimensionChanger.Visibility3DDimensions(BHandler.Parent.SEApplication, true);
                    }

                    ToolBaseFunctions.SetStatusBar(BHandler.Parent.SEApplication, BHandler.UserPrompt);
                    try
                    {
                        // select dimension via mouse after dialog is activated

                        Mouse mouse = BHandler.Parent.SEMouse;

                        // we dont want to move or drag something for faster selection
                        mouse.EnabledMove = false;
                        mouse.EnabledDrag = false;

                        mouse.WindowTypes = 1;

                        mouse.LocateMode = 1;
                        // clear locate filter
                        mouse.ClearLocateFilter();
                        // only dimensions can be located
                        mouse.AddToLocateFilter(34);
                    }
                    catch
                    {
                        // If the mouse cannot be configured, the command stops.
                        result = BehaviorHandler.EStateResult.ESTOP;
                    }
                    break;
            }
            return result;
        }

        public override void DeactivateEventFunction(BehaviorHandler BHandler)
        {
        }

        /// <summary>
        /// When dialog is reactivated, user prompt in statusbar will be repeated.
        /// </summary>
        public override void ReactivateEventFunction(BehaviorHandler BHandler)
        {
            ToolBaseFunctions.SetStatusBar(BHandler.Parent.SEApplication, BHandler.UserPrompt);

        }

        /// <summary>
        /// handle left button click events : changin , validation , etc
        /// </summary>
        public override BehaviorHandler.EStateResult MouseClickFunction(BehaviorHandler BHandler,
                                                                        short sButton, short sShift,
                                                                        double dX, double dY, double dZ,
                                                                        int lKeyPointType, object pGraphicDispatch)
        {
            BehaviorHandler.EStateResult actResult = BehaviorHandler.EStateResult.ESTAY;
            Framework.Text.NLS nls = BHandler.Parent.ToolNls;

            // Clicks that hit nothing are ignored and the step stays active.
            if (pGraphicDispatch == null)
                return actResult;

            if (BHandler.CurrentStep == (int)ECommandStepStates.SelectDimension)
            {
                BHandler.ExtraPrompt = "";

                if (sButton == LeftButton)
                {
                    SolidEdgeFrameworkSupport_VALRETIA.Dimension selectedDimension = pGraphicDispatch as SolidEdgeFrameworkSupport_VALRETIA.Dimension;

                    if (selectedDimension == null)
                        return actResult;

                    _DimChanger = new DimensionChanger(selectedDimension);

                    FormTolerances currentForm = BHandler.Parent.Dialogs[0].Form as FormTolerances;

                    // Clears the highlighted range first, so a rejected pick leaves no old range
                    // selected.
                    currentForm.SelectDimensionRange(-1);

                    if (_DimChanger.DimensionType == DimensionChanger.EDimensionType.Unsupported)
                    {
                        _logger.Debug("Dimension " + selectedDimension.get_Name(Type.Missing) + " unsupported!");
                        BHandler.ExtraPrompt = nls.NLTranslate("PromptMessages", // "language catalog" name, that part must be not translated
                                            "DimNotSupported"); // "table entry name", that part must be not translated
                        BHandler.SwitchState(BehaviorHandler.ESwitchTransition.ESWITCH_IMMEDIATE, 0);
                        return actResult;
                    }
                    // Only Alt alone removes the tolerance; Shift+Alt (5) or Ctrl+Alt (6) fall
                    // through to the normal assignment.
                    if (sShift == KeyboardAlt)
                    {
                        _logger.Debug("ALT key: remove tolerance from dimension " + selectedDimension.get_Name(Type.Missing));
                        _DimChanger.RemoveDimensionTolerance();
                        BHandler.SwitchState(BehaviorHandler.ESwitchTransition.ESWITCH_IMMEDIATE, 0);
                        return actResult;
                    }

                    // where required the form selects the correct tab (radial, length)
                    if (!SelectTableForDimensionType(currentForm, _DimChanger.DimensionType, _CurrentTolViewTable))
                    {
                        _logger.Debug(string.Format("Dimension {0} has wrong type {1} (table = {2})",
                            selectedDimension.get_Name(Type.Missing), _DimChanger.DimensionType, _CurrentTolViewTable.CurrentTableType));
                        BHandler.ExtraPrompt = nls.NLTranslate("PromptMessages", // "language catalog" name, that part must be not translated
                                            "NoTableForDimType"); // "table entry name", that part must be not translated
                        BHandler.SwitchState(BehaviorHandler.ESwitchTransition.ESWITCH_IMMEDIATE, 0);
                        return actResult;
                    }

                    double mini; double maxi;
                    // Looks up the dimension value in class 0 of the current table and gets the
                    // limits through mini and maxi. A negative index means no range matched, as
                    // the branch below treats it.
                    int currentRange = _CurrentTolViewTable.CurrentTable.FindTolerance(
                            _DimChanger.DimensionValue,
                            _CurrentTolViewTable.CurrentClass0Index,
                            out mini, out maxi);

                    currentForm.SelectDimensionRange(currentRange);

                    if (currentRange >= 0)
                    {   // match value found
                        _logger.Debug(string.Format("Change dimension {0} tolerance: {1},{2}", selectedDimension.get_Name(Type.Missing), mini, maxi));
                        _DimChanger.SetDimensionTolerance(mini, maxi);
                        // After each handled left click the command re-enters step 0, so the next
                        // dimension can be picked without restarting.
                        BHandler.SwitchState(BehaviorHandler.ESwitchTransition.ESWITCH_IMMEDIATE, 0);
                        return actResult;
                    }
                    else
                    {
                        _logger.Debug("No matching range in table for dimension " + selectedDimension.get_Name(Type.Missing));
                        BHandler.ExtraPrompt = nls.NLTranslate("PromptMessages", // "language catalog" name, that part must be not translated
                                            "NoDimValueRange"); // "table entry name", that part must be not translated
                        BHandler.SwitchState(BehaviorHandler.ESwitchTransition.ESWITCH_IMMEDIATE, 0);
                        return actResult;
                    }
                }
                else if (sButton == RightButton)
                {
                    // A right click aborts the command through S_E_ABORT.
                    BHandler.SwitchState(BehaviorHandler.ESwitchTransition.S_E_ABORT, 0);
                }
            }

            return actResult;
        }

        /// <summary>
        /// Angular dimensions and any unlisted type return false. Length and radial ask the form to
        /// switch to that table type and pass on the form's result.
        /// </summary>
        private bool SelectTableForDimensionType(FormTolerances currentForm, DimensionChanger.EDimensionType dimensionType, ViewTableData currentTolViewTable)
        {
            if (dimensionType == DimensionChanger.EDimensionType.Angular)
            {
                return false;
            }
            else if (dimensionType == DimensionChanger.EDimensionType.Length)
            {
                return currentForm.SelectDimensionType(GeneralToleranceData.EDimType.Length);
            }
            else if (dimensionType == DimensionChanger.EDimensionType.Radial)
            {
                return currentForm.SelectDimensionType(GeneralToleranceData.EDimType.Radial);
            }
            return false;
        }

        private void ShowErrors(ToleranceTableData configuredToleranceData, Framework.Text.NLS toolNLS)
        {
            // The header line is always added, but the box appears only when at least one
            // duplicate or parser error line follows it.
            StringBuilder errorMessage = new StringBuilder();
            bool showMsgBox = false;
            errorMessage.AppendLine(toolNLS.NLTranslate("MessageText", // "language catalog" name, that part must be not translated
                        "ToleranceFileErrors")); // "table entry name", that part must be not translated

            // files with invalid file name
            foreach (string error in configuredToleranceData.TableNameErrors)
            {
                showMsgBox = true;
                errorMessage.AppendLine(error);
            }

            // files with internal parser errors
            foreach (GeneralToleranceData errData in configuredToleranceData.ToleranceTables.Values)
            {
                // A file heading is added only for tables with parser errors, followed by each of
                // their error lines.
                if (errData.ParserErrors.Length > 0)
                {
                    _logger.Warn("Parse Errors in " + Path.GetFileName(errData.SourceFile));
                    errorMessage.AppendLine(toolNLS.NLTranslate("MessageText", // "language catalog" name, that part must be not translated
                            "ParseError", // "table entry name", that part must be not translated
                            Path.GetFileName(errData.SourceFile)));
                }
                foreach (string error in errData.ParserErrors)
                {
                    showMsgBox = true;
                    _logger.Warn(error);
                    errorMessage.AppendLine(error);
                }
            }
            if (showMsgBox)
            {
                MessageBox.Show(errorMessage.ToString(), "General Tolerances", MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
            }
        }

        private bool IsInBase3DEnvironment(SolidEdgeFramework_VALRETIA.Application seApplication)
        {
            // use the EnvironmentType
            string environment = seApplication.ActiveEnvironment;
            // Only these exact names count. Any other environment returns false, so the 3D
            // dimension display is left untouched.
            if (environment == "Part" || environment == "SheetMetal" || environment == "Assembly")
                return true;
            else
                return false;
        }
    }
}
