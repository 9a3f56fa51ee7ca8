' Walks a Solid Edge assembly tree depth-first from a top AssemblyDocument. It builds one
' OccurrenceDocumentInfo per distinct file key and one OccurrenceNodeInfo per processed
' occurrence, and it calls caller-registered delegates before and after each subassembly and at
' each leaf. TraverseAssembly or GetAllAssemblyNodes first set static modes on
' OccurrenceDocumentInfo and OccurrenceNodeInfo plus this run's flags. StartTraverse then resets
' all results and recurses through TraverseOccurrences (top-level Occurrences or opened
' subdocuments) and TraverseSubOccurrenceList (SubOccurrences lists). For every item,
' AddToDocumentDictionary decides whether it is processed and whether its file key is seen for the
' first time; that flag drives the unique counts, the unique-assembly lists and whether a repeated
' subtree is walked again. Delegate results are merged by keeping the largest enum value, and the
' results stay readable through the properties until the next traversal clears them.
Imports System.Collections.Generic
Imports SolidEdgeAssembly_VALRETIA
Imports SolidEdgeFramework_VALRETIA
Imports SolidEdgePart_VALRETIA
Imports ToolBase = VALRETIA.SETool.DrawingFinder.SolidEdge.SETools.ToolBase

Namespace SolidEdge.Model
Class SEAssemblyParser
    ' Enums
    Public Enum EAsmParserDelegateResult
        ''' <summary>
        ''' Members are ordered by severity and the code compares them with &lt; and &gt;:
        ''' ContinueParse is 0, then SkipElement, then AbortParse. When several delegates run, the
        ''' largest result returned wins, so reordering these members changes which result prevails.
        ''' </summary>
        ContinueParse
        ''' <summary>
        ''' When a pre-branch or leaf delegate returns this, counting and descent stop for that one
        ''' element; its siblings are still visited.
        ''' </summary>
        SkipElement
        ''' <summary>
        ''' Stops the remaining delegates for the element, and every sibling loop that receives it
        ''' exits, so the value climbs back up to StartTraverse.
        ''' </summary>
        AbortParse
    End Enum

    ' Class fields
    Private _TraverseResult As EAsmParserDelegateResult = EAsmParserDelegateResult.ContinueParse
    ''' <summary>
    ''' Set True at the start of each traversal and cleared once any subassembly is left unexpanded
    ''' because ParserOptions.MaxLevel was reached.
    ''' </summary>
    Private _AllLevelsParsed As Boolean = False
    Private _TopDocInfo As OccurrenceDocumentInfo
    Private _TopNode As OccurrenceNodeInfo
    ''' <summary>
    ''' Holds one entry per distinct file key, shared by all occurrences of that document; the top
    ''' document is entered first. Whether a key is already present is what marks an occurrence as
    ''' the first sighting of its document.
    ''' </summary>
    Private _DocumentInfoDict As New Dictionary(Of String, OccurrenceDocumentInfo)
    ''' <summary>
    ''' In ParseUniqueAssembliesTopDown mode, entries are appended as each new assembly is met, so
    ''' parents come before children. In ParseUniqueAssembliesBottomUp mode, an entry is appended
    ''' after its subtree is done, so children come first and the top document comes last.
    ''' </summary>
    Private _UniqueAsmFileNames As New List(Of String)
    ''' <summary>
    ''' Holds the OccurrenceNodeInfo of the same first sightings, appended in step with
    ''' _UniqueAsmFileNames.
    ''' </summary>
    Private _UniqueAsmNodes As New List(Of OccurrenceNodeInfo)
    Protected _ParserOptions As New AssemblyParserOptions
    ''' <summary>
    ''' Copied from the options at the start of a run. When False, each document is expanded and
    ''' counted only at its first sighting. When True, every occurrence is visited, counted and
    ''' added to its parent's children.
    ''' </summary>
    Private DoVisitAllOccurrences As Boolean
    ''' <summary>
    ''' When True, items left out of the BOM are skipped, and nodes that are built but not in the
    ''' BOM go under ExcludedChildren instead of Children.
    ''' </summary>
    Private DoBOMExclusions As Boolean
    ''' <summary>
    ''' Unique counts grow once per first-seen document. The total counts stay at -1 for a run that
    ''' does not visit every occurrence, because ResetStatistics seeds them with -1 and
    ''' IncrementTotalCount only adds when every node is visited.
    ''' </summary>
    Private _AsmUniqueOccCount As Integer = 0
    Private _LeafUniqueOccCount As Integer = 0
    Private _AsmTotalOccCount As Integer = 0
    Private _LeafTotalOccCount As Integer = 0
    ''' <summary>
    ''' Deepest Level reached; direct children of the top document are level 1.
    ''' </summary>
    Private _MaxLevelCount As Integer = 0

    ''' <summary>
    ''' There are three callback points: at a leaf, before a subassembly's children, and after them.
    ''' Each has two lists: the info-only delegates run first, then the ones that also receive the
    ''' COM Occurrence or SubOccurrence.
    ''' </summary>
    Private _LeafDelegates As New List(Of OccInfoActionDel)
    Private _PreBranchDelegates As New List(Of OccInfoActionDel)
    Private _PostBranchDelegates As New List(Of OccInfoActionDel)
    Private _LeafOccDelegates As New List(Of OccActionDel)
    Private _PreBranchOccDelegates As New List(Of OccActionDel)
    Private _PostBranchOccDelegates As New List(Of OccActionDel)
    ''' <summary>
    ''' FirstTime receives the first-sighting flag for the occurrence's file key; it is False for
    ''' the top node.
    ''' </summary>
    Delegate Function OccInfoActionDel(ByVal OccInfo As OccurrenceNodeInfo, ByVal FirstTime As Boolean) As EAsmParserDelegateResult
    ''' <summary>
    ''' At most one of OccObj and SubOccObj is set. Top-level occurrences pass OccObj, items from a
    ''' SubOccurrences list pass SubOccObj, and the top node passes neither.
    ''' </summary>
    Delegate Function OccActionDel(ByVal OccInfo As OccurrenceNodeInfo, ByVal OccObj As SolidEdgeAssembly_VALRETIA.Occurrence, ByVal SubOccObj As SolidEdgeAssembly_VALRETIA.SubOccurrence, ByVal FirstTime As Boolean) As EAsmParserDelegateResult

    ' Constructor
    Public Sub New()
    End Sub

    ''' <summary>
    ''' The given options are used for all later traversals; GetAllAssemblyNodes overwrites their
    ''' ParseMode.
    ''' </summary>
    Public Sub New(ByVal options As AssemblyParserOptions)
        _ParserOptions = options
    End Sub

    ' Class properties
    Public ReadOnly Property TraverseResult() As EAsmParserDelegateResult
        Get
            ' Result of the last StartTraverse; it is AbortParse if a delegate or a setup failure
            ' stopped the walk.
            Return _TraverseResult
        End Get
    End Property

    Public ReadOnly Property AllLevelsParsed() As Boolean
        Get
            Return _AllLevelsParsed
        End Get
    End Property

    Public ReadOnly Property TopDocument() As OccurrenceDocumentInfo
        Get
            Return _TopDocInfo
        End Get
    End Property

    Public ReadOnly Property TopNode() As OccurrenceNodeInfo
        Get
            Return _TopNode
        End Get
    End Property

    ''' <summary>
    ''' Keyed by the file key from OccurrenceDocumentInfo.GetFileKey, or by the parent's
    ''' OccurrencePath plus that key for special components.
    ''' </summary>
    Public ReadOnly Property DocumentInfos() As Dictionary(Of String, OccurrenceDocumentInfo)
        Get
            Return _DocumentInfoDict
        End Get
    End Property

    Public ReadOnly Property UniqueAsmFileNames() As List(Of String)
        Get
            Return _UniqueAsmFileNames
        End Get
    End Property

    Public ReadOnly Property UniqueAsmNodes() As List(Of OccurrenceNodeInfo)
        Get
            Return _UniqueAsmNodes
        End Get
    End Property

    Public ReadOnly Property ParserOptions() As AssemblyParserOptions
        Get
            Return _ParserOptions
        End Get
    End Property

    Public ReadOnly Property AsmUniqueOccCount() As Integer
        Get
            Return _AsmUniqueOccCount
        End Get
    End Property

    Public ReadOnly Property LeafUniqueOccCount() As Integer
        Get
            Return _LeafUniqueOccCount
        End Get
    End Property

    ''' <summary>
    ''' Holds -1 when the last run did not visit every occurrence.
    ''' </summary>
    Public ReadOnly Property AsmTotalOccCount() As Integer
        Get
            Return _AsmTotalOccCount
        End Get
    End Property

    Public ReadOnly Property LeafTotalOccCount() As Integer
        Get
            Return _LeafTotalOccCount
        End Get
    End Property

    Public ReadOnly Property MaximalLevelCount() As Integer
        Get
            Return _MaxLevelCount
        End Get
    End Property

    ' Class methods
    Public Function GetAllAssemblyNodes(ByVal TopAsmDoc As SolidEdgeAssembly_VALRETIA.AssemblyDocument) As Boolean
        ' Forces top-down unique-assembly collection on the stored options object, so this
        ' ParseMode stays set for later TraverseAssembly calls that use the same options.
        ParserOptions.ParseMode = AssemblyParserOptions.EParseMode.ParseUniqueAssembliesTopDown
        ' These are static settings: occurrence documents are followed but not collected. The
        ' three OccurrenceNodeInfo modes set by TraverseAssembly are left at whatever they last
        ' held.
        OccurrenceDocumentInfo.CollectSEOccDocuments = False
        OccurrenceDocumentInfo.FollowOccurrences = True
        ' Only first sightings are expanded, and BOM exclusions are ignored, which is enough to
        ' list each distinct assembly once.
        DoVisitAllOccurrences = False
        DoBOMExclusions = False
        ' Returns True only when the final result is ContinueParse; a SkipElement left by the last
        ' top-level item also yields False.
        Return (StartTraverse(TopAsmDoc) = EAsmParserDelegateResult.ContinueParse)
    End Function

    Public Function TraverseAssembly(ByVal TopAsmDoc As SolidEdgeAssembly_VALRETIA.AssemblyDocument) As Boolean
        ' The options are copied into static members of OccurrenceDocumentInfo and
        ' OccurrenceNodeInfo, so every info object built during this run, and after it, sees these
        ' settings.
        OccurrenceDocumentInfo.CollectSEOccDocuments = ParserOptions.GetSEOccDocuments
        OccurrenceDocumentInfo.FollowOccurrences = ParserOptions.FollowOccurrences
        DoVisitAllOccurrences = ParserOptions.VisitEachNode
        DoBOMExclusions = ParserOptions.EnableBomExclusions
        OccurrenceNodeInfo.ModeEnablePositionNumbers = ParserOptions.EnablePositionNumbers
        OccurrenceNodeInfo.ModeEnableOccUserProperties = ParserOptions.EnableOccurrenceUserProperties
        OccurrenceNodeInfo.ModeEnableOccUserQuantity = ParserOptions.EnableUserDefinedQuantity
        Return (StartTraverse(TopAsmDoc) = EAsmParserDelegateResult.ContinueParse)
    End Function

    ''' <summary>
    ''' Empties all six lists; otherwise registered delegates stay in place across traversals.
    ''' </summary>
    Public Sub ClearAllDelegates()
        _LeafDelegates.Clear()
        _PreBranchDelegates.Clear()
        _PostBranchDelegates.Clear()
        _LeafOccDelegates.Clear()
        _PreBranchOccDelegates.Clear()
        _PostBranchOccDelegates.Clear()
    End Sub

    ''' <summary>
    ''' Delegates in each list run in the order they were added.
    ''' </summary>
    Public Sub AddLeafDelegate(ByVal op As OccInfoActionDel)
        _LeafDelegates.Add(op)
    End Sub

    Public Sub AddPreBranchDelegate(ByVal op As OccInfoActionDel)
        _PreBranchDelegates.Add(op)
    End Sub

    Public Sub AddPostBranchDelegate(ByVal op As OccInfoActionDel)
        _PostBranchDelegates.Add(op)
    End Sub

    Public Sub AddLeafObjDelegate(ByVal op As OccActionDel)
        _LeafOccDelegates.Add(op)
    End Sub

    Public Sub AddPreBranchObjDelegate(ByVal op As OccActionDel)
        _PreBranchOccDelegates.Add(op)
    End Sub

    Public Sub AddPostBranchObjDelegate(ByVal op As OccActionDel)
        _PostBranchOccDelegates.Add(op)
    End Sub

    ''' <summary>
    ''' When VisitEachNode is False, the totals are seeded with -1 and never incremented, so -1
    ''' tells the reader they were not counted; with True they start at 0. The top document's
    ''' statistics are reset only if one is left from a previous run, before StartTraverse drops it.
    ''' </summary>
    Private Sub ResetStatistics(ByVal VisitEachNode As Boolean)
        If (_TopDocInfo IsNot Nothing) Then
            _TopDocInfo.ResetStatistics()
        End If
        _AsmUniqueOccCount = 0
        _LeafUniqueOccCount = 0
        If VisitEachNode Then
            _AsmTotalOccCount = 0
            _LeafTotalOccCount = 0
        Else
            _AsmTotalOccCount = -1
            _LeafTotalOccCount = -1
        End If
        _MaxLevelCount = 0
    End Sub

    ''' <summary>
    ''' Results of a previous run are cleared before the Nothing check, so a Nothing document leaves
    ''' empty results and returns ContinueParse.
    ''' </summary>
    Private Function StartTraverse(ByVal TopAsmDoc As AssemblyDocument) As EAsmParserDelegateResult

        Const StartLevel As Integer = 0

        _TraverseResult = EAsmParserDelegateResult.ContinueParse
        _AllLevelsParsed = True
        ResetStatistics(DoVisitAllOccurrences)
        _TopDocInfo = Nothing
        _TopNode = Nothing
        _DocumentInfoDict.Clear()
        _UniqueAsmFileNames.Clear()
        _UniqueAsmNodes.Clear()
        If (TopAsmDoc Is Nothing) Then
            Return _TraverseResult
        End If
        ' The top document is registered under its key first, so an occurrence that points back at
        ' the same file is treated as already seen.
        _TopDocInfo = New OccurrenceDocumentInfo(TopAsmDoc)
        _DocumentInfoDict.Add(_TopDocInfo.FileKey, _TopDocInfo)
        ' Level 0 root node; its children are built at level 1.
        _TopNode = New OccurrenceNodeInfo(_TopDocInfo, 0, "")
        Dim tempResults As EAsmParserDelegateResult
        ' Runs the pre-branch delegates for the root with FirstTime False. tempResults starts as
        ' ContinueParse, and the code below does not read the value these delegates leave in it.
        DoPreBranch(Nothing, Nothing, _TopNode, False, tempResults)
        Dim nextOccurrences As Occurrences = TopAsmDoc.Occurrences()
        ' The user occurrence property names are loaded once from the top document into a static
        ' list on OccurrenceNodeInfo. This happens only when that mode is on and SEVersion is at
        ' least 109.
        If (OccurrenceNodeInfo.ModeEnableOccUserProperties AndAlso (ParserOptions.SEVersion >= 109)) Then
            OccurrenceNodeInfo.UserOccNames = GetUserOccNames(TopAsmDoc)
        End If
        ' Top-down mode lists the top document before any descendant; bottom-up mode adds it after
        ' the traversal, so it ends last.
        If (ParserOptions.ParseMode = AssemblyParserOptions.EParseMode.ParseUniqueAssembliesTopDown) Then
            _UniqueAsmNodes.Add(_TopNode)
            _UniqueAsmFileNames.Add(_TopDocInfo.FileKey)
        End If
        ' StartLevel 0 is incremented to 1 inside TraverseOccurrences.
        _TraverseResult = TraverseOccurrences(nextOccurrences, StartLevel, _TopNode, _TopDocInfo)
        If ParserOptions.ParseMode = AssemblyParserOptions.EParseMode.ParseUniqueAssembliesBottomUp Then
            _UniqueAsmNodes.Add(_TopNode)
            _UniqueAsmFileNames.Add(_TopDocInfo.FileKey)
        End If
        ' The Occurrences collection is released only after the traversal that enumerates it has
        ' returned.
        ToolBase.ReleaseCOM(nextOccurrences)
        Return _TraverseResult
    End Function

    ''' <summary>
    ''' Enumerates one Occurrences collection one level below Level. For each item it decides
    ''' whether to process it, runs delegates, updates counters and the parent's child list, then
    ''' descends. The return value is that of the last item handled, or ContinueParse (the enum's
    ''' zero default) when the collection is empty.
    ''' </summary>
    Private Function TraverseOccurrences(ByVal ThisOccurrences As Occurrences, ByVal Level As Integer, ByVal ParentInfo As OccurrenceNodeInfo, ByVal ParentDoc As OccurrenceDocumentInfo) As EAsmParserDelegateResult

        ' Fields/values specific to this method
        Dim TraverseOKResult As EAsmParserDelegateResult
        Dim NewDocumentWithName As Boolean = False
        Dim MyOccDocInfo As OccurrenceDocumentInfo = Nothing
        Dim MyOccNodeInfo As OccurrenceNodeInfo = Nothing

        ' Level is ByVal, so the increment only affects this call; UpdateMaxLevel runs even when
        ' the collection turns out to be empty.
        Level = Level + 1
        UpdateMaxLevel(Level)
        For Each ThisOcc As Occurrence In ThisOccurrences
            ' Per-item state is reset so that a failure or skip on one item never carries into the
            ' next.
            TraverseOKResult = EAsmParserDelegateResult.ContinueParse
            MyOccDocInfo = Nothing
            MyOccNodeInfo = Nothing
            Dim DoProcessThis As Boolean = False
            Dim DoBranch As Boolean = True
            Try
                MyOccDocInfo = AddToDocumentDictionary(ThisOcc, Level, ParserOptions, ParentInfo, ParentDoc, DoProcessThis, NewDocumentWithName)
                ' Example: for a part used three times with DoVisitAllOccurrences False, DoBranch
                ' is True only at the first use, and the later two uses are neither counted nor
                ' added to the parent. With visiting on, all three uses pass.
                DoBranch = DoProcessThis And (NewDocumentWithName Or DoVisitAllOccurrences)
                If DoProcessThis Then
                    MyOccNodeInfo = New OccurrenceNodeInfo(ThisOcc, MyOccDocInfo, Level, ParentInfo)
                End If
            Catch ex As System.Exception
                ' A failure while building the document or node info aborts the whole traversal
                ' once the message box closes; the Finally block still runs for this item.
                TraverseOKResult = EAsmParserDelegateResult.AbortParse
                MsgBox(String.Format("Error process components of ({0}){1}", Level, ParentInfo.Name))
            Finally
                ' The rest of the work sits in Finally so that each occurrence reaches
                ' ToolBase.ReleaseCOM whether or not its setup threw.
                If ThisOcc.Subassembly Then
                    If DoProcessThis Then
                        ' Pre-branch delegates may raise TraverseOKResult. Anything but
                        ' ContinueParse cancels counting and descent for this subassembly, and its
                        ' post-branch delegates are then skipped too.
                        DoPreBranch(ThisOcc, Nothing, MyOccNodeInfo, NewDocumentWithName, TraverseOKResult)
                        If TraverseOKResult <> EAsmParserDelegateResult.ContinueParse Then
                            DoBranch = False
                        End If
                    End If
                    ' Counters and the child list are updated before descending, so when every
                    ' node is visited, the parent's Children hold this node even if its own
                    ' subtree is cut off by MaxLevel.
                    If DoBranch Then
                        IncrementTotalCount(ThisOcc, DoVisitAllOccurrences)
                        IncrementAssemblyNodeCount(MyOccDocInfo, NewDocumentWithName, DoVisitAllOccurrences)
                        AddToParentNodeChildren(ParentInfo, MyOccNodeInfo)
                        IncrementQuantityCount(MyOccDocInfo, MyOccNodeInfo)
                    End If
                    If DoBranch And DoProcessThis Then
                        ' MaxLevel 0 means no depth limit. Example: with MaxLevel 2, a subassembly
                        ' at level 1 is expanded, one at level 2 is not, and AllLevelsParsed
                        ' becomes False.
                        If (ParserOptions.MaxLevel = 0) Or (Level < ParserOptions.MaxLevel) Then
                            ' When FollowOccurrences is set, external subassemblies are walked
                            ' through their opened AssemblyDocument. Internal components, or any
                            ' subassembly when following is off, are walked through the
                            ' occurrence's SubOccurrences.
                            If (Not MyOccDocInfo.IsInternal) And ParserOptions.FollowOccurrences Then
                                TraverseOKResult = TraverseSubDocOccurrences(TryCast(ThisOcc.OccurrenceDocument, AssemblyDocument), Level, MyOccNodeInfo, MyOccDocInfo)
                            Else
                                TraverseOKResult = TraverseSubOccurrences(ThisOcc, Level, MyOccNodeInfo, MyOccDocInfo)
                            End If
                        Else
                            _AllLevelsParsed = False
                        End If
                        ' Post-branch delegates receive the child traversal's result. A
                        ' SkipElement coming back from an empty or non-assembly branch does not
                        ' stop them, because only AbortParse does.
                        DoPostBranch(ThisOcc, Nothing, MyOccNodeInfo, NewDocumentWithName, TraverseOKResult)
                    End If
                Else
                    If DoProcessThis Then
                        ' Leaf delegates run here; a result above ContinueParse keeps this part
                        ' out of the counts and out of the parent's children.
                        DoLeaf(ThisOcc, Nothing, MyOccNodeInfo, NewDocumentWithName, TraverseOKResult)
                        If TraverseOKResult > EAsmParserDelegateResult.ContinueParse Then
                            DoBranch = False
                        End If
                    End If
                    If DoBranch Then
                        IncrementTotalCount(ThisOcc, DoVisitAllOccurrences)
                        IncrementLeafNodeCount(MyOccDocInfo, NewDocumentWithName, DoVisitAllOccurrences)
                        AddToParentNodeChildren(ParentInfo, MyOccNodeInfo)
                        IncrementQuantityCount(MyOccDocInfo, MyOccNodeInfo)
                    End If
                End If
                ToolBase.ReleaseCOM(ThisOcc)
            End Try
            ' Only AbortParse ends the sibling loop; SkipElement affects just the item that
            ' produced it.
            If TraverseOKResult = EAsmParserDelegateResult.AbortParse Then
                Exit For
            End If

        Next

        Return TraverseOKResult
    End Function

    ''' <summary>
    ''' Decides whether a top-level occurrence is processed and returns its file key through
    ''' fileKey. Items left out of the BOM are dropped only when BOM exclusions are on. When
    ''' SEVersion is at least 221, internal components follow EnableInternalComponents, and a key
    ''' that starts with / but names no existing file is prefixed with the parent's OccurrencePath
    ''' and follows EnableSpecialComponents. An empty key is never processed.
    ''' </summary>
    Private Function GetOccurrenceProcessingStatus(ByVal thisOcc As SolidEdgeAssembly_VALRETIA.Occurrence,
                                                   ByVal parserOptions As AssemblyParserOptions,
                                                   ByVal parentInfo As OccurrenceNodeInfo,
                                                   ByRef newDocumentFound As Boolean,
                                                   ByRef fileKey As String) As Boolean

        Dim ProcessThis As Boolean = True
        newDocumentFound = False
        fileKey = OccurrenceDocumentInfo.GetFileKey(thisOcc, parentInfo, parserOptions.SEVersion)
        If thisOcc.IncludeInBom = False Then
            ProcessThis = Not DoBOMExclusions
        End If
        If ProcessThis And (parserOptions.SEVersion >= 221) Then
            If thisOcc.IsInternalComponent Then
                ProcessThis = parserOptions.EnableInternalComponents
            ElseIf fileKey.StartsWith("/") AndAlso Not IO.File.Exists(fileKey) Then
                ' Leaf where filename for old data has become a just a path
                fileKey = parentInfo.OccurrencePath + fileKey
                ProcessThis = parserOptions.EnableSpecialComponents
            End If
        End If
        If fileKey = "" Then
            ProcessThis = False
        End If
        If ProcessThis Then
            ' This is checked before AddToDocumentDictionary inserts the key, so it is True only
            ' for the first occurrence of a document in this run; it stays False for items not
            ' processed here.
            newDocumentFound = Not _DocumentInfoDict.ContainsKey(fileKey)
        End If
        Return ProcessThis
    End Function

    ''' <summary>
    ''' Makes the same decision for a SubOccurrence, with two differences: ExcludeFromReports takes
    ''' the role of IncludeInBom, and an item hidden in its subassembly is kept only when
    ''' OverrideHigherLevelExclusion is set.
    ''' </summary>
    Private Function GetSubOccurrenceProcessingStatus(ByVal thisSubOcc As SolidEdgeAssembly_VALRETIA.SubOccurrence,
                                                      ByVal parserOptions As AssemblyParserOptions,
                                                      ByVal parentInfo As OccurrenceNodeInfo,
                                                      ByRef newDocumentFound As Boolean,
                                                      ByRef fileKey As String) As Boolean

        Dim ProcessThis As Boolean = True
        newDocumentFound = False
        fileKey = OccurrenceDocumentInfo.GetFileKey(thisSubOcc, parentInfo, parserOptions.SEVersion)
        If thisSubOcc.ExcludeFromReports = True Then
            ProcessThis = Not DoBOMExclusions
        End If
        If ProcessThis And thisSubOcc.HideInSubassembly Then
            ProcessThis = parserOptions.OverrideHigherLevelExclusion
        End If
        If ProcessThis And (parserOptions.SEVersion >= 221) Then
            If thisSubOcc.IsInternalComponent Then
                ProcessThis = parserOptions.EnableInternalComponents
            ElseIf fileKey.StartsWith("/") AndAlso Not IO.File.Exists(fileKey) Then
                ' Leaf where filename for old data has become a just a path
                fileKey = parentInfo.OccurrencePath + fileKey
                ProcessThis = parserOptions.EnableSpecialComponents
            End If
        End If
        If fileKey = "" Then
            ProcessThis = False
        End If
        If ProcessThis Then
            newDocumentFound = Not _DocumentInfoDict.ContainsKey(fileKey)
        End If
        Return ProcessThis
    End Function

    ''' <summary>
    ''' Walks the occurrences of an opened subassembly document at the caller's Level, which
    ''' TraverseOccurrences increments by one. A Nothing document, as when TryCast finds no
    ''' AssemblyDocument, yields SkipElement without visiting anything.
    ''' </summary>
    Private Function TraverseSubDocOccurrences(ByVal startAsmDoc As AssemblyDocument,
                                               ByVal Level As Integer,
                                               ByVal ParentInfo As OccurrenceNodeInfo,
                                               ByVal ParentDoc As OccurrenceDocumentInfo) As EAsmParserDelegateResult

        Dim DelegatesResults As EAsmParserDelegateResult = EAsmParserDelegateResult.SkipElement
        If (startAsmDoc IsNot Nothing) Then
            Dim nextOccurrences As Occurrences = Nothing
            nextOccurrences = startAsmDoc.Occurrences()
            DelegatesResults = TraverseOccurrences(nextOccurrences, Level, ParentInfo, ParentDoc)
            ToolBase.ReleaseCOM(nextOccurrences)
        End If
        Return DelegatesResults
    End Function

    ''' <summary>
    ''' Walks an occurrence's SubOccurrences. If the collection is not yet available, write access
    ''' is requested on the occurrence document, the application is given idle time, and the thread
    ''' waits 50 ms before one more read. SkipElement is returned when there is nothing to walk; if
    ''' any step throws, including the list walk itself, the traversal falls back to the
    ''' occurrence's own document.
    ''' </summary>
    Private Function TraverseSubOccurrences(ByVal StartOccurrence As Occurrence,
                                            ByVal Level As Integer,
                                            ByVal ParentInfo As OccurrenceNodeInfo,
                                            ByVal ParentDoc As OccurrenceDocumentInfo) As EAsmParserDelegateResult

        Dim DelegatesResults As EAsmParserDelegateResult = EAsmParserDelegateResult.SkipElement
        Dim SubOccurrencesObj As SubOccurrences = StartOccurrence.SubOccurrences
        Try
            If SubOccurrencesObj Is Nothing Then
                Dim WasModified As Boolean = False
                StartOccurrence.OccurrenceDocument.SeekWriteAccess(WasModified)
                StartOccurrence.Application.DoIdle()
                Threading.Thread.Sleep(50)
                SubOccurrencesObj = StartOccurrence.SubOccurrences
            End If
            If SubOccurrencesObj IsNot Nothing Then
                If SubOccurrencesObj.Count > 0 Then
                    DelegatesResults = TraverseSubOccurrenceList(SubOccurrencesObj, Level, ParentInfo, ParentDoc)
                End If
            End If
        Catch ex As System.Exception
            DelegatesResults = TraverseSubDocOccurrences(TryCast(StartOccurrence.OccurrenceDocument, AssemblyDocument), Level, ParentInfo, ParentDoc)
        End Try
        Return DelegatesResults
    End Function

    ''' <summary>
    ''' This SubOccurrence overload uses the same retry, but here the retry sits outside the Try.
    ''' Only a failure while counting or walking the list falls back to the document, which is
    ''' reached late-bound through CObj.
    ''' </summary>
    Private Function TraverseSubOccurrences(ByVal StartOccurrence As SubOccurrence,
                                            ByVal Level As Integer, ByVal ParentInfo As OccurrenceNodeInfo,
                                            ByVal ParentDoc As OccurrenceDocumentInfo) As EAsmParserDelegateResult

        Dim delegatesResults As EAsmParserDelegateResult = EAsmParserDelegateResult.SkipElement
        Dim subOccurrences As SubOccurrences = StartOccurrence.SubOccurrences
        If (subOccurrences Is Nothing) Then
            Dim wasModified As Boolean = False
            StartOccurrence.SubOccurrenceDocument.SeekWriteAccess(wasModified)
            StartOccurrence.Application.DoIdle()
            Try
                Threading.Thread.Sleep(50)
            Catch

            End Try
            subOccurrences = StartOccurrence.SubOccurrences
        End If
        If (subOccurrences IsNot Nothing) Then
            Try
                If (subOccurrences.Count > 0) Then
                    delegatesResults = TraverseSubOccurrenceList(subOccurrences, Level, ParentInfo, ParentDoc)
                End If
            Catch ex As System.Exception
                delegatesResults = TraverseSubDocOccurrences(TryCast(CObj(StartOccurrence).OccurrenceDocument, AssemblyDocument), Level, ParentInfo, ParentDoc)
            End Try
        End If
        Return delegatesResults
    End Function

    ''' <summary>
    ''' Counterpart of TraverseOccurrences for a SubOccurrences list, with the same per-item steps.
    ''' The differences are that descent always goes through TraverseSubOccurrences and the total
    ''' count uses ThisAsOccurrence.
    ''' </summary>
    Private Function TraverseSubOccurrenceList(ByVal SubOccs As SubOccurrences, ByVal Level As Integer, ByVal ParentInfo As OccurrenceNodeInfo, ByVal ParentDoc As OccurrenceDocumentInfo) As EAsmParserDelegateResult

        ' Fields/values specific to this method
        Dim TraverseOKResult As EAsmParserDelegateResult
        Dim NewDocumentWithName As Boolean = False
        Dim MyOccDocInfo As OccurrenceDocumentInfo = Nothing
        Dim MyOccNodeInfo As OccurrenceNodeInfo = Nothing

        Level = Level + 1
        UpdateMaxLevel(Level)
        For Each ThisSubOcc As SubOccurrence In SubOccs
            TraverseOKResult = EAsmParserDelegateResult.ContinueParse
            MyOccDocInfo = Nothing
            MyOccNodeInfo = Nothing
            Dim DoProcessThis As Boolean = False
            Dim DoBranch As Boolean = True
            Try
                MyOccDocInfo = AddToDocumentDictionary(ThisSubOcc, Level, ParserOptions, ParentInfo, ParentDoc, DoProcessThis, NewDocumentWithName)
                DoBranch = DoProcessThis And (NewDocumentWithName Or DoVisitAllOccurrences)
                If DoProcessThis Then
                    MyOccNodeInfo = New OccurrenceNodeInfo(ThisSubOcc, MyOccDocInfo, Level, ParentInfo)
                End If
            Catch ex As System.Exception
                TraverseOKResult = EAsmParserDelegateResult.AbortParse
                MsgBox(String.Format("Error process components of ({0}){1}", Level, ParentInfo.Name))
            Finally
                If ThisSubOcc.Subassembly Then
                    If DoProcessThis Then
                        DoPreBranch(Nothing, ThisSubOcc, MyOccNodeInfo, NewDocumentWithName, TraverseOKResult)
                        If TraverseOKResult > EAsmParserDelegateResult.ContinueParse Then
                            DoBranch = False
                        End If
                    End If
                    If DoBranch Then
                        IncrementTotalCount(ThisSubOcc.ThisAsOccurrence, DoVisitAllOccurrences)
                        IncrementAssemblyNodeCount(MyOccDocInfo, NewDocumentWithName, DoVisitAllOccurrences)
                        AddToParentNodeChildren(ParentInfo, MyOccNodeInfo)
                        IncrementQuantityCount(MyOccDocInfo, MyOccNodeInfo)
                    End If
                    If DoBranch And DoProcessThis Then
                        If (ParserOptions.MaxLevel = 0) Or (Level < ParserOptions.MaxLevel) Then
                            ' Descent happens only while this item's result is still
                            ' ContinueParse.
                            If (TraverseOKResult = EAsmParserDelegateResult.ContinueParse) Then
                                TraverseOKResult = TraverseSubOccurrences(ThisSubOcc, Level, MyOccNodeInfo, MyOccDocInfo)
                            End If
                        Else
                            _AllLevelsParsed = False
                        End If
                        DoPostBranch(Nothing, ThisSubOcc, MyOccNodeInfo, NewDocumentWithName, TraverseOKResult)
                    End If
                Else
                    If DoProcessThis Then
                        DoLeaf(Nothing, ThisSubOcc, MyOccNodeInfo, NewDocumentWithName, TraverseOKResult)
                        If TraverseOKResult > EAsmParserDelegateResult.ContinueParse Then
                            DoBranch = False
                        End If
                    End If
                    If DoBranch Then
                        IncrementTotalCount(ThisSubOcc.ThisAsOccurrence, DoVisitAllOccurrences)
                        IncrementLeafNodeCount(MyOccDocInfo, NewDocumentWithName, DoVisitAllOccurrences)
                        AddToParentNodeChildren(ParentInfo, MyOccNodeInfo)
                        IncrementQuantityCount(MyOccDocInfo, MyOccNodeInfo)
                    End If
                End If
                ' Each SubOccurrence is released in Finally, as in TraverseOccurrences.
                ToolBase.ReleaseCOM(ThisSubOcc)
            End Try
            If TraverseOKResult = EAsmParserDelegateResult.AbortParse Then
                Exit For
            End If

        Next

        Return TraverseOKResult
    End Function

    ''' <summary>
    ''' Builds or reuses the OccurrenceDocumentInfo for an occurrence. From level 2 on, an
    ''' occurrence is also kept only if OverrideHigherLevelExclusion is set or it is displayed in
    ''' its subassembly. A new key gets an info object that is stored only if IsValid; an invalid
    ''' one leaves the item unprocessed but is still returned. UpdateStatistics on the parent is
    ''' called for every processed occurrence, repeats included.
    ''' </summary>
    Private Function AddToDocumentDictionary(ByVal ThisOcc As Occurrence, ByVal Level As Integer, ByVal ParseOptions As AssemblyParserOptions, ByVal ParentInfo As OccurrenceNodeInfo, ByVal Parent As OccurrenceDocumentInfo, ByRef doProcessThis As Boolean, ByRef newDocumentFound As Boolean) As OccurrenceDocumentInfo

        Dim NewInfo As OccurrenceDocumentInfo = Nothing
        Dim fileKey As String = ""
        Dim ProcessThis As Boolean = GetOccurrenceProcessingStatus(ThisOcc, ParserOptions, ParentInfo, newDocumentFound, fileKey)
        If (Level >= 2) Then
            ProcessThis = ProcessThis And (ParseOptions.OverrideHigherLevelExclusion Or ThisOcc.DisplayInSubAssembly)
        End If
        If ProcessThis Then
            If Not _DocumentInfoDict.ContainsKey(fileKey) Then
                NewInfo = New OccurrenceDocumentInfo(ThisOcc, Level, fileKey, ParserOptions.SEVersion)
                If NewInfo.IsValid Then
                    _DocumentInfoDict.Add(fileKey, NewInfo)
                Else
                    ProcessThis = False
                End If
            Else
                NewInfo = _DocumentInfoDict.Item(fileKey)
            End If
        End If
        If ProcessThis Then
            If NewInfo.IsValid Then
                Parent.UpdateStatistics(NewInfo)
            End If
        End If
        doProcessThis = ProcessThis
        Return NewInfo
    End Function

    ''' <summary>
    ''' This SubOccurrence form has no level check; hiding is judged by HideInSubassembly in
    ''' GetSubOccurrenceProcessingStatus instead.
    ''' </summary>
    Private Function AddToDocumentDictionary(ByVal ThisSubOcc As SubOccurrence, ByVal Level As Integer, ByVal ParseOptions As AssemblyParserOptions, ByVal ParentInfo As OccurrenceNodeInfo, ByVal Parent As OccurrenceDocumentInfo, ByRef doProcessThis As Boolean, ByRef newDocumentFound As Boolean) As OccurrenceDocumentInfo

        Dim NewInfo As OccurrenceDocumentInfo = Nothing
        Dim fileKey As String = ""
        Dim ProcessThis As Boolean = GetSubOccurrenceProcessingStatus(ThisSubOcc, ParserOptions, ParentInfo, newDocumentFound, fileKey)
        If ProcessThis Then
            If Not _DocumentInfoDict.ContainsKey(fileKey) Then
                NewInfo = New OccurrenceDocumentInfo(ThisSubOcc, Level, fileKey, ParserOptions.SEVersion)
                If NewInfo.IsValid Then
                    _DocumentInfoDict.Add(fileKey, NewInfo)
                Else
                    ProcessThis = False
                End If
            Else
                NewInfo = _DocumentInfoDict.Item(fileKey)
            End If
        End If
        If ProcessThis Then
            If NewInfo.IsValid Then
                Parent.UpdateStatistics(NewInfo)
            End If
        End If
        doProcessThis = ProcessThis
        Return NewInfo
    End Function

    ''' <summary>
    ''' Parent/child lists are built only when every occurrence is visited; otherwise nothing is
    ''' added here.
    ''' </summary>
    Private Sub AddToParentNodeChildren(ByVal ParentInfo As OccurrenceNodeInfo, ByVal ChildInfo As OccurrenceNodeInfo)
        If ParentInfo IsNot Nothing Then
            If DoVisitAllOccurrences Then
                AddNodeChild(ParentInfo, ChildInfo)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Each assembly occurrence adds a clone to AssemblyChildren, while Children keeps one entry
    ''' per Key: a repeated key raises that first entry's occurrence count and quantity instead of
    ''' adding a new entry. Example: three uses of the same part under one parent leave one Children
    ''' entry whose count was raised twice. When exclusions are on, nodes outside the BOM go to
    ''' ExcludedChildren without merging.
    ''' </summary>
    Private Sub AddNodeChild(ByVal ParentInfo As OccurrenceNodeInfo, ByVal ChildInfo As OccurrenceNodeInfo)
        If (Not DoBOMExclusions Or ChildInfo.IncludeInBom) Then
            If ChildInfo.IsAssembly Then
                ParentInfo.AssemblyChildren.Add(ChildInfo.Clone)
            End If
            If ParentInfo.Children.ContainsKey(ChildInfo.Key) Then
                ParentInfo.Children.Item(ChildInfo.Key).AddOccCount()
                ParentInfo.Children.Item(ChildInfo.Key).AddQuantity(ChildInfo)
            Else
                ParentInfo.Children.Add(ChildInfo.Key, ChildInfo)
            End If
        Else
            ParentInfo.ExcludedChildren.Add(ChildInfo)
        End If
    End Sub

    ''' <summary>
    ''' Counts toward the run totals only when every node is visited; Subassembly selects the
    ''' assembly total or the leaf total.
    ''' </summary>
    Private Sub IncrementTotalCount(ByVal Occ As Occurrence, ByVal VisitEachNode As Boolean)
        If VisitEachNode Then
            IncrementTotalCount(Occ.Subassembly)
        End If
    End Sub

    ''' <summary>
    ''' The first sighting of a document raises the unique assembly count and the document's
    ''' TotalOccCount. Later sightings raise only TotalOccCount, and only when every node is
    ''' visited.
    ''' </summary>
    Private Sub IncrementAssemblyNodeCount(ByVal DocInfo As OccurrenceDocumentInfo, ByVal NewNodeFound As Boolean, ByVal VisitEachNode As Boolean)
        If (DocInfo IsNot Nothing) Then
            If NewNodeFound Then
                IncrementUniqueNodeCount(True)
                DocInfo.TotalOccCount += 1
            ElseIf VisitEachNode Then
                DocInfo.TotalOccCount += 1
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same rule for parts, feeding the unique leaf count.
    ''' </summary>
    Private Sub IncrementLeafNodeCount(ByVal DocInfo As OccurrenceDocumentInfo, ByVal NewNodeFound As Boolean, ByVal VisitEachNode As Boolean)
        If (DocInfo IsNot Nothing) Then
            If NewNodeFound Then
                IncrementUniqueNodeCount(False)
                DocInfo.TotalOccCount += 1
            ElseIf (VisitEachNode) Then
                DocInfo.TotalOccCount += 1
            End If
        End If
    End Sub

    ''' <summary>
    ''' Quantities are summed only when every node is visited and the node is not BOM-excluded.
    ''' Non-graphic documents add QuantityValue when they carry a quantity and take the description
    ''' of the latest node; other documents add QuantityCount. Example: a part placed three times
    ''' with QuantityCount 1 contributes 3 to TotalQuantityCount.
    ''' </summary>
    Private Sub IncrementQuantityCount(ByVal DocInfo As OccurrenceDocumentInfo, ByVal NodeInfo As OccurrenceNodeInfo)
        If (NodeInfo IsNot Nothing) Then
            If DoVisitAllOccurrences AndAlso (Not DoBOMExclusions Or NodeInfo.IncludeInBom) Then
                If DocInfo.IsNonGraphic Then
                    If DocInfo.HasNonGraphicQuantity Then
                        DocInfo.TotalQuantityValue += NodeInfo.QuantityValue
                    End If
                    DocInfo.QuantityDescription = NodeInfo.QuantityDescription
                Else
                    DocInfo.TotalQuantityCount += NodeInfo.QuantityCount
                End If
            End If
        End If
    End Sub

    Public Sub IncrementTotalCount(ByVal IsAssembly As Boolean)
        If IsAssembly Then
            _AsmTotalOccCount += 1
        Else
            _LeafTotalOccCount += 1
        End If
    End Sub

    Public Sub IncrementUniqueNodeCount(ByVal IsAssembly As Boolean)
        If IsAssembly Then
            _AsmUniqueOccCount += 1
        Else
            _LeafUniqueOccCount += 1
        End If
    End Sub

    ''' <summary>
    ''' Keeps the deepest level seen during the run; ResetStatistics sets it back to 0.
    ''' </summary>
    Public Sub UpdateMaxLevel(ByVal CurrentLevel As Integer)
        If (CurrentLevel > _MaxLevelCount) Then
            _MaxLevelCount = CurrentLevel
        End If
    End Sub

    ''' <summary>
    ''' Walks the top document's default custom occurrence properties by 1-based index and keeps the
    ''' names whose Behavior starts with GLOBAL, in any letter case.
    ''' </summary>
    Private Function GetUserOccNames(ByVal AsmDoc As AssemblyDocument) As List(Of String)
        Dim userOccResults As New List(Of String)
        Dim myUserProp As OccUserProperty
        With AsmDoc.AssemblyProperties.DefaultCustomOccurrenceProperties
            Dim myProp As AssemblyProperty
            For i As Integer = 1 To .Count
                myProp = .Item(i)
                myUserProp = New OccUserProperty(myProp)
                If myUserProp.Behavior.ToUpper.StartsWith("GLOBAL") Then
                    userOccResults.Add(myUserProp.Name)
                End If
            Next
        End With
        Return userOccResults
    End Function

    ''' <summary>
    ''' Runs before a subassembly's children. In top-down mode a first sighting is appended to the
    ''' unique lists, then info delegates and object delegates run in registration order. A
    ''' delegate's result replaces DelegatesResult only if it is larger, so SkipElement from one
    ''' delegate and ContinueParse from the next still leaves SkipElement. The first AbortParse
    ''' stops the remaining delegates of both lists, and if DelegatesResult already holds
    ''' AbortParse, no delegate runs.
    ''' </summary>
    Private Sub DoPreBranch(ByVal Occ As SolidEdgeAssembly_VALRETIA.Occurrence, ByVal SubOcc As SolidEdgeAssembly_VALRETIA.SubOccurrence, ByVal MyInfo As OccurrenceNodeInfo, ByVal NewNodeFound As Boolean, ByRef DelegatesResult As EAsmParserDelegateResult)

        Dim currentResults As EAsmParserDelegateResult = DelegatesResult
        If ParserOptions.ParseMode = AssemblyParserOptions.EParseMode.ParseUniqueAssembliesTopDown And NewNodeFound Then
            ' A missing node skips both the list update and all delegates.
            If MyInfo Is Nothing Then
                Exit Sub
            End If
            _UniqueAsmFileNames.Add(MyInfo.OccurrenceDocument.FullFileName)
            _UniqueAsmNodes.Add(MyInfo)
        End If
        If currentResults < EAsmParserDelegateResult.AbortParse Then
            For Each op As OccInfoActionDel In _PreBranchDelegates
                currentResults = op(MyInfo, NewNodeFound)
                If currentResults > DelegatesResult Then
                    DelegatesResult = currentResults
                End If
                If (currentResults = EAsmParserDelegateResult.AbortParse) Then
                    Exit For
                End If
            Next
        End If
        If currentResults < EAsmParserDelegateResult.AbortParse Then
            For Each op As OccActionDel In _PreBranchOccDelegates
                currentResults = op(MyInfo, Occ, SubOcc, NewNodeFound)
                If currentResults > DelegatesResult Then
                    DelegatesResult = currentResults
                End If
                If (currentResults = EAsmParserDelegateResult.AbortParse) Then
                    Exit For
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Runs after a subassembly's children, starting from the result of the child traversal. In
    ''' bottom-up mode a first sighting is appended to the unique lists, so new children appear
    ''' before their parent. Delegate results are merged exactly as in DoPreBranch.
    ''' </summary>
    Private Sub DoPostBranch(ByVal Occ As SolidEdgeAssembly_VALRETIA.Occurrence, ByVal SubOcc As SolidEdgeAssembly_VALRETIA.SubOccurrence, ByVal MyInfo As OccurrenceNodeInfo, ByVal NewNodeFound As Boolean, ByRef DelegatesResult As EAsmParserDelegateResult)

        Dim currentResults As EAsmParserDelegateResult = DelegatesResult
        If (ParserOptions.ParseMode = AssemblyParserOptions.EParseMode.ParseUniqueAssembliesBottomUp) And NewNodeFound Then
            _UniqueAsmFileNames.Add(MyInfo.OccurrenceDocument.FullFileName)
            If MyInfo Is Nothing Then
                Exit Sub
            End If
            _UniqueAsmNodes.Add(MyInfo)
        End If
        If currentResults < EAsmParserDelegateResult.AbortParse Then
            For Each op As OccInfoActionDel In _PostBranchDelegates
                currentResults = op(MyInfo, NewNodeFound)
                If currentResults > DelegatesResult Then
                    DelegatesResult = currentResults
                End If
                If (currentResults = EAsmParserDelegateResult.AbortParse) Then
                    Exit For
                End If
            Next
        End If
        If currentResults < EAsmParserDelegateResult.AbortParse Then
            For Each op As OccActionDel In _PostBranchOccDelegates
                currentResults = op(MyInfo, Occ, SubOcc, NewNodeFound)
                If currentResults > DelegatesResult Then
                    DelegatesResult = currentResults
                End If
                If (currentResults = EAsmParserDelegateResult.AbortParse) Then
                    Exit For
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Runs the leaf delegates for a part, merged as in DoPreBranch; nothing runs for a Nothing
    ''' node, and leaves never enter the unique-assembly lists.
    ''' </summary>
    Private Sub DoLeaf(ByVal Occ As SolidEdgeAssembly_VALRETIA.Occurrence, ByVal SubOcc As SolidEdgeAssembly_VALRETIA.SubOccurrence, ByVal MyInfo As OccurrenceNodeInfo, ByVal NewNodeFound As Boolean, ByRef DelegatesResult As EAsmParserDelegateResult)

        Dim currentResults As EAsmParserDelegateResult = DelegatesResult
        If MyInfo IsNot Nothing Then
            If currentResults < EAsmParserDelegateResult.AbortParse Then
                For Each op As OccInfoActionDel In _LeafDelegates
                    currentResults = op(MyInfo, NewNodeFound)
                    If currentResults > DelegatesResult Then
                        DelegatesResult = currentResults
                    End If
                    If (currentResults = EAsmParserDelegateResult.AbortParse) Then
                        Exit For
                    End If
                Next
            End If
            If currentResults < EAsmParserDelegateResult.AbortParse Then
                For Each op As OccActionDel In _LeafOccDelegates
                    currentResults = op(MyInfo, Occ, SubOcc, NewNodeFound)
                    If currentResults > DelegatesResult Then
                        DelegatesResult = currentResults
                    End If
                    If (currentResults = EAsmParserDelegateResult.AbortParse) Then
                        Exit For
                    End If
                Next
            End If
        End If
    End Sub
End Class
End Namespace
