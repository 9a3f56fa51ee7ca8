/*
 * Drives the CAM Modeler dialog: it reads the dimensions of a part document into a checkable list,
 * lets the user choose which dimensions take part and how each value is calculated, and then
 * either writes the CAM values into the part, saves the choices, or hands off to an export step.
 * The form is set up in order: SetDialogInfo, then Load, which runs InitForm, then FillFormInfo.
 * Settings live in the shared opts object, and the dimension data lives in FrmDimDict.
 * FillListView rebuilds that dictionary from the active part when asked to, and redraws the list
 * through DimListView. Three flags, InitializingForm, DoInitRows and DoInitColumns, stop the event
 * handlers from reacting while the code itself sets controls, checks and column widths.
 * SetRibbonEnablement works out which ribbon pages, panels and items are usable from the generate
 * mode and the dictionary's state.
 */
using System;
using System.Drawing;
using System.Reflection;
using System.Windows.Forms;
using System.IO;
using SolidEdgePart_VALRETIA;
using SolidEdgeFrameworkSupport_VALRETIA;
using SolidEdgeFramework_VALRETIA;
using VALRETIA.ToolsBase;
using VALRETIA.Framework.Text;
using log4net;
using VALRETIA.SolidEdge.Basic;
using VALRETIA.SolidEdge.Util;
using ToolOptionValues;


namespace VALRETIA.SETool.CamModeler
{
  partial class frmMain : Form, IDialog
  {
    /// <summary>
    /// Position, size and floating state of the dialog. It is written back whenever the form is
    /// hidden, closed or docked, so the command handler can restore the layout.
    /// </summary>
    private IDialog.DialogDisplayInformation _DialogInfo;
    /// <summary>
    /// Owner of the command. Load, the NLS lookups and termination all go through it, so it must be
    /// set by SetDialogInfo before the form loads.
    /// </summary>
    private CommandHandler ToolCommandHandler;
    /// <summary>
    /// Tool options taken from the handler with an "as" cast. If the handler's options are not
    /// MyProgramOptions this is null, and every handler that reads it would throw.
    /// </summary>
    private MyProgramOptions opts;
    /// <summary>
    /// Part document taken from the command behavior in Load. It is passed to the generator and
    /// used to look up dimensions by name.
    /// </summary>
    private PartDocument SEPartDoc;
    /// <summary>
    /// Current dimension dictionary. Load takes it from the behavior, and FillListView(true)
    /// replaces it with a freshly read instance.
    /// </summary>
    internal DimDictionay FrmDimDict;
    internal SEHighlight HL;
    /// <summary>
    /// True once FillFormInfo has run for the current showing. The save step clears it so the next
    /// VisibleChanged refills the form.
    /// </summary>
    private bool _FormDataLoaded;
    /// <summary>
    /// When true, the next cboListView selection change is swallowed and the flag is cleared.
    /// </summary>
    private bool InitComboCalculation;
    /// <summary>
    /// Row that was under the mouse at the last MouseUp. cboListView_SelectedIndexChanged applies
    /// the chosen calculation option to this row.
    /// </summary>
    private ListViewItem lvSelectedItem;
    /// <summary>
    /// Set while the form writes saved values into its controls. FillListView returns at once while
    /// it is true, so the change events raised by that work do not rebuild the list.
    /// </summary>
    private bool InitializingForm;
    /// <summary>
    /// While true, ItemCheck and ItemChecked ignore check changes, because those changes come from
    /// the code filling or reselecting rows rather than from the user.
    /// </summary>
    private bool DoInitRows;

    /// <summary>
    /// Stores the handler and the display info, clamps the passed info to at least MinWidth by
    /// MinHeight (100 by 100), and takes the options from the handler. It has to be called before
    /// the form loads.
    /// </summary>
    public void SetDialogInfo(CommandHandler CHandler, IDialog.DialogDisplayInformation DInfo)
    {
      ToolCommandHandler = CHandler;
      _DialogInfo = DInfo;
      if (DInfo.Width < MinWidth) DInfo.Width = MinWidth;
      if (DInfo.Height < MinHeight) DInfo.Height = MinHeight;
      opts = CHandler.ToolOptions as MyProgramOptions;
    }

    /// <summary>
    /// Hands back the stored display info. FormClosing, VisibleChanged and
    /// qRibbonFloat_ItemActivated keep it current.
    /// </summary>
    public IDialog.DialogDisplayInformation GetDialogInfo(CommandHandler CHandler)
    {
      return this._DialogInfo;
    }

    /// <summary>
    /// Refreshes every control from the current model configuration and redraws the list without
    /// reading the part again.
    /// </summary>
    public void UpdateFormDisplay()
    {
      FillFormInfo(opts.ModelConfig.GenerateMode, opts.ModelConfig.WorkspaceName);
    }
    /// <summary>
    /// Logger named after the declaring type. FillFormInfo uses it to record the status text for
    /// the generate mode.
    /// </summary>
    ILog _Logger = log4net.LogManager.GetLogger(
                         System.Reflection.MethodBase.GetCurrentMethod().DeclaringType);
    private int MinWidth = 100;
    private int MinHeight = 100;
    /// <summary>
    /// Wrapper that fills and formats the list rows. Load attaches it to listViewNF1 before
    /// anything is drawn.
    /// </summary>
    internal DimListView DimListView = new DimListView();
    /// <summary>
    /// Starts true so the width changes made while the designer builds the columns are not stored
    /// as user settings.
    /// </summary>
    private bool DoInitColumns = true;

    /// <summary>
    /// Only builds the controls. All data wiring waits for Load, which needs the state set by
    /// SetDialogInfo.
    /// </summary>
    public frmMain()
    {
      InitializeComponent();
    }

    /// <summary>
    /// Pulls the part, highlight helper and dimension dictionary from the CAM behavior, applies the
    /// saved filter, and builds the controls. It then docks or floats the form and fills it. The
    /// filter is set before InitForm because SetRibbonEnablement inside InitForm reads the
    /// dictionary.
    /// </summary>
    void frmMain_Load(object sender, EventArgs e)
    {
      // Must come first, since every later DimListView call draws into this control.
      DimListView.ListView = listViewNF1;
      this.Text = ToolCommandHandler.CmdDefinition.CommandText;
      SEPartDoc = (ToolCommandHandler.BehaviorHnd.ToolCommandBehavior as ToolBehavior_CamForm).SEPartDoc;
      DimListView.InitLocalizeTexts(ToolCommandHandler.ToolNls);
      HL = (ToolCommandHandler.BehaviorHnd.ToolCommandBehavior as ToolBehavior_CamForm).Highlight;
      FrmDimDict = (ToolCommandHandler.BehaviorHnd.ToolCommandBehavior as ToolBehavior_CamForm).DimDict;
      FrmDimDict.SetFilter(opts.ModelConfig.DimensionSelectOption);
      InitForm(opts.ModelConfig.GenerateMode);
      int Left = _DialogInfo.Left;
      int Top = _DialogInfo.Top;
      // Places the form docked or floating. It may move Left and Top, and the results are copied
      // back into the display info.
      WindowsFormHelper.SetFormMode(this, ToolCommandHandler.SEApplication, false, _DialogInfo.DialogFloating, ref Left, ref Top);
      _DialogInfo.Left = Left;
      _DialogInfo.Top = Top;
      this.Width = _DialogInfo.Width;
      this.Height = _DialogInfo.Height;

      // Fills the controls from the saved settings and draws the list from the dictionary taken
      // above.
      FillFormInfo(opts.ModelConfig.GenerateMode, opts.ModelConfig.WorkspaceName);
      _FormDataLoaded = true;
    }
    /// <summary>
    /// Saves where the form is and how big it is, then tells the behavior the dialog was cancelled.
    /// </summary>
    void frmMain_FormClosing(object sender, FormClosingEventArgs e)
    {
      int left = 0;
      int top = 0;
      WindowsFormHelper.GetCurrentLocation(this, ToolCommandHandler.SEApplication, _DialogInfo.DialogFloating, ref left, ref top);
      _DialogInfo.Left = left;
      _DialogInfo.Top = top;
      _DialogInfo.Width = this.Width;
      _DialogInfo.Height = this.Height;

      // Every close, including the system close button, goes through the cancelled transition.
      ToolCommandHandler.BehaviorHnd.SwitchState(BehaviorHandler.ESwitchTransition.DialogCanceled, 0);
    }
    /// <summary>
    /// The list is docked to the top, so its height is set by hand to fill the space down to the
    /// status strip.
    /// </summary>
    private void frmMain_ResizeEnd(object sender, EventArgs e)
    {
      this.listViewNF1.Height = this.statusStripMainForm.Top - this.listViewNF1.Top;
    }
    /// <summary>
    /// On show, refills the form if the save step cleared _FormDataLoaded and lays the ribbon out
    /// again. On hide, it records the form's position and size as FormClosing does.
    /// </summary>
    void frmMain_VisibleChanged(object sender, EventArgs e)
    {
      if (this.Visible)
      {
        if (!_FormDataLoaded)
        {
          FillFormInfo(opts.ModelConfig.GenerateMode, opts.ModelConfig.WorkspaceName);
          _FormDataLoaded = true;
        }

        this.listViewNF1.Height = this.statusStripMainForm.Top - this.listViewNF1.Top;
        this.PerformLayout();
        this.qRibbonCAMModel.ResumeLayout(false);

        this.qRibbonCAMModel.Refresh();
      }
      else
      {
        int left = 0;
        int top = 0;
        WindowsFormHelper.GetCurrentLocation(this, ToolCommandHandler.SEApplication, _DialogInfo.DialogFloating, ref left, ref top);
        _DialogInfo.Left = left;
        _DialogInfo.Top = top;
        _DialogInfo.Width = this.Width;
        _DialogInfo.Height = this.Height;
      }
    }
    /// <summary>
    /// Reads the part's dimensions again into a new dictionary. The panel holding this item is
    /// hidden by InitRibbonTexts.
    /// </summary>
    private void qRibbonItemScanDim_ItemActivated(object sender, Qios.DevSuite.Components.QCompositeEventArgs e)
    {
      FillListView(true);

      qRibbonPageSave.Enabled = true; //once scanned, allow saving
    }

