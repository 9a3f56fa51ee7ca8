''' <summary>
''' Tells the user which newer version was found, using localized texts from Commands.m_NLS. The
''' caller sets NewVersion and NewSeVersion before showing the form, and Load prefers the update
''' message whenever NewSeVersion holds a real value. The link label's text is both what is
''' displayed and what Process.Start opens. Ticking the checkbox writes HideNewVersionMessage at
''' once, and clicking the form or the button sets DialogResult to OK, which closes the form when
''' shown modally.
''' </summary>
Class VersionDialog

#Region "Properties"

    Public Property NewVersion As String

    Public Property NewSeVersion As String

#End Region

#Region "Evenst"

    Private Sub VersionDialog_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ChkHideThisDialog.Text = Commands.m_NLS.GetNLString("VALRETIAToolsAddin.HideVersionDialog")
        ' NewVersionAvailable leaves "?" when the update was never checked and an empty string
        ' when nothing newer exists, so both fall back to the tools message.
        If Not String.IsNullOrEmpty(NewSeVersion) AndAlso NewSeVersion <> "?" Then
            LblVALRETIALink.Text = Commands.m_NLS.GetNLString("VALRETIAToolsAddin.DownLoadLinkSE")
            TxtVersionInfo.Text = Commands.m_NLS.GetNLString("VALRETIAToolsAddin.NewerSEVersionDetected", NewSeVersion)
        Else
            LblVALRETIALink.Text = Commands.m_NLS.GetNLString("VALRETIAToolsAddin.DownLoadLink")
            TxtVersionInfo.Text = Commands.m_NLS.GetNLString("VALRETIAToolsAddin.NewerVersionDetected", NewVersion)
        End If
    End Sub

    Private Sub CheckBox1_CheckedChanged(sender As Object, e As EventArgs) Handles ChkHideThisDialog.CheckedChanged
        Commands.m_AddinTools.HideNewVersionMessage = ChkHideThisDialog.Checked
    End Sub

    Private Sub LblVALRETIALink_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles LblVALRETIALink.LinkClicked
        ' The localized link text must therefore be a URL or path the shell can open.
        Process.Start(LblVALRETIALink.Text)
    End Sub

    Private Sub VersionDialog_MouseClick(sender As Object, e As MouseEventArgs) Handles MyBase.MouseClick
        Me.DialogResult = DialogResult.OK
    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        Me.DialogResult = DialogResult.OK
    End Sub

#End Region

End Class
