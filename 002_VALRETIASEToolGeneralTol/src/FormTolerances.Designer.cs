namespace VALRETIA.SETool.GeneralTol {
    partial class FormTolerances {
        /// <summary>
        /// Erforderliche Designervariable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        /// <summary>
        /// Verwendete Ressourcen bereinigen.
        /// </summary>
        /// <param name="disposing">True, wenn verwaltete Ressourcen gelöscht werden sollen; andernfalls False.</param>
        protected override void Dispose(bool disposing) {
            if (disposing && (components != null)) {
                components.Dispose();
            }

            base.Dispose(disposing);
        }

        #region Vom Windows Form-Designer generierter Code

        /// <summary>
        /// Erforderliche Methode für die Designerunterstützung.
        /// Der Inhalt der Methode darf nicht mit dem Code-Editor geändert werden.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(FormTolerances));
            System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle1 = new System.Windows.Forms.DataGridViewCellStyle();
            this.ToolTip = new System.Windows.Forms.ToolTip(this.components);
            this.ImagesPin = new System.Windows.Forms.ImageList(this.components);
            this.TableLayoutPanel1 = new System.Windows.Forms.TableLayoutPanel();
            this.statusStrip1 = new System.Windows.Forms.StatusStrip();
            this.StatusSavedToleranceStandard = new System.Windows.Forms.ToolStripStatusLabel();
            this.ButtonPanel = new System.Windows.Forms.FlowLayoutPanel();
            this.RadioButton1 = new System.Windows.Forms.RadioButton();
            this.DataGridTol = new System.Windows.Forms.DataGridView();
            this.MenuStrip1 = new System.Windows.Forms.MenuStrip();
            this.WindowFloat = new System.Windows.Forms.ToolStripMenuItem();
            this.TStripComboTolStandard = new System.Windows.Forms.ToolStripComboBox();
            this.TStripTolDimType = new System.Windows.Forms.ToolStripTextBox();
            this.SaveToleranceStandard = new System.Windows.Forms.ToolStripMenuItem();
            this.ClearToleranceStandard = new System.Windows.Forms.ToolStripMenuItem();
            this.TStripComboClass1 = new System.Windows.Forms.ToolStripComboBox();
            this.TableLayoutPanel1.SuspendLayout();
            this.statusStrip1.SuspendLayout();
            this.ButtonPanel.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.DataGridTol)).BeginInit();
            this.MenuStrip1.SuspendLayout();
            this.SuspendLayout();
            // 
            // ImagesPin
            // 
            this.ImagesPin.ImageStream = ((System.Windows.Forms.ImageListStreamer)(resources.GetObject("ImagesPin.ImageStream")));
            this.ImagesPin.TransparentColor = System.Drawing.Color.Transparent;
            this.ImagesPin.Images.SetKeyName(0, "Pushpin_In.png");
            this.ImagesPin.Images.SetKeyName(1, "Pushpin_out.png");
            // 
            // TableLayoutPanel1
            // 
            this.TableLayoutPanel1.AccessibleRole = System.Windows.Forms.AccessibleRole.TitleBar;
            this.TableLayoutPanel1.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
            this.TableLayoutPanel1.ColumnCount = 1;
            this.TableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.TableLayoutPanel1.Controls.Add(this.statusStrip1, 0, 3);
            this.TableLayoutPanel1.Controls.Add(this.ButtonPanel, 0, 1);
            this.TableLayoutPanel1.Controls.Add(this.DataGridTol, 0, 2);
            this.TableLayoutPanel1.Controls.Add(this.MenuStrip1, 0, 0);
            this.TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.TableLayoutPanel1.Location = new System.Drawing.Point(0, 0);
            this.TableLayoutPanel1.Name = "TableLayoutPanel1";
            this.TableLayoutPanel1.RowCount = 5;
            this.TableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.TableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 55F));
            this.TableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100F));
            this.TableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.TableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 1F));
            this.TableLayoutPanel1.Size = new System.Drawing.Size(454, 414);
            this.TableLayoutPanel1.TabIndex = 20;
            // 
            // statusStrip1
            // 
            this.statusStrip1.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.StatusSavedToleranceStandard});
            this.statusStrip1.Location = new System.Drawing.Point(0, 391);
            this.statusStrip1.Name = "statusStrip1";
            this.statusStrip1.Size = new System.Drawing.Size(454, 22);
            this.statusStrip1.TabIndex = 25;
            this.statusStrip1.Text = "statusStrip1";
            // 
            // StatusSavedToleranceStandard
            // 
            this.StatusSavedToleranceStandard.Name = "StatusSavedToleranceStandard";
            this.StatusSavedToleranceStandard.Size = new System.Drawing.Size(17, 17);
            this.StatusSavedToleranceStandard.Text = "??";
            // 
            // ButtonPanel
            // 
            this.ButtonPanel.Controls.Add(this.RadioButton1);
            this.ButtonPanel.Dock = System.Windows.Forms.DockStyle.Top;
            this.ButtonPanel.Location = new System.Drawing.Point(100, 35);
            this.ButtonPanel.Margin = new System.Windows.Forms.Padding(100, 3, 3, 3);
            this.ButtonPanel.Name = "ButtonPanel";
            this.ButtonPanel.Size = new System.Drawing.Size(351, 49);
            this.ButtonPanel.TabIndex = 21;
            // 
            // RadioButton1
            // 
            this.RadioButton1.Anchor = System.Windows.Forms.AnchorStyles.Top;
            this.RadioButton1.Appearance = System.Windows.Forms.Appearance.Button;
            this.RadioButton1.BackColor = System.Drawing.SystemColors.Window;
            this.RadioButton1.FlatAppearance.BorderColor = System.Drawing.SystemColors.ControlDarkDark;
            this.RadioButton1.FlatAppearance.BorderSize = 2;
            this.RadioButton1.FlatAppearance.CheckedBackColor = System.Drawing.SystemColors.Control;
            this.RadioButton1.FlatAppearance.MouseDownBackColor = System.Drawing.SystemColors.ControlDark;
            this.RadioButton1.FlatAppearance.MouseOverBackColor = System.Drawing.SystemColors.Control;
            this.RadioButton1.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.RadioButton1.Location = new System.Drawing.Point(0, 5);
            this.RadioButton1.Margin = new System.Windows.Forms.Padding(0, 5, 0, 0);
            this.RadioButton1.Name = "RadioButton1";
            this.RadioButton1.Size = new System.Drawing.Size(60, 42);
            this.RadioButton1.TabIndex = 22;
            this.RadioButton1.TabStop = true;
            this.RadioButton1.Text = "RadioButton1";
            this.RadioButton1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            this.RadioButton1.UseVisualStyleBackColor = false;
            // 
            // DataGridTol
            // 
            this.DataGridTol.AllowUserToAddRows = false;
            this.DataGridTol.AllowUserToDeleteRows = false;
            this.DataGridTol.AllowUserToResizeColumns = false;
            this.DataGridTol.AllowUserToResizeRows = false;
            this.DataGridTol.BackgroundColor = System.Drawing.SystemColors.Window;
            this.DataGridTol.CausesValidation = false;
            this.DataGridTol.CellBorderStyle = System.Windows.Forms.DataGridViewCellBorderStyle.None;
            this.DataGridTol.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing;
            this.DataGridTol.ColumnHeadersVisible = false;
            dataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft;
            dataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.Window;
            dataGridViewCellStyle1.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            dataGridViewCellStyle1.ForeColor = System.Drawing.SystemColors.ControlText;
            dataGridViewCellStyle1.SelectionBackColor = System.Drawing.SystemColors.Highlight;
            dataGridViewCellStyle1.SelectionForeColor = System.Drawing.SystemColors.HighlightText;
            dataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.True;
            this.DataGridTol.DefaultCellStyle = dataGridViewCellStyle1;
            this.DataGridTol.Dock = System.Windows.Forms.DockStyle.Fill;
            this.DataGridTol.EditMode = System.Windows.Forms.DataGridViewEditMode.EditProgrammatically;
            this.DataGridTol.Enabled = false;
            this.DataGridTol.Location = new System.Drawing.Point(3, 90);
            this.DataGridTol.MultiSelect = false;
            this.DataGridTol.Name = "DataGridTol";
            this.DataGridTol.ReadOnly = true;
            this.DataGridTol.RowHeadersBorderStyle = System.Windows.Forms.DataGridViewHeaderBorderStyle.None;
            this.DataGridTol.RowHeadersVisible = false;
            this.DataGridTol.RowTemplate.Height = 24;
            this.DataGridTol.ScrollBars = System.Windows.Forms.ScrollBars.None;
            this.DataGridTol.Size = new System.Drawing.Size(448, 298);
            this.DataGridTol.TabIndex = 20;
            // 
            // MenuStrip1
            // 
            this.MenuStrip1.ImageScalingSize = new System.Drawing.Size(24, 24);
            this.MenuStrip1.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.WindowFloat,
            this.TStripComboTolStandard,
            this.TStripTolDimType,
            this.TStripComboClass1,
            this.SaveToleranceStandard,
            this.ClearToleranceStandard});
            this.MenuStrip1.LayoutStyle = System.Windows.Forms.ToolStripLayoutStyle.HorizontalStackWithOverflow;
            this.MenuStrip1.Location = new System.Drawing.Point(0, 0);
            this.MenuStrip1.Name = "MenuStrip1";
            this.MenuStrip1.Size = new System.Drawing.Size(454, 32);
            this.MenuStrip1.TabIndex = 18;
            this.MenuStrip1.Text = "MenuStrip1";
            // 
            // WindowFloat
            // 
            this.WindowFloat.BackColor = System.Drawing.SystemColors.ActiveCaption;
            this.WindowFloat.Checked = true;
            this.WindowFloat.CheckOnClick = true;
            this.WindowFloat.CheckState = System.Windows.Forms.CheckState.Checked;
            this.WindowFloat.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.WindowFloat.Name = "WindowFloat";
            this.WindowFloat.Padding = new System.Windows.Forms.Padding(4, 0, 10, 0);
            this.WindowFloat.Size = new System.Drawing.Size(18, 28);
            this.WindowFloat.Text = "Top";
            this.WindowFloat.CheckedChanged += new System.EventHandler(this.WindowFloat_CheckedChanged);
            // 
            // TStripComboTolStandard
            // 
            this.TStripComboTolStandard.Margin = new System.Windows.Forms.Padding(10, 0, 1, 0);
            this.TStripComboTolStandard.Name = "TStripComboTolStandard";
            this.TStripComboTolStandard.Size = new System.Drawing.Size(121, 28);
            this.TStripComboTolStandard.SelectedIndexChanged += new System.EventHandler(this.TStripComboTolStandard_SelectedIndexChanged);
            // 
            // TStripTolDimType
            // 
            this.TStripTolDimType.BackColor = System.Drawing.SystemColors.Info;
            this.TStripTolDimType.Enabled = false;
            this.TStripTolDimType.Font = new System.Drawing.Font("Segoe UI", 9F);
            this.TStripTolDimType.Name = "TStripTolDimType";
            this.TStripTolDimType.Size = new System.Drawing.Size(100, 28);
            // 
            // SaveToleranceStandard
            // 
            this.SaveToleranceStandard.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.SaveToleranceStandard.Image = global::VALRETIA.SETool.GeneralTol.Properties.Resources.Save;
            this.SaveToleranceStandard.ImageAlign = System.Drawing.ContentAlignment.MiddleRight;
            this.SaveToleranceStandard.Name = "SaveToleranceStandard";
            this.SaveToleranceStandard.Padding = new System.Windows.Forms.Padding(20, 0, 0, 0);
            this.SaveToleranceStandard.Size = new System.Drawing.Size(48, 28);
            this.SaveToleranceStandard.Text = "S";
            this.SaveToleranceStandard.ToolTipText = " ";
            this.SaveToleranceStandard.Click += new System.EventHandler(this.SaveToleranceStandard_Click);
            // 
            // ClearToleranceStandard
            // 
            this.ClearToleranceStandard.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.ClearToleranceStandard.Image = global::VALRETIA.SETool.GeneralTol.Properties.Resources.Remove;
            this.ClearToleranceStandard.ImageAlign = System.Drawing.ContentAlignment.MiddleRight;
            this.ClearToleranceStandard.Name = "ClearToleranceStandard";
            this.ClearToleranceStandard.Padding = new System.Windows.Forms.Padding(5, 0, 0, 0);
            this.ClearToleranceStandard.Size = new System.Drawing.Size(33, 28);
            this.ClearToleranceStandard.Text = "C";
            this.ClearToleranceStandard.Click += new System.EventHandler(this.ClearToleranceStandard_Click);
            // 
            // TStripComboClass1
            // 
            this.TStripComboClass1.Name = "TStripComboClass1";
            this.TStripComboClass1.Size = new System.Drawing.Size(75, 28);
            this.TStripComboClass1.SelectedIndexChanged += new System.EventHandler(this.TStripComboClass1_SelectedIndexChanged);
            // 
            // FormTolerances
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.AutoScroll = true;
            this.ClientSize = new System.Drawing.Size(454, 414);
            this.Controls.Add(this.TableLayoutPanel1);
            this.KeyPreview = true;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "FormTolerances";
            this.ShowIcon = false;
            this.ShowInTaskbar = false;
            this.Text = "FormTolerances";
            this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.FormTolerances_FormClosing);
            this.Load += new System.EventHandler(this.FormTolerances_Load);
            this.VisibleChanged += new System.EventHandler(this.FormTolerances_VisibleChanged);
            this.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.FormTolerances_KeyPress);
            this.TableLayoutPanel1.ResumeLayout(false);
            this.TableLayoutPanel1.PerformLayout();
            this.statusStrip1.ResumeLayout(false);
            this.statusStrip1.PerformLayout();
            this.ButtonPanel.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.DataGridTol)).EndInit();
            this.MenuStrip1.ResumeLayout(false);
            this.MenuStrip1.PerformLayout();
            this.ResumeLayout(false);

        }
        #endregion
        internal System.Windows.Forms.ToolTip ToolTip;
        internal System.Windows.Forms.ImageList ImagesPin;
        private System.Windows.Forms.TableLayoutPanel TableLayoutPanel1;
        internal System.Windows.Forms.DataGridView DataGridTol;
        internal System.Windows.Forms.MenuStrip MenuStrip1;
        internal System.Windows.Forms.ToolStripMenuItem WindowFloat;
        private System.Windows.Forms.FlowLayoutPanel ButtonPanel;
        internal System.Windows.Forms.RadioButton RadioButton1;
        private System.Windows.Forms.ToolStripComboBox TStripComboTolStandard;
        private System.Windows.Forms.ToolStripTextBox TStripTolDimType;
        private System.Windows.Forms.StatusStrip statusStrip1;
        private System.Windows.Forms.ToolStripStatusLabel StatusSavedToleranceStandard;
        private System.Windows.Forms.ToolStripMenuItem SaveToleranceStandard;
        private System.Windows.Forms.ToolStripMenuItem ClearToleranceStandard;
        private System.Windows.Forms.ToolStripComboBox TStripComboClass1;
    }
}
