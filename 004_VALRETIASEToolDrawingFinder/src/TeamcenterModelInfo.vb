Imports VALRETIA.SETool.DrawingFinder.SolidEdge

''' <summary>
''' A model managed by Teamcenter: its item revision, and the draft datasets whose views show it, found by Teamcenter's
''' where-used and kept in the cache folder once downloaded. Offline only the cache is read: its drafts that show the
''' model.
''' </summary>
Friend Class TeamcenterModelInfo
    Inherits BaseModelInfo

    Private ReadOnly _Offline As Boolean
    Private ReadOnly _TC As SolidEdgeFramework_VALRETIA.SolidEdgeTCE
    Private ReadOnly _CachePath As String

    Public Sub New(ByVal OccDocInfo As Model.OccurrenceDocumentInfo, ByVal Offline As Boolean, ByVal TC As SolidEdgeFramework_VALRETIA.SolidEdgeTCE, ByVal CachePath As String)
        MyBase.New(OccDocInfo)
        _Offline = Offline
        _TC = TC
        _CachePath = CachePath
        Dim itemId As String = "", revId As String = "", name As String = "", type As String = "", status As String = "", user As String = ""
        Dim seconds As Integer
        If Not (Offline OrElse TC Is Nothing) AndAlso TC.GetDatasetInfo(OccDocInfo.FullFileName, itemId, revId, name, type, status, user, seconds) Then
            ItemID = itemId
            RevID = revId
            ItemName = name
            ItemType = type
            ModelFile = New BaseFileInfo(OccDocInfo.FullFileName, seconds)
            ModelFile.Status = status
            SetCheckedOut(ModelFile, user)
        Else
            ItemID = "?"
            RevID = "?"
            ModelFile = New BaseFileInfo(OccDocInfo.FullFileName)
            ItemName = ModelFile.FileName
        End If
        ModelFile.DatasetName = ModelFile.Name
        ElementTypeDisplayName = L10NDefaultElementName
        If ModelFilter.TCTypeDictionary.ContainsKey(ItemType) Then ElementTypeDisplayName = ModelFilter.TCTypeDictionary(ItemType)
    End Sub

    Friend Overrides Sub FindDraftDocuments(ByVal SEAppl As SolidEdgeFramework_VALRETIA.Application)
        If _Offline OrElse _TC Is Nothing Then
            For Each draftFile As String In SE_NotManged.FindDraftsShowing(SEAppl, ModelFile.FullFileName, {_CachePath})
                AddDraft(New BaseFileInfo(draftFile))
            Next
        Else
            For Each draftFile As String In _TC.GetWhereUsedDrafts(ModelFile.FileName)
                Dim draft As New BaseFileInfo(_CachePath, draftFile, 0)
                RereadDraft(draft)
                AddDraft(draft)
            Next
        End If
    End Sub

    ''' <summary>
    ''' After drafts were downloaded: whether each is in the cache now, and its state in Teamcenter.
    ''' </summary>
    Friend Sub RereadDraftInfo(ByVal SEAppl As SolidEdgeFramework_VALRETIA.Application)
        For Each draft As BaseFileInfo In DependentFiles
            RereadDraft(draft)
        Next
    End Sub

    Private Sub RereadDraft(ByVal Draft As BaseFileInfo)
        Dim itemId As String = "", revId As String = "", name As String = "", type As String = "", status As String = "", user As String = ""
        Dim seconds As Integer
        If _TC IsNot Nothing AndAlso Not _Offline Then _TC.GetDatasetInfo(Draft.FileName, itemId, revId, name, type, status, user, seconds)
        Draft.Refresh(seconds)
        Draft.Status = status
        SetCheckedOut(Draft, user)
    End Sub

    Private Sub AddDraft(ByVal Draft As BaseFileInfo)
        Draft.DatasetName = Draft.Name
        DependentFiles.Add(Draft)
        HasDraft = True
    End Sub

    ''' <summary>
    ''' Checked out by this user, by another one, or not at all ("").
    ''' </summary>
    Private Shared Sub SetCheckedOut(ByVal FileInfo As BaseFileInfo, ByVal User As String)
        FileInfo.CheckedOutByUser = User
        FileInfo.IsCheckedOut = (User <> "" AndAlso User = Environment.UserName)
        FileInfo.IsCheckedOutOther = (User <> "" AndAlso User <> Environment.UserName)
    End Sub

End Class
