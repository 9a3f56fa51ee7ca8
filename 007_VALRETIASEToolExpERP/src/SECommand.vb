' Wraps one host-application command for a tool. StartCommand reads the user settings, creates a
' command object of the kind the CommandInfo asks for, attaches the event handlers and starts it.
' The handlers then pass activation, deactivation, idle, key and mouse events on to the
' CommandInfo's step controller. _IsStarted and _IsDeactivated track the command's life: an
' activation after a deactivation reactivates the steps instead of initializing them again.
' Termination aborts the steps, detaches the handlers, saves the user changes and clears both
' flags. Setting Done on the command object is how the class ends the command, either from
' TerminateCommand or when a step handler returns True.
Imports Solidedge_VALRETIA

Partial Friend Class SECommand
#Region "My class Variables"
    ''' <summary>
    ''' Set by StartCommand; every handler reads its ToolSteps, so the command must have been
    ''' started before any handler runs.
    ''' </summary>
    Private _TCommandInfo As CommandInfo
    Private _SECommand As SolidEdgeFramework_VALRETIA.Command
    Private _SEMouse As SolidEdgeFramework_VALRETIA.Mouse
    Private _IsStarted As Boolean
    ''' <summary>
    ''' True between a deactivate event and the next activate; it decides whether activation
    ''' initializes or only reactivates the steps, and it stops the idle handler from touching the
    ''' dialog.
    ''' </summary>
    Private _IsDeactivated As Boolean

#End Region

#Region "My class Constructors"

    Public Sub New()
        IsStarted = False
        IsDeactivated = False
    End Sub

#End Region

#Region "Public Properties"

    Friend ReadOnly Property TCommandInfo As CommandInfo
        Get
            TCommandInfo = _TCommandInfo
        End Get
    End Property
    Friend ReadOnly Property SEMouse As SolidEdgeFramework_VALRETIA.Mouse
        Get
            SEMouse = _SEMouse
        End Get
    End Property
    Friend Property IsStarted As Boolean
        Get
            IsStarted = _IsStarted
        End Get
        Set(value As Boolean)
            _IsStarted = value
        End Set
    End Property
    Friend Property IsDeactivated As Boolean
        Get
            IsDeactivated = _IsDeactivated
        End Get
        Set(value As Boolean)
            _IsDeactivated = value
        End Set
    End Property

#End Region

#Region "My class Methodes"

    ''' <summary>
    ''' Returns False without creating a command when TCInfo is Nothing or the host application is
    ''' not available; the user changes are read as soon as TCInfo is accepted, even if the
    ''' application check then fails.
    ''' </summary>
    Public Function StartCommand(TCInfo As CommandInfo) As Boolean

        If TCInfo Is Nothing Then
            Return False
        End If

        _TCommandInfo = TCInfo

        VALRETIATool.MyOptions.ReadMyUserChanges()

        If VALRETIATool.SEApplication Is Nothing Then
            Return False
        Else
            _IsDeactivated = False
            _IsStarted = True

            ' Dialog commands and stay-active commands are created as dialog-bar commands,
            ' run-and-terminate commands as plain commands; in every case the handlers are
            ' attached before Start is called.
            If (_TCommandInfo.HasDialog) Then
                ' Command defines a dialog
                ' Register tool command
                _SECommand = VALRETIATool.SEApplication.CreateCommand(SolidEdgeFramework_VALRETIA.CmdType.igCmdDlgBar)

                AddAllHandlers(TCommandInfo.HasDialog, _TCommandInfo.DoMouseEvents, _TCommandInfo.DoKeyboardEvents)

                CType(_SECommand, SolidEdgeFramework_VALRETIA.DISECommand).Start()

            ElseIf _TCommandInfo.RunAndTerminate Then      ' Just use a command Id. No dialog.
                ' Registerand run tool command
                _SECommand = VALRETIATool.SEApplication.CreateCommand(SolidEdgeFramework_VALRETIA.CmdType.igCmd)

                AddAllHandlers(TCommandInfo.HasDialog, _TCommandInfo.DoMouseEvents, _TCommandInfo.DoKeyboardEvents)
                CType(_SECommand, SolidEdgeFramework_VALRETIA.DISECommand).Start()

            Else    ' Can stay active
                ' Register tool command
                _SECommand = VALRETIATool.SEApplication.CreateCommand(SolidEdgeFramework_VALRETIA.CmdType.igCmdDlgBar)

                AddAllHandlers(TCommandInfo.HasDialog, _TCommandInfo.DoMouseEvents, _TCommandInfo.DoKeyboardEvents)

                CType(_SECommand, SolidEdgeFramework_VALRETIA.DISECommand).Start()

            End If
            StartCommand = True

        End If

    End Function

    ''' <summary>
    ''' Hides the first dialog when the command has one, then sets Done; the remaining cleanup is in
    ''' CmdTerminateHandler.
    ''' </summary>
    Public Sub TerminateCommand()

        If _TCommandInfo.HasDialog Then
            If Not _TCommandInfo.Dialogs(0) Is Nothing Then
                _TCommandInfo.Dialogs(0).Hide()
            End If
        End If

        _IsStarted = False
        CType(_SECommand, SolidEdgeFramework_VALRETIA.DISECommand).Done = True

    End Sub
