' Flattens one model and one of its drawings into a single row object for a list view: the model
' fields are copied, and the drawing at the given index is attached with a flag telling whether
' the model file is newer.
Imports VALRETIA.Teamcenter.Search

''' <summary>
''' Used as DataObject for OlvListView
''' </summary>
Friend Class DisplayModelInfo
    Inherits BaseModelInfo
    Public Sub New(ByVal MModel As BaseModelInfo, ByVal MDraftIndex As Integer)
        AsmLevel = MModel.AsmLevel
        IsAssembly = MModel.IsAssembly
        HasDraft = MModel.HasDraft
        ItemID = MModel.ItemID
        RevID = MModel.RevID
        ItemIdAndRev = MModel.ItemID & "/" & MModel.RevID
        ItemName = MModel.ItemName
        ElementTypeDisplayName = MModel.ElementTypeDisplayName
        ModelFile = MModel.ModelFile
        ' An index past the end, e.g. 0 for a model with no drawings, gives DraftIndex -1 and an
        ' empty file entry, so DraftFile is never Nothing.
        If MDraftIndex < MModel.DependentFiles.Count Then
            DraftIndex = MDraftIndex
            DraftFile = MModel.DependentFiles(MDraftIndex)
            ' Out of date when the model compares higher, i.e. was saved later; a missing file
            ' compares as 0 and so is not out of date.
            DraftIsOutOfDate = ModelFile.CompareTo(DraftFile) > 0
        Else
            DraftIndex = -1
            DraftIsOutOfDate = False
            DraftFile = New BaseFileInfo
        End If

    End Sub

    Public ItemIdAndRev As String
    Public DraftIndex As Integer
    Public DraftFile As BaseFileInfo
    Public DraftIsOutOfDate As Boolean

    Friend Overrides Sub FindDraftDocuments(ByVal SEAppl As SolidEdgeFramework_VALRETIA.Application)

    End Sub

End Class
