' Acts as the host-facing entry object of a Solid Edge tool: the host calls one of the
' InitializeTool entry points, which convert the passed application or add-in object and hand it
' to Initialize. Initialize fills shared state (application, add-in wrapper, version, language
' texts, options, command set, managed mode and connection message), which the Friend Shared
' properties expose to the rest of the tool. The command query methods index the command
' definitions by the host's index, StartCommand runs one command, and GetUpdatedUICommand
' refreshes the Teamcenter and managed-mode state. Application events bracket each host command so
' that queued drafts are opened after it ends, and TerminateTool saves user option changes and
' drops the references.
Imports log4net
Imports VALRETIA.Framework.Text
Imports VALRETIA.Framework.IO
Imports VALRETIA.SolidEdge
Imports VALRETIA.SolidEdge.Teamcenter
Imports System.Collections.ObjectModel


Imports VALRETIATool
Imports VALRETIA.Framework.windows

Public Class VALRETIATool
    Implements VALRETIAToolInterfaces2.IPBUTool

    Public Const VALRETIA_TOOL_INTERFACE As Integer = 2

    Private logger As ILog = Nothing
    Private _IsInitialized As Boolean = False
    Private _CommandsUnlocked As Boolean = False
    Private _HelpFile As String = ""


#Region "Own Attributes "
    ''' <summary>
    ''' These fields are Shared, so every instance of the class sees the values left by the most
    ''' recent Initialize, and the Friend Shared properties below hand them to other code in the
    ''' assembly.
    ''' </summary>
    Private Shared _SEApplication As SolidEdgeFramework_VALRETIA.Application

    Private Shared _SolidAddin As SolidEdgeAddin
    Private Shared _SolidEdgeVersion As Integer
    Private Shared _SolidEdgeMPack As Integer
    Private Shared _ToolCommands As ToolCommands
    Private Shared _Nls As VALRETIA.Framework.Text.NLS
    Private Shared _ToolOptions As MyProgramOptions

    Private _culture As String
    ''' <summary>
    ''' Declared WithEvents so the Handles clauses at the end of the class receive BeforeCommandRun
    ''' and AfterCommandRun; it is assigned only when the version check passes, and without it no
    ''' post-command drafts are opened.
    ''' </summary>
    Private WithEvents _EdgeAppEvents As SolidEdgeFramework_VALRETIA.ISEApplicationEvents_Event
    Private _TCConnection As SE_Teamcenter.ETCMode
    Private _TCModeOffline As Boolean
    Private _TCWorkspace As String
    Private Shared _ManagedMode As ModelInfoFactory.EManagedMode

    Private Shared _UnlockMessage As String = ""
#End Region

#Region "Own Properties"
    Friend Shared ReadOnly Property SEApplication() As SolidEdgeFramework_VALRETIA.Application
        Get
            Return (_SEApplication)
        End Get
    End Property

    Friend Shared ReadOnly Property SolidEdgeVersion() As Integer
        Get
            Return (_SolidEdgeVersion)
        End Get

    End Property

    Friend Shared ReadOnly Property SolidEdgeMPack() As Integer
        Get
            Return (_SolidEdgeMPack)
        End Get
    End Property

    Friend Shared ReadOnly Property ToolAddin() As SolidEdgeAddin
        Get
            Return (_SolidAddin)
        End Get
    End Property


    Friend Shared ReadOnly Property ToolNls() As VALRETIA.Framework.Text.NLS
        Get
            Return (_Nls)
        End Get
    End Property

    Friend Shared ReadOnly Property ToolOptions() As MyProgramOptions
        Get
            Return (_ToolOptions)
        End Get
    End Property

    Friend Shared ReadOnly Property MyCommands() As ToolCommands
        Get
            Return (_ToolCommands)
        End Get
    End Property

    Friend Shared ReadOnly Property ManagedMode() As ModelInfoFactory.EManagedMode
        Get
            Return (_ManagedMode)
        End Get
    End Property

    Friend Shared ReadOnly Property ConnectionMessage() As String
        Get
            Return (_UnlockMessage)
        End Get
    End Property