    /// <summary>
    /// Asks the user before automatic filter or calculation choices replace per-row edits. It asks
    /// only when the filter is UserDefined or the dictionary holds dimensions with differing
    /// calculation types. Otherwise it returns true at once. It returns true only when the user
    /// answers Yes.
    /// </summary>
    bool AskUserChangeOverwrite(MyProgramOptions opts, DimDictionay DimDict, ToolOptionValues.EDimSelectOption newSelectOption)
    {
      if (opts.ModelConfig.DimensionSelectOption == ToolOptionValues.EDimSelectOption.UserDefined ||
          DimDict.FindIfDifferentCalcTypesExist())
        return
          System.Windows.Forms.MessageBox.Show(ToolCommandHandler.ToolNls.NLTranslate("Messages", "AskOverwriteUserChanges"),
                                               "CAM Modeler",
                                               MessageBoxButtons.YesNo,
                                               MessageBoxIcon.Question) == DialogResult.Yes;
      else return true;
    }

    /// <summary>
    /// Switches the filter to dimensions that have both a class and a tolerance. The tolerance-only
    /// and class-only handlers below work the same way with their own option. If calculation types
    /// are mixed, all calculation radio buttons are cleared.
    /// </summary>
    private void qRibbonCheckClassAndTol_ItemActivated(object sender, Qios.DevSuite.Components.QCompositeEventArgs e)
    {
      if (AskUserChangeOverwrite(opts, FrmDimDict, ToolOptionValues.EDimSelectOption.SelectDimsWithClassAndTol))
      {
        opts.ModelConfig.DimensionSelectOption = ToolOptionValues.EDimSelectOption.SelectDimsWithClassAndTol;
        SetFilterOptionChecks(opts.ModelConfig.DimensionSelectOption);
        if (FrmDimDict.FindIfDifferentCalcTypesExist())
          SetCalcOptionChecks(FrmDimDict, ETypeOfCalculation.user);
        // ItemCheck and ItemChecked return early while this is set, so the check changes made by
        // SetLineSelections are not taken as user edits.
        DoInitRows = true;
        FrmDimDict.SetFilter(opts.ModelConfig.DimensionSelectOption);
        // When every dimension is shown, the rows already exist, so only the checks and cells are
        // updated. Otherwise the list is redrawn so it holds only the dimensions that pass the
        // filter.
        if (opts.PrivateConfig.ShowAllDimensions == false) FillListView(false);
        DimListView.SetLineSelections(FrmDimDict, opts.ModelConfig.DimensionSelectOption, opts.PrivateConfig.ShowAllDimensions);
        DimListView.UpdateAllCells(FrmDimDict, opts);
        DoInitRows = false;
      }
    }

    /// <summary>
    /// Same flow as the class-and-tolerance filter, using SelectDimsWithTolerance.
    /// </summary>
    private void qRibbonCheckTol_ItemActivated(object sender, Qios.DevSuite.Components.QCompositeEventArgs e)
    {
      if (AskUserChangeOverwrite(opts, FrmDimDict, ToolOptionValues.EDimSelectOption.SelectDimsWithTolerance))
      {
        opts.ModelConfig.DimensionSelectOption = ToolOptionValues.EDimSelectOption.SelectDimsWithTolerance;
        SetFilterOptionChecks(opts.ModelConfig.DimensionSelectOption);
        if (FrmDimDict.FindIfDifferentCalcTypesExist())
          SetCalcOptionChecks(FrmDimDict, ETypeOfCalculation.user);
        DoInitRows = true;
        FrmDimDict.SetFilter(opts.ModelConfig.DimensionSelectOption);
        if (opts.PrivateConfig.ShowAllDimensions == false) FillListView(false);
        DimListView.SetLineSelections(FrmDimDict, opts.ModelConfig.DimensionSelectOption, opts.PrivateConfig.ShowAllDimensions);
        DimListView.UpdateAllCells(FrmDimDict, opts);
        DoInitRows = false;
      }
    }
    /// <summary>
    /// Same flow as the class-and-tolerance filter, using SelectDimsWithClass.
    /// </summary>
    private void qRibbonCheckClass_ItemActivated(object sender, Qios.DevSuite.Components.QCompositeEventArgs e)
    {
      if (AskUserChangeOverwrite(opts, FrmDimDict, ToolOptionValues.EDimSelectOption.SelectDimsWithClass))
      {
        opts.ModelConfig.DimensionSelectOption = ToolOptionValues.EDimSelectOption.SelectDimsWithClass;
        SetFilterOptionChecks(opts.ModelConfig.DimensionSelectOption);
        if (FrmDimDict.FindIfDifferentCalcTypesExist())
          SetCalcOptionChecks(FrmDimDict, ETypeOfCalculation.user);
        DoInitRows = true;
        FrmDimDict.SetFilter(opts.ModelConfig.DimensionSelectOption);
        if (opts.PrivateConfig.ShowAllDimensions == false) FillListView(false);
        DimListView.SetLineSelections(FrmDimDict, opts.ModelConfig.DimensionSelectOption, opts.PrivateConfig.ShowAllDimensions);
        DimListView.UpdateAllCells(FrmDimDict, opts);
        DoInitRows = false;
      }
    }

    private void qRibbonUncheckAll_ItemActivated(object sender, Qios.DevSuite.Components.QCompositeEventArgs e)
    {
    }

    /// <summary>
    /// Moves the ribbon to the next tab page, which is the CAM Model page after the home page.
    /// </summary>
    private void qRibbonGotoExportTab_ItemActivated(object sender, Qios.DevSuite.Components.QCompositeEventArgs e)
    {
      this.qRibbonCAMModel.ActivateNextTabPage(false);
    }

    /// <summary>
    /// Makes the maximum value the default calculation for all dimensions, after confirming that
    /// per-row choices may be overwritten. The other three radio handlers pair their calculation
    /// type with a summary method in the same way: mean with mean, min with minimum, and none with
    /// mixed.
    /// </summary>
    private void radioButtonMax_Click(object sender, EventArgs e)
    {
      if (AskUserChangeOverwrite(opts, FrmDimDict, opts.ModelConfig.DimensionSelectOption))
      {
        opts.ModelConfig.DefaultCalculationType = ETypeOfCalculation.maxCalc;
        opts.ModelGenerator.CamFileHandler.CalculateSummaryMethod = CamModelGenerator.ECalcSummaryMethod.maximum;
        // The label is read again after the summary method changes, because the handler builds the
        // target file name from its own settings.
        qCompositeTextResultFile.Title = opts.ModelGenerator.CamFileHandler.TargetFileName;
        // Applies the new default to the dictionary entries before the cells are redrawn from
        // them.
        FrmDimDict.ChangeToCalcType(opts.ModelConfig.DefaultCalculationType);
        DimListView.UpdateAllCells(FrmDimDict, opts);
      }
    }

    private void radioButtonMittel_Click(object sender, EventArgs e)
    {
      if (AskUserChangeOverwrite(opts, FrmDimDict, opts.ModelConfig.DimensionSelectOption))
      {
        opts.ModelConfig.DefaultCalculationType = ETypeOfCalculation.meanCalc;
        opts.ModelGenerator.CamFileHandler.CalculateSummaryMethod = CamModelGenerator.ECalcSummaryMethod.mean;
        qCompositeTextResultFile.Title = opts.ModelGenerator.CamFileHandler.TargetFileName;
        FrmDimDict.ChangeToCalcType(opts.ModelConfig.DefaultCalculationType);
        DimListView.UpdateAllCells(FrmDimDict, opts);
      }
    }

    private void radioButtonMin_Click(object sender, EventArgs e)
    {
      if (AskUserChangeOverwrite(opts, FrmDimDict, opts.ModelConfig.DimensionSelectOption))
      {
        opts.ModelConfig.DefaultCalculationType = ETypeOfCalculation.minCalc;
        opts.ModelGenerator.CamFileHandler.CalculateSummaryMethod = CamModelGenerator.ECalcSummaryMethod.minimum;
        qCompositeTextResultFile.Title = opts.ModelGenerator.CamFileHandler.TargetFileName;
        FrmDimDict.ChangeToCalcType(opts.ModelConfig.DefaultCalculationType);
        DimListView.UpdateAllCells(FrmDimDict, opts);
      }
    }
    private void radioButtonNOP_Click(object sender, EventArgs e)
    {
      if (AskUserChangeOverwrite(opts, FrmDimDict, opts.ModelConfig.DimensionSelectOption))
      {
        opts.ModelConfig.DefaultCalculationType = ETypeOfCalculation.noCalc;
        // Having no default operation is recorded as a mixed summary, the same value used when
        // rows are set one by one through cboListView.
        opts.ModelGenerator.CamFileHandler.CalculateSummaryMethod = CamModelGenerator.ECalcSummaryMethod.mixed;
        qCompositeTextResultFile.Title = opts.ModelGenerator.CamFileHandler.TargetFileName;
        FrmDimDict.ChangeToCalcType(opts.ModelConfig.DefaultCalculationType);
        DimListView.UpdateAllCells(FrmDimDict, opts);
      }
    }
    /// <summary>
    /// Stores widths only after InitListView has finished, because RestoreSavedColumnWidths raises
    /// this event for every column.
    /// </summary>
    private void listViewNF1_ColumnWidthChanged(object sender, ColumnWidthChangedEventArgs e)
    {
      if (!DoInitColumns) StoreCurrentColumnWidths();
    }
    /// <summary>
    /// Runs after a check has changed. A dimension that cannot be CAM-processed, or any row while
    /// the part is already a CAM model, is unchecked again and painted with the unselected color.
    /// Unchecking it raises ItemCheck, but that handler skips such rows.
    /// </summary>
    private void listViewNF1_ItemChecked(object sender, ItemCheckedEventArgs e)
    {
      if (DoInitRows) return;
      if (!FrmDimDict[e.Item.Tag.ToString()].IsCAMEnabled || FrmDimDict.IsCAMModel)//reset item state for impossible items or CAM models
      {
        e.Item.BackColor = DimListView.UnselectedBackColor;
        e.Item.Checked = false;
      }
    }

