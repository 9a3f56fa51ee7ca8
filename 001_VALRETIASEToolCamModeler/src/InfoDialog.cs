/*
 * Shows a read-only summary of the dimensions collected by the CAM tool and offers three buttons:
 * abort, generate CAM values, or open the details dialog. The tool must call SetDialogInfo before
 * the form loads, because the Load handler reads the command handler and its options. On load the
 * form takes the dimension dictionary from the tool behavior, applies the selection filter, builds
 * the actions and writes counts and settings into the text box. Each button works by switching the
 * behavior handler's state. The form's position is saved into the display information whenever it
 * is hidden, and GetDialogInfo returns it.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using SolidEdgeFramework_VALRETIA;
using VALRETIA.Framework.Text;
using VALRETIA.ToolsBase;

namespace VALRETIA.SETool.CamModeler
{
	/// <summary>
	/// InfoDialog is the standard dialog showing dimension information and the
	/// CAM Variable generation button.
	/// </summary>
	internal class InfoDialog : Form, IDialog
	{
		#region IDialog Members

		/// <summary>
		/// Position and floating mode, set by SetDialogInfo, updated by Load and when the form is
		/// hidden, and returned by GetDialogInfo.
		/// </summary>
		private IDialog.DialogDisplayInformation _DialogInfo;
		private CommandHandler ToolCommandHandler;
		/// <summary>
		/// Load and FillFormInfo dereference this, so the handler's ToolOptions must be a
		/// MyProgramOptions for the form to load.
		/// </summary>
		private MyProgramOptions opts;

		internal DimDictionay FrmDimDict;
		#region Info Options

		/// <summary>
		/// Translated words for false and true, filled by InitForm and used by BoolToNL.
		/// </summary>
		private string NLFalse;
		private string NLTrue;

		/// <summary>
		/// FillFormInfo indexes this array with the integer value of DimensionSelectOption, so
		/// entry order must follow that enum's values.
		/// </summary>
		private string[] SelectOptions = { "User", "Dims with Class", "Dims with tolerance", "Dims with class or tolerance" };

		/// <summary>
		/// Indexed with the integer value of DefaultCalculationType in FillFormInfo; InitForm
		/// overwrites the entries with translated text.
		/// </summary>
		internal string[] CalculateOptions = { "none", "maximum", "mean", "minimum", "user" };
		#endregion

		/// <summary>
		/// SetDialogInfo() is called by the tool to send the dialog the display information parameters.
		/// </summary>
		/// <param name="CHandler">CommandHandler</param>
		/// <param name="DInfo">Dialog display parameters</param>
		public void SetDialogInfo(CommandHandler CHandler, IDialog.DialogDisplayInformation DInfo)
		{
			ToolCommandHandler = CHandler;
			_DialogInfo = DInfo;
			opts = ToolCommandHandler.ToolOptions as MyProgramOptions;
		}

		/// <summary>
		/// GetDialogInfo() is called by the tool to get the current dialog display information.
		/// </summary>
		/// <param name="CHandler">CommandHandler</param>
		/// <returns>Current Dialog display parameters</returns>
		public IDialog.DialogDisplayInformation GetDialogInfo(CommandHandler CHandler)
		{
			return _DialogInfo;
		}

		/// <summary>
		/// update the Form from the options in the CommandHandler
		/// </summary>
		public void UpdateFormDisplay()
		{
		}

		#endregion

		private IContainer components;
		private TableLayoutPanel tableLayoutPanel1;
		private Button btnGenerateCAM;
		private TextBox tbxInfo;
		private StatusStrip statusStrip1;
		private ToolStripStatusLabel toolStripStatusLabel;
		private Button btnShowDialog;
		private Button btnAbort;
		private ToolTip toolTip1;

		/// <summary>
		/// Initializes a new instance of InfoDialog.
		/// </summary>
		public InfoDialog()
		{
			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();
		}

		#region Form Event Handlers

		private void InfoDialog_Load(object sender, EventArgs e)
		{
			// InitForm runs before FillFormInfo because it replaces the option arrays and
			// true/false words that FillFormInfo prints.
			Text = ToolCommandHandler.CmdDefinition.CommandText;
			InitForm(opts.ModelConfig.GenerateMode);
			// SetFormMode may move the form and returns the position through ref, so the values go
			// through locals and are written back.
			int left = _DialogInfo.Left;
			int top = _DialogInfo.Top;
			WindowsFormHelper.SetFormMode(this, ToolCommandHandler.SEApplication, false, _DialogInfo.DialogFloating, ref left, ref top);
			_DialogInfo.Left = left;
			_DialogInfo.Top = top;
			// The dictionary is shared with the tool behavior, not copied, so its filter and
			// counts are the ones the behavior uses.
			FrmDimDict = (ToolCommandHandler.BehaviorHnd.ToolCommandBehavior as ToolBehavior_CamForm).DimDict;
			// The filter is set before FillActions so the actions are built from the configured
			// selection.
			FrmDimDict.SetFilter(opts.ModelConfig.DimensionSelectOption);

			opts.ModelGenerator.FillActions(FrmDimDict);

			// Generating is offered only when at least one action exists.
			btnGenerateCAM.Enabled = opts.ModelGenerator.DimActions.Count > 0;
			
			FillFormInfo(opts.ModelConfig.GenerateMode);
		}

		private void InfoDialog_VisibleChanged(object sender, System.EventArgs e)
		{
			// The position is captured only on hiding, so the next showing can restore where the
			// user left the form.
			if (!Visible)
			{
				int left = 0;
				int top = 0;
				WindowsFormHelper.GetCurrentLocation(this, ToolCommandHandler.SEApplication,
					_DialogInfo.DialogFloating, ref left, ref top);
				_DialogInfo.Left = left;
				_DialogInfo.Top = top;
			}
		}
		#endregion

		#region Own Event Handlers

		/// <summary>
		/// If the user wants to abort, switch with the abort transition.
		/// </summary>
		private void btnAbort_Click(object sender, System.EventArgs e)
		{
			ToolCommandHandler.BehaviorHnd.SwitchState(BehaviorHandler.ESwitchTransition.Abort, 0);
		}

		/// <summary>
		/// If the user wants to generate the cam informations, request the post action and leave the command.
		/// </summary>
		private void btnGenerateCAM_Click(object sender, EventArgs e)
		{
			// The post-action flag is set before the abort transition, so the command ends with
			// the CAM generation requested instead of plainly aborting.
			ToolCommandHandler.Parent.ToolPostActionInfo.DoPostAction = true;
			ToolCommandHandler.BehaviorHnd.SwitchState(BehaviorHandler.ESwitchTransition.Abort, 0);
		}

		/// <summary>
		/// If the user wants to see the details dialog, switch state.
		/// </summary>
		private void btnShowDialog_Click(object sender, EventArgs e)
		{
			ToolCommandHandler.BehaviorHnd.SwitchState(BehaviorHandler.ESwitchTransition.DoAll, 1);
		}

		#endregion

		#region Initialize Form Infos

		/// <summary>
		/// Translates button captions and tooltips and overwrites the option arrays in place;
		/// GenMode does not affect the result.
		/// </summary>
		private void InitForm(CamModelGenerator.EModelGenerateMode GenMode)
		{
			NLS nls = ToolCommandHandler.ToolNls;
			btnAbort.Text = nls.NLTranslate("InfoDialog", "ButtonAbort");
			btnGenerateCAM.Text = nls.NLTranslate("InfoDialog", "ButtonDoCAM");
			btnShowDialog.Text = nls.NLTranslate("InfoDialog", "ButtonShowDetails");

			toolTip1.SetToolTip(btnAbort, nls.NLTranslate("InfoDialog", "ButtonAbortTTip"));
			toolTip1.SetToolTip(btnGenerateCAM, nls.NLTranslate("InfoDialog", "ButtonDoCAMTTip"));
			toolTip1.SetToolTip(btnShowDialog, nls.NLTranslate("InfoDialog", "ButtonShowDetailsTTip"));

			NLFalse = nls.NLTranslate("Messages", "False");
			NLTrue = nls.NLTranslate("Messages", "True");

			SelectOptions[0] = nls.NLTranslate("Dialog", "SelectUser");
			SelectOptions[1] = nls.NLTranslate("Dialog", "SelectClass");
			SelectOptions[2] = nls.NLTranslate("Dialog", "SelectTol");
			SelectOptions[3] = nls.NLTranslate("Dialog", "SelectClassTol");
			CalculateOptions[0] = nls.NLTranslate("Dialog", "OptionNoOperation");
			CalculateOptions[1] = nls.NLTranslate("Dialog", "OptionMaximum");
			CalculateOptions[2] = nls.NLTranslate("Dialog", "OptionMean");
			CalculateOptions[3] = nls.NLTranslate("Dialog", "OptionMinimum");
			CalculateOptions[4] = nls.NLTranslate("Dialog", "OptionUser");

		}

		private void FillFormInfo(CamModelGenerator.EModelGenerateMode GenMode)
		{
			// GenerateInPlace picks an offline or managed status key from TCOffline; other modes
			// show the unmanaged key, and part-copy mode then replaces it below.
			if (GenMode == CamModelGenerator.EModelGenerateMode.GenerateInPlace)
			{
				if (opts.GlobalConfig.TCOffline)
					toolStripStatusLabel.Text = ToolCommandHandler.ToolNls.NLTranslate("Dialog", "StatusOffline");
				else
					toolStripStatusLabel.Text = ToolCommandHandler.ToolNls.NLTranslate("Dialog", "StatusTeamcenter");
			}
			else
				toolStripStatusLabel.Text = ToolCommandHandler.ToolNls.NLTranslate("Dialog", "StatusUnmanaged");

			if (GenMode == CamModelGenerator.EModelGenerateMode.GenerateFromPartCopy)
				toolStripStatusLabel.Text = ToolCommandHandler.ToolNls.NLTranslate("Dialog", "StatusPartCopy");

			// The text is rebuilt from empty on each call; when there are no actions, a warning
			// and a blank line come first.
			tbxInfo.Text = "";
			if (opts.ModelGenerator.DimActions.Count == 0)
				tbxInfo.Text += ToolCommandHandler.ToolNls.NLTranslate("Messages", "NoDimensionsSelected")
					+ System.Environment.NewLine + System.Environment.NewLine;

			// The extra arguments go to the translation of each key, e.g. 12 dimensions in the
			// dictionary and 3 actions give "12" and "3".
			tbxInfo.Text += ToolCommandHandler.ToolNls.NLTranslate("InfoDialog", "InfoTextHeader",
				FrmDimDict.Count.ToString(),
				opts.ModelGenerator.DimActions.Count.ToString());

			tbxInfo.Text += ToolCommandHandler.ToolNls.NLTranslate("InfoDialog", "InfoTextDims",
				FrmDimDict.DimsWithToleranceCount.ToString(),
				FrmDimDict.DimsWithClassCount.ToString(),
				FrmDimDict.DimsDrivingWithFormulaCount.ToString());

			// An enum value at or past the length of its option array would throw
			// IndexOutOfRangeException here.
			tbxInfo.Text += ToolCommandHandler.ToolNls.NLTranslate("InfoDialog", "InfoTextActions",
				CalculateOptions[(int)FrmDimDict.ModelOptions.DefaultCalculationType],
				SelectOptions[(int)FrmDimDict.ModelOptions.DimensionSelectOption],
				BoolToNL(FrmDimDict.ProcessSynchronous),
				FrmDimDict.ModelOptions.RoundLinToDecimals.ToString(),
				FrmDimDict.ModelOptions.RoundAngToDecimals.ToString());
		}

		private string BoolToNL(bool value)
		{
			if (value)
				return NLTrue;
			else
				return NLFalse;
		}
		#endregion

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose(bool disposing)
		{
			if (disposing && components != null)
			{
				components.Dispose();
			}
			base.Dispose(disposing);
		}

		#region Windows Form Designer generated code

		/// <summary>
		/// Layout: a 4-column table whose first column fills the width, the text box spanning all
		/// columns in row 0 and the buttons in row 1; Enter triggers Generate and Escape triggers
		/// Abort.
		/// </summary>
		private void InitializeComponent()
		{
			this.components = new Container();
			ComponentResourceManager resources = new ComponentResourceManager(typeof(InfoDialog));
			this.tableLayoutPanel1 = new TableLayoutPanel();
			this.btnShowDialog = new Button();
			this.btnAbort = new Button();
			this.btnGenerateCAM = new Button();
			this.tbxInfo = new TextBox();
			this.statusStrip1 = new StatusStrip();
			this.toolStripStatusLabel = new ToolStripStatusLabel();
			this.toolTip1 = new ToolTip(this.components);
			this.tableLayoutPanel1.SuspendLayout();
			this.statusStrip1.SuspendLayout();
			this.SuspendLayout();
			// 
			// tableLayoutPanel1
			// 
			this.tableLayoutPanel1.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
			this.tableLayoutPanel1.ColumnCount = 4;
			this.tableLayoutPanel1.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 100F));
			this.tableLayoutPanel1.ColumnStyles.Add(new ColumnStyle(SizeType.Absolute, 120F));
			this.tableLayoutPanel1.ColumnStyles.Add(new ColumnStyle(SizeType.Absolute, 120F));
			this.tableLayoutPanel1.ColumnStyles.Add(new ColumnStyle(SizeType.Absolute, 120F));
			this.tableLayoutPanel1.Controls.Add(this.btnShowDialog, 1, 1);
			this.tableLayoutPanel1.Controls.Add(this.btnAbort, 3, 1);
			this.tableLayoutPanel1.Controls.Add(this.btnGenerateCAM, 2, 1);
			this.tableLayoutPanel1.Controls.Add(this.tbxInfo, 0, 0);
			this.tableLayoutPanel1.Location = new Point(0, 1);
			this.tableLayoutPanel1.Name = "tableLayoutPanel1";
			this.tableLayoutPanel1.Padding = new Padding(5);
			this.tableLayoutPanel1.RowCount = 2;
			this.tableLayoutPanel1.RowStyles.Add(new RowStyle(SizeType.Percent, 100F));
			this.tableLayoutPanel1.RowStyles.Add(new RowStyle(SizeType.Absolute, 28F));
			this.tableLayoutPanel1.RowStyles.Add(new RowStyle(SizeType.Absolute, 20F));
			this.tableLayoutPanel1.Size = new Size(496, 275);
			this.tableLayoutPanel1.TabIndex = 0;
			// 
			// btnShowDialog
			// 
			this.btnShowDialog.Dock = DockStyle.Fill;
			this.btnShowDialog.Location = new Point(134, 245);
			this.btnShowDialog.Name = "btnShowDialog";
			this.btnShowDialog.Size = new Size(114, 22);
			this.btnShowDialog.TabIndex = 5;
			this.btnShowDialog.Text = "ShowDetails";
			this.btnShowDialog.UseVisualStyleBackColor = true;
			this.btnShowDialog.Click += new EventHandler(this.btnShowDialog_Click);
			// 
			// btnAbort
			// 
			this.btnAbort.DialogResult = DialogResult.Cancel;
			this.btnAbort.Dock = DockStyle.Fill;
			this.btnAbort.Location = new Point(374, 245);
			this.btnAbort.Name = "btnAbort";
			this.btnAbort.Size = new Size(114, 22);
			this.btnAbort.TabIndex = 4;
			this.btnAbort.Text = "Abort";
			this.btnAbort.UseVisualStyleBackColor = true;
			this.btnAbort.Click += new EventHandler(this.btnAbort_Click);
			// 
			// btnGenerateCAM
			// 
			this.btnGenerateCAM.Dock = DockStyle.Fill;
			this.btnGenerateCAM.Location = new Point(254, 245);
			this.btnGenerateCAM.Name = "btnGenerateCAM";
			this.btnGenerateCAM.Size = new Size(114, 22);
			this.btnGenerateCAM.TabIndex = 0;
			this.btnGenerateCAM.Text = "Generate CAM";
			this.btnGenerateCAM.UseVisualStyleBackColor = true;
			this.btnGenerateCAM.Click += new EventHandler(this.btnGenerateCAM_Click);
			// 
			// tbxInfo
			// 
			this.tableLayoutPanel1.SetColumnSpan(this.tbxInfo, 4);
			this.tbxInfo.Dock = DockStyle.Fill;
			this.tbxInfo.Location = new Point(8, 8);
			this.tbxInfo.Multiline = true;
			this.tbxInfo.Name = "tbxInfo";
			this.tbxInfo.ReadOnly = true;
			this.tbxInfo.ScrollBars = ScrollBars.Both;
			this.tbxInfo.Size = new Size(480, 231);
			this.tbxInfo.TabIndex = 2;
			this.tbxInfo.Tag = "";
			this.tbxInfo.Text = "Dimensions Info";
			// 
			// statusStrip1
			// 
			this.statusStrip1.Items.AddRange(new ToolStripItem[] { this.toolStripStatusLabel });
			this.statusStrip1.Location = new Point(0, 279);
			this.statusStrip1.Name = "statusStrip1";
			this.statusStrip1.Size = new Size(496, 22);
			this.statusStrip1.TabIndex = 1;
			this.statusStrip1.Text = "statusStrip1";
			// 
			// toolStripStatusLabel
			// 
			this.toolStripStatusLabel.Name = "toolStripStatusLabel";
			this.toolStripStatusLabel.Size = new Size(112, 17);
			this.toolStripStatusLabel.Text = "toolStripStatusLabel";
			// 
			// InfoDialog
			// 
			this.AcceptButton = this.btnGenerateCAM;
			this.AutoScaleDimensions = new SizeF(6F, 13F);
			this.AutoScaleMode = AutoScaleMode.Font;
			this.CancelButton = this.btnAbort;
			this.ClientSize = new Size(496, 301);
			this.ControlBox = false;
			this.Controls.Add(this.statusStrip1);
			this.Controls.Add(this.tableLayoutPanel1);
			this.FormBorderStyle = FormBorderStyle.FixedToolWindow;
			this.Icon = (Icon)resources.GetObject("$this.Icon");
			this.Name = "InfoDialog";
			this.ShowInTaskbar = false;
			this.Text = "CAM Info";
			this.Load += new EventHandler(this.InfoDialog_Load);
			this.VisibleChanged += new EventHandler(this.InfoDialog_VisibleChanged);
			this.tableLayoutPanel1.ResumeLayout(false);
			this.tableLayoutPanel1.PerformLayout();
			this.statusStrip1.ResumeLayout(false);
			this.statusStrip1.PerformLayout();
			this.ResumeLayout(false);
			this.PerformLayout();
		}

		#endregion
	}
}