#End Region


    ''' <summary>
    ''' All three entry points reduce to Initialize; a missing host object leads to the standalone
    ''' path where both add-in and application are Nothing.
    ''' </summary>
    Public Function InitializeTool(ByVal Language As String, ByRef SEApplication As Object) As Boolean Implements VALRETIAToolInterfaces2.IPBUTool.InitializeTool
        If SEApplication Is Nothing Then
            Return (Initialize(Language, Nothing, Nothing, ""))
        Else
            Return (Initialize(Language, Nothing, TryCast(SEApplication, SolidEdgeFramework_VALRETIA.Application), ""))
        End If
    End Function

    Public Function InitializeToolEx(ByVal Language As String, ByRef SEApplication As Object, ByVal GlobalPath As String) As Boolean Implements VALRETIAToolInterfaces2.IPBUTool.InitializeToolEx
        If SEApplication Is Nothing Then
            Return (Initialize(Language, Nothing, Nothing, ""))
        Else
            Return (Initialize(Language, Nothing, TryCast(SEApplication, SolidEdgeFramework_VALRETIA.Application), GlobalPath))
        End If
    End Function
    Public Function InitializeToolEx2(ByVal Language As String, ByRef SEAddin As Object, ByVal GlobalPath As String) As Boolean Implements VALRETIAToolInterfaces2.IPBUTool.InitializeToolEx2
        If SEAddin Is Nothing Then
            Return (Initialize(Language, Nothing, Nothing, ""))
        Else
            Dim addin As SolidEdgeFramework_VALRETIA.AddIn = TryCast(SEAddin, SolidEdgeFramework_VALRETIA.AddIn)
            Return (Initialize(Language, addin, TryCast(addin.Application, SolidEdgeFramework_VALRETIA.Application), GlobalPath))
        End If
    End Function


    ''' <summary>
    ''' Returns True only when the language loaded and commands are unlocked. The version and unlock
    ''' decision must exist before events are hooked, and the language object must exist before the
    ''' connection message is built from it.
    ''' </summary>
    Private Function Initialize(ByVal language As String, ByVal SEAddin As SolidEdgeFramework_VALRETIA.AddIn, ByVal SEAppl As Object, ByVal GlobalPath As String) As Boolean

        Dim LangFileError As Boolean = False
       
        logger = log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)

        _SEApplication = TryCast(SEAppl, SolidEdgeFramework_VALRETIA.Application)

        If SEAddin IsNot Nothing Then
            _SolidAddin = New MyAddin(SEAddin)
        Else
            _SolidAddin = New SolidEdgeAddin(_SEApplication)
        End If

        ' Version and maintenance pack come from the add-in wrapper; a failure there is swallowed
        ' and leaves the previous shared values.
        GetAppVersion(_SolidAddin)
        ' With neither add-in nor application the tool runs standalone and commands are unlocked
        ' unconditionally; otherwise CheckSEVersion decides, and application events are subscribed
        ' only when it passes.
        If SEAddin Is Nothing And SEAppl Is Nothing Then
            _CommandsUnlocked = True
        Else
            _CommandsUnlocked = CheckSEVersion(_SEApplication, 224, 224)
            If _CommandsUnlocked Then
                _EdgeAppEvents = CType(_SEApplication.ApplicationEvents, SolidEdgeFramework_VALRETIA.ISEApplicationEvents_Event)
            End If
        End If

        ToolBase.ToolPostActionInfo = New PostActionInfo

        'Fehlermeldungen in unserer Sprache
        If _Nls Is Nothing Then _Nls = New VALRETIA.Framework.Text.NLS

        If language = "" Then
            _culture = "en-US"
        Else
            _culture = language
        End If

        ' SetMyLanguage returns the active language; an empty result marks the language as failed,
        ' which later keeps _IsInitialized False.
        If SetMyLanguage(_culture) = "" Then
            LangFileError = True
        End If

        'Optionen auswerten
        _ToolOptions = New MyProgramOptions(GlobalPath)

        Dim rc As Integer
        If False And Not (_ToolOptions.HasGlobalPrefs) Then
            _CommandsUnlocked = False
            MsgBox(_Nls.GetNLString("MessageText.ErrorPreferenceFile", rc, New String() {_ToolOptions.GlobalPrefsError}), MsgBoxStyle.Exclamation, "DftMgr")
        End If

        ' A locked tool with a host application stops here, before commands, managed mode or the
        ' connection message are set up, so the caller gets False and _IsInitialized keeps its
        ' earlier value.
        If _CommandsUnlocked = False And SEApplication IsNot Nothing Then
            Return (False)
        End If


        ' The help file stored by an earlier SetHelpFile call is handed to the new command set
        ' when it is created.
        If _CommandsUnlocked Then
            _ToolCommands = New ToolCommands()
            _ToolCommands.HelpFile = _HelpFile
        End If
        _ManagedMode = ModelInfoFactory.EManagedMode.Unmanaged ' Wird durch die Funktion GetManagedMode je nach "Managed Mode eingestellt"
        Dim buildInUsed As Boolean = False
        ' Asks the application for the built-in data management option; if the call fails,
        ' including in standalone mode with no application, the error is swallowed and buildInUsed
        ' stays False, so GetManagedMode cannot choose BuildIn.
        Try
            _SEApplication.Get_Set_UseBiDM_SEOption(True, buildInUsed)
        Catch ex As Exception

        End Try
        _TCWorkspace = ""
        ' The workspace name is read only when the Teamcenter state is LoggedIn or a state the
        ' enum orders above it; otherwise it stays empty for the connection message.
        If Not _TCModeOffline Then
            _TCConnection = SE_Teamcenter.GetTCState(_SEApplication)
            If _TCConnection >= SE_Teamcenter.ETCMode.LoggedIn Then
                _TCWorkspace = SE_Teamcenter.WorkspaceName
            End If
        End If

        SE_Teamcenter.SEVersion = _SolidEdgeVersion
        _ManagedMode = GetManagedMode(_TCConnection, buildInUsed)

        _UnlockMessage = ToolHelper.GetConnectMessage(_ManagedMode, _TCConnection, _TCWorkspace, _Nls)

        'Debug Start Meldungen
        VALRETIAIndentConverter.Indent = 2
        logger.Debug("Start VALRETIA Tool")
        logger.Debug("global options : " & _ToolOptions.GlobalPrefsFilename)
        logger.Debug("private options: " & _ToolOptions.PrivatePrefsFilename)
        logger.Debug("private common options: " & _ToolOptions.PrivateCommonPrefsFilename)
        VALRETIAIndentConverter.Indent = 0

        _IsInitialized = (Not LangFileError) And _CommandsUnlocked

        Return _IsInitialized
    End Function

    ''' <summary>
    ''' Expects Initialize to have created the options object, since user changes are saved first;
    ''' the add-in wrapper, version values and managed mode are not reset here and are overwritten
    ''' by a later Initialize.
    ''' </summary>
    Public Function TerminateTool() As Boolean Implements VALRETIAToolInterfaces2.IPBUTool.TerminateTool

        _ToolOptions.SaveMyUserChanges()
        _Nls = Nothing

        ToolBase.ReleaseCOM(_EdgeAppEvents)
        _SEApplication = Nothing
        _ToolCommands = Nothing
        _IsInitialized = False

        Return True
    End Function

    ''' <summary>
    ''' Returns 0 while no command set exists, for example after a failed version check or after
    ''' TerminateTool; the getters below index the set without that check.
    ''' </summary>
    Public Function GetCommandCount() As Integer Implements VALRETIAToolInterfaces2.IPBUTool.GetCommandCount

        If _ToolCommands Is Nothing Then
            Return 0
        Else
            Return (_ToolCommands.CommandDefinitions.Count)
        End If
    End Function

    Public Function GetCommandText(ByVal i As Short) As String Implements VALRETIAToolInterfaces2.IPBUTool.GetCommandText
        Return _ToolCommands.CommandDefinitions(i).CommandText
    End Function

    Public Function GetCommandDescription(ByVal i As Short) As String Implements VALRETIAToolInterfaces2.IPBUTool.GetCommandDescription
        Return _ToolCommands.CommandDefinitions(i).CommandToolTip
    End Function

    Public Function GetCommandStatusBar(ByVal i As Short) As String Implements VALRETIAToolInterfaces2.IPBUTool.GetCommandStatusBar
        Return _ToolCommands.CommandDefinitions(i).CommandStatusText
    End Function

    Public Function GetCommandGroup(ByVal i As Short) As String Implements VALRETIAToolInterfaces2.IPBUTool.GetCommandGroup
        Return _ToolCommands.CommandDefinitions(i).CommandGroup
    End Function

    Public Function GetCommandIconFile(ByVal i As Short) As String Implements VALRETIAToolInterfaces2.IPBUTool.GetCommandIconFile
        Return _ToolCommands.CommandDefinitions(i).CommandIcon
    End Function

    Public Function GetCommandStyle(ByVal i As Short) As Integer Implements VALRETIAToolInterfaces2.IPBUTool.GetCommandStyle
        Return _ToolCommands.CommandDefinitions(i).CommandStyle
    End Function

    Public Function GetHelpContext(ByVal i As Short) As Integer Implements VALRETIAToolInterfaces2.IPBUTool.GetHelpContext
        ' Help contexts are the one-based form of the command index, so command 0 maps to context
        ' 1.
        GetHelpContext = i + 1
    End Function

    Public Function GetHelpFile(ByVal i As Short) As String Implements VALRETIAToolInterfaces2.IPBUTool.GetHelpFile
        Return (_HelpFile)
    End Function

    ''' <summary>
    ''' The value is always stored, but it reaches the command set here only after a successful
    ''' Initialize; otherwise Initialize or the next StartCommand copies it over.
    ''' </summary>
    Public Sub SetHelpFile(ByVal HelpFile As String) Implements VALRETIAToolInterfaces2.IPBUTool.SetHelpFile

        _HelpFile = HelpFile
        If _IsInitialized Then
            _ToolCommands.HelpFile = _HelpFile
        End If

    End Sub

    ''' <summary>
    ''' Teamcenter state is refreshed before every command, but the command runs only when commands
    ''' are unlocked; a missing document shows a message and stops.
    ''' </summary>
    Public Sub StartCommand(ByVal CmdIndex As Short, ByRef SEDocument As Object) Implements VALRETIAToolInterfaces2.IPBUTool.StartCommand
        If Not _TCModeOffline Then
            _TCConnection = SE_Teamcenter.GetTCState(_SEApplication)
        End If
        If _CommandsUnlocked Then

            If SEDocument Is Nothing Then
                MsgBox("Keine Referenz auf SE Dokument")
                Return
            End If
            If _ToolCommands Is Nothing Then
                _ToolCommands = New ToolCommands
            End If

            ' An index at or past the end of the list is ignored without a message; pending post
            ' actions are cleared before the start so drafts queued for an earlier command are not
            ' opened after this one.
            If CmdIndex < _ToolCommands.CommandDefinitions.Count Then
                _ToolCommands.HelpFile = _HelpFile
                ToolBase.ToolPostActionInfo.ClearActions()
                _ToolCommands.StartCommand(CmdIndex)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Refreshes managed mode and the connection message each time the host asks for command state
    ''' and reports 1 for every index; unlike Initialize, it reads the workspace name whatever the
    ''' connection state.
    ''' </summary>
    Public Function GetUpdatedUICommand(ByVal i As Short) As Integer Implements VALRETIAToolInterfaces2.IPBUTool.GetUpdatedUICommand
        Dim buildInUsed As Boolean = False
        _TCConnection = SE_Teamcenter.GetTCState(_SEApplication)
        _TCWorkspace = SE_Teamcenter.WorkspaceName
        If _SEApplication IsNot Nothing Then _SEApplication.Get_Set_UseBiDM_SEOption(True, buildInUsed)
        _ManagedMode = GetManagedMode(_TCConnection, buildInUsed)

        _UnlockMessage = ToolHelper.GetConnectMessage(_ManagedMode, _TCConnection, _TCWorkspace, _Nls)


        Return (1)
    End Function

    ''' <summary>
    ''' Only the argument is lower-cased, so a match needs the stored Catid in lower case; the first
    ''' match wins, and Nothing is returned when none matches.
    ''' </summary>
    Public Function GetEnvironmentCommands(ByVal EnvCatid As String) As System.Collections.ObjectModel.Collection(Of Integer) Implements VALRETIAToolInterfaces2.IPBUTool.GetEnvironmentCommands
        Dim commandIDs As Collection(Of Integer) = Nothing
        For Each item As EnvCommands In _ToolCommands.Environments
            If EnvCatid.ToLower = item.Catid Then
                commandIDs = item.CommandIDs
                Exit For
            End If
        Next

        Return commandIDs

    End Function
    ''' <summary>
    ''' Checks run in order and later ones overwrite earlier ones, so Teamcenter states outrank
    ''' built-in mode: BuildInOn True with Tc LoggedIn yields TeamcenterLoggedIn, while BuildInOn
    ''' True with a state other than Offline, Offline_Error, LoggedIn or Concept yields BuildIn.
    ''' </summary>
    Private Function GetManagedMode(ByVal Tc As SE_Teamcenter.ETCMode, ByVal BuildInOn As Boolean) As ModelInfoFactory.EManagedMode
        Dim mode As ModelInfoFactory.EManagedMode = ModelInfoFactory.EManagedMode.Unmanaged

        'Get the Managed Mode
        If BuildInOn Then
            mode = ModelInfoFactory.EManagedMode.BuildIn
        End If
        If Tc = SE_Teamcenter.ETCMode.Offline Or Tc = SE_Teamcenter.ETCMode.Offline_Error Then
            mode = ModelInfoFactory.EManagedMode.TeamcenterOffline
        End If
        If Tc = SE_Teamcenter.ETCMode.LoggedIn Then
            mode = ModelInfoFactory.EManagedMode.TeamcenterLoggedIn
        ElseIf Tc = SE_Teamcenter.ETCMode.Concept Then
            mode = ModelInfoFactory.EManagedMode.TeamcenterConcept
        End If

        Return mode
    End Function

    Private Sub GetAppVersion(ByVal SEAddin As SolidEdgeAddin)

        Try
            _SolidEdgeVersion = SEAddin.SolidEdgeMainVersion
            _SolidEdgeMPack = SEAddin.SolidEdgeMaintenancePack
        Catch ex As Exception

        End Try

    End Sub
    Private Sub GetAppVersion(ByVal Application As SolidEdgeFramework_VALRETIA.Application)
        Dim versionParts() As String = Application.Version.Split("."c)
        _SolidEdgeVersion = -1
        _SolidEdgeMPack = -1
        If Application IsNot Nothing Then

            If versionParts.Length >= 0 Then
                _SolidEdgeVersion = CInt(versionParts(0))
            End If
            If versionParts.Length >= 3 Then
                _SolidEdgeMPack = CInt(versionParts(2))
            End If
        End If

    End Sub
    ''' <summary>
    ''' A non-zero TestVersion demands an exact match of the first version part, and MaxVersion is
    ''' then ignored; MaxVersion acts as an upper bound only when TestVersion is 0. Example: Version
    ''' "225.0.1" splits to "225", which fails the exact check against 224 and logs a fatal message.
    ''' </summary>
    Private Function CheckSEVersion(ByVal Application As SolidEdgeFramework_VALRETIA.Application,
       ByVal TestVersion As Integer, ByVal MaxVersion As Integer) As Boolean

        Dim versionParts() As String
        Dim seVersion As Integer = 0
        Dim res As Boolean = False

        If Application Is Nothing Then
            Return res
        End If

        versionParts = Application.Version.Split("."c)
        seVersion = CInt(versionParts(0))

        If TestVersion <> 0 Then
            res = seVersion = TestVersion
            If Not res Then
                logger.FatalFormat("Version of Solid Edge must be {0}", TestVersion)
            End If
        ElseIf seVersion <= MaxVersion Then
            res = True
        Else
            logger.FatalFormat("Highest supported version of Solid Edge is {0}", MaxVersion)
        End If

        Return (res)
    End Function


    ''' <summary>
    ''' Clears the path before the new source is set; if assigning the requested culture leaves an
    ''' error, the language falls back to en-US, and the caller reads an empty return as failure.
    ''' </summary>
    Private Function SetMyLanguage(ByVal Culture As String) As String

        _Nls.LangFilePath = ""
        _Nls.AppName = "DftMgr"

        'Wo stehen die Sprachdateien
        _Nls.LangFilePath = ToolBase.GetLanguageSource(My.Application.Info.DirectoryPath)
        _Nls.Language = Culture
        If _Nls.LastError <> "" Then
            _Nls.Language = "en-US"
        End If

        Return _Nls.Language
    End Function

    ''' <summary>
    ''' Codes 1 to 3 select the message text; any other non-zero code still shows a box with empty
    ''' text and sets FoundError, while 0 leaves FoundError untouched.
    ''' </summary>
    Private Sub ShowLangFileError(ByVal RC As Integer, ByVal Tip As String, ByRef FoundError As Boolean)
        Dim ErrorTxt As String = ""

        If RC <> 0 Then
            If RC = 1 Then
                ErrorTxt = "Key: " & Tip & " not found"
            ElseIf RC = 2 Then
                ErrorTxt = "Substitute error: " & Tip
            ElseIf RC = 3 Then
                ErrorTxt = "Value error: " & Tip
            End If
            MsgBox(ErrorTxt, MsgBoxStyle.Exclamation, "DftMgr")
            FoundError = True
        End If

    End Sub

    Private Sub EdgeAppEvents_BeforeCommandRun(ByVal theCommandID As Integer) Handles _EdgeAppEvents.BeforeCommandRun
        ToolBase.ToolPostActionInfo.BeforeCommandRun(theCommandID)
    End Sub

    ''' <summary>
    ''' Runs after every host command but acts only when the tracker asked for post actions on that
    ''' command ID: alerts are off while each queued draft path is opened, and the Finally block
    ''' restores alerts and releases the Documents object even if an open fails.
    ''' </summary>
    Private Sub EdgeAppEvents_AfterCommandRun(ByVal theCommandID As Integer) Handles _EdgeAppEvents.AfterCommandRun
        Dim Documents As Object = Nothing
        If ToolBase.ToolPostActionInfo.IsPostActionsNeeded(theCommandID) Then
            If SEApplication IsNot Nothing Then
                Documents = SEApplication.Documents
                SEApplication.DisplayAlerts = False
                Try
                    For Each item As String In ToolBase.ToolPostActionInfo.DraftsToOpen
                        Documents.Open(item)
                    Next
                Finally
                    ToolBase.ReleaseCOM(Documents)
                    SEApplication.DisplayAlerts = True
                End Try
            End If
            ToolBase.ToolPostActionInfo.ClearActions()
        End If
    End Sub

End Class
