' Collects model information for the active Solid Edge document and, when it is an assembly, for
' the components found by walking its occurrence tree. Each model is stored once in ElementDict
' under its file key. Draft documents are then looked up for each model, and one display row is
' built per draft. SetTopDocument must run first, because it creates ElementDict and TopInfo;
' ReadAssemblyElements and the visibility pass both drive the shared AsmParser, and each replaces
' the parser's callbacks before it traverses. Progress is reported through the three events as the
' traversal enters and leaves branches.
Imports SolidEdgeAssembly_VALRETIA
Imports SolidEdgePart_VALRETIA
Imports SolidEdgeFramework_VALRETIA
Imports VALRETIA.SETool.DrawingFinder.SolidEdge.Model

Friend Class ElementData

    ''' <summary>
    ''' Copied into the parser's MaxLevel by both ReadAssemblyElements and
    ''' ChangeOccurrenceVisibility, so it must be set before either is called.
    ''' </summary>
    Friend MaximalAsmLevelToRead As Integer

    ' **********************************
    ' Zu prüfendes Dokument
    ' **********************************
    Private _TopDocument As SolidEdgeFramework_VALRETIA.SolidEdgeDocument
    ''' <summary>
    ''' Set by SetTopDocument from the active document's type, and only in the branch for that type.
    ''' </summary>
    Private _IsAssembly As Boolean
    Private _IsPart As Boolean
    Private _IsSheetmetal As Boolean
    ''' <summary>
    ''' Only an assembly top document can set this; part and sheet metal documents leave it False.
    ''' </summary>
    Private _IsInplaceActivated As Boolean = False
    ''' <summary>
    ''' Filled from the parser after the read traversal, together with _AllLevelsParsed.
    ''' </summary>
    Private _ParsedAssemblyLevels As Integer
    Private _AllLevelsParsed As Boolean

    ' ********************************
    ' Results
    ' Top document
    Friend TopInfo As BaseModelInfo

    ' Dictionary of all Modelinfo, key = keyfield
    Friend ElementDict As Dictionary(Of String, BaseModelInfo)

    ' local copy of names instead of asking local resource
    Friend StandardElementDisplayName As String = ""
    ''' <summary>
    ''' Passed with StandardElementDisplayName to the factory in SetTopDocument, so both must be
    ''' filled before that call.
    ''' </summary>
    Friend SEStatusNames As New List(Of String)
    '   **************************************
    '   progress events
    Public Event StartProgress(ByVal Message As String, ByVal UpperLimit As Integer)
    ''' <summary>
    ''' Raised when a branch has been fully traversed, with the same message and limit that
    ''' StartProgress used for that branch.
    ''' </summary>
    Public Event RestoreProgress(ByVal Message As String, ByVal UpperLimit As Integer)
    Public Event IncrementProgress(ByVal Val As Integer)

    ' *************************************
    ' Infofactory
    Private MInfoFactory As ModelInfoFactory = Nothing

    ''' <summary>
    ''' One parser instance serves both the reading pass and the visibility pass, which is why each
    ''' pass clears and re-registers the delegates.
    ''' </summary>
    Private AsmParser As New SEAssemblyParser

    ''' <summary>
    ''' Holds the tag list for the DelShowHide callbacks while the visibility traversal runs.
    ''' </summary>
    Private ShowHideElements As List(Of String)

    ''' <summary>
    ''' Kept private so that every instance goes through the options constructor and MInfoFactory is
    ''' never Nothing.
    ''' </summary>
    Private Sub New()
    End Sub
    Public Sub New(ByVal myOptions As MyProgramOptions, ByVal myNLS As VALRETIA.Framework.Text.NLS)
        MInfoFactory = New ModelInfoFactory(myOptions.GlobalConfig, myNLS)
    End Sub

    ' *********************************************************************
    ' define top Document and all other elements in dictionary
    ' *********************************************************************
    Public ReadOnly Property TopDocument() As SolidEdgeFramework_VALRETIA.SolidEdgeDocument
        Get
            Return _TopDocument
        End Get
    End Property
    Public ReadOnly Property TopIsAssembly() As Boolean
        Get
            Return _IsAssembly
        End Get
    End Property
    Public ReadOnly Property TopIsPartDoc() As Boolean
        Get
            Return _IsPart
        End Get
    End Property
    Public ReadOnly Property TopIsSheetMetalDoc() As Boolean
        Get
            Return _IsSheetmetal
        End Get
    End Property
    Public ReadOnly Property DocumentIsInplaceActivated() As Boolean
        Get
            Return _IsInplaceActivated
        End Get
    End Property
    Public ReadOnly Property ParsedAssemblyLevels() As Integer
        Get
            Return _ParsedAssemblyLevels
        End Get
    End Property
    Public ReadOnly Property AllLevelsParsed() As Boolean
        Get
            Return _AllLevelsParsed
        End Get
    End Property

    ''' <summary>
    ''' Records the active document and builds TopInfo for it. Parts and sheet metal documents are
    ''' complete after this call, while assemblies need ReadAssemblyElements.
    ''' </summary>
    Friend Sub SetTopDocument(ByVal SEAppl As SolidEdgeFramework_VALRETIA.Application, ByVal SEMainVersion As Integer, ByVal MMode As ModelInfoFactory.EManagedMode)
        Dim asmDoc As SolidEdgeAssembly_VALRETIA.AssemblyDocument

        ' A new dictionary on each call drops the results of any earlier top document.
        ElementDict = New Dictionary(Of String, BaseModelInfo)
        _TopDocument = TryCast(SEAppl.ActiveDocument, SolidEdgeFramework_VALRETIA.SolidEdgeDocument)
        _IsInplaceActivated = False

        MInfoFactory.SEMainVersion = SEMainVersion
        MInfoFactory.MgmMode = MMode
        ' The factory receives the localized names before it builds any model info below.
        MInfoFactory.SetL10NStrings(StandardElementDisplayName, SEStatusNames)

        ' For an assembly, TopInfo is created but neither added to ElementDict nor searched for
        ' drafts here; ReadAssemblyElements does both for every model, including the top.
        If SEAppl.ActiveDocument.Type = SolidEdgeFramework_VALRETIA.DocumentTypeConstants.igAssemblyDocument Then
            _IsAssembly = True
            asmDoc = TryCast(SEAppl.ActiveDocument, SolidEdgeAssembly_VALRETIA.AssemblyDocument)

            If asmDoc IsNot Nothing Then
                TopInfo = MInfoFactory.GetModelInfo(asmDoc)
                _IsInplaceActivated = asmDoc.InPlaceActivated
            End If
        Else
            If SEAppl.ActiveDocument.Type = SolidEdgeFramework_VALRETIA.DocumentTypeConstants.igPartDocument Then
                _IsPart = True
                ' A single part has no tree to walk, so its drafts are searched and its entry is
                ' stored straight away.
                TopInfo = MInfoFactory.GetModelInfo(TryCast(SEAppl.ActiveDocument, SolidEdgePart_VALRETIA.PartDocument))
                TopInfo.FindDraftDocuments(SEAppl)
                ElementDict.Add(TopInfo.ModelFile.Key, TopInfo)
            Else
                If SEAppl.ActiveDocument.Type = SolidEdgeFramework_VALRETIA.DocumentTypeConstants.igSheetMetalDocument Then
                    _IsSheetmetal = True
                    TopInfo = MInfoFactory.GetModelInfo(TryCast(SEAppl.ActiveDocument, SolidEdgePart_VALRETIA.SheetMetalDocument))
                    TopInfo.FindDraftDocuments(SEAppl)
                    ElementDict.Add(TopInfo.ModelFile.Key, TopInfo)
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Walks the top assembly, collects one entry per distinct model, then searches drafts for all
    ''' entries. Returns the entry count, or 0 when SetTopDocument produced no TopInfo.
    ''' </summary>
    Friend Function ReadAssemblyElements(ByVal SEAppl As SolidEdgeFramework_VALRETIA.Application) As Integer
        Dim Result As Integer

        ' Clearing and then re-adding the top entry lets repeated calls start from just the top
        ' model.
        ElementDict.Clear()
        If TopInfo IsNot Nothing Then
            ElementDict.Add(TopInfo.ModelFile.Key, TopInfo)

            AsmParser.ParserOptions.SEVersion = 224
            AsmParser.ParserOptions.VisitEachNode = False
            AsmParser.ParserOptions.AllowOccurrenceOverrides = False
            AsmParser.ParserOptions.OverrideHigherLevelExclusion = False
            AsmParser.ParserOptions.MaxLevel = MaximalAsmLevelToRead
            ' Drops the show/hide delegates that ChangeOccurrenceVisibility may have left
            ' registered.
            AsmParser.ClearAllDelegates()
            AsmParser.AddLeafObjDelegate(AddressOf AddLeafToElementDictDelegate)
            AsmParser.AddPreBranchObjDelegate(AddressOf AddBranchToElementDictDelegate)
            AsmParser.AddPostBranchObjDelegate(AddressOf EndBranchDelegate)
            ' During this call the delegates below fill ElementDict and raise the per-branch
            ' progress events.
            AsmParser.TraverseAssembly(TopDocument)
            _AllLevelsParsed = AsmParser.AllLevelsParsed
            _ParsedAssemblyLevels = AsmParser.MaximalLevelCount

            ' The limit equals the number of entries, matching the single IncrementProgress per
            ' entry in the loop below.
            RaiseEvent StartProgress(VALRETIATool.ToolNls.NLTranslate("Cmd1", "SummaryStart"), ElementDict.Count)

            For Each ThisInfo As BaseModelInfo In ElementDict.Values
                RaiseEvent IncrementProgress(1)
                ThisInfo.FindDraftDocuments(SEAppl)
            Next

            ' The count includes the top assembly; a top with three distinct component models
            ' returns 4.
            Result = ElementDict.Values.Count
        Else
            Result = 0
        End If

        Return Result
    End Function

    ''' <summary>
    ''' Builds one row per draft of each model that ModelFilter does not exclude. A model with three
    ''' drafts gives rows with indices 0, 1 and 2, and a model with none still gives one row with
    ''' index 0.
    ''' </summary>
    Friend Function GenerateDisplayList() As List(Of DisplayModelInfo)
        Dim DList As New List(Of DisplayModelInfo)

        For Each ThisInfo As BaseModelInfo In ElementDict.Values
            If ModelFilter.FilterThisElement(ThisInfo) Then
                Continue For
            End If

            If ThisInfo.DependentFiles.Count > 0 Then
                For i As Integer = 0 To ThisInfo.DependentFiles.Count - 1
                    DList.Add(New DisplayModelInfo(ThisInfo, i))
                Next
            Else
                DList.Add(New DisplayModelInfo(ThisInfo, 0))
            End If
        Next

        Return DList
    End Function

    ''' <summary>
    ''' Its negation is passed to GetModelInfo as the third argument when occurrence models are
    ''' read.
    ''' </summary>
    Friend DoNotActivateOccurences As Boolean = True

    ''' <summary>
    ''' Returns True only for Unmanaged or BuildIn mode, a level limit of 1 and an active assembly
    ''' with more than 50 top-level occurrences. With 51 it returns True, with 50 False. An error
    ''' while reading the count also gives False. In every case it first sets
    ''' DoNotActivateOccurences to False.
    ''' </summary>
    Friend Function CheckPerformanceLimit(ByVal SEAppl As SolidEdgeFramework_VALRETIA.Application, ByVal ManagedMode As ModelInfoFactory.EManagedMode, ByVal MaxLevelsToRead As Integer) As Boolean

        DoNotActivateOccurences = False
        If ManagedMode = ModelInfoFactory.EManagedMode.Unmanaged Or ManagedMode = ModelInfoFactory.EManagedMode.BuildIn Then
            ' für nicht- oder built-in Versionen
            ' Überschreiten der Anzahl der Komponenten?
            If MaxLevelsToRead = 1 AndAlso SEAppl.ActiveDocumentType = SolidEdgeFramework_VALRETIA.DocumentTypeConstants.igAssemblyDocument Then
                Try
                    If CType(SEAppl.ActiveDocument, SolidEdgeAssembly_VALRETIA.AssemblyDocument).Occurrences.Count > 50 Then
                        ' yes, now ask
                        Return True
                    End If
                Catch ex As Exception
                End Try
            End If
        End If

        ' normal treatment
        Return False

    End Function

    ''' <summary>
    ''' Sums the drafts of all entries; models without drafts add 0, so this can be smaller than the
    ''' number of rows from GenerateDisplayList.
    ''' </summary>
    Friend Function GetDraftCount() As Integer
        Dim DraftCount As Integer = 0

        For Each ThisElement As KeyValuePair(Of String, BaseModelInfo) In ElementDict
            DraftCount += ThisElement.Value.DependentFiles.Count
        Next
        Return DraftCount
    End Function

    ''' <summary>
    ''' Shows the occurrences whose keys are in SelectedTags and hides all others. A Nothing or
    ''' empty list leaves every occurrence unchanged and runs no traversal.
    ''' </summary>
    Friend Sub ChangeOccurrenceVisibility(ByVal SelectedTags As List(Of String))

        ' The list is kept by reference, and ShowAllParents adds parent keys to it, so the
        ' caller's list can grow.
        ShowHideElements = SelectedTags

        If ShowHideElements IsNot Nothing AndAlso ShowHideElements.Count > 0 Then
            AsmParser.ClearAllDelegates()
            AsmParser.AddLeafObjDelegate(AddressOf DelShowHide)
            ' The same callback is registered for leaves and for branch ends, so assemblies and
            ' parts get the same show/hide treatment.
            AsmParser.AddPostBranchObjDelegate(AddressOf DelShowHide)
            AsmParser.ParserOptions.VisitEachNode = True
            AsmParser.ParserOptions.MaxLevel = MaximalAsmLevelToRead
            AsmParser.TraverseAssembly(TopDocument)
        End If

    End Sub

    ''' <summary>
    ''' Returns Nothing when the row's key is not in ElementDict, because the lookup exception is
    ''' swallowed.
    ''' </summary>
    Friend Function GetModelByDisplayInfo(ByVal ListObject As DisplayModelInfo) As BaseModelInfo
        Dim Result As BaseModelInfo = Nothing

        Try
            Result = ElementDict(ListObject.ModelFile.Key)
        Catch ex As Exception
            ' leave nothing
        End Try

        Return Result
    End Function

    ''' <summary>
    ''' Returns the draft at the row's DraftIndex. For a model without drafts the row index 0 is out
    ''' of range, so the swallowed exception leaves Nothing.
    ''' </summary>
    Friend Function GetDependentModelByDisplayInfo(ByVal ListObject As DisplayModelInfo) As BaseFileInfo
        Dim CurModel As BaseModelInfo
        Dim Result As BaseFileInfo = Nothing

        Try
            CurModel = ElementDict(ListObject.ModelFile.Key)
            If ListObject.DraftIndex >= 0 Then
                Result = CurModel.DependentFiles.Item(ListObject.DraftIndex)
            End If
        Catch ex As Exception
            ' leave nothing
        End Try

        Return Result
    End Function

    ''' <summary>
    ''' Records the assembly itself through the leaf delegate, then opens a new progress scope sized
    ''' by its child count.
    ''' </summary>
    Private Function AddBranchToElementDictDelegate(ByVal OccNodeInfo As OccurrenceNodeInfo, ByVal OccObj As SolidEdgeAssembly_VALRETIA.Occurrence, ByVal SubOccObj As SolidEdgeAssembly_VALRETIA.SubOccurrence, ByVal FirstTime As Boolean) As Boolean

        AddLeafToElementDictDelegate(OccNodeInfo, OccObj, SubOccObj, FirstTime)
        RaiseEvent StartProgress(VALRETIATool.ToolNls.NLTranslate("Cmd1", "SummaryStartAsm", OccNodeInfo.Name, OccNodeInfo.AsmLevel, OccNodeInfo.ChildrenCount), OccNodeInfo.ChildrenCount)
        Return False

    End Function

    ''' <summary>
    ''' Closes the progress scope opened for the branch in AddBranchToElementDictDelegate.
    ''' </summary>
    Private Function EndBranchDelegate(ByVal OccNodeInfo As OccurrenceNodeInfo, ByVal OccObj As SolidEdgeAssembly_VALRETIA.Occurrence, ByVal SubOccObj As SolidEdgeAssembly_VALRETIA.SubOccurrence, ByVal FirstTime As Boolean) As Boolean

        RaiseEvent RestoreProgress(VALRETIATool.ToolNls.NLTranslate("Cmd1", "SummaryStartAsm", OccNodeInfo.Name, OccNodeInfo.AsmLevel, OccNodeInfo.ChildrenCount), OccNodeInfo.ChildrenCount)
        Return False

    End Function

    ''' <summary>
    ''' Adds progress for every real occurrence, but builds model info only on the first visit of a
    ''' model. Internal components and occurrences with body overrides get no entry.
    ''' </summary>
    Private Function AddLeafToElementDictDelegate(ByVal OccNodeInfo As OccurrenceNodeInfo, ByVal OccObj As SolidEdgeAssembly_VALRETIA.Occurrence, ByVal SubOccObj As SolidEdgeAssembly_VALRETIA.SubOccurrence, FirstTime As Boolean) As Boolean
        Dim CurModel As BaseModelInfo = Nothing

        ' A node with neither object adds no progress step.
        If OccObj IsNot Nothing Or SubOccObj IsNot Nothing Then
            RaiseEvent IncrementProgress(1)
        End If

        If FirstTime Then
            ' only read each model once
            If OccObj IsNot Nothing Then
                If Not (OccObj.IsInternalComponent Or OccObj.HasBodyOverride) Then
                    CurModel = MInfoFactory.GetModelInfo(OccObj, OccNodeInfo, Not DoNotActivateOccurences)
                End If
            Else
                If SubOccObj IsNot Nothing Then
                    ' no internal components and no body overrides
                    If Not SubOccObj.IsInternalComponent And Not SubOccObj.HasBodyOverride Then
                        CurModel = MInfoFactory.GetModelInfo(SubOccObj, OccNodeInfo, Not DoNotActivateOccurences)
                    End If
                End If
            End If

            ' CurModel stays Nothing for skipped components, so only real models reach
            ' ElementDict.
            If CurModel IsNot Nothing Then
                ElementDict.Add(CurModel.ModelFile.Key, CurModel)
            End If
        End If

        Return True

    End Function

    ''' <summary>
    ''' Dispatches to the ShowHide overload that matches the kind of node being visited.
    ''' </summary>
    Private Function DelShowHide(ByVal occInfo As OccurrenceNodeInfo, ByVal occ As SolidEdgeAssembly_VALRETIA.Occurrence, ByVal subOcc As SolidEdgeAssembly_VALRETIA.SubOccurrence, ByVal first As Boolean) As Boolean
        RaiseEvent IncrementProgress(1)

        If occ IsNot Nothing Then
            ShowHide(occ, occInfo, ShowHideElements)
        ElseIf subOcc IsNot Nothing Then
            ShowHide(subOcc, occInfo, ShowHideElements)
        End If
        Return True
    End Function

    ''' <summary>
    ''' Handles a top-level occurrence. If its key is listed it is made visible; if it is also an
    ''' assembly and none of its direct children are listed, all its direct children are shown so
    ''' that the assembly appears whole. Unlisted occurrences are hidden.
    ''' </summary>
    Private Sub ShowHide(ByVal ThisOccurrence As SolidEdgeAssembly_VALRETIA.Occurrence, ByVal occInfo As OccurrenceNodeInfo, ByVal VisibleList As List(Of String))

        If VisibleList.Contains(occInfo.Key) Then
            ' to be visible or to stay when treating a new model
            If Not ThisOccurrence.Visible Then
                ' not visible yet, make it visible
                ThisOccurrence.Visible = True
            End If

            If occInfo.IsAssembly Then
                If Not IsAnyChildInVisibleList(occInfo, VisibleList) Then
                    ' show all children before returning
                    If occInfo.AsmLevel = 1 Then
                        ' A level 1 node resolves to an Occurrence and a deeper one to a
                        ' SubOccurrence, and the cast selects the matching ShowAllChildrenParts
                        ' overload.
                        ShowAllChildrenParts(CType(occInfo.GetOccObject(ThisOccurrence.TopLevelDocument), SolidEdgeAssembly_VALRETIA.Occurrence))
                    Else
                        ShowAllChildrenParts(CType(occInfo.GetOccObject(ThisOccurrence.TopLevelDocument), SolidEdgeAssembly_VALRETIA.SubOccurrence))
                    End If
                End If
            End If

        Else
            ' make invisible, if not so already
            If ThisOccurrence.Visible Then
                ThisOccurrence.Visible = False
            End If
        End If

    End Sub

    ''' <summary>
    ''' Does the same as the Occurrence overload for nested nodes, and also makes every ancestor
    ''' visible so that a listed part deep in the tree is not hidden by a hidden parent.
    ''' </summary>
    Private Sub ShowHide(ByVal ThisOccurrence As SolidEdgeAssembly_VALRETIA.SubOccurrence, ByVal occInfo As OccurrenceNodeInfo, ByVal VisibleList As List(Of String))

        If VisibleList.Contains(occInfo.Key) Then
            ' to be visible or to stay when treating a new model
            If Not ThisOccurrence.Visible Then
                ' not visible yet, make it visible
                ThisOccurrence.Visible = True
            End If

            ' show all parents, if not visible yet
            ShowAllParents(ThisOccurrence.TopLevelDocument, occInfo, VisibleList)

            ' The same rule applies here: an assembly with no listed direct child shows all of its
            ' direct children.
            If occInfo.IsAssembly Then
                If Not IsAnyChildInVisibleList(occInfo, VisibleList) Then
                    ' show all children before returning
                    If occInfo.AsmLevel = 1 Then
                        ShowAllChildrenParts(CType(occInfo.GetOccObject(ThisOccurrence.TopLevelDocument), SolidEdgeAssembly_VALRETIA.Occurrence))
                    Else
                        ShowAllChildrenParts(CType(occInfo.GetOccObject(ThisOccurrence.TopLevelDocument), SolidEdgeAssembly_VALRETIA.SubOccurrence))
                    End If
                End If
            End If

        Else
            ' make invisible, if not so already
            If ThisOccurrence.Visible Then
                ThisOccurrence.Visible = False
            End If
        End If

    End Sub

    ''' <summary>
    ''' Checks only the direct children's keys, not deeper descendants.
    ''' </summary>
    Private Function IsAnyChildInVisibleList(ByVal occInfo As OccurrenceNodeInfo, ByVal VisibleList As List(Of String)) As Boolean

        For Each keyChild As KeyValuePair(Of String, OccurrenceNodeInfo) In occInfo.Children
            If VisibleList.Contains(keyChild.Key) Then
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Shows only the direct sub-occurrences; deeper levels keep their current visibility.
    ''' </summary>
    Private Sub ShowAllChildrenParts(ByVal Occ As SolidEdgeAssembly_VALRETIA.Occurrence)

        For Each SubOcc As SolidEdgeAssembly_VALRETIA.SubOccurrence In Occ.SubOccurrences
            SubOcc.Visible = True
        Next

    End Sub

    Private Sub ShowAllChildrenParts(ByVal Occ As SolidEdgeAssembly_VALRETIA.SubOccurrence)

        For Each SubOcc As SolidEdgeAssembly_VALRETIA.SubOccurrence In Occ.SubOccurrences
            SubOcc.Visible = True
        Next

    End Sub

    ''' <summary>
    ''' Walks up the tree. Each parent not yet listed is added to VisibleList and made visible, and
    ''' recursion stops at a level 1 parent. For a listed node at level 3, its level 2 parent is
    ''' added and shown as a SubOccurrence, then its level 1 parent as an Occurrence.
    ''' </summary>
    Private Sub ShowAllParents(ByVal AsmDoc As SolidEdgeAssembly_VALRETIA.AssemblyDocument, ByVal occInfo As OccurrenceNodeInfo, ByVal VisibleList As List(Of String))

        ' Adding the parent's key means that when ShowHide later handles that parent, the parent
        ' counts as listed and stays visible. Because one of its children is listed, its other
        ' children are not all shown.
        If Not VisibleList.Contains(occInfo.Parent.Key) Then

            ' add parent to visible list
            VisibleList.Add(occInfo.Parent.Key)

            ' make occurence visible
            Dim Occ As Object = occInfo.Parent.GetOccObject(AsmDoc)
            If occInfo.Parent.AsmLevel = 1 Then
                CType(Occ, SolidEdgeAssembly_VALRETIA.Occurrence).Visible = True
            Else
                CType(Occ, SolidEdgeAssembly_VALRETIA.SubOccurrence).Visible = True
            End If
        End If

        ' A level 1 parent is top-level, so there is nothing above it to show.
        If occInfo.Parent.AsmLevel > 1 Then
            ShowAllParents(AsmDoc, occInfo.Parent, VisibleList)
        End If

    End Sub

End Class
