''' <summary>
''' The behaviour of the Drawing Finder command: it shows ModelsAndDrafts, which reads the active document, and waits
''' until the dialog closes or opens the checked drafts; the dialog's place is kept in the user's options.
''' </summary>
Friend Class ToolBehavior_ModelsAndDrafts
    Inherits StandardCommandBehavior

    ''' <summary>
    ''' The command's steps, handed to the behavior handler as a type by StepStatesType; STEP_Idle
    ''' comes first, so its value is 0 and ShowForm's is 1.
    ''' </summary>
    Friend Enum ECommandStepStates
        STEP_Idle
        ShowForm
    End Enum

    Public Overrides ReadOnly Property StepStatesType() As Type
        Get
            Return GetType(ECommandStepStates)
        End Get
    End Property

    ''' <summary>
    ''' The command goes straight to ShowForm, forced, with no idle step first.
    ''' </summary>
    Public Overrides Function InitStep(ByVal BHandler As BehaviorHandler) As BehaviorHandler.EStateResult
        Return BHandler.SwitchState(BehaviorHandler.ESwitchTransition.ESWITCH_FORCE, ECommandStepStates.ShowForm)
    End Function

    ''' <summary>
    ''' For ShowForm, dialog 0 (ModelsAndDrafts, the only dialog type ToolCommands adds) is shown
    ''' and ESTAY keeps the command running while it is open; any other step ends the command, and
    ''' SwitchToStep is left as it came.
    ''' </summary>
    Public Overrides Function SwitchFunction(ByVal BHandler As BehaviorHandler, ByVal NewStep As Integer, ByRef SwitchToStep As Integer) As BehaviorHandler.EStateResult
        If NewStep = ECommandStepStates.ShowForm Then
            BHandler.ActivateDialog(0)
            Return BehaviorHandler.EStateResult.ESTAY
        End If
        Return BehaviorHandler.EStateResult.ESTOP
    End Function

    ''' <summary>
    ''' The dialog takes the user's saved place and size, or 640 x 400 floating when no user file
    ''' was read; the cast fails unless the command's options are MyProgramOptions.
    ''' </summary>
    Public Overrides Sub InitDialog(ByVal CmdHandler As CommandHandler, ByVal DialogIndex As Integer)
        Dim config As ToolPrivateOptions = CType(CmdHandler.ToolOptions, MyProgramOptions).PrivateConfig
        With CmdHandler.Dialogs(DialogIndex)
            .DialogFloating = config.FormFloating
            .Left = config.Left
            .Top = config.Top
            .Width = config.Width
            .Height = config.Height
        End With
    End Sub

    ''' <summary>
    ''' The dialog's last place goes into the options in memory only; SaveMyUserChanges writes it to
    ''' the user's file.
    ''' </summary>
    Public Overrides Sub SaveDialog(ByVal CmdHandler As CommandHandler, ByVal DialogIndex As Integer, ByVal DialogInfo As IDialog.DialogDisplayInformation)
        Dim config As ToolPrivateOptions = CType(CmdHandler.ToolOptions, MyProgramOptions).PrivateConfig
        config.FormFloating = DialogInfo.DialogFloating
        config.Left = DialogInfo.Left
        config.Top = DialogInfo.Top
        config.Width = DialogInfo.Width
        config.Height = DialogInfo.Height
    End Sub

End Class
