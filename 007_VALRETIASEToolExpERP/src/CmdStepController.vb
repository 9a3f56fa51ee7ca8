' Runs the steps of one tool command as a small state machine. The step names come from an enum:
' by default a two-step idle/active pair, or the enum type given to the constructor. The current
' step is an integer index into those names. SwitchState turns a transition into a target index,
' and DoTransition moves to it, calling the switch delegate and showing, hiding or ending the
' command through the parent CommandInfo. DoInit must run first, because it stores the parent that
' the transition and deactivate/reactivate paths dereference. Step 0 is the idle step, and
' reaching it clears the active and initialized flags.
Option Strict Off
Option Explicit On

Friend Class CmdStepController

    ''' <summary>
    ''' Index into _StepStates. Step 0 is idle, and any transition that lands on it shuts the
    ''' controller down.
    ''' </summary>
    Private _CurrentState As Integer = 0
    Private _StepType As System.Type
    Private _parent As CommandInfo = Nothing
    ''' <summary>
    ''' StepName reads this array by index while CurrentStepName looks up by enum value, so the two
    ''' agree only when the enum values run 0, 1, 2 and so on.
    ''' </summary>
    Private _StepStates() As String
    ''' <summary>
    ''' Set by DoInit and cleared when a transition reaches step 0; while it is set, a further
    ''' DoInit only reactivates.
    ''' </summary>
    Private _IsInitialized As Boolean = False
    Private _IsActive As Boolean = False
    Private _UserPrompt As String = ""
    ''' <summary>
    ''' Put in front of UserPrompt when not empty; the mouse and key handlers clear it before each
    ''' event.
    ''' </summary>
    Private _ExtraPrompt As String
    Private _ShowDialog As Boolean

    Private _InitFunction As InitStepDelegate
    Private _DelReactivateFunction As CommandEventDelegate
    Private _DelDeactivateFunction As CommandEventDelegate
    Private _DelMouseClickFunction As MouseClickDelegate
    Private _DelKeyPressFunction As KeyPressDelegate
    Private _DelSwitchFunction As SwitchStateDelegate

    ''' <summary>
    ''' With the default enum MaxStep is 2, so Next from step 1 targets 2, which wraps to 0 and ends
    ''' the command.
    ''' </summary>
    Public Sub New()
        ExtraPrompt = ""
        ShowDialog = False
        _StepType = GetType(EDefaultCommandStepStates)
        FillStepList(_StepType)
    End Sub
    Public Sub New(StepEnumType As Type)
        ExtraPrompt = ""
        ShowDialog = False
        _StepType = StepEnumType
        FillStepList(StepEnumType)
    End Sub

