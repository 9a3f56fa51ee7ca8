using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.IO;

using System.Windows.Forms;

using log4net;


using VALRETIA.Framework.Text;
using VALRETIA.ToolsBase;
using VALRETIA.SETool.CamModeler.CAM;

using SolidEdgeFramework_VALRETIA;
using SolidEdgeFrameworkSupport_VALRETIA;
using SolidEdgePart_VALRETIA;

using DevSuite = Qios.DevSuite;

namespace VALRETIA.SETool.CamModeler
{
    internal partial class MainForm : Form, IDialog
    {
        private readonly int _minWidth = 100;   // the minimal allowed width for this form
        private readonly int _minHeight = 100;  // the minimal allowed height for this form

        private bool _doInitColumns = true;
        private IDialog.DialogDisplayInformation _dialogInfo;
        private CommandHandler _toolCommandHandler;
        private MyProgramOptions _opts;

        private CamWorker _camWorker;       // die Klasse mit den CAM Routinen
        private Dictionary<string, ToleranceView> _tolViews;    // die Hauptliste aller Toleranzen
        private ToleranceListView TolerancesListView;
        private bool _formDataLoaded;
        private bool _initComboCalculation;
        private ListViewItem _lvSelectedItem;
        private bool _initializingForm;
        private bool _doInitRows;

        private static readonly log4net.ILog _logger =
                                      log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType);

        #region --------------------   Parameter Set/Get   ---------------------
        /*************************************************************************/
        /// <summary>
        /// Setting all parameters after form was created.
        /// </summary>
        /// <param name="CHandler">the command handler of this command</param>
        /// <param name="DInfo">the InfoHolder for this dialog</param>
        public void SetDialogInfo(CommandHandler CHandler, IDialog.DialogDisplayInformation DInfo)
        {
            _toolCommandHandler = CHandler;
            _dialogInfo = DInfo;
            //
            if (DInfo.Width < _minWidth)
                DInfo.Width = _minWidth;
            //
            if (DInfo.Height < _minHeight)
                DInfo.Height = _minHeight;
            //
            _opts = _toolCommandHandler.ToolOptions as MyProgramOptions;
        }

        /// <summary>
        /// Gets the dialog info.
        /// </summary>
        /// <param name="CHandler">the command handler of this command</param>
        /// <returns></returns>
        public IDialog.DialogDisplayInformation GetDialogInfo(CommandHandler CHandler)
        {
            return _dialogInfo;
        }

