Imports VALRETIA.SolidEdge.Teamcenter

Friend Module ToolHelper

    ''' <summary>
    ''' The text of how the files are managed, shown in the dialog's status bar: the language file's Connection.&lt;mode&gt;,
    ''' with the Teamcenter workspace as its argument; Connection.TeamcenterOfflineError when the offline cache is missing.
    ''' </summary>
    Friend Function GetConnectMessage(ByVal Mode As ModelInfoFactory.EManagedMode, ByVal TCState As SE_Teamcenter.ETCMode, ByVal Workspace As String, ByVal Nls As VALRETIA.Framework.Text.NLS) As String
        Dim key As String = Mode.ToString()
        If TCState = SE_Teamcenter.ETCMode.Offline_Error Then key = "TeamcenterOfflineError"
        Return Nls.GetNLString("Connection." & key, Workspace)
    End Function

End Module