#Region "Properties"
    Friend ReadOnly Property IsActive() As Boolean
        Get
            Return _IsActive
        End Get
    End Property
    Friend ReadOnly Property CurrentStep As Integer
        Get
            Return _CurrentState
        End Get
    End Property
    Friend ReadOnly Property CurrentStepName As String
        Get
            ' Looks the name up by value, not by index, and gives Nothing when no enum member has
            ' that value.
            Return System.Enum.GetName(_StepType, _CurrentState)
        End Get
    End Property
    Friend ReadOnly Property StepName(StepIndex As Integer) As String
        Get
            ' An index outside the list gives "" instead of throwing.
            If (StepIndex >= 0) And (StepIndex < _StepStates.Count) Then
                Return _StepStates(StepIndex)
            Else
                Return ""
            End If
        End Get
    End Property
    Friend ReadOnly Property Parent() As CommandInfo
        Get
            Return _parent
        End Get
    End Property
    Friend Property UserPrompt() As String
        Get
            ' With ExtraPrompt "Error:" and a stored prompt "Pick point", the result is "Error:
            ' Pick point".
            If ExtraPrompt = "" Then
                Return _UserPrompt
            Else
                Return ExtraPrompt & " " & _UserPrompt
            End If
        End Get
        Set(ByVal NewPrompt As String)
            _UserPrompt = NewPrompt
        End Set
    End Property
    Friend Property ExtraPrompt() As String
        Get
            Return _ExtraPrompt
        End Get
        Set(ByVal value As String)
            _ExtraPrompt = value
        End Set
    End Property

    ''' <summary>
    ''' This is the count of step names, one more than the highest valid step index.
    ''' </summary>
    Friend ReadOnly Property MaxStep() As Integer
        Get
            Return _StepStates.Count
        End Get
    End Property
    Friend Property ShowDialog() As Boolean
        Get
            Return _ShowDialog
        End Get
        Set(ByVal Value As Boolean)
            _ShowDialog = Value
        End Set
    End Property
    Friend Property InitFunction() As InitStepDelegate
        Get
            Return _InitFunction
        End Get
        Set(ByVal Value As InitStepDelegate)
            _InitFunction = Value
        End Set
    End Property
    Friend Property DelReactivateFunction() As CommandEventDelegate
        Get
            Return _DelReactivateFunction
        End Get
        Set(ByVal Value As CommandEventDelegate)
            _DelReactivateFunction = Value
        End Set
    End Property
    Friend Property DelDeactivateFunction() As CommandEventDelegate
        Get
            Return _DelDeactivateFunction
        End Get
        Set(ByVal Value As CommandEventDelegate)
            _DelDeactivateFunction = Value
        End Set
    End Property
    Friend Property DelMouseClickFunction() As MouseClickDelegate
        Get
            Return _DelMouseClickFunction
        End Get
        Set(ByVal Value As MouseClickDelegate)
            _DelMouseClickFunction = Value
        End Set
    End Property
    Friend Property DelKeyPressFunction() As KeyPressDelegate
        Get
            Return _DelKeyPressFunction
        End Get
        Set(ByVal Value As KeyPressDelegate)
            _DelKeyPressFunction = Value
        End Set
    End Property
    Friend Property DelSwitchFunction() As SwitchStateDelegate
        Get
            Return _DelSwitchFunction
        End Get
        Set(ByVal Value As SwitchStateDelegate)
            _DelSwitchFunction = Value
        End Set
    End Property
#End Region

#Region "Functions"
    ''' <summary>
    ''' On the first call it stores the parent and sets ShowDialog to True. With an InitFunction,
    ''' the command counts as initialized only if that function returns Continue, and stays active
    ''' only if it also moved the step past 0. Without one, it goes straight to step 1. Later calls
    ''' skip init and just reactivate.
    ''' </summary>
    Friend Sub DoInit(parent As CommandInfo)
        If _IsInitialized = False Then
            _parent = parent
            ShowDialog = True
            If Not InitFunction Is Nothing Then
                ' Marked active before the init function runs, so any SwitchState calls made
                ' inside it pass the active check in DoTransition.
                _IsActive = True
                _IsInitialized = (InitFunction.Invoke(Me) = EStateResult.Continue)
                ' If init left the step at 0, the controller ends up inactive even when init
                ' returned Continue.
                If _CurrentState > 0 Then
                    _IsActive = _IsInitialized
                Else
                    _IsActive = False
                End If
            Else
                ' The flags must be set before SwitchState, or DoTransition would ignore the Next
                ' step because the controller is inactive.
                _CurrentState = 0
                _IsInitialized = True
                _IsActive = True
                SwitchState(ESwitchTransition.Next)
            End If
        Else
            _IsActive = True
        End If
    End Sub
    ''' <summary>
    ''' Previous from step 0 targets -1, which matches no branch in DoTransition, so nothing changes
    ''' and Continue is returned.
    ''' </summary>
    Friend Function SwitchState(Transition As ESwitchTransition, Optional ByVal NewState As Integer = 0) _
                                As EStateResult
        Select Case Transition
            Case ESwitchTransition.Abort
                Return DoTransition(0)
            Case ESwitchTransition.Stay
                Return DoTransition(_CurrentState)
            Case ESwitchTransition.Next
                Return DoTransition(_CurrentState + 1)
            Case ESwitchTransition.Previous
                Return DoTransition(_CurrentState - 1)
            Case ESwitchTransition.Jump
                Return DoTransition(NewState)
        End Select
    End Function
    Private Function DoTransition(ByVal NewState As Integer) As EStateResult
        Dim result As EStateResult = EStateResult.Continue
        ' Any target past the last step wraps to 0, so Next from the final step ends the command.
        If NewState >= _StepStates.Count Then NewState = 0
        ' An inactive controller makes no change and returns Continue.
        If _IsActive And (NewState > 0) Then
            If Not DelSwitchFunction Is Nothing Then
                ' The step is stored only after the delegate returns, so inside it CurrentStep
                ' still gives the old step while NewStep gives the new one; the new step is kept
                ' even on Error or Abort.
                result = DelSwitchFunction.Invoke(Me, NewState, ExtraPrompt)
                _CurrentState = NewState
                'Nothing to do in command method
                If result = EStateResult.Continue Then
                    ' On Continue, DialogToTop still shows the dialog only if ShowDialog is True.
                    If Not _parent.ActiveDialog Is Nothing Then _parent.DialogToTop(Hide:=False)
                ElseIf result = EStateResult.Error Then
                    If Not _parent.ActiveDialog Is Nothing Then _parent.DialogToTop(Hide:=True)
                    ' On Error the dialog is hidden and, unless RunAndTerminate is set, the
                    ' running command is ended through the owning ToolCommands.
                    If Not _parent.RunAndTerminate Then _parent.Parent.TerminateRunningCommand()
                ElseIf result = EStateResult.Abort AndAlso Not _parent.RunAndTerminate Then
                    _parent.Parent.CurrentCommand.TerminateCommand()
                End If
            Else
                _CurrentState = NewState
            End If
        ElseIf _IsActive And (NewState = 0) Then
            If Not _parent.ActiveDialog Is Nothing Then
                _parent.DialogToTop(Hide:=True)
                ShowDialog = True
            End If
            ' The switch delegate hears about step 0 only when leaving a non-zero step, so an
            ' abort from idle does not call it.
            If _CurrentState > 0 Then
                If Not DelSwitchFunction Is Nothing Then result = DelSwitchFunction.Invoke(Me, NewState, ExtraPrompt)
                _CurrentState = 0
            End If
            ' With both flags cleared, the next DoInit runs the full init again.
            _IsActive = False
            _IsInitialized = False
        End If
        Return result
    End Function
    ''' <summary>
    ''' Once inactive, SwitchState calls do nothing until DoReactivateFunction or DoInit runs.
    ''' </summary>
    Friend Sub DoDeactivateFunction()
        If Not _parent.ActiveDialog Is Nothing Then _parent.DialogToTop(Hide:=True)
        If Not DelDeactivateFunction Is Nothing Then DelDeactivateFunction.Invoke(Me)
        _IsActive = False
    End Sub
    Friend Sub DoReactivateFunction()
        If Not _parent.ActiveDialog Is Nothing Then _parent.DialogToTop(Hide:=False)
        If Not DelReactivateFunction Is Nothing Then DelReactivateFunction.Invoke(Me)
        _IsActive = True
    End Sub
    Friend Function DoStepMouseClick(ByVal sButton As Short, ByVal sShift As Short, ByVal dX As Double, ByVal dY As Double, _
                                    ByVal dZ As Double, ByVal lKeyPointType As Integer, _
                                    ByVal pGraphicDispatch As Object) As EStateResult
        ' Clearing here means an extra message lasts only until the next input event, unless the
        ' handler sets it again.
        ExtraPrompt = ""
        If Not DelMouseClickFunction Is Nothing Then _
            Return DelMouseClickFunction.Invoke(SController:=Me, sButton:=sButton, sShift:=sShift, dX:=dX, dY:=dY, dZ:=dZ, lKeyPointType:=lKeyPointType, pGraphicDispatch:=pGraphicDispatch)
        ' Nothing converted to the enum is 0, that is Continue, so a missing handler counts as
        ' Continue.
        Return Nothing
    End Function
    ''' <summary>
    ''' KeyAscii goes ByRef through the delegate, so the handler can change the key the caller sees.
    ''' </summary>
    Friend Function DoStepKeyPress(ByRef KeyAscii As Short) As EStateResult
        ExtraPrompt = ""
        If Not DelKeyPressFunction Is Nothing Then Return DelKeyPressFunction.Invoke(Me, KeyAscii)
        Return Nothing
    End Function
    Private Sub FillStepList(EnumType As Type)
        ' Enum.GetNames lists the names sorted by their underlying values.
        _StepStates = System.Enum.GetNames(EnumType)
    End Sub
#End Region

    Private Enum EDefaultCommandStepStates
        STEP_Idle
        STEP_Active
    End Enum

#Region "Public Types"
    ''' <summary>
    ''' Continue is value 0, which is also what a bare Return Nothing gives.
    ''' </summary>
    Friend Enum EStateResult
        [Continue]
        Abort
        [Error]
    End Enum
    Friend Enum ESwitchTransition
        Stay
        Abort
        [Next]
        Previous
        Jump
    End Enum

    Public Delegate Function InitStepDelegate(SController As CmdStepController) As EStateResult
    Public Delegate Sub CommandEventDelegate(SController As CmdStepController)

    Public Delegate Function MouseClickDelegate(SController As CmdStepController, sButton As Short, sShift As Short, _
                             dX As Double, dY As Double, dZ As Double, _
                             lKeyPointType As Integer, ByVal pGraphicDispatch As Object) As EStateResult

    Public Delegate Function KeyPressDelegate(SController As CmdStepController, ByRef KeyAscii As Short) As EStateResult
    Public Delegate Function SwitchStateDelegate(SController As CmdStepController, NewStep As Integer, _
                                                 AddStatusMessage As String) As EStateResult
#End Region

End Class
