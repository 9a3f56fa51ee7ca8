''' <summary>
''' Supplies a tool host with the identity of an ERP metadata export tool: a fixed short name, key,
''' index and version, plus a display name and description that can be localized. Localization goes
''' through an NLS object created lazily by either GetLanguage or SetLanguage. Both of these route
''' through SetMyLanguage, which points NLS at a language source beside the application, applies the
''' culture, and reloads the name and description. Until one of them is called, the built-in English
''' strings are returned.
''' </summary>
Public Class VALRETIAToolInfo
    Implements Global.VALRETIATool.VALRETIAToolInterfaces1.IPBUToolInfo

    ' local variables
    Private _ToolName As String = "Export ERP"
    Private _ToolDescription As String = "Exports metadata to files for ERP import"
    ''' <summary>
    ''' Created by the first GetLanguage or SetLanguage call; SetMyLanguage uses it without a check,
    ''' so it must exist before that method runs.
    ''' </summary>
    Private _NLS As VALRETIA.Framework.Text.NLS
    Private _culture As String

    ' interface functions
    Public Function GetLanguage() As String Implements Global.VALRETIATool.VALRETIAToolInterfaces1.IPBUToolInfo.GetLanguage
        ' The first call without a prior SetLanguage initializes the language as en-US.
        If _NLS Is Nothing Then
            _NLS = New VALRETIA.Framework.Text.NLS
            _culture = SetMyLanguage("en-US")
        End If

        Return _culture

    End Function

    Public Sub SetLanguage(ByVal Language As String) Implements Global.VALRETIATool.VALRETIAToolInterfaces1.IPBUToolInfo.SetLanguage
        ' SetLanguage may come first, so it creates NLS itself; a later GetLanguage then keeps
        ' this culture instead of resetting to en-US.
        If _NLS Is Nothing Then
            _NLS = New VALRETIA.Framework.Text.NLS
        End If
        _culture = SetMyLanguage(Language)

    End Sub

    Public Function GetToolShortName() As String Implements Global.VALRETIATool.VALRETIAToolInterfaces1.IPBUToolInfo.GetToolShortName

        Return "ExpERP"
    End Function

    Public Function GetToolName() As String Implements Global.VALRETIATool.VALRETIAToolInterfaces1.IPBUToolInfo.GetToolName
        Return _ToolName
    End Function

    Public Function GetToolDescription() As String Implements Global.VALRETIATool.VALRETIAToolInterfaces1.IPBUToolInfo.GetToolDescription
        Return _ToolDescription
    End Function

    Public Function GetToolIndex() As Integer Implements Global.VALRETIATool.VALRETIAToolInterfaces1.IPBUToolInfo.GetToolIndex
      Return MY_TOOL_INDEX
    End Function

    Public Function GetToolKey() As String Implements Global.VALRETIATool.VALRETIAToolInterfaces1.IPBUToolInfo.GetToolKey
        Return "{74DE1C5B-B42A-4EB0-81FE-496BB8003600}"
    End Function

    Public Function GetToolSEVersion() As Integer Implements Global.VALRETIATool.VALRETIAToolInterfaces1.IPBUToolInfo.GetToolSEVersion
        Return MY_SE_VERSION
    End Function

    ' private functions
    Private Function SetMyLanguage(ByVal Culture As String) As String
        Dim ErrorCode As Integer

        _NLS.LangFilePath = ""
        _NLS.AppName = "ExpERP"

        _NLS.LangFilePath = GetLanguageSource(My.Application.Info.DirectoryPath)

        _NLS.Language = Culture

        ' Returns the language that NLS actually accepted.
        SetMyLanguage = _NLS.Language

        ' Example: for de-DE with a failing file, a warning is shown and en-US is applied; the
        ' result is en-US, or empty if English also fails. When en-US itself fails, only one
        ' warning appears and the language NLS reported is returned.
        If _NLS.LastError <> "" Then
            MsgBox("Language file error: " + _NLS.LastError, MsgBoxStyle.Exclamation, "Export ERP")
            ' fallback to English
            If Culture <> "en-US" Then
                _NLS.Language = "en-US"
                If _NLS.LastError <> "" Then
                    MsgBox("Language file error: " + _NLS.LastError, MsgBoxStyle.Exclamation, "Export ERP")
                    SetMyLanguage = ""
                Else
                    SetMyLanguage = "en-US"
                End If
            End If
        End If

        ' Name and description are reloaded even after a language error, falling back to the
        ' English defaults below.
        _ToolName = _NLS.GetNLString("VALRETIATool.ToolName", ErrorCode)
        ' Any positive error code keeps the built-in English name, so the tool always has a
        ' display name.
        If ErrorCode > 0 Then
            _ToolName = "Export ERP"
        End If
        _ToolDescription = _NLS.GetNLString("VALRETIATool.ToolDesc", ErrorCode)
        If ErrorCode > 0 Then
            _ToolDescription = "Exports metadata to files for ERP import"
        End If

    End Function

    ''' <summary>
    ''' Return code 0 is silent; codes 1, 2 and 3 each name the failing key or value. FoundError is
    ''' only ever set to True, so a caller can collect failures over several lookups.
    ''' </summary>
    Private Sub ShowLangFileError(ByVal RC As Integer, ByVal Tip As String, ByRef FoundError As Boolean)
        Dim text As String = ""
        If RC = 0 Then
            Return
        End If

        If RC = 1 Then
            text = "Key: " + Tip + " not found"
        ElseIf RC = 2 Then
            ' LanguageFileSubstituteError
            text = "Substitute error: " + Tip
        ElseIf RC = 3 Then
            ' LanguageFileSyntaxError
            text = "Value error: " + Tip
        End If

        MsgBox(text, MsgBoxStyle.Exclamation, "Export ERP")
        FoundError = True

    End Sub
End Class
