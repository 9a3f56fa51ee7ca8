Imports VALRETIA.SETool.DrawingFinder.SolidEdge.Model

''' <summary>The rules the jobs rest on: the assembly parser's options, the model filter, the draft-older-than-model
''' rule and the question before a large assembly is read.</summary>
Public Class RuleTests

    ''' <summary>Top.asm: A.par, Sub.asm (B.par, Hidden.par not shown in Sub.asm, Deep.asm (C.par)), Supp.par suppressed.</summary>
    <Theory>
    <InlineData(1, False, "A.par@1 Sub.asm@1 Supp.par@1", False)>
    <InlineData(2, False, "A.par@1 Sub.asm@1 B.par@2 Deep.asm@2 Supp.par@1", False)>
    <InlineData(0, False, "A.par@1 Sub.asm@1 B.par@2 Deep.asm@2 C.par@3 Supp.par@1", True)>
    <InlineData(0, True, "A.par@1 Sub.asm@1 B.par@2 Hidden.par@2 Deep.asm@2 C.par@3 Supp.par@1", True)>
    Public Sub AssemblyParser_ReadsToMaxLevel_SkipsComponentsHiddenInTheirSubassembly_UnlessOverridden(maxLevel As Integer, override As Boolean, visited As String, allLevels As Boolean)
        ' Disposing the session closes every open form, ends the tool and quits the application,
        ' even when an assertion fails.
        Using s As New Session()
            ' All parts are written before the assemblies, so every file an Occurrence names
            ' exists in the session folder.
            For Each part As String In {"A.par", "B.par", "C.par", "Hidden.par", "Supp.par"}
                s.Doc(part, "Part")
            Next
            s.Doc("Deep.asm", "Assembly", Session.Occ("C.par"))
            ' Hidden.par is marked DisplayInSubAssembly="false" in Sub.asm. The rows expect it
            ' only when OverrideHigherLevelExclusion is True, as Hidden.par@2 in the last row.
            s.Doc("Sub.asm", "Assembly", Session.Occ("B.par") & Session.Occ("Hidden.par", "DisplayInSubAssembly=""false""") & Session.Occ("Deep.asm"))
            ' Opening Top.asm makes it ActiveDocument, which TraverseAssembly reads. Supp.par is
            ' flagged Suppressed, yet every row still expects Supp.par@1.
            s.App.Documents.Open(s.Doc("Top.asm", "Assembly", Session.Occ("A.par") & Session.Occ("Sub.asm") & Session.Occ("Supp.par", "Suppressed=""true""")))
            Dim parser As New SEAssemblyParser()
            parser.ParserOptions.SEVersion = 224
            ' MaxLevel 1 stops at Top.asm's own components, and 2 adds Sub.asm's (Deep.asm@2 but
            ' not C.par@3). 0 reads every level, so only the 0 rows expect AllLevelsParsed True.
            parser.ParserOptions.MaxLevel = maxLevel
            parser.ParserOptions.OverrideHigherLevelExclusion = override
            Dim names As New List(Of String)
            Dim visit As SEAssemblyParser.OccActionDel =
                Function(node, occ, subOcc, first)
                    ' Level 0 is the top document itself and is left out, which is why each list
                    ' starts with A.par@1.
                    If node.AsmLevel > 0 Then names.Add(Path.GetFileName(node.OccurrenceDocument.FullFileName) & "@" & node.AsmLevel)
                    Return SEAssemblyParser.EAsmParserDelegateResult.ContinueParse
                End Function
            parser.AddLeafObjDelegate(visit)
            parser.AddPreBranchObjDelegate(visit)
            ' The traversal returns True even when MaxLevel cuts it short; the cut shows only in
            ' AllLevelsParsed.
            Assert.True(parser.TraverseAssembly(s.App.ActiveDocument))
            Assert.Equal(visited, String.Join(" ", names))
            Assert.Equal(allLevels, parser.AllLevelsParsed)
        End Using
    End Sub

    <Fact>
    Public Sub ModelFilter_AChosenTypeStaysChosenOnRereadWhileTheAssemblyHasIt_ChoosingItAgainShowsIt()
        Using s As New Session()
            ' Start opens Gearbox.asm, starts the command on it and returns the visible
            ' ModelsAndDrafts form.
            Dim form = s.Start(s.Gearbox())
            ' The filter entry at index 3 is chosen. The rows expected below leave out only
            ' Screw.par, the model in the folder the options class as Bought part.
            form.TSBFilter.DropDownItems(3).PerformClick()
            form.TSComboLevels.SelectedIndex = 3
            ' The reread at level index 3 must keep the choice: Screw.par is still missing and the
            ' button still reads On.
            form.TSBReread.PerformClick()
            Assert.Equal({"Gearbox.asm", "Shaft.par", "Cover.asm", "Lid.psm"}, Session.Rows(form).Select(Function(r) r.Split("|"c)(0)))
            Assert.Equal("On", form.TSBFilter.Text)
            ' Clicking the same entry again clears the choice, and all five rows come back.
            form.TSBFilter.DropDownItems(3).PerformClick()
            Assert.Equal(5, Session.Rows(form).Length)
        End Using
    End Sub

    ''' <summary>Teamcenter times decide when both files have one, else the files' times; a missing file is never older.</summary>
    <Theory>
    <InlineData(0, 0, -1, True)>
    <InlineData(0, 0, 1, False)>
    <InlineData(200, 100, 1, True)>
    <InlineData(100, 200, -1, False)>
    <InlineData(100, 0, -1, True)>
    Public Sub DraftOlderThanModel_TeamcenterTimesFirst_ThenFileTimes(modelSeconds As Integer, draftSeconds As Integer, draftHours As Integer, older As Boolean)
        ' A new folder per run keeps the file times set below apart from any other run's files.
        Dim folder As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "drawingfinder-tests", Guid.NewGuid().ToString("N"))).FullName
        Dim model As String = Path.Combine(folder, "Model.par"), draft As String = Path.Combine(folder, "Model.dft")
        File.WriteAllText(model, "")
        File.WriteAllText(draft, "")
        ' The model keeps the write time it got when written. The draft is moved draftHours away:
        ' -1 makes it an hour older, 1 an hour newer.
        File.SetLastWriteTime(draft, DateTime.Now.AddHours(draftHours))
        ' A result above zero means the draft is older. With 200 and 100 the draft's smaller
        ' seconds value decides, though its file is newer. With 100 and 0 the draft has none, so
        ' the file times decide, and -1 gives True.
        Assert.Equal(older, New BaseFileInfo(model, modelSeconds).CompareTo(New BaseFileInfo(draft, draftSeconds)) > 0)
        ' A draft file that does not exist compares equal, so it is never counted as older.
        Assert.Equal(0, New BaseFileInfo(model, modelSeconds).CompareTo(New BaseFileInfo(draft & ".missing", draftSeconds)))
    End Sub

    <Fact>
    Public Sub LargeAssembly_AskedFirst_YesReadsTheComponentsWithoutOpeningThem()
        Using s As New Session()
            ' Pin.par has number PN-1 and revision A, so the ?/? expected below proves these are
            ' not read.
            s.Doc("Pin.par", "Part", "<PropertySet Name=""ProjectInformation""><Property Name=""Document Number"" Value=""PN-1""/><Property Name=""Revision"" Value=""A""/></PropertySet>")
            ' Fifty-one occurrences of one part are enough for the question to be asked.
            Dim asm As String = s.Doc("Rack.asm", "Assembly", String.Concat(Enumerable.Repeat(Session.Occ("Pin.par"), 51)))
            ' Yes chooses to read the components without opening their documents.
            Dim form = s.Start(asm, DialogResult.Yes)
            ' Messages keeps the text of every modal box, so this proves the question was the only
            ' one.
            Assert.Equal({"The assembly has many components. Read them without opening their documents (faster; number and revision are not shown)?"}, s.Messages)
            ' Row 1 follows the assembly's own row; ?/? stands where number and revision would be.
            Assert.Equal("Pin.par|Model|?/?|1|Unknown||", Session.Rows(form)(1))
        End Using
    End Sub

End Class
