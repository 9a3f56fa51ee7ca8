''' <summary>
''' The Drawing Finder's description for the add-in's loader: names in the add-in's language, tool index, key and the
''' Solid Edge version it is built for.
''' </summary>
Public Class VALRETIAToolInfo
    Implements Global.VALRETIATool.VALRETIAToolInterfaces2.IPBUToolInfo

    Private Const DefaultName As String = "Drawing Finder"
    Private Const DefaultDescription As String = "Finds the drafts that show the models of a document"

    Private Shared _ToolName As String = DefaultName
    Private _ToolDescription As String = DefaultDescription
    Private _NLS As VALRETIA.Framework.Text.NLS
    Private _culture As String

    ''' <summary>
    ''' The tool's name in the language set last; message boxes of the tool show it as their title.
    ''' </summary>
    Friend Shared ReadOnly Property ToolName() As String
        Get
            Return _ToolName
        End Get
    End Property

    Public Function GetLanguage() As String Implements Global.VALRETIATool.VALRETIAToolInterfaces2.IPBUToolInfo.GetLanguage
        If _NLS Is Nothing Then
            _NLS = New VALRETIA.Framework.Text.NLS
            _culture = SetMyLanguage("en-US")
        End If
        Return _culture
    End Function

    Public Sub SetLanguage(ByVal Language As String) Implements Global.VALRETIATool.VALRETIAToolInterfaces2.IPBUToolInfo.SetLanguage
        If _NLS Is Nothing Then
            _NLS = New VALRETIA.Framework.Text.NLS
        End If
        _culture = SetMyLanguage(Language)
    End Sub

    Public Function GetToolShortName() As String Implements Global.VALRETIATool.VALRETIAToolInterfaces2.IPBUToolInfo.GetToolShortName
        Return "DftMgr"
    End Function

    Public Function GetToolName() As String Implements Global.VALRETIATool.VALRETIAToolInterfaces2.IPBUToolInfo.GetToolName
        Return _ToolName
    End Function

    Public Function GetToolDescription() As String Implements Global.VALRETIATool.VALRETIAToolInterfaces2.IPBUToolInfo.GetToolDescription
        Return _ToolDescription
    End Function

    ''' <summary>
    ''' Part 004: an index no other tool of the add-in takes (2 General Tolerances, 5 CAM Modeler, 12 Export ERP).
    ''' </summary>
    Public Function GetToolIndex() As Integer Implements Global.VALRETIATool.VALRETIAToolInterfaces2.IPBUToolInfo.GetToolIndex
        Return 4
    End Function

    Public Function GetToolKey() As String Implements Global.VALRETIATool.VALRETIAToolInterfaces2.IPBUToolInfo.GetToolKey
        Return "{4C73C467-5BAE-4A91-B278-385DF00688F5}"
    End Function

    Public Function GetToolSEVersion() As Integer Implements Global.VALRETIATool.VALRETIAToolInterfaces2.IPBUToolInfo.GetToolSEVersion
        Return 224
    End Function

    ''' <summary>
    ''' Reads the language file DftMgr_&lt;language&gt;.lang (English when there is none) and takes the tool's name and
    ''' description from it; returns the language set, "" when neither could be read.
    ''' </summary>
    Private Function SetMyLanguage(ByVal Culture As String) As String
        Dim rc As Integer

        _NLS.AppName = "DftMgr"
        _NLS.LangFilePath = ToolBase.GetLanguageSource(My.Application.Info.DirectoryPath)
        _NLS.Language = Culture
        If _NLS.LastError <> "" Then
            _NLS.Language = "en-US"
        End If
        If _NLS.LastError <> "" Then
            Return ""
        End If

        _ToolName = _NLS.GetNLString("VALRETIATool.ToolName", rc)
        If rc > 0 Then _ToolName = DefaultName
        _ToolDescription = _NLS.GetNLString("VALRETIATool.ToolDesc", rc)
        If rc > 0 Then _ToolDescription = DefaultDescription
        Return _NLS.Language
    End Function

End Class
