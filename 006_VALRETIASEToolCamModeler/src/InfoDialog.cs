/*
 * Shows a read-only summary of the dimensions and tolerances the CAM worker found and lets the
 * user end the command, end it with CAM generation flagged, or switch to the details command.
 * SetDialogInfo has to run before the form loads, because Load reads the command handler, options
 * and position info it stores. On Load the form translates its texts, restores its position,
 * builds a tolerance summary and writes it into the text box. Each button only drives the command
 * handler's behavior state machine. Hiding the form writes its position back into the shared
 * display info.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using VALRETIA.ToolsBase;
using VALRETIA.SETool.CamModeler.CAM;
using VALRETIA.SETool.CamModeler.View;
using VALRETIA.Framework;
using VALRETIA.Framework.Text;

namespace VALRETIA.SETool.CamModeler
{
    internal partial class InfoDialog : Form, IDialog
	{
		/// <summary>
		/// Shared with the caller through GetDialogInfo; Load and VisibleChanged write the form's
		/// Left and Top back into it.
		/// </summary>
		private	IDialog.DialogDisplayInformation _DialogInfo = null;
		private	CommandHandler	_toolCommandHandler = null;
		private MyProgramOptions _opts;
        private CamWorker _camWorker;
        /// <summary>
        /// Translated words for true and false, set in InitForm and returned by BoolToNL.
        /// </summary>
        private string _nlFalse;
        private string _nlTrue;
        /// <summary>
        /// InitForm overwrites these defaults with translations; FillFormInfo indexes them by
        /// casting DimensionSelectOption and DefaultCalculationType to int, so each position has to
        /// match the enum value of that number.
        /// </summary>
        private string[] _selectOptions = new string[] { "User", "Dims with Class", "Dims with tolerance", "Dims with class or tolerance" };
        private string[] _calculateOptions = new string[] { "none", "maximum", "mean", "minimum", "user" };

		public InfoDialog()
		{
			InitializeComponent();
		}

		/// <summary>
		/// Must be called before the form loads. The options come from an `as` cast, so they are
		/// null if the handler's options are not MyProgramOptions.
		/// </summary>
		public void SetDialogInfo( CommandHandler CHandler, IDialog.DialogDisplayInformation DInfo )
		{
			_toolCommandHandler = CHandler;
			_DialogInfo = DInfo;
			_opts = _toolCommandHandler.ToolOptions as MyProgramOptions;
		}

		public IDialog.DialogDisplayInformation GetDialogInfo( CommandHandler CHandler )
		{
			return _DialogInfo;
		}

		public void UpdateFormDisplay()
        {
		}


        #region Form Event Handling
        private void InfoDialog_Load(object sender, System.EventArgs e)
        {
            int Left = 0;
            int Top = 0;
            this.Text = _toolCommandHandler.CmdDefinition.CommandText;

            // The worker is the static instance held by VALRETIATool, so the dialog sees the state
            // of the current command.
            _camWorker = VALRETIATool.CamModelWorker;
            // Runs before FillFormInfo, which reads the translated option arrays and boolean
            // words.
            InitForm(_opts.ModelConfig.GenerateMode);
            Left = _DialogInfo.Left;
            Top = _DialogInfo.Top;
            // SetFormMode may move the form and returns the final corner through the ref
            // arguments, which are stored back.
            WindowsFormHelper.SetFormMode(this, _toolCommandHandler.SEApplication, false, _DialogInfo.DialogFloating, ref Left, ref Top);

            _DialogInfo.Left = Left;
            _DialogInfo.Top = Top;
            // prepare data for filling form's elements
            btnGenerateCAM.Enabled = (_camWorker.UsableTolerancesCount > 0);
            // Views are generated and every possible tolerance is enabled before the summary is
            // built, so the counts reflect the enabled state.
            Dictionary<string, ToleranceView> TViews = _camWorker.GenerateToleranceViews();
            _camWorker.EnableAllPossibleTolerances(TViews);
            ToleranceSummary TolSummary = new ToleranceSummary(_opts.ModelConfig, TViews);
            // This override happens before FillFormInfo, so the summary names the user-defined
            // selection rather than the configured one.
            if((_camWorker.IsCAMModel == true) || (TolSummary.CamDimensionsFound == true) || (TolSummary.CamSavedDimensionsFound == true))
            {
                // if any cam data exists force "user" selected
                _opts.ModelConfig.DimensionSelectOption = ToolOptionValues.EDimSelectOption.UserDefined;
            }
            FillFormInfo(_opts.ModelConfig.GenerateMode, TolSummary);
        }
        private void InfoDialog_VisibleChanged(object sender, EventArgs e)
        {
            // Only the hide transition is handled; showing the form leaves the stored position
            // alone.
            if(this.Visible == false)
            {
                int Left = 0;
                int Top = 0;
                // remember top, left corner anytime it disappears
                WindowsFormHelper.GetCurrentLocation(this, _toolCommandHandler.SEApplication, _DialogInfo.DialogFloating, ref Left, ref Top);
                _DialogInfo.Left = Left;
                _DialogInfo.Top = Top;
            }
        }

        #endregion

        private void btnAbort_Click(object sender, EventArgs e)
        {
            // Ends the command through the abort transition without flagging any post action.
            _toolCommandHandler.BehaviorHnd.SwitchState(BehaviorHandler.ESwitchTransition.S_E_ABORT, 0);
        }

        private void btnGenerateCAM_Click(object sender, EventArgs e)
        {
            // Differs from Abort only in setting DoPostAction first; the CAM model is not
            // generated inside this click.
            _toolCommandHandler.Parent.ToolPostActionInfo.DoPostAction = true;
            _toolCommandHandler.BehaviorHnd.SwitchState(BehaviorHandler.ESwitchTransition.S_E_ABORT, 0);
        }

        private void btnShowDialog_Click(object sender, EventArgs e)
        {
            // Passes the details command id as the argument of the choice transition.
            _toolCommandHandler.BehaviorHnd.SwitchState(BehaviorHandler.ESwitchTransition.S_E_CMD_choice, (int)CommandHandler.ECommandIDs.SHOW_CAMDIMENSIONS);
        }

        #region private methods
        private void InitForm(CamWorker.EModelGenerateMode GenMode)
        {
        #region init form elements > translate strings
            // Replaces the designer captions and tooltips and overwrites the option arrays in
            // place with translated texts.
            NLS nls = _toolCommandHandler.ToolNls;
            btnAbort.Text = nls.NLTranslate("InfoDialog", "ButtonAbort");
            btnGenerateCAM.Text = nls.NLTranslate("InfoDialog", "ButtonDoCAM");
            btnShowDialog.Text = nls.NLTranslate("InfoDialog", "ButtonShowDetails");
            toolTip1.SetToolTip(btnAbort, nls.NLTranslate("InfoDialog", "ButtonAbortTTip"));
            toolTip1.SetToolTip(btnGenerateCAM, nls.NLTranslate("InfoDialog", "ButtonDoCAMTTip"));
            toolTip1.SetToolTip(btnShowDialog, nls.NLTranslate("InfoDialog", "ButtonShowDetailsTTip"));
            
            _nlFalse = nls.NLTranslate("Messages", "False");
            _nlTrue = nls.NLTranslate("Messages", "True");
            _selectOptions[0] = nls.NLTranslate("Dialog", "SelectUser");
            _selectOptions[1] = nls.NLTranslate("Dialog", "SelectClass");
            _selectOptions[2] = nls.NLTranslate("Dialog", "SelectTol");
            _selectOptions[3] = nls.NLTranslate("Dialog", "SelectClassTol");
            _calculateOptions[0] = nls.NLTranslate("Dialog", "OptionNoOperation");
            _calculateOptions[1] = nls.NLTranslate("Dialog", "OptionMaximum");
            _calculateOptions[2] = nls.NLTranslate("Dialog", "OptionMean");
            _calculateOptions[3] = nls.NLTranslate("Dialog", "OptionMinimum");
            _calculateOptions[4] = nls.NLTranslate("Dialog", "OptionUser");
        #endregion
        }

        /// <summary>
        /// Status text: in-place mode shows offline or Teamcenter depending on the global TCOffline
        /// flag, any other mode shows unmanaged.
        /// </summary>
        private void FillFormInfo(CamWorker.EModelGenerateMode GenMode, ToleranceSummary TolSummary) 
        {
            if (GenMode == CamWorker.EModelGenerateMode.GenerateInPlace)
            {
                if (_opts.GlobalConfig.TCOffline == true)
                {
                    toolStripStatusLabel.Text = _toolCommandHandler.ToolNls.NLTranslate("Dialog", "StatusOffline");
                }
                else
                {
                    toolStripStatusLabel.Text = _toolCommandHandler.ToolNls.NLTranslate("Dialog", "StatusTeamcenter");
                }
            }
            else
            {
                toolStripStatusLabel.Text = _toolCommandHandler.ToolNls.NLTranslate("Dialog", "StatusUnmanaged");
            }
            // Checked after the block above, so for part-copy mode this text replaces the one set
            // there.
            if (GenMode == CamWorker.EModelGenerateMode.GenerateFromPartCopy)
            {
                toolStripStatusLabel.Text = _toolCommandHandler.ToolNls.NLTranslate("Dialog", "StatusPartCopy");
            }
            // Starting from empty keeps repeated calls from appending to old text.
            tbxInfo.Text = "";  // reset remaining info
            // With no possible dimensions a warning and a blank line come before the header.
            if (TolSummary.DimsPossibleCount == 0)
            {
                tbxInfo.Text += _toolCommandHandler.ToolNls.NLTranslate("Messages","NoDimensionsSelected")+Environment.NewLine+Environment.NewLine;
            }
            tbxInfo.Text += _toolCommandHandler.ToolNls.NLTranslate("InfoDialog", "InfoTextHeader",
                TolSummary.TotalTolerancesCount.ToString(),
                TolSummary.DimsPossibleCount.ToString());
            tbxInfo.Text += _toolCommandHandler.ToolNls.NLTranslate("InfoDialog", "InfoTextDims",
                TolSummary.DimsWithToleranceCount.ToString(),
                TolSummary.DimsWithClassCount.ToString(),
                TolSummary.DimsDrivingWithFormulaCount.ToString());
            // For example a DefaultCalculationType of value 2 picks the third entry, the
            // translated mean label; a saved operation in the summary replaces it.
            string operation = _calculateOptions[(int)_opts.ModelConfig.DefaultCalculationType];
            if (TolSummary.HasSavedOperation == true)
            {
                operation = _toolCommandHandler.ToolNls.NLTranslate("InfoDialog","InfoTextCalculationsSaved");
            }
            tbxInfo.Text += _toolCommandHandler.ToolNls.NLTranslate("InfoDialog", "InfoTextActions",
                operation,
                _selectOptions[(int)_opts.ModelConfig.DimensionSelectOption],
                BoolToNL(_opts.ModelConfig.ProcessSynchDimensions),
                _opts.ModelConfig.RoundLinToDecimals.ToString(),
                _opts.ModelConfig.RoundAngToDecimals.ToString());
        }

	    /// <summary>
	    /// Returns the words stored by InitForm, so it relies on InitForm having run.
	    /// </summary>
	    private string BoolToNL(bool value)
	    {
	        if (value == true)
	        {
	            return _nlTrue;
	        }
	        else
	        {
	            return _nlFalse;
	        }
	    }
        #endregion

    }
}
