<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class VersionDialog
    Inherits System.Windows.Forms.Form

    'Form überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(VersionDialog))
        Me.ChkHideThisDialog = New System.Windows.Forms.CheckBox()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.LblVALRETIALink = New System.Windows.Forms.LinkLabel()
        Me.TxtVersionInfo = New System.Windows.Forms.TextBox()
        Me.Button1 = New System.Windows.Forms.Button()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'ChkHideThisDialog
        '
        resources.ApplyResources(Me.ChkHideThisDialog, "ChkHideThisDialog")
        Me.ChkHideThisDialog.BackColor = System.Drawing.Color.Transparent
        Me.ChkHideThisDialog.Name = "ChkHideThisDialog"
        Me.ChkHideThisDialog.UseVisualStyleBackColor = False
        '
        'PictureBox1
        '
        Me.PictureBox1.BackColor = System.Drawing.Color.Transparent
        resources.ApplyResources(Me.PictureBox1, "PictureBox1")
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.TabStop = False
        '
        'LblVALRETIALink
        '
        resources.ApplyResources(Me.LblVALRETIALink, "LblVALRETIALink")
        Me.LblVALRETIALink.BackColor = System.Drawing.Color.Transparent
        Me.LblVALRETIALink.Name = "LblVALRETIALink"
        Me.LblVALRETIALink.TabStop = True
        Me.LblVALRETIALink.VisitedLinkColor = System.Drawing.Color.Blue
        '
        'TxtVersionInfo
        '
        Me.TxtVersionInfo.BackColor = System.Drawing.SystemColors.Info
        Me.TxtVersionInfo.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.TxtVersionInfo.Cursor = System.Windows.Forms.Cursors.Arrow
        resources.ApplyResources(Me.TxtVersionInfo, "TxtVersionInfo")
        Me.TxtVersionInfo.Name = "TxtVersionInfo"
        Me.TxtVersionInfo.ShortcutsEnabled = False
        Me.TxtVersionInfo.TabStop = False
        '
        'Button1
        '
        Me.Button1.BackColor = System.Drawing.Color.Transparent
        resources.ApplyResources(Me.Button1, "Button1")
        Me.Button1.Name = "Button1"
        Me.Button1.UseVisualStyleBackColor = False
        '
        'VersionDialog
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Info
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.TxtVersionInfo)
        Me.Controls.Add(Me.LblVALRETIALink)
        Me.Controls.Add(Me.PictureBox1)
        Me.Controls.Add(Me.ChkHideThisDialog)
        Me.DoubleBuffered = True
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.HelpButton = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "VersionDialog"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.TopMost = True
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ChkHideThisDialog As CheckBox
    Friend WithEvents PictureBox1 As PictureBox
    Friend WithEvents LblVALRETIALink As LinkLabel
    Friend WithEvents TxtVersionInfo As TextBox
    Friend WithEvents Button1 As Button
End Class