        /// <summary>
        /// Refills the form with the current model configuration.
        /// </summary>
        public void UpdateFormDisplay()
        {
            FillFormInfo(_opts.ModelConfig.GenerateMode, _opts.ModelConfig.WorkspaceName);
        }
        #endregion
        #region ------------------------   form events   -----------------------
        /*************************************************************************/
        /// <summary>
        /// Initializes a new instance of the <see cref="MainForm"/> class.
        /// </summary>
        public MainForm()
        {
            this.InitializeComponent();
        }
        /*************************************************************************/
        /// <summary>
        /// Loads all the strings and initializes the view
        /// </summary>
        private void FrmMain_Load(object sender, EventArgs e)
        {
            this.TolerancesListView = new ToleranceListView(this.listViewNF1);
            this.Text = _toolCommandHandler.CmdDefinition.CommandText;
            _camWorker = VALRETIATool.CamModelWorker;
            _tolViews = _camWorker.GenerateToleranceViews();
            _camWorker.EnableAllPossibleTolerances(_tolViews);
            InitForm(_opts.ModelConfig.GenerateMode);
            int left = _dialogInfo.Left;    // to reset to working rectangle - might be that the whole box display is not within the working rectangle
            int top = _dialogInfo.Top;      // to reset to working rectangle - might be that the whole box display is not within the working rectangle
            WindowsFormHelper.SetFormMode(this, _toolCommandHandler.SEApplication, false, _dialogInfo.DialogFloating, ref left, ref top);
            _dialogInfo.Left = left;         // remember the actual position
            _dialogInfo.Top = top;           // remember the actual position
            // set to stored size
            this.Width = _dialogInfo.Width;
            this.Height = _dialogInfo.Height;
            //
            FillFormInfo(_opts.ModelConfig.GenerateMode, _opts.ModelConfig.WorkspaceName);
            _formDataLoaded = true;
        }
        /*************************************************************************/
        /// <summary>
        /// Remembers position and size of the dialog and switches the behaviour on closing.
        /// </summary>
        private void FrmMain_FormClosing(object sender, FormClosingEventArgs e)
        {
            int left = 0;
            int top = 0;
            WindowsFormHelper.GetCurrentLocation(this, _toolCommandHandler.SEApplication, _dialogInfo.DialogFloating, ref left, ref top);
            _dialogInfo.Left = left;        // remember the position
            _dialogInfo.Top = top;          // remember the position
            _dialogInfo.Width = this.Width;
            _dialogInfo.Height = this.Height;
            _toolCommandHandler.BehaviorHnd.SwitchState(BehaviorHandler.ESwitchTransition.CloseDialog, 0);
        }
        /*************************************************************************/
        /// <summary>
        /// Handles the ResizeEnd event of the FrmMain control.
        /// Resize the list view
        /// </summary>
        /// <param name="sender">The source of the event.</param>
        /// <param name="e">The <see cref="EventArgs"/> instance containing the event data.</param>
        private void FrmMain_ResizeEnd(object sender, EventArgs e)
        {
            this.listViewNF1.Height = this.statusStripMainForm.Top - this.listViewNF1.Top;
        }
        /*************************************************************************/
        /// <summary>
        /// Handles the VisibleChanged event of the MainForm control.
        /// </summary>
        /// <param name="sender">The source of the event.</param>
        /// <param name="e">The <see cref="EventArgs"/> instance containing the event data.</param>
        private void FrmMain_VisibleChanged(object sender, EventArgs e)
        {
            if (this.Visible)
            {
                if (!_formDataLoaded)
                {
                    FillFormInfo(_opts.ModelConfig.GenerateMode, _opts.ModelConfig.WorkspaceName);
                    _formDataLoaded = true;
                }
                //
                this.listViewNF1.Height = this.statusStripMainForm.Top - this.listViewNF1.Top;

                // this makes SmallIcon refresh, or dialog is not display until first "mouse over"
                this.PerformLayout();
                this.qRibbonCAMModel.ResumeLayout(false);
                this.qRibbonCAMModel.Refresh();
            }
            else
            {
                int left = 0;           // to reset to working rectangle - might be that the whole box display is not within the working rectangle
                int top = 0;            // to reset to working rectangle - might be that the whole box display is not within the working rectangle
                WindowsFormHelper.GetCurrentLocation(this, _toolCommandHandler.SEApplication, _dialogInfo.DialogFloating, ref left, ref top);
                _dialogInfo.Left = left;        // remember the position
                _dialogInfo.Top = top;          // remember the position
                _dialogInfo.Width = this.Width;
                _dialogInfo.Height = this.Height;
            }
        }
        #endregion
        #region ------------------------   ribbon events   ---------------------
        /*************************************************************************/
        private void QRibbonItemScanDim_ItemActivated(object sender, DevSuite.Components.QCompositeEventArgs e)
        {
            FillListView(true);
            this.qRibbonPageSave.Enabled = true;
        }
        /*************************************************************************/
        /// <summary>
        /// Asks the user whether individual changes may be overwritten.
        /// </summary>
        /// <param name="opts">The options.</param>
        /// <param name="tolDict">The tolerance views.</param>
        /// <param name="newSelectOption">The new select option.</param>
        /// <returns>true, if the change may be performed</returns>
        private bool AskUserChangeOverwrite(MyProgramOptions opts, Dictionary<string, ToleranceView> tolDict, ToolOptionValues.EDimSelectOption newSelectOption)
        {
            if (opts.ModelConfig.DimensionSelectOption != ToolOptionValues.EDimSelectOption.UserDefined && !ToleranceViewQuery.FindIfDifferentCalcTypesExist(tolDict))
            {
                return true;
            }
            return MessageBox.Show(_toolCommandHandler.ToolNls.NLTranslate("Messages", "AskOverwriteUserChanges"), "CAM Modeler", MessageBoxButtons.YesNo, MessageBoxIcon.Question) == DialogResult.Yes;
        }
        /*************************************************************************/
        /// <summary>
        /// Handles the Click event of the qRibbonItemCheckClassAndTol control.
        /// </summary>
        /// <param name="sender">The source of the event.</param>
        /// <param name="e">The <see cref="DevSuite.Components.QCompositeEventArgs"/> instance containing the event data.</param>
        private void qRibbonItemCheckClassAndTol_ItemActivated(object sender, DevSuite.Components.QCompositeEventArgs e)
        {
            if (AskUserChangeOverwrite(_opts, _tolViews, ToolOptionValues.EDimSelectOption.SelectDimsWithClassAndTol))
            {
                _opts.ModelConfig.DimensionSelectOption = ToolOptionValues.EDimSelectOption.SelectDimsWithClassAndTol;
                UpdateSelectionsFormAndList();
            }
        }
        /*************************************************************************/
        /// <summary>
        /// Handles the CheckedChanged event of the qRibbonItemCheckTol control.
        /// </summary>
        /// <param name="sender">The source of the event.</param>
        /// <param name="e">The <see cref="DevSuite.Components.QCompositeEventArgs"/> instance containing the event data.</param>
        private void qRibbonItemCheckTol_ItemActivated(object sender, DevSuite.Components.QCompositeEventArgs e)
        {
            if (AskUserChangeOverwrite(_opts, _tolViews, ToolOptionValues.EDimSelectOption.SelectDimsWithTolerance))
            {
                _opts.ModelConfig.DimensionSelectOption = ToolOptionValues.EDimSelectOption.SelectDimsWithTolerance;
                UpdateSelectionsFormAndList();
            }
        }
        /*************************************************************************/
        /// <summary>
        /// Handles the ItemActivated event of the qRibbonItemCheckClass control.
        /// </summary>
        /// <param name="sender">The source of the event.</param>
        /// <param name="e">The <see cref="DevSuite.Components.QCompositeEventArgs"/> instance containing the event data.</param>
        private void qRibbonItemCheckClass_ItemActivated(object sender, DevSuite.Components.QCompositeEventArgs e)
        {
            if (AskUserChangeOverwrite(_opts, _tolViews, ToolOptionValues.EDimSelectOption.SelectDimsWithClass))
            {
                _opts.ModelConfig.DimensionSelectOption = ToolOptionValues.EDimSelectOption.SelectDimsWithClass;
                UpdateSelectionsFormAndList();
            }
        }
        /*************************************************************************/
        /// <summary>
        /// Updates the selections form and list.
        /// </summary>
        private void UpdateSelectionsFormAndList()
        {
            this.SetFilterOptionChecks(_opts.ModelConfig.DimensionSelectOption);                // set Radio buttons
            if (ToleranceViewQuery.FindIfDifferentCalcTypesExist(_tolViews))
            {
                this.SetCalcOptionChecks(ToolOptionValues.ETypeOfCalculation.user);
            }
            _doInitRows = true;
            _camWorker.EnableAllPossibleTolerances(_tolViews);
            if (!_opts.PrivateConfig.ShowAllDimensions)
            {
                this.FillListView(false);   // reallocate all items and subitems
            }
            else
            {
                TolerancesListView.SetLineSelections(_tolViews, _opts.ModelConfig.DimensionSelectOption);   // reallocate selection and calculation options only
            }
            TolerancesListView.UpdateAllCells(_tolViews);         // update text and cell coloring
            _doInitRows = false;
        }
        /*************************************************************************/
        /// <summary>
        /// Handles the CheckedChanged event of the qRibbonItemCheckClear control.
        /// </summary>
        /// <param name="sender">The source of the event.</param>
        /// <param name="e">The <see cref="DevSuite.Components.QCompositeEventArgs"/> instance containing the event data.</param>
        private void qRibbonItemCheckClear_ItemActivated(object sender, DevSuite.Components.QCompositeEventArgs e)
        {
            _opts.ModelConfig.DimensionSelectOption = ToolOptionValues.EDimSelectOption.UserDefined;
            _camWorker.DisableAllTolerances(_tolViews);
            SetFilterOptionChecks(_opts.ModelConfig.DimensionSelectOption);                // set Radio buttons
            _doInitRows = true;
            TolerancesListView.SetLineSelections(_tolViews, _opts.ModelConfig.DimensionSelectOption);   // reallocate selection and calculation options only
            _doInitRows = false;
        }
        /*************************************************************************/
        /// <summary>
        /// Sets the maximum calculation for all dimensions.
        /// </summary>
        private void RadioButtonMax_Click(object sender, EventArgs e)
        {
            if (AskUserChangeOverwrite(_opts, _tolViews, _opts.ModelConfig.DimensionSelectOption))
            {
                _opts.ModelConfig.DefaultCalculationType = ToolOptionValues.ETypeOfCalculation.maxCalc;
                _camWorker.CalculateSummaryMethod = CamWorker.ECalcSummaryMethod.maximum;
                this.qCompositeTextResultFile.Title = this._camWorker.CamFileOptions.TargetFileName;
                _camWorker.ChangeTolerancesCalcType(_opts.ModelConfig.DefaultCalculationType);
                this.FillListView(true);       // reallocate all items and subitems
                this.SetCalcOptionChecks(_opts.ModelConfig.DefaultCalculationType);
            }
        }
        /*************************************************************************/
        /// <summary>
        /// Sets the mean calculation for all dimensions.
        /// </summary>
        private void RadioButtonMittel_Click(object sender, EventArgs e)
        {
            if (AskUserChangeOverwrite(_opts, _tolViews, _opts.ModelConfig.DimensionSelectOption))
            {
                _opts.ModelConfig.DefaultCalculationType = ToolOptionValues.ETypeOfCalculation.meanCalc;
                _camWorker.CalculateSummaryMethod = CamWorker.ECalcSummaryMethod.mean;
                this.qCompositeTextResultFile.Title = this._camWorker.CamFileOptions.TargetFileName;
                _camWorker.ChangeTolerancesCalcType(_opts.ModelConfig.DefaultCalculationType);
                this.FillListView(true);       // reallocate all items and subitems
                this.SetCalcOptionChecks(_opts.ModelConfig.DefaultCalculationType);
            }
        }
        /*************************************************************************/
        /// <summary>
        /// Sets the minimum calculation for all dimensions.
        /// </summary>
        private void RadioButtonMin_Click(object sender, EventArgs e)
        {
            if (AskUserChangeOverwrite(_opts, _tolViews, _opts.ModelConfig.DimensionSelectOption))
            {
                _opts.ModelConfig.DefaultCalculationType = ToolOptionValues.ETypeOfCalculation.minCalc;
                _camWorker.CalculateSummaryMethod = CamWorker.ECalcSummaryMethod.minimum;
                this.qCompositeTextResultFile.Title = this._camWorker.CamFileOptions.TargetFileName;
                _camWorker.ChangeTolerancesCalcType(_opts.ModelConfig.DefaultCalculationType);
                this.FillListView(true);       // reallocate all items and subitems
                this.SetCalcOptionChecks(_opts.ModelConfig.DefaultCalculationType);
            }
        }
        /*************************************************************************/
        /// <summary>
        /// Sets no calculation for all dimensions.
        /// </summary>
        private void RadioButtonNOP_Click(object sender, EventArgs e)
        {
            if (AskUserChangeOverwrite(_opts, _tolViews, _opts.ModelConfig.DimensionSelectOption))
            {
                _opts.ModelConfig.DefaultCalculationType = ToolOptionValues.ETypeOfCalculation.noCalc;
                _camWorker.CalculateSummaryMethod = CamWorker.ECalcSummaryMethod.mixed;
                this.qCompositeTextResultFile.Title = this._camWorker.CamFileOptions.TargetFileName;
                _camWorker.ChangeTolerancesCalcType(_opts.ModelConfig.DefaultCalculationType);
                this.FillListView(true);       // reallocate all items and subitems
                this.SetCalcOptionChecks(_opts.ModelConfig.DefaultCalculationType);
            }
        }
        private void QRibbonGotoExportTab_ItemActivated(object sender, DevSuite.Components.QCompositeEventArgs e)
        {
            this.qRibbonCAMModel.ActivateNextTabPage(false);
        }
        /*************************************************************************/
        /// <summary>
        /// Handles the ColumnWidthChanged event of the ListViewNF1 control.
        /// do not react in "initialize" mode
        /// </summary>
        /// <param name="sender">The source of the event.</param>
        /// <param name="e">The <see cref="ColumnWidthChangedEventArgs"/> instance containing the event data.</param>
        private void ListViewNF1_ColumnWidthChanged(object sender, ColumnWidthChangedEventArgs e)
        {
            if (_doInitColumns == false)
            {
                this.StoreCurrentColumnWidths();
            }
        }
        /*************************************************************************/
        /// <summary>
        /// Handles the ItemChecked event of the ListViewNotFlickered control.
        /// </summary>
        /// <param name="sender">The source of the event.</param>
        /// <param name="e">The <see cref="ItemCheckedEventArgs"/> instance containing the event data.</param>
        private void ListViewNF1_ItemChecked(object sender, ItemCheckedEventArgs e)
        {
            if (_doInitRows)
            {
                return;
            }

            if (_camWorker.IsCAMModel || !_tolViews[e.Item.Tag.ToString()].IsCamUsable || _tolViews[e.Item.Tag.ToString()].HasError)
            {
                e.Item.BackColor = this.TolerancesListView.UnselectedBackColor;
                e.Item.Checked = false;
            }
        }
        /*************************************************************************/
        /// <summary>
        /// Handles the ItemCheck event of the ListViewNF1 control.
        /// disable clicks on rows with no CAM dimension
        /// </summary>
        /// <param name="sender">The source of the event.</param>
        /// <param name="e">The <see cref="ItemCheckEventArgs"/> instance containing the event data.</param>
        private void ListViewNF1_ItemCheck(object sender, ItemCheckEventArgs e)
        {
            if (_doInitRows)
            {
                return;
            }
            ListViewItem lvItem = listViewNF1.Items[e.Index];

            if (!_camWorker.IsCAMModel && _tolViews[lvItem.Tag.ToString()].IsCamUsable && !_tolViews[lvItem.Tag.ToString()].HasError)
            {
                if (_opts.ModelConfig.DimensionSelectOption != ToolOptionValues.EDimSelectOption.UserDefined)
                {
                    _opts.ModelConfig.DimensionSelectOption = ToolOptionValues.EDimSelectOption.UserDefined;
                    this.SetFilterOptionChecks(_opts.ModelConfig.DimensionSelectOption);                // set Radio buttons
                }

                switch (e.CurrentValue)
                {
                    case CheckState.Checked:
                        lvItem.BackColor = this.TolerancesListView.UnselectedBackColor;
                        _tolViews[lvItem.Tag.ToString()].IsSelected = false;
                        _tolViews[lvItem.Tag.ToString()].CalculationOption = ToolOptionValues.ETypeOfCalculation.noCalc;
                        break;
                    case CheckState.Unchecked:
                        lvItem.BackColor = this.TolerancesListView.SelectedBackColor;
                        _tolViews[lvItem.Tag.ToString()].IsSelected = true;
                        _tolViews[lvItem.Tag.ToString()].CalculationOption = _opts.ModelConfig.DefaultCalculationType;
                        break;
                    case CheckState.Indeterminate:
                        break;
                    default:
                        break;
                }

                TolerancesListView.UpdateCell(_tolViews, lvItem);
            }
        }
        /*************************************************************************/
        /// <summary>
        /// Handle mouse events in listview
        /// </summary>
        /// <param name="sender">The source of the event.</param>
        /// <param name="e">The <see cref="MouseEventArgs"/> instance containing the event data.</param>
        private void ListViewNF1_MouseUp(object sender, MouseEventArgs e)
        {
            try
            {
                _lvSelectedItem = null;
                _lvSelectedItem = listViewNF1.GetItemAt(e.X, e.Y);           // which item was addressed

                // visible combobox list to change calc options of one row only
                if (_lvSelectedItem != null && _tolViews[_lvSelectedItem.Tag.ToString()].IsCamUsable)
                {
                    // ok this is the only cell to update, but i do it every time can't be much overhead
                    int cell5x = listViewNF1.Columns[0].Width + listViewNF1.Columns[1].Width + listViewNF1.Columns[2].Width +
                        listViewNF1.Columns[3].Width + listViewNF1.Columns[4].Width + listViewNF1.Columns[5].Width;
                    int cell6x = cell5x + listViewNF1.Columns[6].Width;

                    if ((0 != _lvSelectedItem.SubItems[4].Text.CompareTo(string.Empty)) && (0 != _lvSelectedItem.SubItems[5].Text.CompareTo(string.Empty)))
                    {
                        if (e.X >= cell5x && e.X < cell6x)
                        {
                            System.Drawing.Rectangle rec = _lvSelectedItem.Bounds;

                            if ((rec.Left + listViewNF1.Columns[6].Width) < 0)
                            {
                                this.cboListView.Visible = false;
                                return;             // out of window
                            }
                            else if (rec.Left < 0)           // line horizontally scrolled
                            {
                                if ((rec.Left + listViewNF1.Columns[6].Width) > listViewNF1.Width)
                                {
                                    rec.Width = listViewNF1.Width;
                                    rec.X = cell5x;
                                }
                                else
                                {
                                    rec.Width = listViewNF1.Columns[6].Width + rec.Left;
                                    rec.X = cell5x;
                                }
                            }
                            else
                            {
                                rec.Width = listViewNF1.Columns[6].Width;
                                rec.X = cell5x;
                            }

                            rec.Y += listViewNF1.Top;
                            rec.X += listViewNF1.Left;
                            this.cboListView.Bounds = rec;
                            this.cboListView.Visible = true;
                            this.cboListView.BringToFront();
                            this.cboListView.Focus();
                        }
                        else
                        {
                            this.cboListView.Visible = false;
                        }
                    }
                    else
                    {
                        this.cboListView.Visible = false;
                    }
                }
                else
                {
                    this.cboListView.Visible = false;
                }
            }
            catch (Exception)
            {
                this.cboListView.Visible = false;
            }
        }
        /*************************************************************************/
        /// <summary>
        /// Handles the ItemSelectionChanged event of the ListViewNF1 control.
        /// </summary>
        /// <param name="sender">The source of the event.</param>
        /// <param name="e">The <see cref="ListViewItemSelectionChangedEventArgs"/> instance containing the event data.</param>
        private void ListViewNF1_ItemSelectionChanged(object sender, ListViewItemSelectionChangedEventArgs e)
        {
            int selectedIndex = -1;
            if ((sender as ListViewNF).SelectedIndices.Count > 0)
                selectedIndex = (sender as ListViewNF).SelectedIndices[0];
            if (selectedIndex >= 0)
            {
                SEHighlight highlight = ((_toolCommandHandler.BehaviorHnd.ToolCommandBehavior) as ToolBehavior_CamForm).Highlight;
                ToleranceView tolView = _tolViews[this.listViewNF1.Items[selectedIndex].Tag.ToString()];
                highlight.HideHighlight();

                SolidEdgeFrameworkSupport_VALRETIA.Dimension foundDimension = CamWorker.GetDimByName(tolView.Name);
                if (tolView.IsPMI)
                {
                    highlight.AddHighlight(foundDimension, true);
                }
                else
                {
                    highlight.AddHighlight(foundDimension);
                }
            }
        }
        /*************************************************************************/
        /// <summary>
        /// Handles the SelectedIndexChanged event of the ComboListView control.
        /// </summary>
        /// <param name="sender">The source of the event.</param>
        /// <param name="e">The <see cref="EventArgs"/> instance containing the event data.</param>
        private void ComboListView_SelectedIndexChanged(object sender, EventArgs e)
        {
            if (_lvSelectedItem == null)
            {
                return;
            }
            if(this._initComboCalculation)
            {
                this._initComboCalculation = false;
                return;
            }

            int index = this.cboListView.SelectedIndex;
            _camWorker.CalculateSummaryMethod = CamWorker.ECalcSummaryMethod.mixed;
            this.radioButtonNOP.Checked = false;
            this.radioButtonMax.Checked = false;
            this.radioButtonMin.Checked = false;
            this.radioButtonMittel.Checked = false;
            this.qCompositeTextResultFile.Title = this._camWorker.CamFileOptions.TargetFileName;

            _lvSelectedItem.Checked = true;        // see event ItemChecked (). bug, dirty flag set only
            _tolViews[_lvSelectedItem.Tag.ToString()].CalculationOption = (ToolOptionValues.ETypeOfCalculation)index;
            _tolViews[_lvSelectedItem.Tag.ToString()] = new ToleranceView(_tolViews[_lvSelectedItem.Tag.ToString()]); //force a copy, reevaluate isdirty with calc change

            TolerancesListView.UpdateCell(_tolViews, _lvSelectedItem);
            this.cboListView.Hide();
        }
        /*************************************************************************/
        /// <summary>
        /// Handles the ItemActivated event of the qRibbonFloat control.
        /// </summary>
        /// <param name="sender">The source of the event.</param>
        /// <param name="e">The <see cref="DevSuite.Components.QCompositeEventArgs"/> instance containing the event data.</param>
        private void QRibbonFloat_ItemActivated(object sender, DevSuite.Components.QCompositeEventArgs e)
        {
            this.qRibbonFloat.Checked = !this.qRibbonFloat.Checked;
            _dialogInfo.DialogFloating = !this.qRibbonFloat.Checked;
            int left = _dialogInfo.Left;    // to reset to working rectangle - might be that the whole box display is not within the working rectangle
            int top = _dialogInfo.Top;      // to reset to working rectangle - might be that the whole box display is not within the working rectangle
            WindowsFormHelper.SetFormMode(this, _toolCommandHandler.SEApplication, true, _dialogInfo.DialogFloating, ref left, ref top);
            _dialogInfo.Left = left;         // remember the actual position
            _dialogInfo.Top = top;           // remember the actual position
            _dialogInfo.Width = this.Width;
            _dialogInfo.Height = this.Height;

            if (_opts.PrivateConfig.FormFloating)
                this.qRibbonFloat.ToolTipText = _toolCommandHandler.ToolNls.NLTranslate("Dialog", "WindowBind");
            else
                this.qRibbonFloat.ToolTipText = _toolCommandHandler.ToolNls.NLTranslate("Dialog", "WindowUnbind");
        }
        /*************************************************************************/
        /// <summary>
        /// Handles the CheckedChanged event of the cbxDoSynch control.
        /// </summary>
        /// <param name="sender">The source of the event.</param>
        /// <param name="e">The <see cref="EventArgs"/> instance containing the event data.</param>
        private void CheckDoSynch_CheckedChanged(object sender, EventArgs e)
        {
            if (_initializingForm)
            {
                return;
            }
            _opts.ModelConfig.ProcessSynchDimensions = this.cbxDoSynch.Checked;
            this.FillListView(true);       // reallocate all items and subitems
            this.SetRibbonEnablement(_opts.ModelConfig.GenerateMode, _camWorker);
        }
        /*************************************************************************/
        /// <summary>
        /// Handles the CheckedChanged event of the cbxShowAllDims control.
        /// </summary>
        /// <param name="sender">The source of the event.</param>
        /// <param name="e">The <see cref="EventArgs"/> instance containing the event data.</param>
        private void CheckShowAllDims_CheckedChanged(object sender, EventArgs e)
        {
            if (_initializingForm)
            {
                return;
            }

            _opts.PrivateConfig.ShowAllDimensions = this.cbxShowAllDims.Checked;
            FillListView(true);       // reallocate all items and subitems
            this.SetRibbonEnablement(_opts.ModelConfig.GenerateMode, _camWorker);
        }
        /*************************************************************************/
        /// <summary>
        /// Handles the CheckedChanged event of the cbxShowUnits control.
        /// </summary>
        /// <param name="sender">The source of the event.</param>
        /// <param name="e">The <see cref="EventArgs"/> instance containing the event data.</param>
        private void CheckShowUnits_CheckedChanged(object sender, EventArgs e)
        {
            if (this._initializingForm)
            {
                return;
            }

            this._opts.PrivateConfig.ShowUnits = this.cbxShowUnits.Checked;
            this.FillListView(true);       // reallocate all items and subitems
        }
        /*************************************************************************/
        /// <summary>
        /// Switches between small and large icons in the list view.
        /// </summary>
        private void CheckIconSize_CheckedChanged(object sender, EventArgs e)
        {
            if (this.cbxIconSize.Checked)
            {
                this.listViewNF1.SmallImageList = this.imageList32;
            }
            else
            {
                this.listViewNF1.SmallImageList = this.imageList24;
            }
        }
        /*************************************************************************/
        /// <summary>
        /// Handles the SelectedIndexChanged event of the RibbonInputBoxLinPrec controlInputBox control.
        /// </summary>
        /// <param name="sender">The source of the event.</param>
        /// <param name="e">The <see cref="EventArgs" /> instance containing the event data.</param>
        private void QRibbonInputBoxLinPrec_InputBox_SelectedIndexChanged(object sender, EventArgs e)
        {
            if (this._initializingForm)
            {
                return;
            }

            this._opts.PrivateConfig.LengthDecimalCount = this.qRibbonInputBoxLinPrec.InputBox.SelectedIndex;
            this.FillListView(true);       // reallocate all items and subitems
        }
        /*************************************************************************/
        /// <summary>
        /// Handles the SelectedIndexChanged event of the RibbonInputBoxLinTolPrec controlInputBox control.
        /// </summary>
        /// <param name="sender">The source of the event.</param>
        /// <param name="e">The <see cref="EventArgs" /> instance containing the event data.</param>
        private void QRibbonInputBoxLinTolPrec_InputBox_SelectedIndexChanged(object sender, EventArgs e)
        {
            if (this._initializingForm)
            {
                return;
            }

            this._opts.PrivateConfig.LengthToleranceDecimalCount = this.qRibbonInputBoxLinTolPrec.InputBox.SelectedIndex;
            this.FillListView(true);       // reallocate all items and subitems
        }
        /*************************************************************************/
        /// <summary>
        /// Handles the SelectedIndexChanged event of the RibbonInputBoxAngPrec controlInputBox control.
        /// </summary>
        /// <param name="sender">The source of the event.</param>
        /// <param name="e">The <see cref="EventArgs" /> instance containing the event data.</param>
        private void QRibbonInputBoxAngPrec_InputBox_SelectedIndexChanged(object sender, EventArgs e)
        {
            if (this._initializingForm)
            {
                return;
            }

            this._opts.PrivateConfig.AngleDecimalCount = this.qRibbonInputBoxAngPrec.InputBox.SelectedIndex;
            this.FillListView(true);       // reallocate all items and subitems
        }
        /*************************************************************************/
        /// <summary>
        /// Handles the SelectedIndexChanged event of the RibbonInputBoxAngTolPrec controlInputBox control.
        /// </summary>
        /// <param name="sender">The source of the event.</param>
        /// <param name="e">The <see cref="EventArgs" /> instance containing the event data.</param>
        private void QRibbonInputBoxAngTolPrec_InputBox_SelectedIndexChanged(object sender, EventArgs e)
        {
            if (this._initializingForm)
            {
                return;
            }

            this._opts.PrivateConfig.AngleToleranceDecimalCount = this.qRibbonInputBoxAngTolPrec.InputBox.SelectedIndex;
            this.FillListView(true);       // reallocate all items and subitems
        }
        /*************************************************************************/
        /// <summary>
        /// Handles the SelectedIndexChanged event of the RibbonInputBoxOutLinPrec controlInputBox control.
        /// </summary>
        /// <param name="sender">The source of the event.</param>
        /// <param name="e">The <see cref="EventArgs" /> instance containing the event data.</param>
        private void QRibbonInputBoxOutLinPrec_InputBox_SelectedIndexChanged(object sender, EventArgs e)
        {
            if (this._initializingForm)
            {
                return;
            }

            this._opts.ModelConfig.RoundLinToDecimals = this.qRibbonInputBoxOutLinPrec.InputBox.SelectedIndex;
            this._camWorker.UpdateAllCamActions();
            this.FillListView(true);       // reallocate all items and subitems
        }
        /*************************************************************************/
        /// <summary>
        /// Handles the SelectedIndexChanged event of the RibbonInputBoxOutAngPrec controlInputBox control.
        /// </summary>
        /// <param name="sender">The source of the event.</param>
        /// <param name="e">The <see cref="EventArgs" /> instance containing the event data.</param>
        private void QRibbonInputBoxOutAngPrec_InputBox_SelectedIndexChanged(object sender, EventArgs e)
        {
            if (this._initializingForm)
            {
                return;
            }

            this._opts.ModelConfig.RoundAngToDecimals = this.qRibbonInputBoxOutAngPrec.InputBox.SelectedIndex;
            this._camWorker.UpdateAllCamActions();
            this.FillListView(true);       // reallocate all items and subitems
        }
        private void QRibbonItemSaveModel_ItemActivated(object sender, DevSuite.Components.QCompositeEventArgs e)
        {


            if (this._camWorker.UsableTolerancesCount == 0)
            {
                MessageBox.Show(_toolCommandHandler.ToolNls.NLTranslate("Messages", "NoDimensionsSelected"), "CAM Modeler", MessageBoxButtons.OK, MessageBoxIcon.Information);
                return;
            }

            _formDataLoaded = false;
            Hide();
            _toolCommandHandler.Parent.ToolPostActionInfo.DoPostAction = true;

            // Stop the command
            _toolCommandHandler.Parent.TerminateCommand();
        }
        private void QRibbonItemPerform_ItemActivated(object sender, DevSuite.Components.QCompositeEventArgs e)
        {
            if (ToleranceViewQuery.GetCamSelectedCount(_tolViews) == 0)
            {
                MessageBox.Show(_toolCommandHandler.ToolNls.NLTranslate("Messages", "NoDimensionsSelected"), "CAM Modeler", MessageBoxButtons.OK, MessageBoxIcon.Information);
            }
            else
            {
                if (_camWorker.SetCamValues())
                {
                    FillListView(true);       // reallocate all items and subitems
                    this.SetFilterOptionChecks(_opts.ModelConfig.DimensionSelectOption);
                    this.SetRibbonEnablement(_opts.ModelConfig.GenerateMode, _camWorker);
                }
                else
                {
                    MessageBox.Show(_toolCommandHandler.ToolNls.NLTranslate("Messages", "FailedSetCamValues"), "CAM Modeler", MessageBoxButtons.OK, MessageBoxIcon.Error);
                    SetRibbonEnablement(CamWorker.EModelGenerateMode.GenerateUndefined, _camWorker);
                }
            }
        }
        /*************************************************************************/
        /// <summary>
        /// Handles the Click event of the pbRestore control.
        /// </summary>
        /// <param name="sender">The source of the event.</param>
        /// <param name="e">The <see cref="EventArgs"/> instance containing the event data.</param>
        private void QRibbonItemRestore_ItemActivated(object sender, DevSuite.Components.QCompositeEventArgs e)
        {
            if (_camWorker.SetNominalValues() == true)
            {
                _opts.ModelConfig.InitFromGlobal(_opts.GlobalConfig);      // after CAM actions are set - reload defaults to models defaults
                FillListView(true);       // reallocate all items and subitems
                this.SetFilterOptionChecks(_opts.ModelConfig.DimensionSelectOption);
                this.SetRibbonEnablement(_opts.ModelConfig.GenerateMode, _camWorker);

            }
            else
            {
                MessageBox.Show(_toolCommandHandler.ToolNls.NLTranslate("Messages", "FailedSetNominalValues"), "CAM Modeler", MessageBoxButtons.OK, MessageBoxIcon.Warning);
                SetRibbonEnablement(CamWorker.EModelGenerateMode.GenerateUndefined, _camWorker);
            }
        }