    /// <summary>
    /// Runs before a check changes, so e.CurrentValue is the old state. Checked means the row is
    /// being cleared: it is deselected and set to noCalc. Unchecked means it is being ticked: it is
    /// selected and given the default calculation type. Either way the filter becomes UserDefined.
    /// </summary>
    private void listViewNF1_ItemCheck(object sender, ItemCheckEventArgs e)
    {
      if (DoInitRows) return;
      ListViewItem lvi = listViewNF1.Items[e.Index];
      if (FrmDimDict[lvi.Tag.ToString()].IsCAMEnabled  && !FrmDimDict.IsCAMModel)
      {
        if (opts.ModelConfig.DimensionSelectOption != ToolOptionValues.EDimSelectOption.UserDefined)
        {
          //Changing checkmarks explicitely must disable other check filter options
          opts.ModelConfig.DimensionSelectOption = ToolOptionValues.EDimSelectOption.UserDefined;
          SetFilterOptionChecks(opts.ModelConfig.DimensionSelectOption);
        }
        // Indeterminate leaves the entry as it is, but the display values and cell are still
        // refreshed below.
        switch (e.CurrentValue)
        {
          case CheckState.Checked:
            lvi.BackColor = DimListView.UnselectedBackColor;
            FrmDimDict[lvi.Tag.ToString()].IsSelected = false;
            FrmDimDict[lvi.Tag.ToString()].UpdateCamAction(ETypeOfCalculation.noCalc, opts.ModelConfig);
            break;
          case CheckState.Unchecked:
            lvi.BackColor = DimListView.SelectedBackColor;
            FrmDimDict[lvi.Tag.ToString()].IsSelected = true;
            FrmDimDict[lvi.Tag.ToString()].UpdateCamAction(opts.ModelConfig.DefaultCalculationType, opts.ModelConfig);
            break;
          case CheckState.Indeterminate:
            break;
        }
        // The display strings are worked out again from the new action before the row's cells are
        // redrawn.
        FrmDimDict[lvi.Tag.ToString()].UpdateDisplayValues(opts.PrivateConfig, FrmDimDict.IsCAMModel);
        DimListView.UpdateCell(FrmDimDict, lvi);
      }
    }
    /// <summary>
    /// Places the calculation-option combo over column 6 of the clicked row. This happens only when
    /// the click lands inside that column, the row is CAM-enabled, and both tolerance cells hold
    /// text. Any other click hides the combo.
    /// </summary>
    private void listViewNF1_MouseUp(object sender, MouseEventArgs e)
    {
      try
      {
        lvSelectedItem = null;
        // GetItemAt returns null when the click is below the last row, and the branch below
        // handles that case.
        lvSelectedItem = listViewNF1.GetItemAt(e.X, e.Y);

        if (lvSelectedItem == null || !FrmDimDict[lvSelectedItem.Tag.ToString()].IsCAMEnabled)
        {
          cboListView.Visible = false;
          return;
        }
        else
        {
          // Left edge of the calculation-option column, the sum of the six column widths before
          // it. With the designer widths 25, 101, 104, 57, 91 and 91 this is 469, and the column
          // ends at 469 + 94 = 563.
          int calcOptColumn = listViewNF1.Columns[0].Width +
                              listViewNF1.Columns[1].Width +
                              listViewNF1.Columns[2].Width +
                              listViewNF1.Columns[3].Width +
                              listViewNF1.Columns[4].Width +
                              listViewNF1.Columns[5].Width;
          int calcColumn = calcOptColumn + listViewNF1.Columns[6].Width;
          // Rows without an upper or lower tolerance get no per-row calculation choice.
          if ((lvSelectedItem.SubItems[4].Text == System.String.Empty) ||
            (lvSelectedItem.SubItems[5].Text == System.String.Empty))
          {
            cboListView.Visible = false;
            return;
          }
          else
          {
            if ((e.X >= calcOptColumn) & (e.X < calcColumn))
            {
              Rectangle r = lvSelectedItem.Bounds;
              // The list is scrolled so far left that the row's right edge at this width is off
              // screen, so no combo is shown.
              if ((r.Left + listViewNF1.Columns[6].Width) < 0)
              {
                cboListView.Visible = false;
                return;
              }
              else
              {
                // A negative r.Left means the list is scrolled horizontally. The width shrinks by
                // the hidden part and is capped at the list width.
                if (r.Left < 0)
                {
                  if ((r.Left + listViewNF1.Columns[6].Width) > listViewNF1.Width)
                  {
                    r.Width = listViewNF1.Width;
                    r.X = calcOptColumn;
                  }
                  else
                  {
                    r.Width = listViewNF1.Columns[6].Width + r.Left;
                    r.X = calcOptColumn;
                  }
                }
                else
                {
                  r.Width = listViewNF1.Columns[6].Width;
                  r.X = calcOptColumn;
                }
                // Row bounds are relative to the list, so the list's offset inside the form is
                // added to place the combo, which is a child of the form.
                r.Y += listViewNF1.Top;
                r.X += listViewNF1.Left;
                cboListView.Bounds = r;
                cboListView.Visible = true;
                cboListView.BringToFront();
                cboListView.Focus();
              }
              return;
            }
            else
            {
              cboListView.Visible = false; //Make control invisible
              return;
            }
          }
        }
      }
      catch (Exception)
      {
        cboListView.Visible = false; //Make control invisible
      }
    }
    /// <summary>
    /// For the first selected row, fetches the part's dimension by its variable-table name and
    /// passes it to HL.AddHighlight after clearing with HL.HideHighlight.
    /// </summary>
    private void listViewNF1_ItemSelectionChanged(object sender, ListViewItemSelectionChangedEventArgs e)
    {
      int li = -1;

      // SelectedIndices is empty while the selection moves between rows, so li stays -1 and
      // nothing happens.
      if ((sender as ListViewNF).SelectedIndices.Count > 0)
        li = (sender as ListViewNF).SelectedIndices[0];

      if (li >= 0)
      {
        HL.HideHighlight();
        SEComputedDimTolInfo cdti = FrmDimDict[listViewNF1.Items[li].Tag.ToString()];
        object obj = GetDimByName(SEPartDoc, ((SEDimInfo)FrmDimDict[listViewNF1.Items[li].Tag.ToString()].DimInfo).VarTableName);
        if (((SEDimInfo)cdti.DimInfo).IsPMI)
        {
          HL.AddHighlight((Dimension)obj);
        }
        else
        {
          HL.AddHighlight((Dimension)obj);
        }
      }
    }

    /// <summary>
    /// Resolves a variable-table name through the document's Variables.Translate. It returns null
    /// if the result is not a Dimension or if Translate throws.
    /// </summary>
    object GetDimByName(PartDocument partDoc, string dimName)
    {
      Variables vars = null;
      vars = (Variables)partDoc.Variables;
      try
      {
        return vars.Translate(dimName) as Dimension;
      }
      catch { return null; }
    }

    /// <summary>
    /// Applies the calculation option picked in the row combo to the remembered row. The combo
    /// index is cast straight to ETypeOfCalculation, so the combo items must follow the enum order.
    /// </summary>
    private void cboListView_SelectedIndexChanged(object sender, System.EventArgs e)
    {
      if (lvSelectedItem == null)
        return;

      if (InitComboCalculation)
      {
        InitComboCalculation = false;
        return;
      }
      int calcOptionIdx = cboListView.SelectedIndex;
      // A choice made for one row means the whole model no longer follows a single method. The
      // summary becomes mixed and every default radio button is cleared.
      opts.ModelGenerator.CamFileHandler.CalculateSummaryMethod = CamModelGenerator.ECalcSummaryMethod.mixed;

      radioButtonNOP.Checked = false;
      radioButtonMax.Checked = false;
      radioButtonMin.Checked = false;
      radioButtonMittel.Checked = false;
      qCompositeTextResultFile.Title = opts.ModelGenerator.CamFileHandler.TargetFileName;

      // Checking the row raises ItemCheck, which for an unchecked row sets the default
      // calculation. The UpdateCamAction call below runs after it, so the chosen option wins.
      lvSelectedItem.Checked = true; //Automatically marks the item too
      SEComputedDimTolInfo cdti = FrmDimDict[lvSelectedItem.Tag.ToString()];
      cdti.UpdateCamAction((ETypeOfCalculation)calcOptionIdx, opts.ModelConfig);

      cdti.UpdateDisplayValues(opts.PrivateConfig, FrmDimDict.IsCAMModel);
      DimListView.UpdateCell(FrmDimDict, lvSelectedItem);
      cboListView.Hide();
    }

