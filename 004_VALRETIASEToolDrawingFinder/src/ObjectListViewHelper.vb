Imports BrightIdeasSoftware

''' <summary>
''' The list of ModelsAndDrafts: one checkable row per model and draft (DisplayModelInfo), its columns for the file
''' system or for Teamcenter, their widths kept in the user's options.
''' </summary>
Friend Module ObjectListViewHelper

    ''' <summary>
    ''' The assembly levels the list shows.
    ''' </summary>
    Friend CurrentDisplayedAsmLevels As Integer

    ''' <summary>
    ''' Check boxes, the columns' texts, the columns of the mode (after the designer's item and element columns) and the
    ''' widths the user left them at.
    ''' </summary>
    Friend Sub InitListView(ByVal Mode As EManagedMode, ByVal Olv As ObjectListView, ByVal Options As MyProgramOptions, ByVal Nls As VALRETIA.Framework.Text.NLS)
        Dim rc As Integer
        Olv.CheckBoxes = True
        Olv.FullRowSelect = True
        Olv.AllColumns(0).Text = Nls.GetNLString("Cmd1.ColItem", rc)
        Olv.AllColumns(1).Text = Nls.GetNLString("Cmd1.ColElement", rc)
        AddColumn(Olv, "ItemIdAndRev", Nls.GetNLString("Cmd1.ColItemIdRev", rc))
        AddColumn(Olv, "AsmLevel", Nls.GetNLString("Cmd1.ColLevel", rc))
        AddColumn(Olv, "ModelFile.Status", Nls.GetNLString("Cmd1.ColStatus", rc))
        AddColumn(Olv, "DraftFile.FileName", Nls.GetNLString("Cmd1.ColDraft", rc))
        If IsTeamcenter(Mode) Then
            AddColumn(Olv, "DraftFile.Status", Nls.GetNLString("Cmd1.ColDraftStatus", rc))
            AddColumn(Olv, "DraftFile.FileExists", Nls.GetNLString("Cmd1.ColInCache", rc)).AspectToStringConverter =
                Function(inCache) If(CBool(inCache), Nls.GetNLString("Cmd1.InCache", rc), "")
            AddColumn(Olv, "DraftFile.CheckedOutByUser", Nls.GetNLString("Cmd1.ColCheckedOutBy", rc))
        End If
        AddColumn(Olv, "DraftIsOutOfDate", Nls.GetNLString("Cmd1.ColOutOfDate", rc)).AspectToStringConverter =
            Function(outOfDate) If(CBool(outOfDate), Nls.GetNLString("Cmd1.DraftOutOfDate", rc), "")

        Dim widths As List(Of Integer) = ColumnWidths(Mode, Options)
        For i As Integer = 0 To Math.Min(widths.Count, Olv.Columns.Count) - 1
            Olv.Columns(i).Width = widths(i)
        Next
    End Sub

    ''' <summary>
    ''' The rows of the models read, as the model filter lets them through.
    ''' </summary>
    Friend Sub FillListViewData(ByVal Mode As EManagedMode, ByVal Elements As ElementData, ByVal Olv As ObjectListView)
        Olv.Objects = Elements.GenerateDisplayList()
    End Sub

    ''' <summary>
    ''' Keeps the columns' widths in the user's options.
    ''' </summary>
    Friend Sub SaveState(ByVal Mode As EManagedMode, ByVal Olv As ObjectListView, ByVal Options As MyProgramOptions)
        Dim widths As List(Of Integer) = ColumnWidths(Mode, Options)
        widths.Clear()
        widths.AddRange(Olv.Columns.Cast(Of ColumnHeader)().Select(Function(c) c.Width))
    End Sub

    ''' <summary>
    ''' The checked rows that have a draft.
    ''' </summary>
    Friend Function GetCheckedDraftModelInfos(ByVal Olv As ObjectListView) As List(Of DisplayModelInfo)
        Return GetCheckedModelInfos(Olv).Where(Function(row) row.DraftIndex >= 0).ToList()
    End Function

    Friend Function GetCheckedModelInfos(ByVal Olv As ObjectListView) As List(Of DisplayModelInfo)
        Return Olv.CheckedObjects.OfType(Of DisplayModelInfo)().ToList()
    End Function

    Private Function AddColumn(ByVal Olv As ObjectListView, ByVal AspectName As String, ByVal Text As String) As OLVColumn
        Dim column As New OLVColumn With {.AspectName = AspectName, .Text = Text, .Width = 90}
        Olv.AllColumns.Add(column)
        Olv.Columns.Add(column)
        Return column
    End Function

    Private Function IsTeamcenter(ByVal Mode As EManagedMode) As Boolean
        Return Mode >= EManagedMode.TeamcenterOffline
    End Function

    Private Function ColumnWidths(ByVal Mode As EManagedMode, ByVal Options As MyProgramOptions) As List(Of Integer)
        If IsTeamcenter(Mode) Then Return Options.PrivateConfig.TeamcenterColumnWidths
        Return Options.PrivateConfig.FileSystemColumnWidths
    End Function

End Module