        private void QRibbonItemSaveCalculations_ItemActivated(object sender, DevSuite.Components.QCompositeEventArgs e)
        {
            if (!_camWorker.SaveCalculateInfos())
            {
                MessageBox.Show(_toolCommandHandler.ToolNls.NLTranslate("Messages", "FailedSetNominalValues"), "CAM Modeler", MessageBoxButtons.OK, MessageBoxIcon.Warning);
                SetRibbonEnablement(CamWorker.EModelGenerateMode.GenerateUndefined, _camWorker);
            }
            FillListView(true);       // reallocate all items and subitems
            this.SetFilterOptionChecks(_opts.ModelConfig.DimensionSelectOption);
            this.SetRibbonEnablement(_opts.ModelConfig.GenerateMode, _camWorker);
        }

        private void QRibbonItemClearCalculations_ItemActivated(object sender, DevSuite.Components.QCompositeEventArgs e)
        {
            _camWorker.ClearCalculateInfos();
            _opts.ModelConfig.InitFromGlobal(_opts.GlobalConfig);      // after CAM actions are set - reload defaults to models defaults
            _camWorker.ChangeTolerancesCalcType(_opts.ModelConfig.DefaultCalculationType);
            FillListView(true);       // reallocate all items and subitems
            this.SetFilterOptionChecks(_opts.ModelConfig.DimensionSelectOption);
            this.SetRibbonEnablement(_opts.ModelConfig.GenerateMode, _camWorker);
        }
        /*************************************************************************/
        /// <summary>
        /// Handles the CheckedChanged event of the cbxSourcePath control.
        /// </summary>
        /// <param name="sender">The source of the event.</param>
        /// <param name="e">The <see cref="EventArgs"/> instance containing the event data.</param>
        private void CheckSaveToSourcePath_CheckedChanged(object sender, EventArgs e)
        {

            _opts.ModelConfig.UserDefinedPath = !this.cbxSaveToSamePath.Checked;
            if (this.cbxSaveToSamePath.Checked)
            {
                this.tbxOutPath.Text = ((SolidEdgePart_VALRETIA.PartDocument)VALRETIATool.SEApplication.ActiveDocument).Path;
                this.tbxOutPath.Enabled = false;
                this.qBtnSearchFolder.Enabled = false;
            }
            else
            {
                this.tbxOutPath.Text = this._opts.ModelConfig.OutFilePath;
                this.tbxOutPath.Enabled = true;
                this.qBtnSearchFolder.Enabled = true;
            }
            this.toolTip1.SetToolTip(this.cbxSaveToSamePath, _toolCommandHandler.ToolNls.NLTranslate("Dialog", "DirectoryTooTip", this.tbxOutPath.Text));
            _camWorker.CamFileOptions.SetTargetPath(this._opts.ModelConfig.UserDefinedPath, this._opts.ModelConfig.OutFilePath);
        }
        /*************************************************************************/
        /// <summary>
        /// Handles the ItemActivated event of the qBtnSearchFolder control.
        /// </summary>
        /// <param name="sender">The source of the event.</param>
        /// <param name="e">The <see cref="DevSuite.Components.QCompositeEventArgs"/> instance containing the event data.</param>
        private void QBtnSearchFolder_ItemActivated(object sender, DevSuite.Components.QCompositeEventArgs e)
        {
            FolderBrowserDialog folderDialog = new FolderBrowserDialog();
            folderDialog.Description = @"Ordner, in dem die CAM Datei gespeichert wird";
            folderDialog.SelectedPath = @"C:\";
            if (folderDialog.ShowDialog(this) == DialogResult.OK)
            {
                tbxOutPath.Text = folderDialog.SelectedPath;
                this.toolTip1.SetToolTip(tbxOutPath, _toolCommandHandler.ToolNls.NLTranslate("Dialog", "DirectoryTooTip", this.tbxOutPath.Text));
                this._opts.ModelConfig.OutFilePath = this.tbxOutPath.Text;
            }
            else
            {
                tbxOutPath.Text = "???";
                this.toolTip1.SetToolTip(tbxOutPath, _toolCommandHandler.ToolNls.NLTranslate("Dialog", "DirectoryTooTip", this.tbxOutPath.Text));
            }
            _camWorker.CamFileOptions.SetTargetPath(this._opts.ModelConfig.UserDefinedPath, this._opts.ModelConfig.OutFilePath);
        }
        /*************************************************************************/
        /// <summary>
        /// Handles the LostFocus event of the TextboxOutPath control.
        /// </summary>
        /// <param name="sender">The source of the event.</param>
        /// <param name="e">The <see cref="EventArgs"/> instance containing the event data.</param>
        private void TextboxOutPath_Leave(object sender, EventArgs e)
        {
            if (Directory.Exists(this.tbxOutPath.Text))
            {
                this._opts.ModelConfig.OutFilePath = tbxOutPath.Text;
            }
            else
            {
                this.tbxOutPath.Text = this._opts.ModelConfig.OutFilePath;
            }

            this.toolTip1.SetToolTip(this.tbxOutPath, _toolCommandHandler.ToolNls.NLTranslate("Dialog", "DirectoryTooTip", this.tbxOutPath.Text));
            _camWorker.CamFileOptions.SetTargetPath(this._opts.ModelConfig.UserDefinedPath, this._opts.ModelConfig.OutFilePath);
        }
        /*************************************************************************/
        /// <summary>
        /// Handles the SelectedIndexChanged event of the cboFileSuffix control.
        /// </summary>
        /// <param name="sender">The source of the event.</param>
        /// <param name="e">The <see cref="EventArgs"/> instance containing the event data.</param>
        private void ComboFileSuffix_SelectedIndexChanged(object sender, EventArgs e)
        {
            this._opts.ModelConfig.SuffixMethod = (ToolOptionValues.EFileSuffix)this.cboFileSuffix.SelectedIndex;

            if (this._opts.ModelConfig.SuffixMethod == ToolOptionValues.EFileSuffix.UserDefined)
            {
                this.tbxUserFileSuffix.Enabled = true;
            }
            else
            {
                this.tbxUserFileSuffix.Enabled = false;
            }

            _camWorker.CamFileOptions.FileSuffixOption = this._opts.ModelConfig.SuffixMethod;
            this.qCompositeTextResultFile.Title = this._camWorker.CamFileOptions.TargetFileName;
        }
        /*************************************************************************/
        /// <summary>
        /// Handles the LostFocus event of the TextboxUserFileSuffix control.
        /// </summary>
        /// <param name="sender">The source of the event.</param>
        /// <param name="e">The <see cref="EventArgs"/> instance containing the event data.</param>
        private void TextboxUserFileSuffix_Leave(object sender, EventArgs e)
        {
            this._opts.ModelConfig.SuffixText = this.tbxUserFileSuffix.Text;
            _camWorker.CamFileOptions.CustSuffix = this._opts.ModelConfig.SuffixText;
            this.qCompositeTextResultFile.Title = this._camWorker.CamFileOptions.TargetFileName;
        }
        /*************************************************************************/
        /// <summary>
        /// Handles the SelectedIndexChanged event of the cboFileTypes control.
        /// </summary>
        /// <param name="sender">The source of the event.</param>
        /// <param name="e">The <see cref="EventArgs"/> instance containing the event data.</param>
        private void ComboFileTypes_SelectedIndexChanged(object sender, EventArgs e)
        {
            this._opts.ModelConfig.OutFileType = (ToolOptionValues.EFileType)this.cboFileTypes.SelectedIndex;
            _camWorker.CamFileOptions.OutputFileType = this._opts.ModelConfig.OutFileType;
            this.qCompositeTextResultFile.Title = this._camWorker.CamFileOptions.TargetFileName;
        }
        /*************************************************************************/
        /// <summary>
        /// Handles the LostFocus event of the QCompositeItemInputBox1_InputBox control.
        /// </summary>
        /// <param name="sender">The source of the event.</param>
        /// <param name="e">The <see cref="EventArgs"/> instance containing the event data. Does not test string length.</param>
        void QCompositeItemInputBox1_InputBox_Leave(object sender, EventArgs e)
        {
            this._opts.ModelConfig.Comment = this.qCompositeItemInputBoxComment.InputBox.Text;
            _camWorker.CamFileOptions.Comment = this._opts.ModelConfig.Comment;
        }