    /// <summary>
    /// Toggles between docked and floating. A checked pin means docked, so floating is the inverse
    /// of Checked. The form is re-placed and its new position and size are stored.
    /// </summary>
    private void qRibbonFloat_ItemActivated(object sender, Qios.DevSuite.Components.QCompositeEventArgs e)
    {
      this.qRibbonFloat.Checked = !this.qRibbonFloat.Checked;
      this._DialogInfo.DialogFloating = !this.qRibbonFloat.Checked;
      int Left = this._DialogInfo.Left;
      int Top = this._DialogInfo.Top;
      WindowsFormHelper.SetFormMode(this,
                                    ToolCommandHandler.SEApplication,
                                    true,
                                    _DialogInfo.DialogFloating,
                                    ref Left, ref Top);
      _DialogInfo.Left = Left;
      _DialogInfo.Top = Top;
      _DialogInfo.Width = this.Width;
      _DialogInfo.Height = this.Height;
      // The tooltip is chosen from opts.PrivateConfig.FormFloating, not from the display info set
      // above.
      if (opts.PrivateConfig.FormFloating)
        this.qRibbonFloat.ToolTipText = ToolCommandHandler.ToolNls.NLTranslate("Dialog", "WindowBind");
      else
        this.qRibbonFloat.ToolTipText = ToolCommandHandler.ToolNls.NLTranslate("Dialog", "WindowUnbind");
    }

    /// <summary>
    /// Units change only the text format, so the existing dictionary is redrawn without reading the
    /// part again.
    /// </summary>
    private void cbxShowUnits_CheckedChanged(object sender, System.EventArgs e)
    {
      opts.PrivateConfig.ShowUnits = cbxShowUnits.Checked;
      FillListView(false);
    }

    /// <summary>
    /// Whether synchronous dimensions are included changes the set of dimensions read. The part is
    /// read again and the ribbon state worked out once more, since the counts may have changed.
    /// </summary>
    private void cbxDoSynch_CheckedChanged(object sender, System.EventArgs e)
    {
      opts.ModelConfig.ProcessSynchDimensions = cbxDoSynch.Checked;
      FillListView(true);
      SetRibbonEnablement(opts.ModelConfig.GenerateMode, FrmDimDict);
    }

    /// <summary>
    /// Showing all dimensions or only filtered ones changes the rows, so the part is read again and
    /// the ribbon state refreshed.
    /// </summary>
    private void cbxShowAllDims_CheckedChanged(object sender, System.EventArgs e)
    {
      opts.PrivateConfig.ShowAllDimensions = this.cbxShowAllDims.Checked;
      FillListView(true);
      SetRibbonEnablement(opts.ModelConfig.GenerateMode, FrmDimDict);
    }

    /// <summary>
    /// The selected index is the number of decimals, because each precision list holds "1", "0.1",
    /// "0.12" and so on. Picking "0.123" at index 3 stores 3. The five handlers below follow the
    /// same rule.
    /// </summary>
    private void qRibbonInputBoxLinPrec_InputBox_SelectedIndexChanged(object sender, System.EventArgs e)
    {
      opts.PrivateConfig.LengthDecimalCount = this.qRibbonInputBoxLinPrec.InputBox.SelectedIndex;
      FillListView(false);
    }

    private void qRibbonInputBoxLinTolPrec_InputBox_SelectedIndexChanged(object sender, System.EventArgs e)
    {
      opts.PrivateConfig.LengthToleranceDecimalCount = this.qRibbonInputBoxLinTolPrec.InputBox.SelectedIndex;
      FillListView(false);
    }

    private void qRibbonInputBoxAngPrec_InputBox_SelectedIndexChanged(object sender, System.EventArgs e)
    {
      opts.PrivateConfig.AngleDecimalCount = this.qRibbonInputBoxAngPrec.InputBox.SelectedIndex;
      FillListView(false);
    }

    private void qRibbonInputBoxAngTolPrec_InputBox_SelectedIndexChanged(object sender, System.EventArgs e)
    {
      opts.PrivateConfig.AngleToleranceDecimalCount = this.qRibbonInputBoxAngTolPrec.InputBox.SelectedIndex;
      FillListView(false);
    }

    /// <summary>
    /// Export rounding belongs to the model config rather than the private display config, so it
    /// travels with the model settings.
    /// </summary>
    private void qRibbonInputBoxOutLinPrec_InputBox_SelectedIndexChanged(object sender, System.EventArgs e)
    {
      opts.ModelConfig.RoundLinToDecimals = this.qRibbonInputBoxOutLinPrec.InputBox.SelectedIndex;
      FillListView(false);
    }

    private void qRibbonInputBoxOutAngPrec_InputBox_SelectedIndexChanged(object sender, System.EventArgs e)
    {
      opts.ModelConfig.RoundAngToDecimals = this.qRibbonInputBoxOutAngPrec.InputBox.SelectedIndex;
      FillListView(false);
    }

    /// <summary>
    /// Builds the actions from the current selection. It refuses with a message when none are
    /// selected. Otherwise it hides the form, flags the post action and ends the command so the
    /// export runs after the dialog.
    /// </summary>
    private void qRibbonItemSaveModel_ItemActivated(object sender, Qios.DevSuite.Components.QCompositeEventArgs e)
    {
      opts.ModelGenerator.FillActions(FrmDimDict);
      if (opts.ModelGenerator.DimActions.Count == 0)
      {
        System.Windows.Forms.MessageBox.Show(ToolCommandHandler.ToolNls.NLTranslate("Messages", "NoDimensionsSelected"),
                                               "CAM Modeler",
                                               MessageBoxButtons.OK,
                                               MessageBoxIcon.Information);
        return;
      }
      // Cleared so that, if the form is shown again, VisibleChanged refills it from the settings.
      _FormDataLoaded = false;
      this.Hide();
      // Set before TerminateCommand so the parent sees the request when the command ends.
      ToolCommandHandler.Parent.ToolPostActionInfo.DoPostAction = true;
      ToolCommandHandler.Parent.TerminateCommand();
    }

    /// <summary>
    /// Writes the calculated CAM values into the open part. On success it marks the part as a CAM
    /// model and reads it again, which locks the filter and calculation panels. On failure it
    /// switches the ribbon to the undefined mode, which disables the home and save pages.
    /// </summary>
    private void qRibbonItemPerform_ItemActivated(object sender, Qios.DevSuite.Components.QCompositeEventArgs e)
    {
      opts.ModelGenerator.FillActions(FrmDimDict);
      if (opts.ModelGenerator.DimActions.Count == 0)
      {
        System.Windows.Forms.MessageBox.Show(ToolCommandHandler.ToolNls.NLTranslate("Messages", "NoDimensionsSelected"),
                                               "CAM Modeler",
                                               MessageBoxButtons.OK,
                                               MessageBoxIcon.Information);
        return;
      }

      if (opts.ModelGenerator.ApplyCamDimensions(SEPartDoc))
      {
        opts.ModelGenerator.SetCAMModelAttributes(SEPartDoc, true, opts.ModelConfig);
        this.FillListView(true);
        SetFilterOptionChecks(opts.ModelConfig.DimensionSelectOption);
        SetRibbonEnablement(opts.ModelConfig.GenerateMode, FrmDimDict);
      }
      else
      {
        System.Windows.Forms.MessageBox.Show(ToolCommandHandler.ToolNls.NLTranslate("Messages", "FailedSetCamValues"),
                                               "CAM Modeler",
                                               MessageBoxButtons.OK,
                                               MessageBoxIcon.Error);
        SetRibbonEnablement(CamModelGenerator.EModelGenerateMode.GenerateUndefined, FrmDimDict);
      }
    }

    /// <summary>
    /// Puts the nominal values back into the part and removes the CAM-model markers. It resets the
    /// dictionary's model options from the global config before reading the part again.
    /// </summary>
    private void qRibbonItemRestore_ItemActivated(object sender, Qios.DevSuite.Components.QCompositeEventArgs e)
    {
      if (opts.ModelGenerator.RestoreNominalDimensions(SEPartDoc, FrmDimDict))
      {
        opts.ModelGenerator.DeleteCAMModelAttributes(SEPartDoc); //Removes model type & value attribute marker
        FrmDimDict.ModelOptions.InitFromGlobal(opts.GlobalConfig);
        FrmDimDict.SetFilter(FrmDimDict.ModelOptions.DimensionSelectOption);
        this.FillListView(true);
        SetFilterOptionChecks(opts.ModelConfig.DimensionSelectOption);
        SetRibbonEnablement(opts.ModelConfig.GenerateMode, FrmDimDict);
      }
      else
      {
        System.Windows.Forms.MessageBox.Show(ToolCommandHandler.ToolNls.NLTranslate("Messages", "FailedSetNominalValues"),
                                               "CAM Modeler",
                                               MessageBoxButtons.OK,
                                               MessageBoxIcon.Warning);
        SetRibbonEnablement(CamModelGenerator.EModelGenerateMode.GenerateUndefined, FrmDimDict);
      }
    }

    /// <summary>
    /// Saves the per-dimension calculation choices to the part. Whether or not that succeeds, the
    /// list is read again and the ribbon state is worked out from the configured mode.
    /// </summary>
    private void qRibbonItemSaveCalculations_ItemActivated(object sender, Qios.DevSuite.Components.QCompositeEventArgs e)
    {
      if (!opts.ModelGenerator.SaveCalculatedDimensionInfos(SEPartDoc, FrmDimDict))
      {
        System.Windows.Forms.MessageBox.Show(ToolCommandHandler.ToolNls.NLTranslate("Messages", "FailedSetNominalValues"),
                                               "CAM Modeler",
                                               MessageBoxButtons.OK,
                                               MessageBoxIcon.Warning);
        SetRibbonEnablement(CamModelGenerator.EModelGenerateMode.GenerateUndefined, FrmDimDict);
      }
      FillListView(true);
      SetFilterOptionChecks(opts.ModelConfig.DimensionSelectOption);
      SetRibbonEnablement(opts.ModelConfig.GenerateMode, FrmDimDict);
    }

