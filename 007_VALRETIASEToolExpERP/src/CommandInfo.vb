''' <summary>
''' Holds the state of one tool command: its ID, its owning ToolCommands, its CmdStepController, the
''' list of its dialogs and the one now active. ActivateDialog picks a dialog from Dialogs by index,
''' and an out-of-range index clears the choice; RemoveDialog hides the active dialog and clears it.
''' DialogToTop is what the step controller calls on each transition. A hide request always hides,
''' while a show request depends on ToolSteps.ShowDialog, so ToolSteps must be set before any show
''' request arrives with an active dialog. When DialogFloating is set, TopMost is switched on and
''' then off to bring the form forward without keeping it pinned.
''' </summary>
Friend Class CommandInfo
    Inherits ToolInterfaceInfo
    Private _CommandID As Integer = 0
    Private _ActiveDialog As System.Windows.Forms.Form = Nothing
    Private _Parent As VALRETIA.SETool.ExpERP.ToolCommands

    Private _ToolSteps As CmdStepController
    Friend Sub New(ByVal id As Integer, ByVal parent As ToolCommands)
        _CommandID = id
        _Parent = parent
        _Dialogs = New System.Collections.Generic.List(Of System.Windows.Forms.Form)
    End Sub
    Friend ReadOnly Property CommandID As Integer
        Get
            Return _CommandID
        End Get
    End Property
    Friend ReadOnly Property Parent() As VALRETIA.SETool.ExpERP.ToolCommands
        Get
            Return _Parent
        End Get
    End Property
    Friend Property ToolSteps As CmdStepController
        Get
            Return _ToolSteps
        End Get
        Set(ByVal Value As CmdStepController)
            _ToolSteps = Value
        End Set
    End Property

    Friend Property RunAndTerminate() As Boolean = True
    Friend Property DoMouseEvents() As Boolean = False
    Friend Property DoKeyboardEvents() As Boolean = False
    ' first entry is main form
    Private _Dialogs As System.Collections.Generic.List(Of System.Windows.Forms.Form)
    Friend Property Dialogs As System.Collections.Generic.List(Of System.Windows.Forms.Form)
        Get
            Return _Dialogs
        End Get
        Set(ByVal Value As System.Collections.Generic.List(Of System.Windows.Forms.Form))
            _Dialogs = Value
        End Set
    End Property
    Friend ReadOnly Property HasDialog() As Boolean
        Get
            Return (_Dialogs.Count > 0)
        End Get
    End Property
    Friend ReadOnly Property ActiveDialog
        Get
            Return _ActiveDialog
        End Get
    End Property
    Friend Property DialogFloating() As Boolean = False

    Friend Sub ActivateDialog(ByVal DialogIndex As Integer)
        If (DialogIndex >= 0) And (DialogIndex < _Dialogs.Count) Then
            _ActiveDialog = _Dialogs(DialogIndex)
        Else
            _ActiveDialog = Nothing
        End If
    End Sub
    Friend Sub RemoveDialog()
        If Not (_ActiveDialog Is Nothing) Then _ActiveDialog.Hide()
        _ActiveDialog = Nothing
    End Sub

    Public Sub DialogToTop(ByVal Hide As Boolean)
        If Not (_ActiveDialog Is Nothing) Then
            If Hide Then
                _ActiveDialog.Hide()
            Else
                If ToolSteps.ShowDialog Then
                    _ActiveDialog.Show()
                    If _DialogFloating Then
                        _ActiveDialog.TopMost = True
                        _ActiveDialog.TopMost = False
                    End If
                Else
                    _ActiveDialog.Hide()
                End If
            End If
        End If
    End Sub
End Class
