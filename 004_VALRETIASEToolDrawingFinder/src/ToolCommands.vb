''' <summary>
''' The tool's command, Drawing Finder (command 0, its texts from the language file's section Cmd1): it shows
''' ModelsAndDrafts, in the environments of the documents the tool reads (part, sheet-metal part, assembly).
''' </summary>
Friend Class ToolCommands
    Inherits ToolCommandsBase

    Private Shared ReadOnly EnvironmentCatids() As String = {
        "{26618396-09D6-11d1-BA07-080036230602}",
        "{26618398-09D6-11D1-BA07-080036230602}",
        "{26618395-09D6-11d1-BA07-080036230602}"}

    Friend Sub New()
        Dim drawingFinder As New CommandDefinition(0)
        Dim rc As Integer
        With VALRETIATool.ToolNls
            drawingFinder.CommandText = .GetNLString(drawingFinder.CommandNLSSection & ".CmdText", rc)
            drawingFinder.CommandToolTip = .GetNLString(drawingFinder.CommandNLSSection & ".CmdToolTip", rc)
            drawingFinder.CommandGroup = .GetNLString(drawingFinder.CommandNLSSection & ".CmdGroup", rc)
            drawingFinder.CommandIcon = .GetNLString(drawingFinder.CommandNLSSection & ".CmdIcon", rc)
            drawingFinder.CommandStyle = .GetNLInt(drawingFinder.CommandNLSSection & ".CmdStyle", rc)
            drawingFinder.CommandStatusText = .GetNLString(drawingFinder.CommandNLSSection & ".CmdStatusText", rc)
        End With
        drawingFinder.Behavior = New ToolBehavior_ModelsAndDrafts
        drawingFinder.DialogTypes.Add(GetType(ModelsAndDrafts))
        drawingFinder.DoDialog = True
        _CommandDefinitions.Add(drawingFinder)

        For Each catid As String In EnvironmentCatids
            _Environments.Add(New EnvCommands With {.Catid = catid.ToLower(), .CommandIDs = New System.Collections.ObjectModel.Collection(Of Integer) From {0}})
        Next
    End Sub

    ''' <summary>
    ''' Starts the command with the tool's application, texts and options.
    ''' </summary>
    Friend Overloads Sub StartCommand(ByVal CmdIndex As Integer)
        StartCommand(CmdIndex, VALRETIATool.SEApplication, VALRETIATool.ToolNls, VALRETIATool.ToolOptions, False)
    End Sub

End Class