    /// <summary>
    /// Removes the saved calculation choices from the part and resets the dictionary options from
    /// the global config before reading the part again.
    /// </summary>
    private void qRibbonItemClearCalculations_ItemActivated(object sender, Qios.DevSuite.Components.QCompositeEventArgs e)
    {
      opts.ModelGenerator.ClearCalculatedInfos(SEPartDoc, FrmDimDict);
      FrmDimDict.ModelOptions.InitFromGlobal(opts.GlobalConfig); //Back from Selected to UserDefined
      FrmDimDict.SetFilter(FrmDimDict.ModelOptions.DimensionSelectOption);
      FillListView(true);
      SetFilterOptionChecks(opts.ModelConfig.DimensionSelectOption);
      SetRibbonEnablement(opts.ModelConfig.GenerateMode, FrmDimDict);
    }

    /// <summary>
    /// UserDefinedPath is the inverse of the checkbox. When unchecked, the stored output folder can
    /// be edited. When checked, the active part's folder is shown and editing is locked.
    /// </summary>
    private void cbxSaveToSourcePath_CheckedChanged(object sender, EventArgs e)
    {
      opts.ModelConfig.UserDefinedPath = !cbxSaveToSamePath.Checked;
      if (!cbxSaveToSamePath.Checked)
      {
        tbxOutPath.Text = opts.ModelConfig.OutFilePath;
        tbxOutPath.Enabled = true;
        qBtnSearchFolder.Enabled = true;
      }
      else
      {
        tbxOutPath.Text =
          ((PartDocument)VALRETIATool.SEApplication.ActiveDocument).Path;
        tbxOutPath.Enabled = false;
        qBtnSearchFolder.Enabled = false;
      }
      toolTip1.SetToolTip(cbxSaveToSamePath, ToolCommandHandler.ToolNls.NLTranslate("Dialog", "DirectoryTooTip", tbxOutPath.Text));
      // The file handler gets the flag and the stored folder, not the text box content shown for
      // the part folder.
      opts.ModelGenerator.CamFileHandler.SetTargetPath(opts.ModelConfig.UserDefinedPath, opts.ModelConfig.OutFilePath);
    }

    /// <summary>
    /// Lets the user pick the output folder, starting at the root of drive C. On cancel the box
    /// shows "???" while the stored folder stays the same, and the handler is updated from the
    /// stored value in both cases.
    /// </summary>
    private void qBtnSearchFolder_ItemActivated(object sender, Qios.DevSuite.Components.QCompositeEventArgs e)
    {
      System.Windows.Forms.FolderBrowserDialog dirDialog = new System.Windows.Forms.FolderBrowserDialog();
      dirDialog.Description = "Ordner, in dem die CAM Datei gespeichert wird";
      dirDialog.SelectedPath = "C:\\";
      if (dirDialog.ShowDialog(this) == System.Windows.Forms.DialogResult.OK)
      {
        tbxOutPath.Text = dirDialog.SelectedPath;
        toolTip1.SetToolTip(tbxOutPath, ToolCommandHandler.ToolNls.NLTranslate("Dialog", "DirectoryTooTip", tbxOutPath.Text));
        opts.ModelConfig.OutFilePath = tbxOutPath.Text;
      }
      else
      {
        tbxOutPath.Text = "???";
        toolTip1.SetToolTip(tbxOutPath, ToolCommandHandler.ToolNls.NLTranslate("Dialog", "DirectoryTooTip", tbxOutPath.Text));
      }
      opts.ModelGenerator.CamFileHandler.SetTargetPath(opts.ModelConfig.UserDefinedPath, opts.ModelConfig.OutFilePath);
    }

    /// <summary>
    /// Accepts typed text only if it names an existing directory. Otherwise the box goes back to
    /// the stored folder.
    /// </summary>
    private void tbxOutPath_Leave(object sender, EventArgs e)
    {
      if (Directory.Exists(tbxOutPath.Text))
        opts.ModelConfig.OutFilePath = tbxOutPath.Text;
      else
        tbxOutPath.Text = opts.ModelConfig.OutFilePath;
      toolTip1.SetToolTip(tbxOutPath, ToolCommandHandler.ToolNls.NLTranslate("Dialog", "DirectoryTooTip", tbxOutPath.Text));
      opts.ModelGenerator.CamFileHandler.SetTargetPath(opts.ModelConfig.UserDefinedPath, opts.ModelConfig.OutFilePath);
    }

    /// <summary>
    /// The index is cast to EFileSuffix. InitDropDowns fills this combo in enum order, so index and
    /// value match. The free-text suffix box is usable only for UserDefined.
    /// </summary>
    private void cboFileSuffix_SelectedIndexChanged(object sender, EventArgs e)
    {
      opts.ModelConfig.SuffixMethod = (EFileSuffix)cboFileSuffix.SelectedIndex;

      if (opts.ModelConfig.SuffixMethod == EFileSuffix.UserDefined)
        tbxUserFileSuffix.Enabled = true;
      else
        tbxUserFileSuffix.Enabled = false;

      opts.ModelGenerator.CamFileHandler.FileSuffixOption = opts.ModelConfig.SuffixMethod;
      qCompositeTextResultFile.Title = opts.ModelGenerator.CamFileHandler.TargetFileName;
    }

    /// <summary>
    /// Stores the typed suffix when the box loses focus and shows the file name that results.
    /// </summary>
    private void tbxUserFileSuffix_Leave(object sender, EventArgs e)
    {
      opts.ModelConfig.SuffixText = tbxUserFileSuffix.Text;
      opts.ModelGenerator.CamFileHandler.CustSuffix = opts.ModelConfig.SuffixText;
      qCompositeTextResultFile.Title = opts.ModelGenerator.CamFileHandler.TargetFileName;
    }

    /// <summary>
    /// The index is cast to EFileType. The items come from FileTypeNames and FileTypeExtensions in
    /// index order.
    /// </summary>
    private void cboFileTypes_SelectedIndexChanged(object sender, EventArgs e)
    {
      opts.ModelConfig.OutFileType = (ToolOptionValues.EFileType)cboFileTypes.SelectedIndex;
      opts.ModelGenerator.CamFileHandler.OutputFileType = opts.ModelConfig.OutFileType;
      qCompositeTextResultFile.Title = opts.ModelGenerator.CamFileHandler.TargetFileName;
    }

    /// <summary>
    /// Copies the comment text into the model config and the file handler.
    /// </summary>
    private void qCompositeItemInputBox1_InputBox_Leave(object sender, EventArgs e)
    {
      opts.ModelConfig.Comment = qCompositeItemInputBoxComment.InputBox.Text;
      opts.ModelGenerator.CamFileHandler.Comment = opts.ModelConfig.Comment;
    }
    /// <summary>
    /// Builds everything that does not depend on saved values: columns, drop-down contents,
    /// localized texts and ribbon state. It also wires the progress events of the current
    /// dictionary. InitializingForm keeps FillListView from running during this work.
    /// </summary>
    void InitForm(CamModelGenerator.EModelGenerateMode GenMode)
    {
      try
      {
        InitializingForm = true;

        InitListView();

        // Must run before FillFormInfo, whose RestoreSavedValues sets SelectedIndex on these lists
        // and needs them filled.
        InitDropDowns();
        InitRibbonTexts(ToolCommandHandler.ToolNls, GenMode);

        this.qRibbonCAMModel.ActivateTabPage(qRibbonPageHome);
        SetRibbonEnablement(GenMode, FrmDimDict);

        // Status item 0 is the mode label and item 1 the progress bar, which FillListView shows
        // only while reading.
        statusStripMainForm.Items[0].Visible = true;
        statusStripMainForm.Items[1].Visible = false;
        qRibbonFloat.Checked = !_DialogInfo.DialogFloating;

        // These handlers are attached to the dictionary instance current at this point.
        FrmDimDict.InitProgressEvent += ProgressInitHandler;
        FrmDimDict.NextProgressStepEvent += ProgressNextHandler;
        InitializingForm = false;
      }
      catch (Exception e)
      {
        System.Windows.Forms.MessageBox.Show(e.ToString(),
                                               "CAM Modeler",
                                               MessageBoxButtons.OK,
                                               MessageBoxIcon.Warning);
      }
    }

