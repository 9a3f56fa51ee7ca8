/*
 * Shows the tolerance table for one dimension type in a dialog that can float or be docked. Table
 * names, classes, ranges and tolerance texts come from ViewToleranceData, and the user's choices
 * are written back to it and to the private config of the tool options. The host calls
 * SetDialogInfo before the form loads. Load then localizes the texts, builds the grid cell styles,
 * applies the floating mode and position, and fills the standard combo. Picking a standard runs
 * FillTolerances, which rebuilds the class buttons, grid and second-class combo. Closing or hiding
 * stores the position, and closing or any key press aborts the command through the behavior
 * handler.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using VALRETIA.Framework.Text;
using VALRETIA.ToolsBase;
using static VALRETIA.CAD.GeneralTolerances.GeneralToleranceData;

namespace VALRETIA.SETool.GeneralTol
{
    public partial class FormTolerances : Form, IDialog
    {
        #region ToleranceTableData
        /// <summary>
        /// Holds the table data the whole form reads; it must be set before Load, because
        /// FillFormData dereferences it at once.
        /// </summary>
        internal ViewTableData ViewToleranceData;
        #endregion

        #region Fields
        /// <summary>
        /// Set only by SetDialogInfo; Load, closing and every handler dereference it, so
        /// SetDialogInfo must run before the form is shown.
        /// </summary>
        CommandHandler _ToolCommandHandler = null;
        /// <summary>
        /// Shared position, size and floating flag: MoveFormToPosition reads and clamps it,
        /// StoreCurrentFormPosition overwrites it, and GetDialogInfo hands the same object back.
        /// </summary>
        IDialog.DialogDisplayInformation _DialogInfo = null;
        /// <summary>
        /// Set at the end of Load, so the floating-mode change made during Load does not trigger a
        /// second move in WindowFloat_CheckedChanged.
        /// </summary>
        private bool _FormDataLoaded = false;

        /// <summary>
        /// Built by SetupGridColors as copies of the grid default style: normal range column,
        /// highlighted range cell, and selected class column.
        /// </summary>
        DataGridViewCellStyle _RangeColumnStyle;
        DataGridViewCellStyle _RangeHighlightColumnStyle;
        DataGridViewCellStyle _ToleranceColumnStyle;
        #endregion

        #region Interface Methods IDialog
        /// <summary>
        /// Übergabe von Informationen an die Form vor dem Anzeigen in Solid Edge
        /// Sammelt alle Informationen, die die Form verwenden will
        /// kann je nach den aktuellen Umständen angepasst werden
        /// </summary>
        /// <param name="commandHandler">Kommandoinformationen</param>
        /// <param name="dialogInfo">Anzeigeinformationen der Form</param>
        public void SetDialogInfo(CommandHandler commandHandler, IDialog.DialogDisplayInformation dialogInfo)
        {
            // Both references are kept for the lifetime of the form; later position updates go
            // into this same dialogInfo object.
            _ToolCommandHandler = commandHandler;
            _DialogInfo = dialogInfo;

            MyProgramOptions toolOptions = _ToolCommandHandler.ToolOptions as MyProgramOptions;
        }

        /// <summary>
        /// Rückgabe von Informationen der Form an Solid Edge nach dem Schließen des Dialoges
        /// Sammelt Informationen, die durch die Form vom Anwender ausgewählt wurden
        /// Solid Edge besorgt sich diese durch Aufruf dieser Funktion
        /// </summary>
        /// <param name="CHandler">Kommandoinformationen</param>
        /// <returns>Anzeigeinformationen der Form</returns>
        public IDialog.DialogDisplayInformation GetDialogInfo(CommandHandler CHandler)
        {
            // Returns the object passed to SetDialogInfo, carrying whatever position and size were
            // last written into it.
            return _DialogInfo;
        }
        public void UpdateFormDisplay()
        {
            // Refills the type text, standard combo and status label; setting the combo selection
            // can in turn rebuild the grid.
            FillFormData(_ToolCommandHandler);
        }
        public int SelectDimensionRange(int rangeIndex)
        {
            // Returns rangeIndex if such a row exists, else -1; for example 7 on a five-row grid
            // highlights nothing and yields -1.
            return HighlightGridRow(DataGridTol, rangeIndex);
        }

        public bool SelectDimensionType(EDimType dimensionType)
        {
            bool dataChanged;

            MyProgramOptions toolOptions = _ToolCommandHandler.ToolOptions as MyProgramOptions;

            // The first-class index is parked in the config around SelectTable and written back
            // afterwards, so a type switch keeps the chosen class; FillTolerances later reselects
            // the button from this same config value.
            toolOptions.PrivateConfig.LastClassIndex = ViewToleranceData.CurrentClass0Index;
            bool rv = ViewToleranceData.SelectTable(dimensionType, out dataChanged);
            ViewToleranceData.CurrentClass0Index = toolOptions.PrivateConfig.LastClassIndex;

            // The form is refilled only when SelectTable reports changed data; otherwise the
            // current grid stays as it is.
            if (dataChanged == true)
            {
                FillFormData(_ToolCommandHandler);
            }

            return rv;
        }
        #endregion

        #region Constructor
        public FormTolerances()
        {
            InitializeComponent();
        }
        #endregion

        #region FormEvents
        private void FormTolerances_Load(object sender, EventArgs e)
        {
            // This title is replaced by the translated text in InitFormLocalization.
            this.Text = _ToolCommandHandler.CmdDefinition.CommandText;

            InitFormLocalization(_ToolCommandHandler.ToolNls);

            // The styles must exist before any highlight call, since HighlightGridColumn and
            // HighlightGridRow assign them directly.
            SetupGridColors(DataGridTol);

            // Floating mode comes first because MoveFormToPosition passes DialogFloating to
            // SetFormMode; false keeps the stored position.
            SetFormFloatingMode(_DialogInfo);
            MoveFormToPosition(_ToolCommandHandler, _DialogInfo, false);

            // Setting the combo selection here fires the standard handler, which builds the class
            // buttons and grid.
            FillFormData(_ToolCommandHandler);

            _FormDataLoaded = true;

        }

        private void FormTolerances_FormClosing(object sender, FormClosingEventArgs e)
        {
            // The position is stored before the abort transition, so the next SetDialogInfo can
            // restore it.
            StoreCurrentFormPosition(_ToolCommandHandler, _DialogInfo);

            _ToolCommandHandler.BehaviorHnd.SwitchState(BehaviorHandler.ESwitchTransition.S_E_ABORT);
        }

        private void FormTolerances_VisibleChanged(object sender, EventArgs e)
        {
            // Showing only sets the loaded flag; hiding stores the position into the dialog info.
            if (this.Visible == true)
            {
                if (_FormDataLoaded == false)
                {
                    _FormDataLoaded = true;
                }
            }
            else
            {
                StoreCurrentFormPosition(_ToolCommandHandler, _DialogInfo);
            }
        }

        private void WindowFloat_CheckedChanged(object sender, EventArgs e)
        {
            // The new state goes into the dialog info first, because ShowDialogFloating and
            // MoveFormToPosition read it from there.
            _DialogInfo.DialogFloating = WindowFloat.Checked;
            ShowDialogFloating(_DialogInfo);

            // During Load the form is positioned by Load itself, so no move happens before the
            // flag is set.
            if (_FormDataLoaded == true)
            {
                MoveFormToPosition(_ToolCommandHandler, _DialogInfo, true);
            }
        }
        private void TStripComboTolStandard_SelectedIndexChanged(object sender, EventArgs e)
        {
            // Clearing the items in FillFormData leaves the index at -1, which is ignored here.
            if (TStripComboTolStandard.SelectedIndex < 0)
                return;


            MyProgramOptions toolOptions = _ToolCommandHandler.ToolOptions as MyProgramOptions;

            // Name, current type and class index go into the config before the table switch;
            // FillTolerances then uses LastClassIndex to preselect a class button.
            toolOptions.PrivateConfig.LastTableName = TStripComboTolStandard.SelectedItem.ToString();
            toolOptions.PrivateConfig.LastDimensionType = ViewToleranceData.CurrentTableType;
            toolOptions.PrivateConfig.LastClassIndex = ViewToleranceData.CurrentClass0Index;
            ViewToleranceData.SelectTableByNameAndType(toolOptions.PrivateConfig.LastTableName, toolOptions.PrivateConfig.LastDimensionType);

            FillTolerances(ViewToleranceData, toolOptions);
        }

        private void TStripComboClass1_SelectedIndexChanged(object sender, EventArgs e)
        {
            // -1 occurs when FillTolerances clears the combo; that case leaves CurrentClass1Index
            // unchanged.
            if (TStripComboClass1.SelectedIndex < 0)
                return;
            ViewToleranceData.CurrentClass1Index = TStripComboClass1.SelectedIndex;
        }

        private void RadioButton_CheckedChanged(object sender, EventArgs e)
        {
            // Tag holds the 0-based class index set in SetupClassButtons; the grid column is one
            // higher because column 0 holds the ranges, so Tag 2 highlights column 3.
            RadioButton rb = sender as RadioButton;
            int index = 0;

            try
            {
                index = (int)rb.Tag;

                // All class columns are reset first; both the unchecked and the newly checked
                // button raise this event.
                for (int i = 1; i < DataGridTol.Columns.Count; i++)
                {
                    HighlightGridColumn(DataGridTol, i, false);
                }

                if (rb.Checked == true)
                {
                    ViewToleranceData.CurrentClass0Index = index;
                    HighlightGridColumn(DataGridTol, index + 1, highlight: true);

                }
            }
            catch (Exception)
            {
            }
        }

        private void SaveToleranceStandard_Click(object sender, EventArgs e)
        {
            // After saving, the status bar shows the standard and the thick border moves to the
            // saved class if it belongs to the current table.
            ViewToleranceData.SaveToleranceStandard();
            ShowSavedToleranceStandard(ViewToleranceData.CurrentStandardDisplayName);

            int? classIndex = ViewToleranceData.SavedClass0IndexIfSameTableStandard;
            HighlightClassButton(ButtonPanel, classIndex);
        }

        private void ClearToleranceStandard_Click(object sender, EventArgs e)
        {
            // An empty string makes ShowSavedToleranceStandard blank the status label.
            ViewToleranceData.ClearSavedToleranceStandard();

            ShowSavedToleranceStandard("");
        }

        private void FormTolerances_KeyPress(object sender, KeyPressEventArgs e)
        {
            // Any key press ends the command with the same transition as closing the form.
            _ToolCommandHandler.BehaviorHnd.SwitchState(BehaviorHandler.ESwitchTransition.S_E_ABORT);
        }

        private void Mouse_MouseClick(short sButton, short sShift, double dX, double dY, double dZ, object pWindowDispatch, int lKeyPointType, object pGraphicDispatch)
        {
        }
        #endregion
        #region Init Form
        private void InitFormLocalization(NLS toolNLS)
        {
            MenuStrip1.ShowItemToolTips = true;
            // Overrides the command text set at the start of Load.
            Text = toolNLS.NLTranslate("Cmd1", "CmdToolTip");

            SaveToleranceStandard.Text = toolNLS.NLTranslate("Form", "SaveToleranceStandard");
            ClearToleranceStandard.Text = toolNLS.NLTranslate("Form", "ClearToleranceStandard");

            SaveToleranceStandard.ToolTipText = toolNLS.NLTranslate("ToolTips", "TTSaveToleranceStandard");
            ClearToleranceStandard.ToolTipText = toolNLS.NLTranslate("ToolTips", "TTClearToleranceStandard");
        }

        private void SetFormFloatingMode(IDialog.DialogDisplayInformation dialogInfo)
        {
            // Setting Checked may fire WindowFloat_CheckedChanged; the explicit call also updates
            // the icon when the value did not change and no event fired.
            WindowFloat.Checked = dialogInfo.DialogFloating;
            ShowDialogFloating(dialogInfo);
        }

        private void FillFormData(CommandHandler commandHandler)
        {
            MyProgramOptions toolOptions = commandHandler.ToolOptions as MyProgramOptions;

            // The dimension type's enum name serves as the translation key in the Table section.
            TStripTolDimType.Text = _ToolCommandHandler.ToolNls.NLTranslate("Table", ViewToleranceData.CurrentTableType.ToString());
            // The items are replaced, then the current standard is selected, which raises the
            // selection handler that builds the grid.
            this.TStripComboTolStandard.Items.Clear();
            this.TStripComboTolStandard.Items.AddRange(ViewToleranceData.SelectableTableNames);
            this.TStripComboTolStandard.SelectedItem = ViewToleranceData.CurrentToleranceStandard;

            ShowSavedToleranceStandard(ViewToleranceData.SavedToleranceStandardDisplay);
        }

        private void FillTolerances(ViewTableData viewToleranceData, MyProgramOptions opts)
        {
            // Buttons come first because their common width becomes the width of every class
            // column.
            int columnWidth = SetupClassButtons(viewToleranceData, ButtonPanel);
            FillTableData(ViewToleranceData, DataGridTol, columnWidth);

            // Range column width plus 10, the same width SetupGridDisplay gives column 0, shifts
            // the buttons over the class columns.
            SetClassButtonPositions(ButtonPanel, DataGridTol.Columns[0].GetPreferredWidth(DataGridViewAutoSizeColumnMode.AllCellsExceptHeader, false) + 10, columnWidth);

            int? classIndex = viewToleranceData.SavedClass0IndexIfSameTableStandard;
            HighlightClassButton(ButtonPanel, classIndex);

            FillClass1(viewToleranceData, opts);

            // With a saved second-class index for this standard the combo shows the current one;
            // otherwise it is emptied.
            if (ViewToleranceData.SavedClass1IndexIfSameTableStandard != null)
            {
                TStripComboClass1.SelectedIndex = (int)ViewToleranceData.CurrentClass1Index;
            }
            else
            {
                TStripComboClass1.SelectedIndex = -1;
                TStripComboClass1.Text = "";
            }


            // Checks the button stored as LastClassIndex, falling back to the first one when the
            // index is too large.
            SelectClassButton(ButtonPanel, opts.PrivateConfig.LastClassIndex);
        }
        private void FillClass1(ViewTableData viewToleranceData, MyProgramOptions opts)
        {
            TStripComboClass1.Items.Clear();
            // Starts from an empty array, so a missing table leaves the combo empty.
            string[] s1Class = new string[0];

            if (viewToleranceData.CurrentTable != null)
            {
                s1Class = viewToleranceData.CurrentTable.GetClasses(1);
            }
            if (s1Class.Length > 0)
            {
                TStripComboClass1.Items.AddRange(s1Class);
            }

        }

        private void SelectClassButton(Panel buttonPanel, int buttonIndex)
        {
            if (buttonPanel.Controls.Count == 0)
                return;

            // For example, index 5 with three buttons selects button 0.
            if (buttonIndex >= buttonPanel.Controls.Count)
                buttonIndex = 0;

            RadioButton rbtn = buttonPanel.Controls[buttonIndex] as RadioButton;
            if (rbtn == null)
                return;

            rbtn.Select();
        }

        private void HighlightClassButton(Panel buttonPanel, int? highlightIndex)
        {
            // A null index leaves all borders as they are, such as after saving a standard from a
            // different table.
            if (highlightIndex == null)
                return;

            for (int i = 0; i < buttonPanel.Controls.Count; i++)
            {
                RadioButton rbtn = buttonPanel.Controls[i] as RadioButton;
                if (rbtn != null)
                {

                    int tag = (int)rbtn.Tag;

                    // The matching button gets a thicker HotTrack border; every other button goes
                    // back to the border set in CreateClassButton.
                    if (tag == highlightIndex)
                    {
                        rbtn.FlatAppearance.BorderColor = SystemColors.HotTrack;
                        rbtn.FlatAppearance.BorderSize = 3;

                    }
                    else
                    {
                        rbtn.FlatAppearance.BorderColor = SystemColors.ControlDarkDark;
                        rbtn.FlatAppearance.BorderSize = 2;
                    }
                }

            }
        }

        RadioButton CreateClassButton(string name, int left)
        {
            // Same look as the designer's RadioButton1; SetupClassButtons replaces Text, Width and
            // Left afterwards.
            return new RadioButton()
            {
                Anchor = AnchorStyles.Top,
                Appearance = Appearance.Button,
                BackColor = SystemColors.Window,
                FlatAppearance =
                        {
                BorderColor = SystemColors.ControlDarkDark,
                BorderSize = 2,
                CheckedBackColor = SystemColors.Control,
                MouseDownBackColor = SystemColors.ControlDark,
                MouseOverBackColor = SystemColors.Control
            },
                FlatStyle = FlatStyle.Flat,
                ImageKey = "(Keine)",
                Location = new Point(left, 5),
                Margin = new Padding(0, 5, 0, 0),
                Name = name,
                Size = new Size(60, 42),
                TabIndex = 0,
                TabStop = true,
                Text = name,
                TextAlign = ContentAlignment.MiddleCenter,
                UseCompatibleTextRendering = true,
                UseVisualStyleBackColor = false,
            };
        }

        private void SetClassButtonPositions(Panel buttonPanel, int left, int width)
        {

            // Only the left margin is computed, from the range column width plus 3.
            ButtonPanel.Margin = new Padding(left + 3, 3, 3, 3);
        }

        private int SetupClassButtons(ViewTableData viewToleranceData, Panel buttonPanel)
        {

            int maxWidth = 0;
            int left = 10;
            RadioButton rb = null;

            // Old buttons are removed, so switching tables never leaves buttons from the previous
            // table.
            buttonPanel.Controls.Clear();

            for (int i = 0; i < viewToleranceData.LocalizedClasses.Length; i++)
            {
                // Tag carries the class index read by RadioButton_CheckedChanged and
                // HighlightClassButton.
                rb = CreateClassButton($"RadioButton{i + 1}", left + (100 * i));
                rb.Text = viewToleranceData.LocalizedClasses[i];
                rb.Tag = i;
                maxWidth = Math.Max(maxWidth, rb.PreferredSize.Width);
                rb.CheckedChanged += RadioButton_CheckedChanged;

                buttonPanel.Controls.Add(rb);
            }

            // Every button gets the widest preferred width plus 4; preferred widths 38, 52 and 45
            // give width 56 and lefts 10, 66 and 122, and 56 is returned.
            maxWidth = maxWidth + 4;
            for (int i = 0; i < buttonPanel.Controls.Count; i++)
            {
                RadioButton rdb = buttonPanel.Controls[i] as RadioButton;
                rdb.Width = maxWidth;
                rdb.Left = left + (i * maxWidth);
            }

            return maxWidth;
        }
        private void FillTableData(ViewTableData viewToleranceData,
                                   DataGridView tolerancesGridView,
                                   int maxColumnWidth)
        {
            // Column 0 holds the range text and each further column one class, in the order of
            // LocalizedClasses.
            DataTable tolTable = new DataTable();
            tolTable.Columns.Add("range");

            foreach (string c in ViewToleranceData.LocalizedClasses)
            {
                tolTable.Columns.Add(c);
            }

            for (int rangeIdx = 0; rangeIdx < ViewToleranceData.LocalizedRanges.Length; rangeIdx++)
            {
                DataRow row = tolTable.NewRow();
                row[0] = ViewToleranceData.LocalizedRanges[rangeIdx];

                // Each text goes into column cls0Idx + 1, so there must be no more texts than
                // class columns.
                string[] toleranceTexts = ViewToleranceData.CurrentTable.GetToleranceTexts(rangeIdx);

                for (int cls0Idx = 0; cls0Idx < toleranceTexts.Length; cls0Idx++)
                {
                    string tol = toleranceTexts[cls0Idx];
                    // A colon after the first character splits upper and lower deviation onto two
                    // lines, and a leading 0 gets a plus sign: "0.1:-0.1" becomes "+0.1", a line
                    // break, then "-0.1".
                    if (tol.IndexOf(':', 1) > 0)
                        tol = tol.Replace(':', '\r');

                    if (tol[0] == '0')
                        tol = "+" + tol;



                    row[cls0Idx + 1] = tol;
                }

                tolTable.Rows.Add(row);
            }


            // FullColumnSelect is not allowed while columns are sortable, and the columns created
            // by binding are sortable, so it is set only in SetupGridDisplay after sorting is
            // disabled.
            tolerancesGridView.SelectionMode = DataGridViewSelectionMode.RowHeaderSelect;

            tolerancesGridView.DataSource = tolTable;

            // Wrapping plus automatic row height shows both lines of a split tolerance text.
            foreach (var item in tolerancesGridView.Columns)
            {
                ((DataGridViewColumn)item).DefaultCellStyle.WrapMode = DataGridViewTriState.True;
            }
            tolerancesGridView.AutoSizeRowsMode = DataGridViewAutoSizeRowsMode.AllCells;


            SetupGridDisplay(tolerancesGridView, maxColumnWidth);
        }

        private void SetupGridColors(DataGridView tolerancesGridView)
        {
            // Each style copies the grid default style, so font and alignment stay the same and
            // only the colors change.
            _RangeColumnStyle = new DataGridViewCellStyle(tolerancesGridView.DefaultCellStyle);
            _RangeColumnStyle.BackColor = SystemColors.Info;
            _RangeColumnStyle.ForeColor = SystemColors.InfoText;

            _RangeHighlightColumnStyle = new DataGridViewCellStyle(tolerancesGridView.DefaultCellStyle);
            _RangeHighlightColumnStyle.BackColor = Color.Coral;
            _RangeHighlightColumnStyle.ForeColor = Color.Black;

            _ToleranceColumnStyle = new DataGridViewCellStyle(tolerancesGridView.DefaultCellStyle);
            _ToleranceColumnStyle.BackColor = SystemColors.Highlight;
            _ToleranceColumnStyle.ForeColor = SystemColors.HighlightText;


        }
        private void SetupGridDisplay(DataGridView tolerancesGridView,
                                      int maxColumnWidth)
        {
            // Sorting must be off on every column before FullColumnSelect is set at the end.
            for (int i = 0; i < DataGridTol.Columns.Count; i++)
            {
                DataGridTol.Columns[i].SortMode = DataGridViewColumnSortMode.NotSortable;
            }

            DataGridTol.Columns[0].Width = DataGridTol.Columns[0].GetPreferredWidth(DataGridViewAutoSizeColumnMode.AllCellsExceptHeader, false) + 10;

            for (int i = 1; i < DataGridTol.Columns.Count; i++)
            {
                DataGridTol.Columns[i].Width = maxColumnWidth;
            }
            DataGridTol.Columns[0].DefaultCellStyle = _RangeColumnStyle;

            tolerancesGridView.SelectionMode = DataGridViewSelectionMode.FullColumnSelect;
        }

        private void HighlightGridColumn(DataGridView tolerancesGridView, int columnIndex, bool highlight)
        {
            // A grid with only the range column has no class column to color.
            if (tolerancesGridView.Columns.Count <= 1)
                return;

            if (highlight)
            {
                tolerancesGridView.Columns[columnIndex].DefaultCellStyle = _ToleranceColumnStyle;
            }
            else
            {
                // Unhighlighting reverts to the grid-wide default style rather than to a stored
                // column style.
                tolerancesGridView.Columns[columnIndex].DefaultCellStyle = tolerancesGridView.DefaultCellStyle;
            }
        }

        private int HighlightGridRow(DataGridView tolerancesGridView, int rowIndex)
        {
            int rv = -1;
            // Every range cell is reset, so at most one row is highlighted at a time.
            for (int i = 0; i < tolerancesGridView.Rows.Count; i++)
            {
                if (i == rowIndex)
                {
                    tolerancesGridView.Rows[i].Cells[0].Style = _RangeHighlightColumnStyle;
                    rv = i;
                }
                else
                {
                    tolerancesGridView.Rows[i].Cells[0].Style = _RangeColumnStyle;
                }
            }
            return rv;
        }

        private void MoveFormToPosition(CommandHandler toolCommandHandler,
                                                IDialog.DialogDisplayInformation dialogInfo,
                                                bool changePosition)
        {
            int left = dialogInfo.Left;
            int top = dialogInfo.Top;
            // The stored size is raised to the tool minimum and written back into the dialog info,
            // so a later GetDialogInfo returns the clamped size.
            if (dialogInfo.Width < ToolBase.FORM_TOL_MIN_WIDTH)
                dialogInfo.Width = ToolBase.FORM_TOL_MIN_WIDTH;
            if (dialogInfo.Height < ToolBase.FORM_TOL_MIN_HEIGHT)
                dialogInfo.Height = ToolBase.FORM_TOL_MIN_HEIGHT;
            Width = dialogInfo.Width;
            Height = dialogInfo.Height;

            // The default offsets are set on the helper before each call, so SetFormMode has them
            // when it places the form.
            WindowsFormHelper.DefaultLeftOffset = ToolBase.FORM_DEF_X;
            WindowsFormHelper.DefaultTopOffset = ToolBase.FORM_DEF_Y;

            WindowsFormHelper.SetFormMode(this,
                                          toolCommandHandler.SEApplication,
                                          changePosition,
                                          dialogInfo.DialogFloating,
                                          ref left,
                                          ref top);

            // SetFormMode can change left and top through ref, and the results are stored back
            // into the dialog info.
            dialogInfo.Left = left;
            dialogInfo.Top = top;

            // The clamped size is applied again after SetFormMode.
            Width = dialogInfo.Width;
            Height = dialogInfo.Height;
        }

        private void StoreCurrentFormPosition(CommandHandler toolCommandHandler,
                                                      IDialog.DialogDisplayInformation dialogInfo)
        {
            int left = 0;
            int top = 0;
            // Reads the current location in the coordinate mode given by DialogFloating; width and
            // height come straight from the form.
            WindowsFormHelper.GetCurrentLocation(this,
                                                 toolCommandHandler.SEApplication,
                                                 dialogInfo.DialogFloating,
                                                 ref left,
                                                 ref top);

            dialogInfo.Left = left;
            dialogInfo.Top = top;
            dialogInfo.Width = Width;
            dialogInfo.Height = Height;
        }
        private void ShowDialogFloating(IDialog.DialogDisplayInformation dialogInfo)
        {
            // Image index 1 and the WindowBind tooltip when floating, index 0 and WindowUnBind
            // when docked.
            if (dialogInfo.DialogFloating == true)
            {
                this.WindowFloat.Image = ImagesPin.Images[1];
                this.WindowFloat.ToolTipText = _ToolCommandHandler.ToolNls.NLTranslate("ToolTips", "WindowBind");
                this.WindowFloat.BackColor = Color.White;
            }
            else
            {
                this.WindowFloat.Image = ImagesPin.Images[0];
                this.WindowFloat.ToolTipText = _ToolCommandHandler.ToolNls.NLTranslate("ToolTips", "WindowUnBind");
                this.WindowFloat.BackColor = Color.White;
            }
        }
        private void ShowSavedToleranceStandard(string savedToleranceStandard)
        {
            // An empty name clears the label; any other name is inserted into the translated
            // StatusBar text.
            if (savedToleranceStandard == "")
            {
                StatusSavedToleranceStandard.Text = "";
                return;
            }
            StatusSavedToleranceStandard.Text = _ToolCommandHandler.ToolNls.NLTranslate("StatusBar", "SavedToleranceStandard", savedToleranceStandard);

        }
        #endregion
    }
}
