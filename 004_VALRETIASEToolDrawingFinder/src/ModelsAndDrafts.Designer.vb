<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ModelsAndDrafts
    Inherits System.Windows.Forms.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ModelsAndDrafts))
        Me.StatusStrip1 = New System.Windows.Forms.StatusStrip()
        Me.ProcessProgress = New System.Windows.Forms.ToolStripProgressBar()
        Me.StatusInfo = New System.Windows.Forms.ToolStripStatusLabel()
        Me.ToolStripSummary = New System.Windows.Forms.ToolStripStatusLabel()
        Me.ContextMenuStrip1 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.ListMenuAllOn = New System.Windows.Forms.ToolStripMenuItem()
        Me.ListMenuAllNoDftOn = New System.Windows.Forms.ToolStripMenuItem()
        Me.ListMenuAllDftOn = New System.Windows.Forms.ToolStripMenuItem()
        Me.ListMenuAllOff = New System.Windows.Forms.ToolStripMenuItem()
        Me.ListMenuToggle = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolbarImageList = New System.Windows.Forms.ImageList(Me.components)
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip()
        Me.TSBOpenDraft = New System.Windows.Forms.ToolStripButton()
        Me.TSBLoadDraft = New System.Windows.Forms.ToolStripButton()
        Me.TSBShowMarked = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.TSLabelFilter = New System.Windows.Forms.ToolStripLabel()
        Me.TSBFilter = New System.Windows.Forms.ToolStripSplitButton()
        Me.F1ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.F2ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.TSLabelLevels = New System.Windows.Forms.ToolStripLabel()
        Me.TSComboLevels = New System.Windows.Forms.ToolStripComboBox()
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.TSBReread = New System.Windows.Forms.ToolStripButton()
        Me.ObjectListView1 = New BrightIdeasSoftware.ObjectListView()
        Me.OlvColumn1 = CType(New BrightIdeasSoftware.OLVColumn(), BrightIdeasSoftware.OLVColumn)
        Me.OlvColumn2 = CType(New BrightIdeasSoftware.OLVColumn(), BrightIdeasSoftware.OLVColumn)
        Me.ListViewImageList = New System.Windows.Forms.ImageList(Me.components)
        Me.StatusStrip1.SuspendLayout()
        Me.ContextMenuStrip1.SuspendLayout()
        Me.ToolStrip1.SuspendLayout()
        CType(Me.ObjectListView1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'StatusStrip1
        '
        Me.StatusStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ProcessProgress, Me.StatusInfo, Me.ToolStripSummary})
        Me.StatusStrip1.Location = New System.Drawing.Point(0, 304)
        Me.StatusStrip1.Name = "StatusStrip1"
        Me.StatusStrip1.Size = New System.Drawing.Size(491, 22)
        Me.StatusStrip1.TabIndex = 1
        Me.StatusStrip1.Text = "StatusStrip1"
        '
        'ProcessProgress
        '
        Me.ProcessProgress.Name = "ProcessProgress"
        Me.ProcessProgress.Size = New System.Drawing.Size(120, 16)
        '
        'StatusInfo
        '
        Me.StatusInfo.ForeColor = System.Drawing.SystemColors.MenuHighlight
        Me.StatusInfo.Name = "StatusInfo"
        Me.StatusInfo.Size = New System.Drawing.Size(60, 17)
        Me.StatusInfo.Text = "StatusInfo"
        Me.StatusInfo.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'ToolStripSummary
        '
        Me.ToolStripSummary.Name = "ToolStripSummary"
        Me.ToolStripSummary.Size = New System.Drawing.Size(58, 17)
        Me.ToolStripSummary.Text = "Summary"
        '
        'ContextMenuStrip1
        '
        Me.ContextMenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ListMenuAllOn, Me.ListMenuAllNoDftOn, Me.ListMenuAllDftOn, Me.ListMenuAllOff, Me.ListMenuToggle})
        Me.ContextMenuStrip1.Name = "ContextMenuStrip1"
        Me.ContextMenuStrip1.Size = New System.Drawing.Size(235, 114)
        '
        'ListMenuAllOn
        '
        Me.ListMenuAllOn.Name = "ListMenuAllOn"
        Me.ListMenuAllOn.Size = New System.Drawing.Size(234, 22)
        Me.ListMenuAllOn.Text = "Alle auswählen"
        '
        'ListMenuAllNoDftOn
        '
        Me.ListMenuAllNoDftOn.Name = "ListMenuAllNoDftOn"
        Me.ListMenuAllNoDftOn.Size = New System.Drawing.Size(234, 22)
        Me.ListMenuAllNoDftOn.Text = "Alle ohne Z"
        '
        'ListMenuAllDftOn
        '
        Me.ListMenuAllDftOn.Name = "ListMenuAllDftOn"
        Me.ListMenuAllDftOn.Size = New System.Drawing.Size(234, 22)
        Me.ListMenuAllDftOn.Text = "Alle mit Zeichnung auswählen"
        '
        'ListMenuAllOff
        '
        Me.ListMenuAllOff.Name = "ListMenuAllOff"
        Me.ListMenuAllOff.Size = New System.Drawing.Size(234, 22)
        Me.ListMenuAllOff.Text = "Alle abwählen"
        '
        'ListMenuToggle
        '
        Me.ListMenuToggle.Name = "ListMenuToggle"
        Me.ListMenuToggle.Size = New System.Drawing.Size(234, 22)
        Me.ListMenuToggle.Text = "Auswahl umkehren"
        '
        'ToolbarImageList
        '
        Me.ToolbarImageList.ImageStream = CType(resources.GetObject("ToolbarImageList.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ToolbarImageList.TransparentColor = System.Drawing.Color.Transparent
        Me.ToolbarImageList.Images.SetKeyName(0, "Open.bmp")
        Me.ToolbarImageList.Images.SetKeyName(1, "Laden.bmp")
        Me.ToolbarImageList.Images.SetKeyName(2, "filter.bmp")
        Me.ToolbarImageList.Images.SetKeyName(3, "Einblenden.bmp")
        Me.ToolbarImageList.Images.SetKeyName(4, "Refresh.png")
        Me.ToolbarImageList.Images.SetKeyName(5, "filter_OFF.bmp")
        '
        'ToolStrip1
        '
        Me.ToolStrip1.ImageScalingSize = New System.Drawing.Size(32, 32)
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.TSBOpenDraft, Me.TSBLoadDraft, Me.TSBShowMarked, Me.ToolStripSeparator1, Me.TSLabelFilter, Me.TSBFilter, Me.ToolStripSeparator2, Me.TSLabelLevels, Me.TSComboLevels, Me.ToolStripSeparator3, Me.TSBReread})
        Me.ToolStrip1.Location = New System.Drawing.Point(0, 0)
        Me.ToolStrip1.Name = "ToolStrip1"
        Me.ToolStrip1.Size = New System.Drawing.Size(491, 39)
        Me.ToolStrip1.TabIndex = 14
        Me.ToolStrip1.Text = "ToolStrip1"
        '
        'TSBOpenDraft
        '
        Me.TSBOpenDraft.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.TSBOpenDraft.Image = CType(resources.GetObject("TSBOpenDraft.Image"), System.Drawing.Image)
        Me.TSBOpenDraft.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.TSBOpenDraft.Name = "TSBOpenDraft"
        Me.TSBOpenDraft.Size = New System.Drawing.Size(36, 36)
        Me.TSBOpenDraft.Text = "TSBOpenDraft"
        '
        'TSBLoadDraft
        '
        Me.TSBLoadDraft.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.TSBLoadDraft.Image = CType(resources.GetObject("TSBLoadDraft.Image"), System.Drawing.Image)
        Me.TSBLoadDraft.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.TSBLoadDraft.Name = "TSBLoadDraft"
        Me.TSBLoadDraft.Size = New System.Drawing.Size(36, 36)
        Me.TSBLoadDraft.Text = "TSBLoadDraft"
        '
        'TSBShowMarked
        '
        Me.TSBShowMarked.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.TSBShowMarked.Image = CType(resources.GetObject("TSBShowMarked.Image"), System.Drawing.Image)
        Me.TSBShowMarked.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.TSBShowMarked.Name = "TSBShowMarked"
        Me.TSBShowMarked.Size = New System.Drawing.Size(36, 36)
        Me.TSBShowMarked.Text = "TSBShowMarked"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(6, 39)
        '
        'TSLabelFilter
        '
        Me.TSLabelFilter.Name = "TSLabelFilter"
        Me.TSLabelFilter.Size = New System.Drawing.Size(33, 36)
        Me.TSLabelFilter.Text = "Filter"
        '
        'TSBFilter
        '
        Me.TSBFilter.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.F1ToolStripMenuItem, Me.F2ToolStripMenuItem})
        Me.TSBFilter.Image = My.Resources.Resources.filterOFF
        Me.TSBFilter.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.TSBFilter.Name = "TSBFilter"
        Me.TSBFilter.Size = New System.Drawing.Size(75, 36)
        Me.TSBFilter.Text = "Aus"
        '
        'F1ToolStripMenuItem
        '
        Me.F1ToolStripMenuItem.BackColor = System.Drawing.SystemColors.ControlDark
        Me.F1ToolStripMenuItem.Image = CType(resources.GetObject("F1ToolStripMenuItem.Image"), System.Drawing.Image)
        Me.F1ToolStripMenuItem.ImageAlign = System.Drawing.ContentAlignment.BottomLeft
        Me.F1ToolStripMenuItem.Name = "F1ToolStripMenuItem"
        Me.F1ToolStripMenuItem.Size = New System.Drawing.Size(92, 22)
        Me.F1ToolStripMenuItem.Text = "F1x"
        '
        'F2ToolStripMenuItem
        '
        Me.F2ToolStripMenuItem.Image = My.Resources.Resources.Uncheck
        Me.F2ToolStripMenuItem.Name = "F2ToolStripMenuItem"
        Me.F2ToolStripMenuItem.Size = New System.Drawing.Size(92, 22)
        Me.F2ToolStripMenuItem.Text = "F2"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(6, 39)
        '
        'TSLabelLevels
        '
        Me.TSLabelLevels.Name = "TSLabelLevels"
        Me.TSLabelLevels.Size = New System.Drawing.Size(46, 36)
        Me.TSLabelLevels.Text = "Ebenen"
        '
        'TSComboLevels
        '
        Me.TSComboLevels.Name = "TSComboLevels"
        Me.TSComboLevels.Size = New System.Drawing.Size(75, 39)
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        Me.ToolStripSeparator3.Size = New System.Drawing.Size(6, 39)
        '
        'TSBReread
        '
        Me.TSBReread.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.TSBReread.Image = CType(resources.GetObject("TSBReread.Image"), System.Drawing.Image)
        Me.TSBReread.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.TSBReread.Name = "TSBReread"
        Me.TSBReread.Size = New System.Drawing.Size(36, 36)
        Me.TSBReread.Text = "TSBReread"
        '
        'ObjectListView1
        '
        Me.ObjectListView1.AllColumns.Add(Me.OlvColumn1)
        Me.ObjectListView1.AllColumns.Add(Me.OlvColumn2)
        Me.ObjectListView1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ObjectListView1.CellEditUseWholeCell = False
        Me.ObjectListView1.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.OlvColumn1, Me.OlvColumn2})
        Me.ObjectListView1.Cursor = System.Windows.Forms.Cursors.Default
        Me.ObjectListView1.HideSelection = False
        Me.ObjectListView1.HighlightBackgroundColor = System.Drawing.Color.Empty
        Me.ObjectListView1.HighlightForegroundColor = System.Drawing.Color.Empty
        Me.ObjectListView1.Location = New System.Drawing.Point(0, 42)
        Me.ObjectListView1.Name = "ObjectListView1"
        Me.ObjectListView1.Size = New System.Drawing.Size(491, 259)
        Me.ObjectListView1.SmallImageList = Me.ListViewImageList
        Me.ObjectListView1.TabIndex = 15
        Me.ObjectListView1.UseCompatibleStateImageBehavior = False
        Me.ObjectListView1.View = System.Windows.Forms.View.Details
        '
        'OlvColumn1
        '
        Me.OlvColumn1.AspectName = "ItemName"
        Me.OlvColumn1.Text = "Item"
        '
        'OlvColumn2
        '
        Me.OlvColumn2.AspectName = "ElementTypeDisplayName"
        Me.OlvColumn2.Text = "Element"
        '
        'ListViewImageList
        '
        Me.ListViewImageList.ImageStream = CType(resources.GetObject("ListViewImageList.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ListViewImageList.TransparentColor = System.Drawing.Color.Transparent
        Me.ListViewImageList.Images.SetKeyName(0, "ASM")
        Me.ListViewImageList.Images.SetKeyName(1, "PAR")
        Me.ListViewImageList.Images.SetKeyName(2, "DFT")
        '
        'ModelsAndDrafts
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(491, 326)
        Me.ContextMenuStrip = Me.ContextMenuStrip1
        Me.Controls.Add(Me.ObjectListView1)
        Me.Controls.Add(Me.ToolStrip1)
        Me.Controls.Add(Me.StatusStrip1)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "ModelsAndDrafts"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Dialog1"
        Me.StatusStrip1.ResumeLayout(False)
        Me.StatusStrip1.PerformLayout()
        Me.ContextMenuStrip1.ResumeLayout(False)
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        CType(Me.ObjectListView1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents StatusStrip1 As System.Windows.Forms.StatusStrip
    Friend WithEvents StatusInfo As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents ProcessProgress As System.Windows.Forms.ToolStripProgressBar
    Friend WithEvents ContextMenuStrip1 As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents ListMenuAllOn As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ListMenuAllOff As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ListMenuToggle As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ListMenuAllDftOn As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents ToolbarImageList As System.Windows.Forms.ImageList
    Friend WithEvents ToolStrip1 As System.Windows.Forms.ToolStrip
    Friend WithEvents TSBOpenDraft As System.Windows.Forms.ToolStripButton
    Friend WithEvents TSBLoadDraft As System.Windows.Forms.ToolStripButton
    Friend WithEvents TSBShowMarked As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents TSLabelFilter As System.Windows.Forms.ToolStripLabel
    Friend WithEvents TSBFilter As System.Windows.Forms.ToolStripSplitButton
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents TSLabelLevels As System.Windows.Forms.ToolStripLabel
    Friend WithEvents TSComboLevels As System.Windows.Forms.ToolStripComboBox
    Friend WithEvents ToolStripSeparator3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents TSBReread As System.Windows.Forms.ToolStripButton
    Friend WithEvents F1ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents F2ToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ListMenuAllNoDftOn As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ObjectListView1 As BrightIdeasSoftware.ObjectListView
    Friend WithEvents OlvColumn1 As BrightIdeasSoftware.OLVColumn
    Friend WithEvents OlvColumn2 As BrightIdeasSoftware.OLVColumn
    Friend WithEvents ListViewImageList As System.Windows.Forms.ImageList
    Friend WithEvents ToolStripSummary As System.Windows.Forms.ToolStripStatusLabel
End Class