    /// <summary>
    /// Sets the list height, restores saved column widths, and sets localized headers and
    /// alignment. DoInitColumns is raised around the work so the width events it causes are not
    /// saved.
    /// </summary>
    void InitListView()
    {
      this.listViewNF1.Height = this.statusStripMainForm.Top - this.listViewNF1.Top;
      DoInitColumns = true;
      RestoreSavedColumnWidths();
      listViewNF1.Columns[1].TextAlign = HorizontalAlignment.Left;
      listViewNF1.Columns[1].Text = ToolCommandHandler.ToolNls.NLTranslate("Dialog", "ListHead1");  //System Name
      listViewNF1.Columns[2].Text = ToolCommandHandler.ToolNls.NLTranslate("Dialog", "ListHead2");  //Value
      listViewNF1.Columns[2].TextAlign = HorizontalAlignment.Right;
      listViewNF1.Columns[3].Text = ToolCommandHandler.ToolNls.NLTranslate("Dialog", "ListHead3");  //Class
      listViewNF1.Columns[4].Text = ToolCommandHandler.ToolNls.NLTranslate("Dialog", "ListHead4");  //Upper toleranze
      listViewNF1.Columns[4].TextAlign = HorizontalAlignment.Right;
      listViewNF1.Columns[5].Text = ToolCommandHandler.ToolNls.NLTranslate("Dialog", "ListHead5");  //Lower tolerance
      listViewNF1.Columns[5].TextAlign = HorizontalAlignment.Right;
      listViewNF1.Columns[6].Text = ToolCommandHandler.ToolNls.NLTranslate("Dialog", "ListHead6");  //Calculation option
      listViewNF1.Columns[7].Text = ToolCommandHandler.ToolNls.NLTranslate("Dialog", "ListHead7");  //Calculation value
      listViewNF1.Columns[7].TextAlign = HorizontalAlignment.Right;
      DoInitColumns = false;
    }
    /// <summary>
    /// Rebuilds the drop-downs from localized and configured texts. All six precision boxes share
    /// one list whose index equals the decimal count.
    /// </summary>
    void InitDropDowns()
    {
      //Init drop down boxes
      cboFileSuffix.Items.Clear();
      // Enum.GetValues yields values in ascending order, and keys are numbered from 1. Value 0
      // maps to "SuffixOption1".
      foreach (EFileSuffix fsx in Enum.GetValues(typeof(EFileSuffix)))
        cboFileSuffix.Items.Add(ToolCommandHandler.ToolNls.NLTranslate("Dialog", "SuffixOption" + ((int)fsx + 1).ToString()));

      cboFileTypes.Items.Clear();
      for (int i = 0; i < opts.ModelConfig.FileTypeExtensions.Length; i++)
        cboFileTypes.Items.Add(string.Format("{0} (*{1})",
                                               opts.ModelConfig.FileTypeNames[i],
                                               opts.ModelConfig.FileTypeExtensions[i]));

      cboListView.Items.Clear();
      // The last entry of CalculateOptions is left out of the row combo. Its index then matches
      // the default calculation type used to preselect it.
      for (int i = 0; i < DimListView.CalculateOptions.Length - 1; i++)
        cboListView.Items.Add(this.DimListView.CalculateOptions[i]);
      cboListView.SelectedIndex = (int)opts.ModelConfig.DefaultCalculationType;

      // Index n means n decimals. Index 0, "1", means whole numbers, and index 7 means seven
      // places.
      object[] prec = new object[] {"1", "0.1", "0.12", "0.123", "0.1234", "0.12345", "0.123456", "0.1234567"};
      Size size = new Size(85, 21);

      qRibbonInputBoxLinPrec.InputBox.Configuration.InputStyle = Qios.DevSuite.Components.QInputBoxStyle.DropDownList;
      qRibbonInputBoxLinPrec.ControlSize = size;
      qRibbonInputBoxLinPrec.InputBox.Items.Clear();
      qRibbonInputBoxLinPrec.InputBox.Items.AddRange(prec);
      qRibbonInputBoxLinPrec.InputBox.TabIndex = 1;

      qRibbonInputBoxLinTolPrec.InputBox.Configuration.InputStyle = Qios.DevSuite.Components.QInputBoxStyle.DropDownList;
      qRibbonInputBoxLinTolPrec.ControlSize = size;
      qRibbonInputBoxLinTolPrec.InputBox.Items.Clear();
      qRibbonInputBoxLinTolPrec.InputBox.Items.AddRange(prec);
      qRibbonInputBoxLinTolPrec.InputBox.TabIndex = 2;

      qRibbonInputBoxAngPrec.InputBox.Configuration.InputStyle = Qios.DevSuite.Components.QInputBoxStyle.DropDownList;
      qRibbonInputBoxAngPrec.ControlSize = size;
      qRibbonInputBoxAngPrec.InputBox.Items.Clear();
      qRibbonInputBoxAngPrec.InputBox.Items.AddRange(prec);
      qRibbonInputBoxAngPrec.InputBox.TabIndex = 3;

      qRibbonInputBoxAngTolPrec.InputBox.Configuration.InputStyle = Qios.DevSuite.Components.QInputBoxStyle.DropDownList;
      qRibbonInputBoxAngTolPrec.ControlSize = size;
      qRibbonInputBoxAngTolPrec.InputBox.Items.Clear();
      qRibbonInputBoxAngTolPrec.InputBox.Items.AddRange(prec);
      qRibbonInputBoxAngTolPrec.InputBox.TabIndex = 4;

      qRibbonInputBoxOutLinPrec.InputBox.Configuration.InputStyle = Qios.DevSuite.Components.QInputBoxStyle.DropDownList;
      qRibbonInputBoxOutLinPrec.ControlSize = size;
      qRibbonInputBoxOutLinPrec.InputBox.Items.Clear();
      qRibbonInputBoxOutLinPrec.InputBox.Items.AddRange(prec);
      qRibbonInputBoxOutLinPrec.InputBox.TabIndex = 5;

      qRibbonInputBoxOutAngPrec.InputBox.Configuration.InputStyle = Qios.DevSuite.Components.QInputBoxStyle.DropDownList;
      qRibbonInputBoxOutAngPrec.ControlSize = size;
      qRibbonInputBoxOutAngPrec.InputBox.Items.Clear();
      qRibbonInputBoxOutAngPrec.InputBox.Items.AddRange(prec);
      qRibbonInputBoxOutAngPrec.InputBox.TabIndex = 6;
    }
    /// <summary>
    /// Sets all ribbon captions, tooltips and control labels from the NLS tables. The read panel is
    /// hidden, and the last home panel gets a different caption for in-place generation.
    /// </summary>
    void InitRibbonTexts(NLS toolNls, CamModelGenerator.EModelGenerateMode GenMode)
    {
      //Init ribbon

      qRibbonPageHome.Text = ToolCommandHandler.ToolNls.NLTranslate("Dialog", "Tab1");
      qRibbonPageSave.Text = ToolCommandHandler.ToolNls.NLTranslate("Dialog", "Tab2");
      qRibbonPageOptions.Text = ToolCommandHandler.ToolNls.NLTranslate("Dialog", "Tab3");

      qRibbonPanelRead.Visible = false;
      qRibbonPanelRead.Title = ToolCommandHandler.ToolNls.NLTranslate("Dialog", "Tab1Grp1");
      qRibbonPanelFilter.Title = ToolCommandHandler.ToolNls.NLTranslate("Dialog", "Tab1Grp2");
      qRibbonPanelCalcOptions.Title = ToolCommandHandler.ToolNls.NLTranslate("Dialog", "Tab1Grp3");
      qRibbonPanelStore.Title = ToolCommandHandler.ToolNls.NLTranslate("Dialog", "Tab1Grp5");
      if (GenMode == CamModelGenerator.EModelGenerateMode.GenerateInPlace)
        qRibbonPanelNext.Title = ToolCommandHandler.ToolNls.NLTranslate("Dialog", "Tab1Grp4T");
      else
        qRibbonPanelNext.Title = ToolCommandHandler.ToolNls.NLTranslate("Dialog", "Tab1Grp4");

      qRibbonPanelSave.Title = ToolCommandHandler.ToolNls.NLTranslate("Dialog", "Tab2Grp1");
      qRibbonPanelTarget.Title = ToolCommandHandler.ToolNls.NLTranslate("Dialog", "Tab2Grp2");
      qRibbonPanelComment.Title = ToolCommandHandler.ToolNls.NLTranslate("Dialog", "Tab2Grp3");

      qRibbonPanelDialog.Title = ToolCommandHandler.ToolNls.NLTranslate("Dialog", "Tab3Grp1");
      qRibbonPanelListOptions.Title = ToolCommandHandler.ToolNls.NLTranslate("Dialog", "Tab3Grp2");
      qRibbonPanelDisplayOpts.Title = ToolCommandHandler.ToolNls.NLTranslate("Dialog", "Tab3Grp3");
      qRibbonPanelExportOpt.Title = ToolCommandHandler.ToolNls.NLTranslate("Dialog", "Tab3Grp4");


      qRibbonItemScanDim.ToolTipText = ToolCommandHandler.ToolNls.NLTranslate("Dialog", "ScanDimToolTip");
      qRibbonItemCheckClassAndTol.ToolTipText = ToolCommandHandler.ToolNls.NLTranslate("Dialog", "CheckClassAndTolToolTip");
      qRibbonItemCheckTol.ToolTipText = ToolCommandHandler.ToolNls.NLTranslate("Dialog", "CheckTolToolTip");
      qRibbonItemCheckClass.ToolTipText = ToolCommandHandler.ToolNls.NLTranslate("Dialog", "CheckClassToolTip");
      qRibbonItemCheckClear.ToolTipText = ToolCommandHandler.ToolNls.NLTranslate("Dialog", "CheckClearToolTip");
      qRibbonItemShowExport.ToolTipText = ToolCommandHandler.ToolNls.NLTranslate("Dialog", "ShowExportToolTip");
      qRibbonItemPerform.ToolTipText = ToolCommandHandler.ToolNls.NLTranslate("Dialog", "ApplyDimensionsToolTip");
      qRibbonItemRestore.ToolTipText = ToolCommandHandler.ToolNls.NLTranslate("Dialog", "ResetToNominalToolTip");
      qRibbonItemSaveCalculations.ToolTipText = ToolCommandHandler.ToolNls.NLTranslate("Dialog", "SaveAllDimensionOptions");
      qRibbonItemClearCalculations.ToolTipText = ToolCommandHandler.ToolNls.NLTranslate("Dialog", "ClearAllDimensionOptions");
      qRibbonItemSaveModel.ToolTipText = ToolCommandHandler.ToolNls.NLTranslate("Dialog", "SaveModelToolTip");

      // The tooltip names the action the pin will perform next, so it depends on the current
      // floating state.
      if (_DialogInfo.DialogFloating)
        qRibbonFloat.ToolTipText = ToolCommandHandler.ToolNls.NLTranslate("Dialog", "WindowBind");
      else
        qRibbonFloat.ToolTipText = ToolCommandHandler.ToolNls.NLTranslate("Dialog", "WindowUnbind");

      radioButtonNOP.Text = ToolCommandHandler.ToolNls.NLTranslate("Dialog", "OptionNoOperation");
      radioButtonMax.Text = ToolCommandHandler.ToolNls.NLTranslate("Dialog", "OptionMaximum");
      radioButtonMittel.Text = ToolCommandHandler.ToolNls.NLTranslate("Dialog", "OptionMean");
      radioButtonMin.Text = ToolCommandHandler.ToolNls.NLTranslate("Dialog", "OptionMinimum");

      qLabelFolder.Title = ToolCommandHandler.ToolNls.NLTranslate("Dialog", "TargetFolder");
      qLabelTextFile.Title = ToolCommandHandler.ToolNls.NLTranslate("Dialog", "TargetFileSuffix");
      cbxSaveToSamePath.Text = ToolCommandHandler.ToolNls.NLTranslate("Dialog", "TargetFolderUsePart");

      qCompositeTextLinPrec.Title = ToolCommandHandler.ToolNls.NLTranslate("Dialog", "PrecisionLinDim");
      qCompositeTextLinTolPrec.Title = ToolCommandHandler.ToolNls.NLTranslate("Dialog", "PrecisionLinTol");
      qCompositeTextAngPrec.Title = ToolCommandHandler.ToolNls.NLTranslate("Dialog", "PrecisionAngDim");
      qCompositeTextAngTolPrec.Title = ToolCommandHandler.ToolNls.NLTranslate("Dialog", "PrecisionAngTol");


      cbxDoSynch.Text = ToolCommandHandler.ToolNls.NLTranslate("Dialog", "SynchronousDims");
      cbxShowAllDims.Text = ToolCommandHandler.ToolNls.NLTranslate("Dialog", "ShowAllDims");
      cbxShowUnits.Text = ToolCommandHandler.ToolNls.NLTranslate("Dialog", "ShowUnits");
      qCompositeTextOutLinPrec.Title = ToolCommandHandler.ToolNls.NLTranslate("Dialog", "RoundLinPrecisionExport");
      qCompositeTextOutAngPrec.Title = ToolCommandHandler.ToolNls.NLTranslate("Dialog", "RoundAngPrecisionExport");
    }

