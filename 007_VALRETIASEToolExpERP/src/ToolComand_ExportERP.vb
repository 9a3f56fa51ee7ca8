' Implements the export step of the command. InitStepDelegates registers SwitchToStep as the step
' controller's switch function, and any switch to a step above zero runs one export of the active
' document and then tells the controller to abort. The export checks the global preferences,
' optionally rereads them and picks a path by document type; for a draft it follows the first
' view's model link to its model document. TransferSEModel builds the parser from the transfer and
' output options, wraps the document as the top element, hands everything to TransferHandler, and
' reports the result in message boxes and the log.
Imports Solidedge_VALRETIA
Imports SolidEdgeConst_VALRETIA = Solidedge_VALRETIA.SolidEdgeFramework_VALRETIA.SolidEdgeConstants_VALRETIA

Friend Class ToolComand_ExportERP

    Private Shared _logger As log4net.ILog = log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)

    Public Shared Sub InitStepDelegates(StepController As CmdStepController)
        StepController.DelSwitchFunction = AddressOf SwitchToStep
    End Sub

    ''' <summary>
    ''' Step 0 and negative steps do nothing and return Continue. Every positive step returns Abort,
    ''' whether or not an export ran, so the command ends after one attempt.
    ''' </summary>
    Public Shared Function SwitchToStep(StepController As CmdStepController, NewStep As Integer, AddStatusMessage As String) As CmdStepController.EStateResult
        Dim eResult As CmdStepController.EStateResult = CmdStepController.EStateResult.Continue

        If NewStep > 0 Then
            ' Without valid global preferences the export is refused, and the stored error text is
            ' shown under the localized header.
            If Not VALRETIATool.MyOptions.HasGlobalPrefs Then
                MsgBox(VALRETIATool.MyNls.GetNLString("Preferences.NoPreferenceFile") & vbCrLf & VALRETIATool.MyOptions.GlobalPrefsError)
            Else

                ' When RereadPreferences is set, the global file is loaded again before each
                ' export; RereadGlobal rereads only if the last load was valid.
                If VALRETIATool.MyOptions.PrefsOutput.RereadPreferences Then
                    VALRETIATool.MyOptions.RereadGlobal()
                End If

                StepController.UserPrompt = AddStatusMessage & VALRETIATool.MyNls.GetNLString("Parse.DoParse")

                _logger.Info(String.Format("Start Transfer: {0}", VALRETIATool.SEApplication.ActiveDocument.Name))
                ' Assemblies and drafts are always exported; parts and sheet metal only when node
                ' output is on; any other document type is only logged, with no export.
                If VALRETIATool.SEApplication.ActiveDocumentType = SolidEdgeFramework_VALRETIA.DocumentTypeConstants.igAssemblyDocument Then
                    ToolBase.SetStatusBar(VALRETIATool.SEApplication, StepController.UserPrompt)
                    TransferSEModel(VALRETIATool.SEApplication.ActiveDocument)
                ElseIf VALRETIATool.SEApplication.ActiveDocumentType = SolidEdgeFramework_VALRETIA.DocumentTypeConstants.igPartDocument Then
                    If VALRETIATool.MyOptions.PrefsOutput.DoNodeOutput Then
                        ToolBase.SetStatusBar(VALRETIATool.SEApplication, StepController.UserPrompt)
                        TransferSEModel(VALRETIATool.SEApplication.ActiveDocument)
                    End If
                ElseIf VALRETIATool.SEApplication.ActiveDocumentType = SolidEdgeFramework_VALRETIA.DocumentTypeConstants.igSheetMetalDocument Then
                    If VALRETIATool.MyOptions.PrefsOutput.DoNodeOutput Then
                        ToolBase.SetStatusBar(VALRETIATool.SEApplication, StepController.UserPrompt)
                        TransferSEModel(VALRETIATool.SEApplication.ActiveDocument)
                    End If
                ElseIf VALRETIATool.SEApplication.ActiveDocumentType = SolidEdgeFramework_VALRETIA.DocumentTypeConstants.igDraftDocument Then
                    ToolBase.SetStatusBar(VALRETIATool.SEApplication, StepController.UserPrompt)
                    TransferSEDraft(VALRETIATool.SEApplication.ActiveDocument)
                End If
            End If
            eResult = CmdStepController.EStateResult.Abort
        End If

        Return eResult

    End Function

    ''' <summary>
    ''' Sets up the parser and formatter, stops on a configuration error, wraps the document as the
    ''' top element, stops if its model type is Undefined, and otherwise runs the transfer and
    ''' reports the outcome.
    ''' </summary>
    Private Shared Sub TransferSEModel(Doc As SolidEdgeFramework_VALRETIA.SolidEdgeDocument)
        Dim oSEFormatter As New ValueFormater
        SEModelParser.Locals = VALRETIATool.MyNls
        Dim TheTransfer As New SEModelParser(VALRETIATool.MyOptions.PrefsTransfer, VALRETIATool.MyOptions.PrefsOutput, oSEFormatter)

        ' Without UseCurrentCulture the parser keeps the FormatProvider it was constructed with.
        If VALRETIATool.MyOptions.PrefsOutput.UseCurrentCulture = True Then
            TheTransfer.FormatProvider = System.Globalization.CultureInfo.CurrentCulture
        End If

        ' Error text right after construction is treated as a configuration problem: the message
        ' shows the global file name and the text, and nothing is exported.
        If TheTransfer.ErrText IsNot "" Then
            MsgBox(VALRETIATool.MyNls.GetNLString("Preferences.Configuration", VALRETIATool.MyOptions.GlobalPrefsFilename) & vbCrLf & TheTransfer.ErrText)
            Exit Sub
        End If

        Dim TheOutput As New OutputFormatter(VALRETIATool.MyOptions.PrefsTransfer.AllowMultipleRevisions, VALRETIATool.MyOptions.PrefsOutput.DoNodeOutput)

        DrawingFinder.SolidEdge.Model.OccurrenceDocumentInfo.CollectSEOccDocuments = True
        Dim TopElementInfo As DrawingFinder.SolidEdge.Model.OccurrenceDocumentInfo = Nothing
        ' Assembly, part and sheet metal documents are wrapped through their typed constructors;
        ' any other type gets the parameterless info object.
        Select Case Doc.Type
            Case SolidEdgeFramework_VALRETIA.DocumentTypeConstants.igAssemblyDocument
                TopElementInfo = New DrawingFinder.SolidEdge.Model.OccurrenceDocumentInfo(CType(Doc, SolidEdgeAssembly_VALRETIA.AssemblyDocument))
            Case SolidEdgeFramework_VALRETIA.DocumentTypeConstants.igPartDocument
                TopElementInfo = New DrawingFinder.SolidEdge.Model.OccurrenceDocumentInfo(CType(Doc, SolidEdgePart_VALRETIA.PartDocument))
            Case SolidEdgeFramework_VALRETIA.DocumentTypeConstants.igSheetMetalDocument
                TopElementInfo = New DrawingFinder.SolidEdge.Model.OccurrenceDocumentInfo(CType(Doc, SolidEdgePart_VALRETIA.SheetMetalDocument))
            Case Else

                TopElementInfo = New DrawingFinder.SolidEdge.Model.OccurrenceDocumentInfo()
        End Select


        TheTransfer.TopElement = New SETransferElement(TopElementInfo, TheTransfer.TConfig, oSEFormatter)

        ' An Undefined model type stops the export before TransferHandler runs.
        If CType(TheTransfer.TopElement, SETransferElement).ModelType = SETransferElement.ESEModelType.Undefined Then
            MsgBox(VALRETIATool.MyNls.GetNLString("Output.ParserUndefinedTopElement", TheTransfer.ErrText))
            _logger.Error(VALRETIATool.MyNls.GetNLString("Output.ParserUndefinedTopElement", TheTransfer.ErrText))
        Else
            Dim TheHandler As New TransferHandler
            If TheHandler.DoTransfer(TheTransfer, VALRETIATool.MyOptions.PrefsOutput, TheOutput) Then
                ' A successful transfer that collected neither elements nor unique assembly
                ' elements is still reported as an error. Otherwise the ready message, if enabled,
                ' shows the top element ID and both counts, for example 12 elements and 3 unique
                ' assemblies.
                If TheTransfer.ElementList.Count = 0 And TheTransfer.UniqueAsmElementList.Count = 0 Then
                    MsgBox(VALRETIATool.MyNls.GetNLString("Output.TransferNoFiles", TheTransfer.TopElement.ID), MsgBoxStyle.Critical)
                    _logger.Error(VALRETIATool.MyNls.GetNLString("Output.TransferNoFiles", TheTransfer.TopElement.ID))
                ElseIf VALRETIATool.MyOptions.PrefsOutput.ShowReadyMessage Then
                    MsgBox(VALRETIATool.MyNls.GetNLString("Output.TransferOK", TheTransfer.TopElement.ID, TheTransfer.ElementList.Count.ToString, TheTransfer.UniqueAsmElementList.Count.ToString))
                End If
            Else
                ' A failed transfer with empty ErrText shows and logs nothing.
                If Not String.IsNullOrEmpty(TheTransfer.ErrText) Then
                    MsgBox(VALRETIATool.MyNls.GetNLString("Output.TransferError", TheTransfer.ErrText))
                    _logger.Error(VALRETIATool.MyNls.GetNLString("Output.TransferError", TheTransfer.ErrText))
                End If

            End If

        End If

    End Sub

    ''' <summary>
    ''' The active SE document is a Draft.
    ''' First we have to get the Model link and Assembly from this
    ''' And then do the normal asembly (or part, sheetmetal) transfer
    ''' </summary>
    Private Shared Sub TransferSEDraft(Doc As SolidEdgeDraft_VALRETIA.DraftDocument)

        Dim ZSheet As SolidEdgeDraft_VALRETIA.Sheet = Nothing
        Dim ZViews As SolidEdgeDraft_VALRETIA.DrawingViews = Nothing
        Dim ZView As SolidEdgeDraft_VALRETIA.DrawingView = Nothing
        Dim ZModelLink As SolidEdgeDraft_VALRETIA.ModelLink = Nothing

        Try
            ' Only the first drawing view of the active sheet is used (the collection is 1-based);
            ' other views and sheets are ignored.
            ZSheet = Doc.ActiveSheet
            ZViews = ZSheet.DrawingViews

            If ZViews.Count > 0 Then
                ZView = ZViews.Item(1)
                Try
                    ' A view without a model link either throws here or yields Nothing; both leave
                    ' ZModelLink as Nothing and lead to the no-model message.
                    ZModelLink = CType(ZView.ModelLink, SolidEdgeDraft_VALRETIA.ModelLink)
                Catch
                End Try
                If ZModelLink IsNot Nothing Then
                    ' The linked model goes through the same path as an open model, so the
                    ' node-output rule that SwitchToStep applies to parts and sheet metal does not
                    ' apply here.
                    TransferSEModel(ZModelLink.ModelDocument)

                Else
                    MsgBox(VALRETIATool.MyNls.GetNLString("Parse.ErrNoModelInDraft"), MsgBoxStyle.Exclamation, VALRETIATool.MyNls.GetNLString("VALRETIATool.ToolName"))
                    _logger.Error(VALRETIATool.MyNls.GetNLString("Parse.ErrNoModelInDraft"))
                End If

            Else
                MsgBox(VALRETIATool.MyNls.GetNLString("Parse.ErrNoViewInDraft"), MsgBoxStyle.Exclamation, VALRETIATool.MyNls.GetNLString("VALRETIATool.ToolName"))
                _logger.Error(VALRETIATool.MyNls.GetNLString("Parse.ErrNoViewInDraft"))
            End If

        Catch
            ' A failure anywhere else, such as while reading the sheet or its views, ends in the
            ' general no-model-file message.
            MsgBox(VALRETIATool.MyNls.GetNLString("Parse.ErrNoModelFileForDraft"), MsgBoxStyle.Exclamation, VALRETIATool.MyNls.GetNLString("VALRETIATool.ToolName"))
            _logger.Error(VALRETIATool.MyNls.GetNLString("Parse.ErrNoModelFileForDraft"))
        End Try

        ' The COM objects are released after the Try, in reverse order of acquisition, also after
        ' an error; ReleaseCOM skips any that are still Nothing.
        ReleaseCOM(ZModelLink)
        ReleaseCOM(ZView)
        ReleaseCOM(ZViews)
        ReleaseCOM(ZSheet)

    End Sub

End Class
