' Builds model info for files handled without TC, either plain files or built-in managed files.
' When a document is given, the constructor reads status, identifiers and checkout owner from it,
' and uses placeholders otherwise. The element type comes from the first configured directory
' whose path prefixes the file. FindDraftDocuments later runs the matching where-used search and
' adds each drawing it finds as a dependent file.
Imports VALRETIA.SETool.DrawingFinder.SolidEdge

Friend Class FileSystemModelInfo
    Inherits BaseModelInfo
    Public Sub New(ByVal OccDocInfo As Model.OccurrenceDocumentInfo, ByVal Unmanged As Boolean, ByVal directoryList As List(Of ClassifiedDirectory), ByVal SEDoc As SolidEdgeFramework_VALRETIA.SolidEdgeDocument)
        MyBase.New(OccDocInfo)
        IsUnmanged = Unmanged
        ModelFile = New BaseFileInfo(OccDocInfo.FullFileName)
        ModelFile.DatasetName = ModelFile.Name
        ' Without a document the status stays unknown, and that value still indexes the localized
        ' status list.
        Dim docStatus As SolidEdgeFramework_VALRETIA.DocumentStatus = SolidEdgeFramework_VALRETIA.DocumentStatus.igStatusUnknown
        If SEDoc IsNot Nothing Then docStatus = SEDoc.Status
        ModelFile.Status = L10NStatusNames(docStatus)
        ElementTypeDisplayName = L10NDefaultElementName
        ' Only the in-work status counts as checked out.
        ModelFile.IsCheckedOut = (docStatus = SolidEdgeFramework_VALRETIA.DocumentStatus.igStatusInWork)
        'type (class) by path
        For Each directory As ClassifiedDirectory In directoryList
            If ModelFile.FullFileName.StartsWith(directory.DirectoryPath) Then
                ElementTypeDisplayName = directory.ClassName
                Exit For
            End If
        Next
        If SEDoc IsNot Nothing Then
            ' A failure while reading summary info keeps any values already set and leaves the
            ' rest at their defaults.
            Try
                If ModelFile.IsCheckedOut Then
                    ' The last user who saved stands in for the checkout owner; if that is someone
                    ' else, the file counts as checked out by another user and not by the current
                    ' one.
                    ModelFile.CheckedOutByUser = SEDoc.SummaryInfo.LastSavedBy
                    ModelFile.IsCheckedOutOther = Not IsCurrentUser(ModelFile.CheckedOutByUser)
                    If ModelFile.IsCheckedOutOther Then ModelFile.IsCheckedOut = False
                End If
                ItemID = SEDoc.SummaryInfo.DocumentNumber
                RevID = SEDoc.SummaryInfo.RevisionNumber
                ' ItemName still holds its empty default here, so it becomes the file name, e.g.
                ' "bracket.par".
                If String.IsNullOrWhiteSpace(ItemName) Then
                    ItemName = ModelFile.FileName
                End If
            Catch ex As Exception
                'unused
            End Try
        Else
            ' Question marks stand for identifiers that could not be read because no document was
            ' given.
            ItemID = "?"
            RevID = "?"
            ItemName = ModelFile.FileName
        End If
    End Sub

    Private _IsUnmanged As Boolean
    Public Property IsUnmanged() As Boolean
        Get
            Return _IsUnmanged
        End Get
        Set(ByVal value As Boolean)
            _IsUnmanged = value
        End Set
    End Property

    ''' <summary>
    ''' called by Factory to find drafts for this model file
    ''' </summary>
    Friend Overrides Sub FindDraftDocuments(ByVal SEAppl As SolidEdgeFramework_VALRETIA.Application)
        ' The flag set at construction picks the search; both branches add results the same way.
        If IsUnmanged Then
            FindUnmangedDraftFiles(SEAppl)
        Else
            FindBiDMDraftFiles(SEAppl)
        End If
    End Sub
    Private Sub FindUnmangedDraftFiles(ByVal SEAppl As SolidEdgeFramework_VALRETIA.Application)
        Dim draftFiles As List(Of String) = SE_NotManged.FindWhereUsedDFT(SEAppl, ModelFile.FullFileName)
        Dim draftFInfo As BaseFileInfo
        For Each DraftFile As String In draftFiles
            draftFInfo = New BaseFileInfo(DraftFile)
            draftFInfo.DatasetName = draftFInfo.Name
            Me.DependentFiles.Add(draftFInfo)
            HasDraft = True
        Next
    End Sub
    Private Sub FindBiDMDraftFiles(ByVal SEAppl As SolidEdgeFramework_VALRETIA.Application)
        Dim draftFiles As List(Of String) = SE_BiDM.FindWhereUsedDFT(SEAppl, ModelFile.FullFileName)
        Dim draftFInfo As BaseFileInfo
        For Each DraftFile As String In draftFiles
            draftFInfo = New BaseFileInfo(DraftFile)
            draftFInfo.DatasetName = draftFInfo.Name
            Me.DependentFiles.Add(draftFInfo)
            HasDraft = True
        Next
    End Sub
    Private Function IsCurrentUser(ByVal LastSavingUser As String) As Boolean
        Dim myAcc As String = ""
        'use LW user
        myAcc = System.Security.Principal.WindowsIdentity.GetCurrent().Name
        If myAcc.Contains("\") Then
            myAcc = myAcc.Substring(myAcc.LastIndexOf("\") + 1)
        End If
        Return String.Equals(myAcc, LastSavingUser, StringComparison.OrdinalIgnoreCase)
    End Function
End Class