    /// <summary>
    /// Writes the saved settings into the controls and sets the status text for the generate mode.
    /// It then redraws the list from the existing dictionary, running FillListView only after
    /// InitializingForm is cleared.
    /// </summary>
    void FillFormInfo(CamModelGenerator.EModelGenerateMode GenMode, string workspaceName)
    {
      InitializingForm = true;
      this.SuspendLayout();
      // Setting controls here fires their change handlers. They write the same values back into
      // opts, and their FillListView calls return early because InitializingForm is set.
      RestoreSavedValues(opts.ModelConfig);

      if (GenMode == CamModelGenerator.EModelGenerateMode.GenerateInPlace)
      {
        if (opts.GlobalConfig.TCOffline)
          toolStripStatusLabel.Text = ToolCommandHandler.ToolNls.NLTranslate("Dialog", "StatusOffline");
        else
        {
          // A non-empty name is shown in parentheses. "WS1" becomes " (WS1)", and an empty name
          // adds nothing.
          workspaceName = workspaceName == "" ? "" : " (" + workspaceName + ")";
          toolStripStatusLabel.Text = ToolCommandHandler.ToolNls.NLTranslate("Dialog", "StatusTeamcenter") + workspaceName;
        }
      }
      else
        toolStripStatusLabel.Text = ToolCommandHandler.ToolNls.NLTranslate("Dialog", "StatusUnmanaged");


      // The part-copy text replaces whatever the branch above chose.
      if (GenMode == CamModelGenerator.EModelGenerateMode.GenerateFromPartCopy)
        toolStripStatusLabel.Text = ToolCommandHandler.ToolNls.NLTranslate("Dialog", "StatusPartCopy");

      _Logger.InfoFormat("GenerateMode = {0}", toolStripStatusLabel.Text);

      qCompositeTextResultFile.Title = opts.ModelGenerator.CamFileHandler.TargetFileName;
      toolTip1.SetToolTip(cbxSaveToSamePath, ToolCommandHandler.ToolNls.NLTranslate("Dialog", "DirectoryTooTip", tbxOutPath.Text));
      InitializingForm = false;
      this.ResumeLayout(false);
      this.PerformLayout();
      FillListView(false);
    }

    /// <summary>
    /// Unchecks all three filter items and hides the clear item, then checks the one that matches.
    /// UserDefined leaves all three unchecked.
    /// </summary>
    void SetFilterOptionChecks(EDimSelectOption selectOpt)
    {
      qRibbonItemCheckTol.Checked = false;
      qRibbonItemCheckClass.Checked = false;
      qRibbonItemCheckClassAndTol.Checked = false;
      qRibbonItemCheckClear.Visible = false;
      switch (selectOpt)
      {
        case EDimSelectOption.SelectDimsWithClassAndTol:
          qRibbonItemCheckClassAndTol.Checked = true;
          break;
        case EDimSelectOption.SelectDimsWithTolerance:
          qRibbonItemCheckTol.Checked = true;
          break;
        case EDimSelectOption.SelectDimsWithClass:
          qRibbonItemCheckClass.Checked = true;
          break;
      }
    }