        #endregion
        #region ------------------------   subroutines   -----------------------


        /**************************************************************************/

        /// <summary>
        /// Initializes the form.
        /// </summary>
        /// <param name="GenMode">The generate mode, defining how to proceed with this command</param>
        private void InitForm(CamWorker.EModelGenerateMode GenMode)
        {
            try
            {
                _initializingForm = true;
                InitListView();
                InitDropDowns();
                InitRibbonTexts(_toolCommandHandler.ToolNls, GenMode);
                this.qRibbonCAMModel.ActivateTabPage(this.qRibbonPageHome);
                SetRibbonEnablement(GenMode, _camWorker);
                this.statusStripMainForm.Items[0].Visible = true;   // label
                this.statusStripMainForm.Items[1].Visible = false;   // progressbar

                // float button
                this.qRibbonFloat.Checked = !_dialogInfo.DialogFloating;

                _initializingForm = false;
            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.ToString(), "CAM Modeler", MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
            }

        }
        /*************************************************************************/
        /// <summary>
        /// Initializes the list view.
        /// </summary>
        private void InitListView()
        {
            this.listViewNF1.Height = this.statusStripMainForm.Top - this.listViewNF1.Top;

            this.listViewNF1.SmallImageList = this.imageList24;
            _doInitColumns = true;
            this.RestoreSavedColumnWidths();

            this.listViewNF1.Columns[1].TextAlign = HorizontalAlignment.Left;
            this.listViewNF1.Columns[1].Text = _toolCommandHandler.ToolNls.NLTranslate("Dialog", "ListHead1");
            this.listViewNF1.Columns[2].Text = _toolCommandHandler.ToolNls.NLTranslate("Dialog", "ListHead2");
            this.listViewNF1.Columns[2].TextAlign = HorizontalAlignment.Right;
            this.listViewNF1.Columns[3].Text = _toolCommandHandler.ToolNls.NLTranslate("Dialog", "ListHead3");
            this.listViewNF1.Columns[4].Text = _toolCommandHandler.ToolNls.NLTranslate("Dialog", "ListHead4");
            this.listViewNF1.Columns[4].TextAlign = HorizontalAlignment.Right;
            this.listViewNF1.Columns[5].Text = _toolCommandHandler.ToolNls.NLTranslate("Dialog", "ListHead5");
            this.listViewNF1.Columns[5].TextAlign = HorizontalAlignment.Right;
            this.listViewNF1.Columns[6].Text = _toolCommandHandler.ToolNls.NLTranslate("Dialog", "ListHead6");
            this.listViewNF1.Columns[7].Text = _toolCommandHandler.ToolNls.NLTranslate("Dialog", "ListHead7");
            this.listViewNF1.Columns[7].TextAlign = HorizontalAlignment.Right;
            this.listViewNF1.Columns[8].Text = _toolCommandHandler.ToolNls.NLTranslate("Dialog", "ListHead8");
            _doInitColumns = false;
        }
        /*************************************************************************/
        /// <summary>
        /// Initializes the drop downs.
        /// </summary>
        private void InitDropDowns()
        {
            // combobox for suffix option
            this.cboFileSuffix.Items.Clear();
            foreach (int i in Enum.GetValues(typeof(ToolOptionValues.EFileSuffix)))
            {
                this.cboFileSuffix.Items.Add(_toolCommandHandler.ToolNls.NLTranslate("Dialog", "SuffixOption" + (i + 1).ToString()));
            }

            // combobox for filetyp
            this.cboFileTypes.Items.Clear();
            for (int i = 0; i < _opts.ModelConfig.FileTypeExtensions.Length; i++)
            {
                this.cboFileTypes.Items.Add(string.Format("{0} (*{1})", _opts.ModelConfig.FileTypeNames[i], _opts.ModelConfig.FileTypeExtensions[i]));
            }

            this.cboListView.Items.Clear();
            for (int i = 0; i < ToleranceView.CalculateOptions.Length; i++)
            {
                this.cboListView.Items.Add(ToleranceView.CalculateOptions[i]);
            }
            this.cboListView.SelectedIndex = (int)_opts.ModelConfig.DefaultCalculationType;
            // combobox for precisions
            object[] precisions = { "1", "0.1", "0.12", "0.123", "0.1234", "0.12345", "0.123456", "0.1234567" };
            System.Drawing.Size sz = new System.Drawing.Size(85, 21);
            this.qRibbonInputBoxLinPrec.InputBox.Configuration.InputStyle = DevSuite.Components.QInputBoxStyle.DropDownList;
            this.qRibbonInputBoxLinPrec.ControlSize = sz;
            this.qRibbonInputBoxLinPrec.InputBox.Items.Clear();
            this.qRibbonInputBoxLinPrec.InputBox.Items.AddRange(precisions);
            this.qRibbonInputBoxLinPrec.InputBox.TabIndex = 1;

            // combobox for precisions
            this.qRibbonInputBoxLinTolPrec.InputBox.Configuration.InputStyle = DevSuite.Components.QInputBoxStyle.DropDownList;
            this.qRibbonInputBoxLinTolPrec.ControlSize = sz;
            this.qRibbonInputBoxLinTolPrec.InputBox.Items.Clear();
            this.qRibbonInputBoxLinTolPrec.InputBox.Items.AddRange(precisions);
            this.qRibbonInputBoxLinTolPrec.InputBox.TabIndex = 2;

            // combobox for precisions
            this.qRibbonInputBoxAngPrec.InputBox.Configuration.InputStyle = DevSuite.Components.QInputBoxStyle.DropDownList;
            this.qRibbonInputBoxAngPrec.ControlSize = sz;
            this.qRibbonInputBoxAngPrec.InputBox.Items.Clear();
            this.qRibbonInputBoxAngPrec.InputBox.Items.AddRange(precisions);
            this.qRibbonInputBoxAngPrec.InputBox.TabIndex = 3;

            // combobox for precisions
            this.qRibbonInputBoxAngTolPrec.InputBox.Configuration.InputStyle = DevSuite.Components.QInputBoxStyle.DropDownList;
            this.qRibbonInputBoxAngTolPrec.ControlSize = sz;
            this.qRibbonInputBoxAngTolPrec.InputBox.Items.Clear();
            this.qRibbonInputBoxAngTolPrec.InputBox.Items.AddRange(precisions);
            this.qRibbonInputBoxAngTolPrec.InputBox.TabIndex = 4;

            // combobox for OutLin precision
            this.qRibbonInputBoxOutLinPrec.InputBox.Configuration.InputStyle = DevSuite.Components.QInputBoxStyle.DropDownList;
            this.qRibbonInputBoxOutLinPrec.ControlSize = sz;
            this.qRibbonInputBoxOutLinPrec.InputBox.Items.Clear();
            this.qRibbonInputBoxOutLinPrec.InputBox.Items.AddRange(precisions);
            this.qRibbonInputBoxOutLinPrec.InputBox.TabIndex = 5;

            // combobox for OutAng precison
            this.qRibbonInputBoxOutAngPrec.InputBox.Configuration.InputStyle = DevSuite.Components.QInputBoxStyle.DropDownList;
            this.qRibbonInputBoxOutAngPrec.ControlSize = sz;
            this.qRibbonInputBoxOutAngPrec.InputBox.Items.Clear();
            this.qRibbonInputBoxOutAngPrec.InputBox.Items.AddRange(precisions);
            this.qRibbonInputBoxOutAngPrec.InputBox.TabIndex = 6;
        }
        /*************************************************************************/
        /// <summary>
        /// Initializes the ribbon texts.
        /// </summary>
        private void InitRibbonTexts(NLS toolNls, CamWorker.EModelGenerateMode GenMode)
        {
            // phases
            this.qRibbonPageHome.Text = _toolCommandHandler.ToolNls.NLTranslate("Dialog", "Tab1");
            this.qRibbonPageSave.Text = _toolCommandHandler.ToolNls.NLTranslate("Dialog", "Tab2");
            this.qRibbonPageOptions.Text = _toolCommandHandler.ToolNls.NLTranslate("Dialog", "Tab3");
            this.qRibbonPanelRead.Visible = false;
            this.qRibbonPanelRead.Title = _toolCommandHandler.ToolNls.NLTranslate("Dialog", "Tab1Grp1");
            this.qRibbonPanelFilter.Title = _toolCommandHandler.ToolNls.NLTranslate("Dialog", "Tab1Grp2");
            this.qRibbonPanelCalcOptions.Title = _toolCommandHandler.ToolNls.NLTranslate("Dialog", "Tab1Grp3");
            this.qRibbonPanelStore.Title = _toolCommandHandler.ToolNls.NLTranslate("Dialog", "Tab1Grp5");            // save calc options
            if (GenMode == CamWorker.EModelGenerateMode.GenerateInPlace)
                this.qRibbonPanelNext.Title = _toolCommandHandler.ToolNls.NLTranslate("Dialog", "Tab1Grp4T");        // perform / restore to nominal
            else
                this.qRibbonPanelNext.Title = _toolCommandHandler.ToolNls.NLTranslate("Dialog", "Tab1Grp4");         // perform / restore to nominal

            this.qRibbonPanelSave.Title = _toolCommandHandler.ToolNls.NLTranslate("Dialog", "Tab2Grp1");
            this.qRibbonPanelTarget.Title = _toolCommandHandler.ToolNls.NLTranslate("Dialog", "Tab2Grp2");
            this.qRibbonPanelComment.Title = _toolCommandHandler.ToolNls.NLTranslate("Dialog", "Tab2Grp3");
            this.qRibbonPanelDialog.Title = _toolCommandHandler.ToolNls.NLTranslate("Dialog", "Tab3Grp1");
            this.qRibbonPanelListOptions.Title = _toolCommandHandler.ToolNls.NLTranslate("Dialog", "Tab3Grp2");
            this.qRibbonPanelDisplayOpts.Title = _toolCommandHandler.ToolNls.NLTranslate("Dialog", "Tab3Grp3");
            this.qRibbonPanelExportOpt.Title = _toolCommandHandler.ToolNls.NLTranslate("Dialog", "Tab3Grp4");

            // first tab
            this.qRibbonItemScanDim.ToolTipText = _toolCommandHandler.ToolNls.NLTranslate("Dialog", "ScanDimToolTip");
            this.qRibbonItemCheckClassAndTol.ToolTipText = _toolCommandHandler.ToolNls.NLTranslate("Dialog", "CheckClassAndTolToolTip");
            this.qRibbonItemCheckTol.ToolTipText = _toolCommandHandler.ToolNls.NLTranslate("Dialog", "CheckTolToolTip");
            this.qRibbonItemCheckClass.ToolTipText = _toolCommandHandler.ToolNls.NLTranslate("Dialog", "CheckClassToolTip");
            this.qRibbonItemCheckClear.ToolTipText = _toolCommandHandler.ToolNls.NLTranslate("Dialog", "CheckClearToolTip");
            this.qRibbonItemShowExport.ToolTipText = _toolCommandHandler.ToolNls.NLTranslate("Dialog", "ShowExportToolTip");
            this.qRibbonItemPerform.ToolTipText = _toolCommandHandler.ToolNls.NLTranslate("Dialog", "ApplyDimensionsToolTip");
            this.qRibbonItemRestore.ToolTipText = _toolCommandHandler.ToolNls.NLTranslate("Dialog", "ResetToNominalToolTip");
            this.qRibbonItemSaveCalculations.ToolTipText = _toolCommandHandler.ToolNls.NLTranslate("Dialog", "SaveAllDimensionOptions");
            this.qRibbonItemClearCalculations.ToolTipText = _toolCommandHandler.ToolNls.NLTranslate("Dialog", "ClearAllDimensionOptions");

            // second tab
            this.qRibbonItemSaveModel.ToolTipText = _toolCommandHandler.ToolNls.NLTranslate("Dialog", "SaveModelToolTip");

            // third tab
            if (_dialogInfo.DialogFloating)
                this.qRibbonFloat.ToolTipText = _toolCommandHandler.ToolNls.NLTranslate("Dialog", "WindowBind");
            else
                this.qRibbonFloat.ToolTipText = _toolCommandHandler.ToolNls.NLTranslate("Dialog", "WindowUnbind");
            //
            this.radioButtonNOP.Text = _toolCommandHandler.ToolNls.NLTranslate("Dialog", "OptionNoOperation");
            this.radioButtonMax.Text = _toolCommandHandler.ToolNls.NLTranslate("Dialog", "OptionMaximum");
            this.radioButtonMittel.Text = _toolCommandHandler.ToolNls.NLTranslate("Dialog", "OptionMean");
            this.radioButtonMin.Text = _toolCommandHandler.ToolNls.NLTranslate("Dialog", "OptionMinimum");
            this.qLabelFolder.Title = _toolCommandHandler.ToolNls.NLTranslate("Dialog", "TargetFolder");
            this.qLabelTextFile.Title = _toolCommandHandler.ToolNls.NLTranslate("Dialog", "TargetFileSuffix");
            this.cbxSaveToSamePath.Text = _toolCommandHandler.ToolNls.NLTranslate("Dialog", "TargetFolderUsePart");
            this.qCompositeTextLinPrec.Title = _toolCommandHandler.ToolNls.NLTranslate("Dialog", "PrecisionLinDim");
            this.qCompositeTextLinTolPrec.Title = _toolCommandHandler.ToolNls.NLTranslate("Dialog", "PrecisionLinTol");
            this.qCompositeTextAngPrec.Title = _toolCommandHandler.ToolNls.NLTranslate("Dialog", "PrecisionAngDim");
            this.qCompositeTextAngTolPrec.Title = _toolCommandHandler.ToolNls.NLTranslate("Dialog", "PrecisionAngTol");
            this.cbxDoSynch.Text = _toolCommandHandler.ToolNls.NLTranslate("Dialog", "SynchronousDims");
            this.cbxShowAllDims.Text = _toolCommandHandler.ToolNls.NLTranslate("Dialog", "ShowAllDims");
            this.cbxShowUnits.Text = _toolCommandHandler.ToolNls.NLTranslate("Dialog", "ShowUnits");
            this.qCompositeTextOutLinPrec.Title = _toolCommandHandler.ToolNls.NLTranslate("Dialog", "RoundLinPrecisionExport");
            this.qCompositeTextOutAngPrec.Title = _toolCommandHandler.ToolNls.NLTranslate("Dialog", "RoundAngPrecisionExport");
        }
        /*************************************************************************/
        /// <summary>
        /// Fills the form information.
        /// </summary>
        /// <param name="GenMode">The generate mode.</param>
        private void FillFormInfo(CamWorker.EModelGenerateMode GenMode, string workspaceName)
        {
            _initializingForm = true;
            this.SuspendLayout();
            RestoreSavedConfigValues(_opts.ModelConfig);

            if (GenMode == CamWorker.EModelGenerateMode.GenerateInPlace)
            {
                if (_opts.GlobalConfig.TCOffline)
                {
                    this.toolStripStatusLabel.Text = _toolCommandHandler.ToolNls.NLTranslate("Dialog", "StatusOffline");

                }
                else
                {
                    workspaceName = workspaceName == "" ? "" : " (" + workspaceName + ")";
                    this.toolStripStatusLabel.Text = _toolCommandHandler.ToolNls.NLTranslate("Dialog", "StatusTeamcenter") + workspaceName;
                }
            }
            else
            {
                this.toolStripStatusLabel.Text = _toolCommandHandler.ToolNls.NLTranslate("Dialog", "StatusUnmanaged");
            }

            if (GenMode == CamWorker.EModelGenerateMode.GenerateFromPartCopy)
            {
                this.toolStripStatusLabel.Text = _toolCommandHandler.ToolNls.NLTranslate("Dialog", "StatusPartCopy");
            }

            _logger.InfoFormat("GenerateMode = {0}", this.toolStripStatusLabel.Text);
            this.qCompositeTextResultFile.Title = this._camWorker.CamFileOptions.TargetFileName;
            this.toolTip1.SetToolTip(this.cbxSaveToSamePath, _toolCommandHandler.ToolNls.NLTranslate("Dialog", "DirectoryTooTip", this.tbxOutPath.Text));
            _initializingForm = false;
            this.ResumeLayout(false);
            this.PerformLayout();
            this.FillListView(false);       // reallocate all items and subitems
        }