#End Region

#Region "My Win Command Handling"

    ''' <summary>
    ''' A run-and-terminate command always initializes its steps. Otherwise, a first activation
    ''' initializes the steps and ends the command at once if they did not become active, while an
    ''' activation after a deactivation only reactivates them. Errors are shown in a message box
    ''' instead of being passed on to the host.
    ''' </summary>
    Private Sub CmdActivateHandler()

        Try
            If _TCommandInfo.RunAndTerminate Then
                _TCommandInfo.ToolSteps.DoInit(TCommandInfo)
            ElseIf _IsDeactivated = False Then
                _TCommandInfo.ToolSteps.DoInit(TCommandInfo)
                If _TCommandInfo.ToolSteps.IsActive = False Then
                    CType(_SECommand, SolidEdgeFramework_VALRETIA.DISECommand).Done = True
                End If
            Else
                _TCommandInfo.ToolSteps.DoReactivateFunction()

            End If
            _IsDeactivated = False

        Catch ex As Exception
            MsgBox(ex.Message)
        End Try


    End Sub

    Private Sub CmdDeactivateHandler()
        _TCommandInfo.ToolSteps.DoDeactivateFunction()
        _IsDeactivated = True
    End Sub

    Private Sub CmdTerminateHandler()

        'Vorgewählte Attributauflistung löschen
        _TCommandInfo.ToolSteps.SwitchState(CmdStepController.ESwitchTransition.Abort, 0)

        ' The status bar reset and the handler removal are wrapped so that a failure here does not
        ' stop the settings save and the flag reset that follow.
        Try
            'Statusbar löschen
            ToolBase.SetStatusBar(VALRETIATool.SEApplication, "")
            RemoveAllHandlers(TCommandInfo.HasDialog, _TCommandInfo.DoMouseEvents, _TCommandInfo.DoKeyboardEvents)
        Catch
        End Try

        ' Release the IVCommand object
        _SECommand = Nothing

        ' User changes are saved on every termination, matching the read in StartCommand.
        VALRETIATool.MyOptions.SaveMyUserChanges()

        _IsDeactivated = False
        _IsStarted = False

    End Sub

    ''' <summary>
    ''' Runs only while the command is not deactivated: DialogToTop gets True when the host window
    ''' is minimized and False otherwise; lCount and pbMore are not used.
    ''' </summary>
    Private Sub CmdIdleHandler(ByVal lCount As Integer, ByRef pbMore As Boolean)
        If Not _IsDeactivated Then
            Dim WState As Integer = VALRETIATool.SEApplication.WindowState

            If WState = SolidEdgeFramework_VALRETIA.SeWindowState.igWindowMinimized Then
                _TCommandInfo.DialogToTop(True)
            Else
                _TCommandInfo.DialogToTop(False)
            End If

        End If
    End Sub


    Private Sub CmdKeyPressHandler(ByRef KeyAscii As Short)
        ' A True result from the step controller ends the command.
        If _TCommandInfo.ToolSteps.DoStepKeyPress(KeyAscii) Then
            CType(_SECommand, SolidEdgeFramework_VALRETIA.DISECommand).Done = True
        End If
    End Sub

    Private Sub MouseClickHandler(ByVal sButton As Short, ByVal sShift As Short, ByVal dX As Double, ByVal dY As Double, ByVal dZ As Double, ByVal pWindowDispatch As Object, ByVal lKeyPointType As Integer, ByVal pGraphicDispatch As Object)
        ' Passes the click, its coordinates, key point type and picked graphic on to the steps
        ' (the window object is not passed); a True result ends the command.
        If _TCommandInfo.ToolSteps.DoStepMouseClick(sButton, sShift, dX, dY, dZ, lKeyPointType, pGraphicDispatch) Then
            CType(_SECommand, SolidEdgeFramework_VALRETIA.DISECommand).Done = True
        End If
    End Sub

#End Region

End Class
