Option Explicit On

Imports SolidEdgeFramework_VALRETIA
Imports System.Runtime.InteropServices
Imports System.Reflection
Imports System.Collections.ObjectModel
Imports log4net

Imports VALRETIATool.VALRETIAToolInterfaces1
Imports VALRETIAToolInterfaces1 = VALRETIATool.VALRETIAToolInterfaces1

''' <summary>
''' Host entry object. The application, NLS and options are Shared, so every module reads the same
''' ones.
''' </summary>
Public Class VALRETIATool
    Implements IPBUTool

    Public Const VALRETIA_TOOL_INTERFACE As Integer = 1

    Private logger As ILog = Nothing

    Private _Commands As ToolCommands
    Private _IsInitialized As Boolean = False
    Private _CommandsUnlocked As Boolean = False
    Private _InitErrorText As String = ""
    Private _HelpFile As String = ""

    ' only one instance, allowed
    Private Shared _SEApplication As SolidEdgeFramework_VALRETIA.Application
    Private Shared _Nls As VALRETIA.Framework.Text.NLS
    Private Shared _Options As MyProgramOptions
    Private SE_Teamcenter As Object


    Friend Shared ReadOnly Property SEApplication() As SolidEdgeFramework_VALRETIA.Application
        Get
            Return _SEApplication
        End Get
    End Property

    Friend Shared ReadOnly Property MyNls() As VALRETIA.Framework.Text.NLS
        Get
            Return _Nls
        End Get
    End Property

    Friend Shared ReadOnly Property MyOptions() As MyProgramOptions
        Get
            Return _Options
        End Get
    End Property

    Public Function InitializeTool(ByVal Language As String, _
                                   ByRef SEApplication As Object) _
                                       As Boolean Implements VALRETIAToolInterfaces1.IPBUTool.InitializeTool

        ' No global path is passed.
        Return InitializeToolEx(Language, SEApplication, "")

    End Function

    Public Function InitializeToolEx(ByVal Language As String, _
                                   ByRef SEAppl As Object, _
                                   ByVal GlobalPath As String) _
                                       As Boolean Implements VALRETIAToolInterfaces1.IPBUTool.InitializeToolEx
        Dim ShowError As Boolean = False
        Dim ErrorCode As Integer
        Dim LangString As String

        ' initialize logging
        logger = log4net.LogManager.GetLogger(MethodBase.GetCurrentMethod().DeclaringType)

        ' This function is called when SE loads your DLL. 
        ' The DLL may assume that no SE dialog is opened during initialition.
        ' If you return False your DLL is immediately released by SE.
        ' Only return False if you fail to initialize.

        Try
            ' Converting the late-bound object can throw. Then _SEApplication keeps its earlier
            ' value, Nothing on first load.
            _SEApplication = SEAppl
        Catch ex As System.Exception

        End Try

        ' Commands are unlocked only for the right SE version
        If _SEApplication Is Nothing Then
            ' Without an application object, the version check is skipped and commands are
            ' unlocked.
            _CommandsUnlocked = True
        Else
            _CommandsUnlocked = CheckSEVersion(_SEApplication, MY_SE_VERSION)
        End If

        ' NLS singleton is passed to every other basic module for multi language support
        If _Nls Is Nothing Then
            _Nls = New VALRETIA.Framework.Text.NLS()
        End If

        If Language = "" Then
            LangString = "en-US"
        Else
            LangString = Language
        End If

        ' SetMyLanguage returns "" only when NLS accepted no language, which counts as an
        ' initialization error.
        If SetMyLanguage(LangString) = "" Then
            ShowError = True
        End If

        'If myprogramme returned a path in GlobalPath then use thispath to get the global preferences

        'read program options after language setting for checking language reference value
        _Options = New MyProgramOptions(GlobalPath, _Nls)
        If Not _Options.HasGlobalPrefs Then
            _InitErrorText = _Options.GlobalPrefsError & "." & vbCr & vbCr & _Nls.GetNLString("Preferences.GetHelp", ErrorCode)
            logger.Error(_InitErrorText)
            MsgBox(_Nls.GetNLString("Preferences.Configuration", ErrorCode, _Options.GlobalPrefsFilename & vbNewLine & vbNewLine & _
                _Options.GlobalPrefsError & vbNewLine & vbNewLine & _
                _Nls.GetNLString("Preferences.GetHelp", ErrorCode)), _
                MsgBoxStyle.Exclamation, _Nls.GetNLString("VALRETIATool.ToolName", ErrorCode))
            ShowError = True
        End If

        ' The command list is created before a later error relocks the commands, so the Get*
        ' queries still find the command texts.
        If _CommandsUnlocked Then
            _Commands = New ToolCommands
            _Commands.HelpFile = _HelpFile
        End If

        ' The indent of 2 applies only to the three startup log lines and is reset to 0
        ' afterwards.
        VALRETIA.Framework.IO.VALRETIAIndentConverter.Indent = 2

        logger.Info("Start VALRETIA Tool")
        logger.Info("global options : " + _Options.GlobalPrefsFilename)
        logger.Info("private options: " + _Options.PrivatePrefsFilename)

        VALRETIA.Framework.IO.VALRETIAIndentConverter.Indent = 0

        ' Returns True only without errors and with a matching host version. Per the host comments
        ' above, False releases the DLL.
        _IsInitialized = Not (ShowError) And (_CommandsUnlocked)

        If ShowError Then _CommandsUnlocked = False
        Return _IsInitialized

    End Function

    Public Function TerminateTool() _
                        As Boolean Implements VALRETIAToolInterfaces1.IPBUTool.TerminateTool
        ' This function is called when SE try to close the DLL (end of SE session). 
        ' All releases DLL must terminate resources and Dialogs must be closed. 
        ' If you return False SE will force the DLL unload as soon as the command s  are terminated

        _Options.SaveMyUserChanges()

        _Nls = Nothing
        _SEApplication = Nothing
        _Commands = Nothing
        _IsInitialized = False

        Return True

    End Function

    Public Function GetCommandCount() _
                        As Integer Implements VALRETIAToolInterfaces1.IPBUTool.GetCommandCount

        If _Commands Is Nothing Then
            ' Reports one command even without a command list, matching the single command
            ' InitCommandList builds.
            Return MY_TOOL_COMMAND_COUNT
        Else
            Return _Commands.CommandInfos.Count
        End If

    End Function

    Public Function GetCommandText(ByVal I As Short) _
                        As String Implements VALRETIAToolInterfaces1.IPBUTool.GetCommandText
        ' returns the Command I's text
        ' if you return an empty string in non verbose mode then no text appears in Shortcut menu


        Return _Commands.CommandInfos(I).CommandText
    End Function

    Public Function GetCommandDescription(ByVal I As Short) _
                        As String Implements VALRETIAToolInterfaces1.IPBUTool.GetCommandDescription
        ' returns the I's command tool tip

        Return _Commands.CommandInfos(I).CommandToolTip
    End Function

    Public Function GetCommandStatusBar(ByVal I As Short) _
                        As String Implements VALRETIAToolInterfaces1.IPBUTool.GetCommandStatusBar
        ' returns the I's command status bar

        If _InitErrorText = "" Then
            Return _Commands.CommandInfos(I).CommandStatusText
        Else
            Return _InitErrorText & vbCr & _Commands.CommandInfos(I).CommandStatusText
        End If
    End Function

    Public Function GetCommandGroup(ByVal I As Short) _
                        As String Implements VALRETIAToolInterfaces1.IPBUTool.GetCommandGroup
        ' returns the I's command group

        Return _Commands.CommandInfos(I).CommandGroup
    End Function

    Public Function GetCommandIconFile(ByVal I As Short) _
                        As String Implements VALRETIAToolInterfaces1.IPBUTool.GetCommandIconFile
        ' returns the I's command icon

        Return _Commands.CommandInfos(I).CommandIcon
    End Function

    Public Function GetCommandStyle(ByVal I As Short) _
                        As Integer Implements VALRETIAToolInterfaces1.IPBUTool.GetCommandStyle
        ' returns the I's command style 
        ' 0 = style default 
        ' 1 = Draw Text (in the shortcut menu) with the command ToolTip Font
        ' 2 = Display a divider above the command in shortcut menu
        ' 4 = set the command in the toolbar right beside the previous command
        ' 16 = Display the tool buttons flat

        Return _Commands.CommandInfos(I).CommandStyle
    End Function

    Public Function GetHelpContext(ByVal I As Short) _
                        As Integer Implements VALRETIAToolInterfaces1.IPBUTool.GetHelpContext
        ' returns the I's command help tag

        Return I + 1
    End Function

    Public Function GetHelpFile(ByVal I As Short) _
                        As String Implements VALRETIAToolInterfaces1.IPBUTool.GetHelpFile
        ' returns the help file associated to the DLL

        Return _HelpFile
    End Function

    Public Sub SetHelpFile(ByVal HelpFile As String) Implements VALRETIAToolInterfaces1.IPBUTool.SetHelpFile
        _HelpFile = HelpFile
        ' Before initialization the file is only stored. InitializeToolEx hands it to the command
        ' list.
        If _IsInitialized Then
            _Commands.HelpFile = _HelpFile
        End If
    End Sub


    Public Sub StartCommand(ByVal CmdIndex As Short, _
                            ByRef SEDocument As Object) Implements VALRETIAToolInterfaces1.IPBUTool.StartCommand

        If _CommandsUnlocked Then

            ' Only index 0 exists. Negative indexes reach ToolCommands.StartCommand, which rejects
            ' them with a message.
            If CmdIndex < MY_TOOL_COMMAND_COUNT Then

                If SEDocument Is Nothing Then
                    MsgBox("Keine Referenz auf SE Dokument")
                    Return
                End If

                ' The command list is recreated if it was dropped.
                If _Commands Is Nothing Then
                    _Commands = New ToolCommands
                End If

                _Commands.StartCommand(CmdIndex)
            End If

        End If


    End Sub

    Public Function GetUpdatedUICommand(ByVal I As Short) _
                        As Integer Implements VALRETIAToolInterfaces1.IPBUTool.GetUpdatedUICommand
        If _CommandsUnlocked Then
            Return _Commands.GetActivation(I, _SEApplication)
        End If
        Return 0

    End Function

    Public Function GetEnvironmentCommands(ByVal EnvCatid As String) As Collection(Of Integer) Implements IPBUTool.GetEnvironmentCommands
        Dim Env As EnvCommands

        For Each Env In _Commands.Environments
            ' Matching ignores case. An unknown category gets Nothing, so no command is shown
            ' there.
            If EnvCatid.ToLower() = Env.Catid Then
                Return Env.CommandIDs
            End If
        Next

        Return Nothing

    End Function


    Private Function CheckSEVersion(ByVal Application As SolidEdgeFramework_VALRETIA.Application, ByVal TestVersion As Integer) As Boolean
        Dim Result As Boolean = False

        ' A test version of 0 disables the check.
        If TestVersion = 0 Then
            Return True
        End If

        If Application Is Nothing Then
            Return False
        End If

        ' Only the part before the first dot is compared: "224.1.5" gives 224.
        Result = CInt(Application.Version.Split("."c)(0)) = TestVersion

        Return Result

    End Function

    Private Function SetMyLanguage(ByVal Culture As String) As String
        _Nls.LangFilePath = ""
        _Nls.AppName = "ExpERP"

        _Nls.LangFilePath = GetLanguageSource(My.Application.Info.DirectoryPath)
        _Nls.Language = Culture
        ' Falls back to en-US without a message. The caller sees "" only if NLS ends up with no
        ' language.
        If _Nls.LastError <> "" Then
            ' fallback to en-US
            _Nls.Language = "en-US"
        End If
        SetMyLanguage = _Nls.Language
    End Function


End Class