        /**************************************************************************/

        /// <summary>
        /// Check the radio buttons for filter selection
        /// </summary>
        /// <param name="selectOpt">The select option</param>
        private void SetFilterOptionChecks(ToolOptionValues.EDimSelectOption selectOpt)
        {
            this.qRibbonItemCheckTol.Checked = false;
            this.qRibbonItemCheckClass.Checked = false;
            this.qRibbonItemCheckClassAndTol.Checked = false;
            this.qRibbonItemCheckClear.Visible = false;
            switch (selectOpt)
            {
                case ToolOptionValues.EDimSelectOption.SelectDimsWithClassAndTol:
                    this.qRibbonItemCheckClassAndTol.Checked = true;
                    break;
                case ToolOptionValues.EDimSelectOption.SelectDimsWithTolerance:
                    this.qRibbonItemCheckTol.Checked = true;
                    break;
                case ToolOptionValues.EDimSelectOption.SelectDimsWithClass:
                    this.qRibbonItemCheckClass.Checked = true;
                    break;
            }
        }
        /*************************************************************************/
        /// <summary>
        /// Sets the check buttons for calculations options.
        /// </summary>
        /// <param name="calcType">Type of the calc.</param>
        private void SetCalcOptionChecks(ToolOptionValues.ETypeOfCalculation calcType)
        {
            switch (calcType)
            {
                case ToolOptionValues.ETypeOfCalculation.maxCalc:
                    this.radioButtonMax.Checked = true;
                    break;
                case ToolOptionValues.ETypeOfCalculation.meanCalc:
                    this.radioButtonMittel.Checked = true;
                    break;
                case ToolOptionValues.ETypeOfCalculation.minCalc:
                    this.radioButtonMin.Checked = true;
                    break;
                case ToolOptionValues.ETypeOfCalculation.noCalc:
                    this.radioButtonNOP.Checked = true;
                    break;
                case ToolOptionValues.ETypeOfCalculation.user:            // means there are individual calcoption per dimension and default setting can not be restored
                    this.radioButtonMax.Checked = false;
                    this.radioButtonMittel.Checked = false;
                    this.radioButtonMin.Checked = false;
                    this.radioButtonNOP.Checked = false;
                    break;
            }
        }
        /*************************************************************************/
        /// <summary>
        /// Sets the ribbon enablement.
        /// </summary>
        private void SetRibbonEnablement(CamWorker.EModelGenerateMode GenMode, CamWorker camWorker)
        {
            this.qRibbonPageHome.Enabled = true;
            this.qRibbonPageSave.Enabled = true;
            this.qRibbonPanelFilter.Visible = true;
            this.qRibbonPanelCalcOptions.Visible = true;
            this.qRibbonPanelStore.Visible = true;
            this.qRibbonPanelNext.Visible = true;
            this.qRibbonItemShowExport.Visible = true;
            this.qRibbonItemPerform.Visible = true;
            this.qRibbonItemRestore.Visible = true;
            this.cbxDoSynch.Enabled = true;

            if (camWorker.UsableTolerancesCount <= 0)
            {
                this.qRibbonPageSave.Enabled = false;
                this.qRibbonPanelFilter.Enabled = false;
                this.qRibbonPanelCalcOptions.Enabled = false;
                this.qRibbonPanelStore.Enabled = false;
                this.qRibbonPanelNext.Enabled = false;
            }
            else
            {
                this.qRibbonPanelFilter.Enabled = true;
                this.qRibbonPanelCalcOptions.Enabled = true;
                this.qRibbonPanelStore.Enabled = true;
                this.qRibbonPanelNext.Enabled = true;
            }

            if (camWorker.CAMGenerateMode == CamWorker.EModelGenerateMode.GenerateInPlace)
            {
                this.qRibbonPageSave.Enabled = false;                     // never save in CAM mode
                this.qRibbonItemShowExport.Visible = false;                  // gotoExport
                this.qRibbonItemPerform.Enabled = true;
                this.qRibbonItemRestore.Enabled = false;
                this.qRibbonPanelStore.Visible = false;

                if ((camWorker.IsCAMModel || camWorker.UsableTolerancesCount <= 0))       // nothing to do here
                {
                    this.qRibbonPanelFilter.Enabled = false;
                    this.qRibbonPanelCalcOptions.Enabled = false;
                    this.qRibbonItemPerform.Enabled = false;
                    this.qRibbonItemRestore.Enabled = (camWorker.ToleranceErrorsFound) ? false : true;
                    this.qRibbonPanelNext.Enabled = qRibbonItemRestore.Enabled;
                }
                else
                {
                    this.qRibbonItemPerform.Enabled = (camWorker.ToleranceErrorsFound) ? false : true;
                    this.qRibbonItemRestore.Enabled = false;
                }
                return;
            }
            else if (camWorker.CAMGenerateMode == CamWorker.EModelGenerateMode.GenerateFromPartCopy)
            {
                this.qRibbonItemPerform.Visible = false;                    // invisible for save and export sequence
                this.qRibbonItemRestore.Visible = false;                    // invisible for save and export sequence
                this.qRibbonPanelStore.Visible = false;                     // use save/export method i.e. not for "quick"
                this.cbxDoSynch.Enabled = false;                            // no state before part was copied - can no detect before the copy operation

                if ((camWorker.IsCAMModel || camWorker.UsableTolerancesCount <= 0))       // nothing to do here
                {
                    this.qRibbonPanelFilter.Enabled = false;
                    this.qRibbonPanelCalcOptions.Enabled = false;
                    this.qRibbonItemShowExport.Enabled = false;           // gotoExport
                    this.qRibbonPageSave.Enabled = false;
                    this.qRibbonItemClearCalculations.Enabled = false;
                }
                else if (camWorker.ToleranceErrorsFound)
                {
                    this.qRibbonItemShowExport.Enabled = false;           // gotoExport
                    this.qRibbonPageSave.Enabled = false;

                    if (!camWorker.IsCAMModel)                              // dimensions are all overwritten - makes no sense
                    {
                        this.qRibbonItemClearCalculations.Enabled = false;
                    }
                }
                return;
            }
            else if (camWorker.CAMGenerateMode == CamWorker.EModelGenerateMode.GenerateNewModelFile)
            {
                this.qRibbonItemPerform.Visible = false;                    // invisible for save and export sequence
                this.qRibbonItemRestore.Visible = false;                    // invisible for save and export sequence

                if ((camWorker.IsCAMModel || camWorker.UsableTolerancesCount <= 0))       // save doesn't make sense
                {
                    this.qRibbonPanelFilter.Enabled = false;
                    this.qRibbonPanelCalcOptions.Enabled = false;
                    this.qRibbonItemShowExport.Enabled = false;           // gotoExport
                    this.qRibbonPageSave.Enabled = false;
                    this.qRibbonItemClearCalculations.Enabled = false;
                }
                else if (camWorker.ToleranceErrorsFound)
                {
                    this.qRibbonItemShowExport.Enabled = false;           // gotoExport
                    this.qRibbonPageSave.Enabled = false;

                    if (!camWorker.IsCAMModel)                              // dimensions are all overwritten - makes no sense
                    {
                        this.qRibbonItemClearCalculations.Enabled = false;
                    }
                }
                return;
            }
            else if (camWorker.CAMGenerateMode == CamWorker.EModelGenerateMode.GenerateUndefined)
            {
                this.qRibbonPageHome.Enabled = false;
                this.qRibbonPageSave.Enabled = false;
                return;
            }

        }