    /// <summary>
    /// Checks the radio button for the given type. The user type clears all four, which shows that
    /// rows use different calculations.
    /// </summary>
    void SetCalcOptionChecks(DimDictionay DimDict, ETypeOfCalculation calcType)
    {
      switch (calcType)
      {
        case ETypeOfCalculation.maxCalc:
          radioButtonMax.Checked = true;
          break;
        case ETypeOfCalculation.meanCalc:
          radioButtonMittel.Checked = true;
          break;
        case ETypeOfCalculation.minCalc:
          radioButtonMin.Checked = true;
          break;
        case ETypeOfCalculation.noCalc:
          radioButtonNOP.Checked = true;
          break;
        case ETypeOfCalculation.user:
          this.radioButtonMax.Checked = false;
          this.radioButtonMittel.Checked = false;
          this.radioButtonMin.Checked = false;
          this.radioButtonNOP.Checked = false;
          break;
      }
    }
    /// <summary>
    /// Resets pages and panels to a baseline, disables the working panels when no dimension can be
    /// processed, and then applies mode-specific rules. In-place mode offers apply or restore,
    /// depending on whether CAM values are already in the part. Part-copy and new-file modes hide
    /// apply and restore. Undefined mode disables both pages.
    /// </summary>
    void SetRibbonEnablement(CamModelGenerator.EModelGenerateMode GenMode, DimDictionay DimDict)
    {
      qRibbonPageHome.Enabled = true;
      qRibbonPageSave.Enabled = true;
      qRibbonPanelFilter.Visible = true;
      qRibbonPanelCalcOptions.Visible = true;
      qRibbonPanelStore.Visible = true;
      qRibbonPanelNext.Visible = true;
      qRibbonItemShowExport.Visible = true;
      qRibbonItemPerform.Visible = true;
      qRibbonItemRestore.Visible = true;
      cbxDoSynch.Enabled = true;
      // A count of zero or less covers both a part with no dimensions and a part whose dimensions
      // are already CAM values.
      if (DimDict.DimsPossibleCount <= 0) //cam dimensions found or no dims in model
      {
        qRibbonPageSave.Enabled = false;
        qRibbonPanelFilter.Enabled = false;
        qRibbonPanelCalcOptions.Enabled = false;
        qRibbonPanelStore.Enabled = false;
        qRibbonPanelNext.Enabled = false;
      }
      else
      {
        qRibbonPanelFilter.Enabled = true;
        qRibbonPanelCalcOptions.Enabled = true;
        qRibbonPanelStore.Enabled = true;
        qRibbonPanelNext.Enabled = true;
      }

      // In place, the part itself changes, so export and storing choices are not offered.
      if (GenMode == CamModelGenerator.EModelGenerateMode.GenerateInPlace)
      {
        qRibbonPageSave.Enabled = false;
        qRibbonItemShowExport.Visible = false;
        qRibbonItemPerform.Enabled = true;
        qRibbonItemRestore.Enabled = false;
        qRibbonPanelStore.Visible = false;
        // The part already carries CAM values, so only restore is possible, and only when no
        // dimension errors were found.
        if (DimDict.IsCAMModel || DimDict.CamDimensionsFound) //cam dimensions found
        {
          qRibbonPanelFilter.Enabled = false;
          qRibbonPanelCalcOptions.Enabled = false;
          qRibbonItemPerform.Enabled = false;
          qRibbonItemRestore.Enabled = !DimDict.DimensionErrorsFound;
          qRibbonPanelNext.Enabled = qRibbonItemRestore.Enabled;
        }
        else
        {
          qRibbonItemPerform.Enabled = !DimDict.DimensionErrorsFound;
          qRibbonItemRestore.Enabled = false;
        }
      }
      else if (GenMode == CamModelGenerator.EModelGenerateMode.GenerateFromPartCopy)
      {
        qRibbonItemPerform.Visible = false;
        qRibbonItemRestore.Visible = false;
        qRibbonPanelStore.Visible = false;
        cbxDoSynch.Enabled = false;
        if (DimDict.IsCAMModel || DimDict.CamDimensionsFound) //cam dimensions found
        {
          qRibbonPanelFilter.Enabled = false;
          qRibbonPanelCalcOptions.Enabled = false;
          qRibbonItemShowExport.Enabled = false;
          qRibbonPageSave.Enabled = false;
          qRibbonItemClearCalculations.Enabled = false;
        }
        else if (DimDict.DimensionErrorsFound)
        {
          qRibbonItemShowExport.Enabled = false;
          qRibbonPageSave.Enabled = false;
          if (!DimDict.CamSavedDimensionsFound) qRibbonItemClearCalculations.Enabled = false;
        }
      }
      else if (GenMode == CamModelGenerator.EModelGenerateMode.GenerateNewModelFile)
      {
        qRibbonItemPerform.Visible = false;
        qRibbonItemRestore.Visible = false;
        if (DimDict.IsCAMModel || DimDict.CamDimensionsFound) //cam dimensions found
        {
          qRibbonPanelFilter.Enabled = false;
          qRibbonPanelCalcOptions.Enabled = false;
          qRibbonItemShowExport.Enabled = false;
          qRibbonPageSave.Enabled = false;
          qRibbonItemClearCalculations.Enabled = false;
        }
        else if (DimDict.DimensionErrorsFound)
        {
          qRibbonItemShowExport.Enabled = false;
          qRibbonPageSave.Enabled = false;
          if (!DimDict.CamSavedDimensionsFound) qRibbonItemClearCalculations.Enabled = false;
        }
      }
      else if (GenMode == CamModelGenerator.EModelGenerateMode.GenerateUndefined)
      {
        qRibbonPageHome.Enabled = false;
        qRibbonPageSave.Enabled = false;
      }
    }
    /// <summary>
    /// Copies the model and private config into the controls: comment, file type, display options,
    /// precisions, filter and calculation checks, output folder and suffix. The controls' own color
    /// scheme is used so the checkboxes match the ribbon text.
    /// </summary>
    void RestoreSavedValues(ModelOptions modelConfig)
    {
      qCompositeItemInputBoxComment.InputBox.Text = modelConfig.Comment;
      cboFileTypes.SelectedIndex = (int)modelConfig.OutFileType;
      cbxShowUnits.Checked = opts.PrivateConfig.ShowUnits;
      cbxShowUnits.ForeColor = this.qCompositeTextOutAngPrec.ColorScheme.CompositeText.Current;
      qRibbonInputBoxLinPrec.InputBox.SelectedIndex = opts.PrivateConfig.LengthDecimalCount;
      qRibbonInputBoxAngPrec.InputBox.SelectedIndex = opts.PrivateConfig.AngleDecimalCount;
      qRibbonInputBoxLinTolPrec.InputBox.SelectedIndex = opts.PrivateConfig.LengthToleranceDecimalCount;
      qRibbonInputBoxAngTolPrec.InputBox.SelectedIndex = opts.PrivateConfig.AngleToleranceDecimalCount;
      qRibbonInputBoxOutLinPrec.InputBox.SelectedIndex = modelConfig.RoundLinToDecimals;
      qRibbonInputBoxOutAngPrec.InputBox.SelectedIndex = modelConfig.RoundAngToDecimals;
      cbxDoSynch.Checked = modelConfig.ProcessSynchDimensions;
      cbxDoSynch.ForeColor = this.qCompositeTextOutAngPrec.ColorScheme.CompositeText.Current;
      cbxShowAllDims.Checked = opts.PrivateConfig.ShowAllDimensions;
      cbxShowAllDims.ForeColor = this.qCompositeTextOutAngPrec.ColorScheme.CompositeText.Current;
      SetFilterOptionChecks(modelConfig.DimensionSelectOption);
      SetCalcOptionChecks(FrmDimDict, opts.ModelConfig.DefaultCalculationType);
      switch (modelConfig.DefaultCalculationType)
      {
        case ETypeOfCalculation.maxCalc:
          radioButtonMax.Checked = true;
          break;
        case ETypeOfCalculation.meanCalc:
          radioButtonMittel.Checked = true;
          break;
        case ETypeOfCalculation.minCalc:
          radioButtonMin.Checked = true;
          break;
        case ETypeOfCalculation.noCalc:
          radioButtonNOP.Checked = true;
          break;
        // Any other stored type, such as user, is shown and stored as noCalc, so the default is
        // always one of the four radio options.
        default:
          radioButtonNOP.Checked = true;
          modelConfig.DefaultCalculationType = ETypeOfCalculation.noCalc;
          break;
      }

      cbxSaveToSamePath.Checked = !modelConfig.UserDefinedPath;
      if (modelConfig.UserDefinedPath)
      {
        tbxOutPath.Text = modelConfig.OutFilePath;
        tbxOutPath.Enabled = true;
        qBtnSearchFolder.Enabled = true;
      }
      else
      {
        tbxOutPath.Text =
          ((PartDocument)VALRETIATool.SEApplication.ActiveDocument).Path;
        tbxOutPath.Enabled = false;
        qBtnSearchFolder.Enabled = false;
      }
      toolTip1.SetToolTip(cbxSaveToSamePath, ToolCommandHandler.ToolNls.NLTranslate("Dialog", "DirectoryTooTip", tbxOutPath.Text));

      // A stored suffix value outside the enum falls back to Auto before it is used as a combo
      // index.
      if (!Enum.IsDefined(typeof(EFileSuffix), modelConfig.SuffixMethod)) //wrong config in registry -> ex ranges changed
        modelConfig.SuffixMethod = EFileSuffix.Auto;
      cboFileSuffix.SelectedIndex = (int)modelConfig.SuffixMethod;
      if (modelConfig.SuffixMethod == EFileSuffix.UserDefined)
      {
        tbxUserFileSuffix.Enabled = true;
        tbxUserFileSuffix.Text = modelConfig.SuffixText;
      }
      else
      {
        tbxUserFileSuffix.Text = "";
        tbxUserFileSuffix.Enabled = false;
      }
    }
    /// <summary>
    /// Redraws the dimension list. With Initialize true it first replaces FrmDimDict with a
    /// dictionary read from the active part, using the CAM attributes saved in SEPartDoc. It then
    /// updates the dimension infos, fills the rows, applies the selection checks and refreshes
    /// every cell. It does nothing while the form is being initialized.
    /// </summary>
    void FillListView(bool Initialize)
    {
      if (InitializingForm) return;
      DoInitRows = Initialize;
      try
      {
        DimListView.ClearList(); //empty lines always filled by use controls visible properties, setting lineLimit is ineffective
        this.Cursor = Cursors.WaitCursor;
        this.toolStripProgressBar.Visible = true;
        // False is used for display-only changes such as units or precision, which reformat the
        // existing dictionary.
        if (Initialize)  //avoid multiple dictionary creation on unit change
        {
          FrmDimDict = null;
          FrmDimDict = new DimDictionay(opts.PrivateConfig, opts.ModelConfig);
          FrmDimDict.ReadPartDims((PartDocument)VALRETIATool.SEApplication.ActiveDocument,
                                  opts.ModelGenerator.GetCAMModelAttributes(SEPartDoc));
          FrmDimDict.SetFilter(opts.ModelConfig.DimensionSelectOption);
        }
        FrmDimDict.UpdateDimInfos();
        this.toolStripProgressBar.Visible = false;

        // Filling rows sets their checkboxes, so the check handlers must ignore these changes.
        DoInitRows = true;   //dims fill checkboxes -> disable code in item_check
        DimListView.FillDimInfoToList(FrmDimDict, VALRETIATool.SEApplication, opts, ToolCommandHandler.ToolNls);

        // Checks rows from the filter option. Passing false keeps the rule for shown rows apart
        // from the show-all option.
        DimListView.SetLineSelections(FrmDimDict, opts.ModelConfig.DimensionSelectOption, false);

        // The cells are filled before this call because updating them reads the row columns.
        DoInitRows = Initialize;
        //update dim infos requires columns to be filled
        DimListView.UpdateAllCells(FrmDimDict, opts);
        this.Cursor = Cursors.Default;
      }
      catch (Exception e)
      {
        System.Windows.Forms.MessageBox.Show(e.ToString(),
                                               "CAM Modeler",
                                               MessageBoxButtons.OK,
                                               MessageBoxIcon.Warning);
      }
      // Always cleared on exit, including after an exception, so user check changes are handled
      // again.
      DoInitRows = false;
    }
    /// <summary>
    /// Sets the progress bar to one step per unit of work reported by the dictionary, from 0 to
    /// ProgressSteps.
    /// </summary>
    void ProgressInitHandler()
    {
      this.toolStripProgressBar.Minimum = 0;
      this.toolStripProgressBar.Step = 1;
      this.toolStripProgressBar.Maximum = FrmDimDict.ProgressSteps;
      this.toolStripProgressBar.Value = 0;
    }

    /// <summary>
    /// Advances one step and pumps messages so the bar repaints during a long read on the UI
    /// thread.
    /// </summary>
    void ProgressNextHandler()
    {
      this.toolStripProgressBar.Value += 1;
      Application.DoEvents();
    }
    /// <summary>
    /// Copies every column width into the private config by column index, and keeps column 0 at
    /// least 50 pixels wide first.
    /// </summary>
    void StoreCurrentColumnWidths()
    {
      //The next if ensures that the item row does not become invisible. This could be a problem when both the selection box and the
      //table are visible
      if (listViewNF1.Columns[0].Width < 50)
        listViewNF1.Columns[0].Width = 50;
      for (var i = 0; i < listViewNF1.Columns.Count; i++)
      {
        opts.PrivateConfig.ListColumnWidth[i] = listViewNF1.Columns[i].Width;
      }
    }
    /// <summary>
    /// Applies stored widths by index. ListColumnWidth needs an entry for every list column, eight
    /// here.
    /// </summary>
    void RestoreSavedColumnWidths()
    {
      for (var i = 0; i < listViewNF1.Columns.Count; i++)
      {
        listViewNF1.Columns[i].Width = opts.PrivateConfig.ListColumnWidth[i];
      }
    }

    /// <summary>
    /// Icon indexes in the same order as the keys the designer gives imageList1, from 0 for
    /// LinearDim to 6 for HoleDim.
    /// </summary>
    internal enum EListIcons : int
    {
      LinDim = 0,
      DiamDim = 1,
      RadialDim = 2,
      CoordDim = 3,
      FeatureDim = 4,
      AngleDim = 5,
      HoleDim = 6,
    }
  }
}
