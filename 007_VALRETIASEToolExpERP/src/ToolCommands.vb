' Builds the tool's single command from language-file entries, maps it to six environment category
' ids, and owns the running command's lifecycle. StartCommand stops any started command before
' starting a new SECommand, and TerminateRunningCommand shuts it down. GetActivation decides from
' the active Solid Edge document whether the command is enabled. SetFormMode and
' GetCurrentLocation place a form either as a floating top-level window or as a child of the
' application window, and they share TopDelta and LeftDelta so that both agree. Stored positions
' outside every monitor or outside the application window are replaced by the defaults from
' ToolPrivateProperties.
Option Explicit On

Imports log4net
Imports SolidEdgeFramework_VALRETIA
Imports SolidEdgeDraft_VALRETIA
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports System.Drawing
Imports System.ComponentModel
Imports System.Xml.Serialization

Friend Class ToolCommands
    ''' <summary>
    ''' Filled once in the constructor; the index in this list is the command ID that StartCommand
    ''' accepts.
    ''' </summary>
    Private _ToolCommands As List(Of CommandInfo)
    Private _Environments As List(Of EnvCommands)
    ''' <summary>
    ''' The command this class owns; it counts as running only while its IsStarted is true, which is
    ''' what CurrentCommand checks.
    ''' </summary>
    Private _RunningCommand As SECommand = Nothing
    ''' <summary>
    ''' Holds a command while it is being terminated, so that _RunningCommand can be cleared first;
    ''' TerminateRunningCommand resets it to Nothing afterwards, but StartCommand leaves it set.
    ''' </summary>
    Private _PreviousCommand As SECommand = Nothing
    Private _HelpFile As String

    ''' <summary>
    ''' When False, GetActivation enables the command for every document without checking;
    ''' InitCommandList sets it to True through the TestActivation property.
    ''' </summary>
    Private _TestActivation As Boolean

    ''' <summary>
    ''' Offsets between the requested and the applied bound-mode position; SetFormMode sets them and
    ''' GetCurrentLocation adds them back, and both are 0 until a bound-mode SetFormMode has run.
    ''' </summary>
    Private TopDelta As Integer
    Private LeftDelta As Integer

    ''' <summary>
    ''' A new parent of 0 makes the form a top-level window, while a window handle embeds it in that
    ''' window.
    ''' </summary>
    <DllImport("user32.dll", CharSet:=CharSet.Auto, SetLastError:=True)> _
    Private Shared Function SetParent(ByVal hWndChild As Integer, ByVal hWndNewParent As Integer) As Integer
    End Function

    ''' <summary>
    ''' Fills lpRect with the window's screen coordinates and returns 0 on failure;
    ''' GetWindowRectangle turns that failure into an empty Rectangle.
    ''' </summary>
    <DllImport("user32.dll", CharSet:=CharSet.Ansi, SetLastError:=True, ExactSpelling:=True)> _
    Private Shared Function GetWindowRect(ByVal hwnd As Integer, ByRef lpRect As RECT) As Integer
    End Function

    ''' <summary>
    ''' Win32 layout: Right and Bottom are edge coordinates, not width and height.
    ''' </summary>
    Structure RECT
        Dim Left As Integer
        Dim Top As Integer
        Dim Right As Integer
        Dim Bottom As Integer
    End Structure

    ' ----------------------------------------------------------------------
    ' Create the commands of the SE Tool
    ' ----------------------------------------------------------------------
    Private Function InitCommandList() As List(Of CommandInfo)
        ' Language-file errors are already shown to the user inside GetLangText and GetLangInt;
        ' ShowError only collects whether any occurred.
        Dim ShowError As Boolean = False
        Dim Cmds As New List(Of CommandInfo)
        Dim CmdData As CommandInfo
        TestActivation = True

        ' The loop runs for index 0 only, so exactly one command is created and Cmds(0) below
        ' always exists.
        For i As Integer = 0 To 0
            CmdData = New CommandInfo(i, Me)
            With CmdData
                ' get the command information from the language files
                .CommandText = GetLangText(i, "cmdText", ShowError)
                .CommandToolTip = GetLangText(i, "CmdToolTip", ShowError)
                .CommandGroup = GetLangText(i, "CmdGroup", ShowError)
                .CommandIcon = GetLangText(i, "CmdIcon", ShowError)
                .CommandStyle = GetLangInt(i, "CmdStyle", ShowError)
                .CommandStatusText = GetLangText(i, "CmdStatusText", ShowError)
            End With

            Cmds.Add(CmdData)
        Next

        ' The step controller must exist before InitStepDelegates runs, because that call receives
        ' it and fills in the step delegates.
        Cmds(0).RunAndTerminate = True
        Cmds(0).ToolSteps = New CmdStepController()
        ToolComand_ExportERP.InitStepDelegates(Cmds(0).ToolSteps)

        Return Cmds
    End Function

    ' ----------------------------------------------------------------------
    ' Create the command mapping between categories and command
    ' ----------------------------------------------------------------------
    Private Function InitEnvironmentList() As List(Of EnvCommands)
        ' Each entry pairs a category id with the command IDs offered there, and all six offer
        ' command 0. The ids are lower-cased because GetEnvironmentCommands lower-cases the
        ' requested id before comparing, which makes the match case-insensitive.
        Dim Envs As New List(Of EnvCommands)
        Dim Env1 As New EnvCommands()
        Dim Env2 As New EnvCommands()
        Dim Env3 As New EnvCommands()
        Dim Env4 As New EnvCommands()
        Dim Env5 As New EnvCommands()
        Dim Env6 As New EnvCommands()

        With Env1
            .Catid = "{26618396-09D6-11d1-BA07-080036230602}".ToLower()
            .CommandIDs = New Collections.ObjectModel.Collection(Of Integer)
            .CommandIDs.Add(0)
        End With
        With Env2
            .Catid = "{26618398-09D6-11D1-BA07-080036230602}".ToLower()
            .CommandIDs = New Collections.ObjectModel.Collection(Of Integer)
            .CommandIDs.Add(0)
        End With
        With Env3
            .Catid = "{D9B0BB85-3A6C-4086-A0BB-88A1AAD57A58}".ToLower()
            .CommandIDs = New Collections.ObjectModel.Collection(Of Integer)
            .CommandIDs.Add(0)
        End With
        With Env4
            .Catid = "{9CBF2809-FF80-4dbc-98F2-B82DABF3530F}".ToLower()
            .CommandIDs = New Collections.ObjectModel.Collection(Of Integer)
            .CommandIDs.Add(0)
        End With
        With Env5
            .Catid = "{26618395-09D6-11d1-BA07-080036230602}".ToLower()
            .CommandIDs = New Collections.ObjectModel.Collection(Of Integer)
            .CommandIDs.Add(0)
        End With
        With Env6
            .Catid = "{08244193-B78D-11D2-9216-00C04F79BE98}".ToLower()
            .CommandIDs = New Collections.ObjectModel.Collection(Of Integer)
            .CommandIDs.Add(0)
        End With
        Envs.Add(Env1)
        Envs.Add(Env2)
        Envs.Add(Env3)
        Envs.Add(Env4)
        Envs.Add(Env5)
        Envs.Add(Env6)

        Return Envs
    End Function

    ''' <summary>
    ''' Because Or does not short-circuit, ShowLangFileError runs on every call, so each failing key
    ''' gets its own message. FoundError can only be switched on, never reset, so one flag collects
    ''' errors across several calls.
    ''' </summary>
    Private Function GetLangText(ByVal index As Integer, ByVal name As String, ByRef FoundError As Boolean) As String
        Dim ErrorCode As Integer
        Dim ID As String = String.Format("Cmd{0}.{1}", (index + 1).ToString(), name)
        Dim Value As String

        Value = VALRETIATool.MyNls.GetNLString(ID, ErrorCode)
        FoundError = FoundError Or ShowLangFileError(ErrorCode, ID)

        Return Value
    End Function

    ''' <summary>
    ''' Uses the same key scheme as GetLangText but reads an integer; it is used here for the
    ''' command style.
    ''' </summary>
    Private Function GetLangInt(ByVal index As Integer, ByVal name As String, ByRef FoundError As Boolean) As Integer
        Dim ErrorCode As Integer
        Dim ID As String = String.Format("Cmd{0}.{1}", (index + 1).ToString(), name)
        Dim Value As Integer

        Value = VALRETIATool.MyNls.GetNLInt(ID, ErrorCode)
        FoundError = FoundError Or ShowLangFileError(ErrorCode, ID)

        Return Value
    End Function

    ''' <summary>
    ''' Code 0 returns False and shows nothing; codes 1 to 3 get a specific text, and any other
    ''' non-zero code still shows a message box and returns True.
    ''' </summary>
    Private Function ShowLangFileError(ByVal RC As Integer, ByVal Tip As String) As Object
        Dim FoundError As Boolean = False
        Dim text As String = ""
        If RC = 0 Then
            Return FoundError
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

        MsgBox(text, Microsoft.VisualBasic.MsgBoxStyle.Exclamation, "ExpERP")

        FoundError = True

        Return FoundError
    End Function

    ''' <summary>
    ''' InitCommandList reads language texts right away, so VALRETIATool.MyNls must already be set
    ''' up before construction.
    ''' </summary>
    Public Sub New()
        _ToolCommands = InitCommandList()
        _Environments = InitEnvironmentList()
    End Sub

    Friend ReadOnly Property CommandInfos() As List(Of CommandInfo)
        Get
            Return _ToolCommands
        End Get
    End Property

    Friend ReadOnly Property Environments() As List(Of EnvCommands)
        Get
            Return _Environments
        End Get
    End Property

    ''' <summary>
    ''' Yields the running command only while its IsStarted is true; otherwise, or when there is
    ''' none, it yields Nothing.
    ''' </summary>
    Friend ReadOnly Property CurrentCommand() As SECommand
        Get
            If Not _RunningCommand Is Nothing Then
                If _RunningCommand.IsStarted Then
                    Return _RunningCommand
                Else
                    Return Nothing
                End If
            Else
                Return Nothing
            End If
        End Get
    End Property

    Public ReadOnly Property SolidEdgeMaintenancePack() As Integer
        Get
            Return GetSEMPVersion(VALRETIATool.SEApplication)
        End Get
    End Property

    Public Property HelpFile() As String
        Get
            Return _HelpFile
        End Get
        Set(ByVal value As String)
            _HelpFile = value
        End Set
    End Property

    Public Property TestActivation() As Boolean
        Get
            Return _TestActivation
        End Get
        Set(ByVal value As Boolean)
            _TestActivation = value
        End Set
    End Property

    ' ----------------------------------------------------------------------
    ' start a command after terminate the active running command
    ' ----------------------------------------------------------------------
    Public Sub StartCommand(ByVal CmdID As Integer)
        ' Valid IDs run from 0 to Count - 1, which with the single command means only 0; any other
        ' ID shows a message and starts nothing.
        If (CmdID < 0) Or (CmdID > _ToolCommands.Count - 1) Then
            MsgBox("command not implemented " + CmdID.ToString())
            Return
        End If

        ' A started command is stopped first: its first dialog is hidden, it moves to
        ' _PreviousCommand, and _RunningCommand is cleared before TerminateCommand, so
        ' CurrentCommand already reports Nothing while termination runs. A command that exists but
        ' has not started is simply replaced.
        If Not _RunningCommand Is Nothing Then
            If _RunningCommand.IsStarted Then
                If _RunningCommand.TCommandInfo.HasDialog Then
                    _RunningCommand.TCommandInfo.Dialogs(0).Hide()
                End If
                _PreviousCommand = _RunningCommand
                _RunningCommand = Nothing
                _PreviousCommand.TerminateCommand()
            End If
        End If

        _RunningCommand = New SECommand()
        _RunningCommand.StartCommand(_ToolCommands(CmdID))
    End Sub

    ' ----------------------------------------------------------------------
    ' terminate and exit the active running command
    ' ----------------------------------------------------------------------
    Public Sub TerminateRunningCommand()
        'All command dialogs must be closed and resources must be realeased before the function return.

        If Not _RunningCommand Is Nothing Then
            ' Only a started command is terminated; the warning appears when an earlier command in
            ' _PreviousCommand is still started, but the current one is terminated anyway.
            If _RunningCommand.IsStarted Then
                If (Not _PreviousCommand Is Nothing) Then
                    If _PreviousCommand.IsStarted Then
                        MsgBox("Error command is still running")
                    End If
                End If
                _PreviousCommand = _RunningCommand
                _RunningCommand = Nothing
                _PreviousCommand.TerminateCommand()
                _PreviousCommand = Nothing
            End If
        End If
    End Sub

    ' ----------------------------------------------------------------------
    '  Analyze activation condition
    ' ----------------------------------------------------------------------
    Public Function GetActivation(ByVal CmdId As Integer, ByVal SEAppl As SolidEdgeFramework_VALRETIA.Application) As Integer
        ' Returns 1 to enable and 0 to disable the command; CmdId is not consulted, so the result
        ' depends only on the active document type and the node-output preference.
        Dim DraftDoc As SolidEdgeDraft_VALRETIA.DraftDocument = Nothing
        Dim models As SolidEdgeDraft_VALRETIA.ModelLinks = Nothing
        Dim firstLink As SolidEdgeDraft_VALRETIA.ModelLink = Nothing

        If Not _TestActivation Then
            Return 1
        End If

        If SEAppl.ActiveDocumentType = SolidEdgeFramework_VALRETIA.DocumentTypeConstants.igAssemblyDocument Then
            Return 1
        End If

        ' Parts and sheet-metal parts enable the command only when node output is switched on in
        ' the output preferences.
        If SEAppl.ActiveDocumentType = SolidEdgeFramework_VALRETIA.DocumentTypeConstants.igPartDocument Or _
            SEAppl.ActiveDocumentType = SolidEdgeFramework_VALRETIA.DocumentTypeConstants.igSheetMetalDocument Then
            If VALRETIATool.MyOptions.PrefsOutput.DoNodeOutput Then
                Return 1
            End If
        End If

        ' For a draft, the link at Item(1) decides: an assembly link enables the command, and any
        ' other link does so only with node output on; a draft without model links disables it. A
        ' COM exception is swallowed and ends in the final Return 0, and Finally releases the
        ' three references on every path, including the early Returns.
        If SEAppl.ActiveDocumentType = DocumentTypeConstants.igDraftDocument Then
            Try
                DraftDoc = SEAppl.ActiveDocument
                models = DraftDoc.ModelLinks

                If models.Count > 0 Then
                    firstLink = models.Item(1)
                    If firstLink.ModelType = ModelLinkTypeConstants.igModelTypeAssembly Then
                        Return 1
                    ElseIf VALRETIATool.MyOptions.PrefsOutput.DoNodeOutput Then
                        Return 1
                    End If
                Else
                    Return 0
                End If
            Catch ex As Exception

            Finally
                ReleaseCOM(firstLink)
                ReleaseCOM(models)
                ReleaseCOM(DraftDoc)
            End Try
        End If

        ' Reached for other document types, for drafts whose first link is not an assembly while
        ' node output is off, and after an exception.
        Return 0
    End Function

    ' ----------------------------------------------------------------------
    ' place the form in a floating window or bound in the application window
    ' ----------------------------------------------------------------------
    Public Sub SetFormMode(ByRef ThisForm As Form, ByRef SEAppl As SolidEdgeFramework_VALRETIA.Application, ByVal Change As Boolean, ByVal FrmFloating As Boolean, ByRef FrmLeft As Integer, ByRef FrmTop As Integer)
        ' FrmLeft and FrmTop are in/out: they bring the stored position in and carry the applied
        ' position back out. With Change set, the form's current position is captured as the one
        ' to keep before the mode switches.
        If FrmFloating Then
            If Change Then
                FrmLeft = ThisForm.Left
                FrmTop = ThisForm.Top
            End If
            ' Once detached to the desktop, Left and Top are screen coordinates, so the point is
            ' checked against the monitors. A result of (0, 0), whether rejected or actually
            ' stored, falls back to FORM_DEF_X and FORM_DEF_Y, which are 10 and 120.
            SetParent(ThisForm.Handle, 0)
            GetFormScreenPosition(FrmLeft, FrmTop)
            If FrmLeft = 0 And FrmTop = 0 Then
                FrmLeft = ToolPrivateProperties.FORM_DEF_X
                FrmTop = ToolPrivateProperties.FORM_DEF_Y
            End If
            ThisForm.Top = FrmTop
            ThisForm.Left = FrmLeft
        Else
            If Not SEAppl Is Nothing Then
                If Change Then
                    FrmLeft = ThisForm.Left
                    FrmTop = ThisForm.Top
                End If
                ' As a child of the application window, Left and Top become relative to that
                ' window; without Change, the saved point is first checked against the window
                ' rectangle.
                SetParent(ThisForm.Handle, SEAppl.HWnd)

                If Not Change Then
                    GetFormAppPosition(SEAppl, FrmLeft, FrmTop)
                    If FrmLeft = 0 And FrmTop = 0 Then
                        FrmLeft = ToolPrivateProperties.FORM_DEF_X
                        FrmTop = ToolPrivateProperties.FORM_DEF_Y
                    End If
                End If
                ThisForm.Top = FrmTop
                ThisForm.Left = FrmLeft
                ' The difference between the requested point and the position the form actually
                ' took; GetCurrentLocation adds it back so the caller keeps the requested values.
                TopDelta = FrmTop - ThisForm.Top
                LeftDelta = FrmLeft - ThisForm.Left
                ' After a mode switch, the captured position plus the delta is checked again
                ' against the application window, and the result goes back to FrmLeft and FrmTop
                ' for the caller.
                If Change Then
                    Dim newTop As Integer = FrmTop + TopDelta
                    Dim newLeft As Integer = FrmLeft + LeftDelta
                    GetFormAppPosition(SEAppl, newLeft, newTop)
                    If newLeft = 0 And newTop = 0 Then
                        newLeft = ToolPrivateProperties.FORM_DEF_X
                        newTop = ToolPrivateProperties.FORM_DEF_Y
                    End If
                    ThisForm.Top = newTop
                    ThisForm.Left = newLeft
                    FrmLeft = ThisForm.Left
                    FrmTop = ThisForm.Top
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Floating forms report their own position; bound forms add TopDelta and LeftDelta from the
    ''' last bound-mode SetFormMode call.
    ''' </summary>
    Public Sub GetCurrentLocation(ByRef ThisForm As Form, ByVal FrmFloating As Boolean, ByRef FrmLeft As Integer, ByRef FrmTop As Integer)
        If FrmFloating Then
            FrmTop = ThisForm.Top
            FrmLeft = ThisForm.Left
        Else
            FrmTop = ThisForm.Top + TopDelta
            FrmLeft = ThisForm.Left + LeftDelta
        End If
    End Sub

    ''' <summary>
    ''' Converts edges to a size: for example, Left 100, Top 50, Right 900 and Bottom 650 give an
    ''' 800 × 600 rectangle at (100, 50). A failed call yields an empty rectangle.
    ''' </summary>
    Public Function GetWindowRectangle(ByVal WinHandle As Integer) As Rectangle
        Dim winRect As New RECT()
        Dim result As Integer

        result = GetWindowRect(WinHandle, winRect)
        If result = 0 Then
            Return New Rectangle()
        End If
        Return New Rectangle(winRect.Left, winRect.Top, winRect.Right - winRect.Left, winRect.Bottom - winRect.Top)
    End Function

    ''' <summary>
    ''' The point is kept if any monitor's bounds contain it; otherwise both values become 0, which
    ''' SetFormMode turns into the default position.
    ''' </summary>
    Private Sub GetFormScreenPosition(ByRef xPos As Integer, ByRef yPos As Integer)
        Dim testPoint As New Point(xPos, yPos)
        Dim IsOnScreen As Boolean = False

        For Each monitor As Screen In Screen.AllScreens
            If monitor.Bounds.Contains(testPoint) Then
                IsOnScreen = True
            End If
        Next
        If Not IsOnScreen Then
            xPos = 0
            yPos = 0
        End If
    End Sub

    Private Sub GetFormAppPosition(ByRef oApp As SolidEdgeFramework_VALRETIA.Application, ByRef xPos As Integer, ByRef yPos As Integer)
        Dim rec As Rectangle = GetWindowRectangle(oApp.HWnd)
        ' The stored position is shifted by 4 and 65 and by the window's top-left corner before
        ' testing. Example: a window at (0, 0) sized 1000 × 800 shrinks below to 990 × 790; a
        ' saved (900, 700) tests (904, 765), which lies inside and is kept, while (990, 700) tests
        ' (994, 765), which lies outside and is reset to (0, 0).
        Dim testPoint As New Point(xPos + 4 + rec.Left, yPos + 65 + rec.Top)

        ' An empty rectangle, as returned when GetWindowRect fails, rejects the position.
        If rec.Width = 0 And rec.Height = 0 Then
            xPos = 0
            yPos = 0
        Else
            ' Shrinking width and height by 10 pulls the right and bottom edges in, so the test
            ' point must lie at least 10 pixels inside them.
            If rec.Width > 10 Then
                rec.Width = rec.Width - 10
            End If
            If rec.Height > 10 Then
                rec.Height = rec.Height - 10
            End If

            If Not rec.Contains(testPoint) Then
                xPos = 0
                yPos = 0
            End If
        End If

        rec = New Rectangle()
        testPoint = New Point()
    End Sub

End Class