        /// <summary>
        /// Restore to values stored in options - is done on opening the dialog, is done on reset to all default defaults
        /// </summary>
        /// <param name="modelConfig">The Options</param>
        private void RestoreSavedConfigValues(ModelOptions modelConfig)
        {
            this.qCompositeItemInputBoxComment.InputBox.Text = modelConfig.Comment;
            this.cboFileTypes.SelectedIndex = (int)modelConfig.OutFileType;
            this.cbxShowUnits.Checked = _opts.PrivateConfig.ShowUnits;
            this.cbxShowUnits.ForeColor = this.qCompositeTextOutAngPrec.ColorScheme.CompositeText.Current;
            this.qRibbonInputBoxLinPrec.InputBox.SelectedIndex = _opts.PrivateConfig.LengthDecimalCount;
            this.qRibbonInputBoxAngPrec.InputBox.SelectedIndex = _opts.PrivateConfig.AngleDecimalCount;
            this.qRibbonInputBoxLinTolPrec.InputBox.SelectedIndex = _opts.PrivateConfig.LengthToleranceDecimalCount;
            this.qRibbonInputBoxAngTolPrec.InputBox.SelectedIndex = _opts.PrivateConfig.AngleToleranceDecimalCount;
            this.qRibbonInputBoxOutLinPrec.InputBox.SelectedIndex = modelConfig.RoundLinToDecimals;
            this.qRibbonInputBoxOutAngPrec.InputBox.SelectedIndex = modelConfig.RoundAngToDecimals;
            this.cbxDoSynch.Checked = modelConfig.ProcessSynchDimensions;
            this.cbxDoSynch.ForeColor = this.qCompositeTextOutAngPrec.ColorScheme.CompositeText.Current;
            this.cbxShowAllDims.Checked = _opts.PrivateConfig.ShowAllDimensions;
            this.cbxShowAllDims.ForeColor = this.qCompositeTextOutAngPrec.ColorScheme.CompositeText.Current;
            this.SetFilterOptionChecks(modelConfig.DimensionSelectOption);
            this.SetCalcOptionChecks(_opts.ModelConfig.DefaultCalculationType);
            switch (modelConfig.DefaultCalculationType)
            {
                case ToolOptionValues.ETypeOfCalculation.maxCalc: this.radioButtonMax.Checked = true; break;
                case ToolOptionValues.ETypeOfCalculation.meanCalc: this.radioButtonMittel.Checked = true; break;
                case ToolOptionValues.ETypeOfCalculation.minCalc: this.radioButtonMin.Checked = true; break;
                case ToolOptionValues.ETypeOfCalculation.noCalc: this.radioButtonNOP.Checked = true; break;
                default:
                    this.radioButtonNOP.Checked = true;                     // set to NoOption
                    modelConfig.DefaultCalculationType = ToolOptionValues.ETypeOfCalculation.noCalc;
                    break;
            }

            this.cbxSaveToSamePath.Checked = !modelConfig.UserDefinedPath;

            if (modelConfig.UserDefinedPath)
            {
                this.tbxOutPath.Text = modelConfig.OutFilePath;
                this.tbxOutPath.Enabled = true;
                this.qBtnSearchFolder.Enabled = true;
            }
            else
            {
                this.tbxOutPath.Text = ((SolidEdgePart_VALRETIA.PartDocument)VALRETIATool.SEApplication.ActiveDocument).Path;
                this.tbxOutPath.Enabled = false;
                this.qBtnSearchFolder.Enabled = false;
            }
            this.toolTip1.SetToolTip(this.cbxSaveToSamePath, _toolCommandHandler.ToolNls.NLTranslate("Dialog", "DirectoryTooTip", this.tbxOutPath.Text));

            if (!Enum.IsDefined(typeof(ToolOptionValues.EFileSuffix), modelConfig.SuffixMethod))
            {
                modelConfig.SuffixMethod = ToolOptionValues.EFileSuffix.Auto;
            }

            this.cboFileSuffix.SelectedIndex = (int)modelConfig.SuffixMethod;

            if (modelConfig.SuffixMethod == ToolOptionValues.EFileSuffix.UserDefined)
            {
                this.tbxUserFileSuffix.Enabled = true;
                this.tbxUserFileSuffix.Text = modelConfig.SuffixText;
            }
            else
            {
                this.tbxUserFileSuffix.Text = "";
                this.tbxUserFileSuffix.Enabled = false;
            }
        }


        /*************************************************************************/
        /// <summary>
        /// Fills the dimensions list view.
        /// </summary>
        /// <param name="initialize">If true, all dimension items are cleared and recreated</param>
        private void FillListView(bool initialize)
        {
            if (_initializingForm)
            {
                return;
            }

            _doInitRows = initialize;
            try
            {
                TolerancesListView.ClearList();
                this.Cursor = Cursors.WaitCursor;
                this.toolStripProgressBar.Visible = true;

                // Initialize view
                if (initialize)
                {
                    _tolViews = _camWorker.GenerateToleranceViews();
                }
                this.toolStripProgressBar.Visible = false;

                _doInitRows = true;
                TolerancesListView.FillDimInfoToList(_tolViews, _camWorker, VALRETIATool.SEApplication, _opts, _toolCommandHandler.ToolNls);
                TolerancesListView.SetLineSelections(_tolViews, _opts.ModelConfig.DimensionSelectOption);
                _doInitRows = initialize;
                TolerancesListView.UpdateAllCells(_tolViews);
                this.Cursor = Cursors.Default;
            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.ToString(), "CAM Modeler", MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
            }
            _doInitRows = false;
        }
        /*************************************************************************/
        /// <summary>
        /// Initializes the progress bar.
        /// </summary>
        private void ProgressInitHandler()
        {
            this.toolStripProgressBar.Minimum = 0;
            this.toolStripProgressBar.Step = 1;
            this.toolStripProgressBar.Maximum = _tolViews.Count;
            this.toolStripProgressBar.Value = 0;
        }
        /*************************************************************************/
        /// <summary>
        /// Handles the next event of the toolStripProgressBar control.
        /// </summary>
        private void ProgressNextHandler()
        {
            this.toolStripProgressBar.Value += 1;
            System.Windows.Forms.Application.DoEvents();
        }
        /*************************************************************************/
        /// <summary>
        /// Stores the current column widths.
        /// </summary>
        private void StoreCurrentColumnWidths()
        {
            if (this.listViewNF1.Columns[0].Width < 50)
            {
                this.listViewNF1.Columns[0].Width = 50;
            }

            _opts.PrivateConfig.ListColumnWidth.Clear();
            for (int i = 0; i < this.listViewNF1.Columns.Count; i++)
            {
                _opts.PrivateConfig.ListColumnWidth.Add(this.listViewNF1.Columns[i].Width);
            }
        }
        /*************************************************************************/
        /// <summary>
        /// Restores the saved column widths.
        /// </summary>
        private void RestoreSavedColumnWidths()
        {
            int maxColums = Math.Min(_opts.PrivateConfig.ListColumnWidth.Count, this.listViewNF1.Columns.Count);
            for (int i = 0; i < maxColums; ++i)
            {
                this.listViewNF1.Columns[i].Width = _opts.PrivateConfig.ListColumnWidth[i];
            }
        }

        /*************************************************************************/
        private void qRibbonPanelDisplayOpts_ItemActivated(object sender, DevSuite.Components.QCompositeEventArgs e)
        {
        }
        #endregion
    }
}
