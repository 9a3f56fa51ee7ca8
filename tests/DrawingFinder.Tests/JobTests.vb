Imports VALRETIA.Tools

''' <summary>The Drawing Finder's jobs, each from the tool's start as the add-in runs it.</summary>
Public Class JobTests

    ''' <summary>
    ''' The test passes these four environment keys to GetEnvironmentCommands: the three model
    ''' environments must each offer command index 0, and the draft environment must offer none.
    ''' </summary>
    Private Const PartEnv As String = "{26618396-09d6-11d1-ba07-080036230602}"
    Private Const SheetMetalEnv As String = "{26618398-09d6-11d1-ba07-080036230602}"
    Private Const AssemblyEnv As String = "{26618395-09d6-11d1-ba07-080036230602}"
    Private Const DraftEnv As String = "{08244193-b78d-11d2-9216-00c04f79be98}"

    <Fact>
    Public Sub TheAddinsLoaderFindsAndInitialisesTheTool()
        Dim app As New StandInApplication()
        ' The loader searches the Tools folder under the test run's base directory, so the Drawing
        ' Finder assembly has to be copied there for tools(4) to exist.
        Dim tools As New SEAddinTools(False) With {.ToolPath = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Tools")}
        tools.LoadPBUSETools(app, New StandInAddIn(app, Guid.NewGuid()), New VALRETIATools_Licenses(), True, Nothing)

        ' The loader's list is indexed by tool index, and 4 is the index the ToString below
        ' reports.
        Dim tool As SEAddinTool = tools(4)
        ' This one string pins the name, short name, index, version, state flags and command
        ' count, so a change to any of them fails here first.
        Assert.Equal("Drawing Finder (DftMgr, index 4, v2, 1.0.0.0): initialised True, enabled True, licensed False, 1 commands", tool.ToString())
        Assert.Equal("{4C73C467-5BAE-4A91-B278-385DF00688F5}", tool.ToolKey)
        Assert.Equal({"Drawing Finder", "Drafts", "DrawingFinder.png"}, {tool.Commands(0), tool.Groups(0), tool.Icons(0)})
        Dim commands = CType(tool.Tool, VALRETIA.SETool.DrawingFinder.VALRETIATool)
        For Each env As String In {PartEnv, SheetMetalEnv, AssemblyEnv}
            Assert.Equal({0}, commands.GetEnvironmentCommands(env))
        Next
        ' Nothing rather than an empty array means the tool adds no command in drafts, which fits
        ' the last test, where starting on a draft lists no rows.
        Assert.Null(commands.GetEnvironmentCommands(DraftEnv))
        ' The loaded instance is terminated before a fresh instance is started against the changed
        ' version.
        commands.TerminateTool()

        ' With the application version raised to 225, InitializeToolEx2 on a new instance is
        ' expected to return False, so the tool refuses to start.
        app.Version = "225.0.0.0"
        Assert.False(New VALRETIA.SETool.DrawingFinder.VALRETIATool().InitializeToolEx2("en-US", New StandInAddIn(app, Guid.NewGuid()), ""))
    End Sub

    <Fact>
    Public Sub Assembly_ListsItsComponentsToTheLevelChosen_EachWithItsDrafts_OlderDraftsFlagged()
        Using s As New Session()
            Dim form = s.Start(s.Gearbox())
            Assert.Equal("Drawing Finder", form.Text)
            ' Each row joins the seven columns checked next with "|". Gearbox.dft appears for both
            ' the assembly and Shaft.par because one draft can show several models. Cover.asm has
            ' no draft, so its last two fields stay empty.
            Assert.Equal({"Gearbox.asm|Model|/|0|Available|Gearbox.dft|older than the model",
                          "Shaft.par|Model|SH-200/A|1|In work|Gearbox.dft|older than the model",
                          "Cover.asm|Model|/|1|Available||",
                          "Screw.par|Bought part|/|1|Available|Screw.dft|"}, Session.Rows(form))
            Assert.Equal({"Model", "Element type", "Number/Revision", "Level", "Status", "Draft", "Draft older than model"},
                         form.ObjectListView1.Columns.Cast(Of ColumnHeader)().Select(Function(c) c.Text))
            ' Reading stops at level 1 by default, so Cover.asm's children are not yet read, and
            ' the levels label warns in dark orange.
            Assert.Equal({"Files not managed", "4 models", "Read to level 1: the assembly has more levels"},
                         {form.StatusInfo.Text, form.ToolStripSummary.Text, form.TSLabelLevels.ToolTipText})
            Assert.Equal(Drawing.Color.DarkOrange, form.TSLabelLevels.ForeColor)

            ' Index 3 selects a depth deep enough for all levels, and nothing is re-read until
            ' TSBReread is clicked.
            form.TSComboLevels.SelectedIndex = 3
            form.TSBReread.PerformClick()
            ' Only the level-2 rows are compared in full; the other rows are compared by model
            ' name alone.
            Assert.Equal({"Gearbox.asm", "Shaft.par", "Cover.asm", "Lid.psm|Model|/|2|Available|Lid.dft|", "Screw.par|Bought part|/|2|Available|Screw.dft|"},
                         Session.Rows(form).Select(Function(r) If(r.Contains("|2|"), r, r.Split("|"c)(0))))
            Assert.Equal({"All levels read: 2 levels", "Black"}, {form.TSLabelLevels.ToolTipText, form.TSLabelLevels.ForeColor.Name})
            ' No message may be raised on this path.
            Assert.Empty(s.Messages)
        End Using
    End Sub

    <Fact>
    Public Sub PartAndSheetMetalPart_ListThemselvesWithTheirDrafts()
        Using s As New Session()
            s.Gearbox()
            ' The draft in the Bought subfolder names ../Lid.psm, which resolves to the Lid.psm in
            ' the session folder and gives Lid a second draft.
            s.Draft("Bought/Cover.dft", "../Lid.psm")
            Dim form = s.Start(Path.Combine(s.Folder, "Shaft.par"))
            Assert.Equal({"Shaft.par|Model|SH-200/A|0|In work|Gearbox.dft|older than the model"}, Session.Rows(form))
            ' For a single part the show-marked filter and the level choice are disabled, and only
            ' opening drafts stays enabled.
            Assert.Equal({True, False, False}, {form.TSBOpenDraft.Enabled, form.TSBShowMarked.Enabled, form.TSComboLevels.Enabled})
            form.Close()
            form = s.Start(Path.Combine(s.Folder, "Lid.psm"))
            ' A model with two drafts gets one row per draft, but the summary still counts it as
            ' one model.
            Assert.Equal({"Lid.psm|Model|/|0|Available|Lid.dft|", "Lid.psm|Model|/|0|Available|Cover.dft|"}, Session.Rows(form))
            Assert.Equal("1 models", form.ToolStripSummary.Text)
        End Using
    End Sub

    <Fact>
    Public Sub OpenDrafts_OpensTheCheckedDraftsOnceTheCommandHasEnded()
        Using s As New Session()
            Dim form = s.Start(s.Gearbox())
            ' Rows 0 and 1 share Gearbox.dft, so three checked rows open only two drafts, and
            ' Gearbox.dft opens once.
            Session.Check(form, 0, 1, 3)
            form.TSBOpenDraft.PerformClick()
            ' The form has already closed, so the drafts open after the command ends; the last one
            ' opened, Screw.dft, ends up active.
            Assert.Null(Session.Form())
            Assert.Equal({"Gearbox.asm", "Gearbox.dft", "Screw.dft"}, s.App.Documents.Cast(Of StandInDocument)().Select(Function(d) d.Name))
            Assert.Equal("Screw.dft", CType(s.App.ActiveDocument, StandInDocument).Name)
        End Using
    End Sub

    <Fact>
    Public Sub ShowCheckedOnly_HidesTheOtherComponents_KeepsTheParentsOfTheCheckedOnesShown()
        Using s As New Session()
            Dim form = s.Start(s.Gearbox())
            form.TSComboLevels.SelectedIndex = 3
            form.TSBReread.PerformClick()
            ' After the level-2 reread, rows 1 and 4 are Shaft.par and the Screw.par under
            ' Cover.asm. Cover.asm stays visible as the parent of a checked row, while its Lid.psm
            ' is hidden.
            Session.Check(form, 1, 4)
            form.TSBShowMarked.PerformClick()
            Dim top = CType(s.App.ActiveDocument, StandInAssemblyDocument)
            Assert.Equal({"Shaft.par:1 True", "Cover.asm:1 True", "Screw.par:1 True"}, top.Occurrences.Cast(Of StandInOccurrence)().Select(Function(o) o.Name & " " & o.Visible))
            Assert.Equal({"Lid.psm:1 False", "Screw.par:1 True"}, top.Occurrences.Item(2).SubOccurrences.Cast(Of StandInSubOccurrence)().Select(Function(o) o.Name & " " & o.Visible))
            ' Unlike opening drafts, showing checked rows leaves the form open.
            Assert.NotNull(Session.Form())
        End Using
    End Sub

    <Fact>
    Public Sub FilterByElementType_HidesTheChosenTypes_TheButtonSwitchesTheFilterOff()
        Using s As New Session()
            Dim form = s.Start(s.Gearbox())
            ' The drop-down holds a heading and a separator with empty text, then one item for
            ' each element type found, so index 3 is "Bought part".
            Assert.Equal({"Hide element types:", "", "Model", "Bought part"}, form.TSBFilter.DropDownItems.Cast(Of ToolStripItem)().Select(Function(i) i.Text))
            form.TSBFilter.DropDownItems(3).PerformClick()
            Assert.Equal({"Gearbox.asm", "Shaft.par", "Cover.asm"}, Session.Rows(form).Select(Function(r) r.Split("|"c)(0)))
            Assert.Equal("On", form.TSBFilter.Text)
            ' Clicking the button part of the split button switches the filter off and brings back
            ' all four rows.
            form.TSBFilter.PerformButtonClick()
            Assert.Equal({"Off", "4"}, {form.TSBFilter.Text, Session.Rows(form).Length.ToString()})
        End Using
    End Sub

    <Fact>
    Public Sub TeamcenterLoggedIn_DraftsByWhereUsed_LoadDraftsDownloadsThemIntoTheCache()
        ' In this mode rows have ten columns. Shaft gets one row for each draft that shows it, and
        ' Pin.par, which exists only in the cache, has no number, status or draft.
        Using s As New Session("Online")
            Dim form = s.Start(Teamcenter(s))
            Assert.Equal("Teamcenter: workspace Cache", form.StatusInfo.Text)
            Assert.Equal({"Gearbox|Assembly|1000/B|0|Released|Gearbox.dft|Released|||",
                          "Shaft|Part|1001/A|1|In Work|Gearbox.dft|Released|||",
                          "Shaft|Part|1001/A|1|In Work|Shaft.dft|In Work||jdoe|",
                          "Pin.par|Model|?/?|1||||||"}, Session.Rows(form))
            Session.Check(form, 0, 2)
            form.TSBLoadDraft.PerformClick()
            ' Column 7 marks a downloaded draft. Row 1 shares Gearbox.dft with row 0, so it counts
            ' as loaded too, and column 9 flags it as older than Shaft.par.
            Assert.Equal({"yes|", "yes|older than the model", "yes|", "|"}, Session.Rows(form).Select(Function(r) r.Split("|"c)(7) & "|" & r.Split("|"c)(9)))
            Assert.True(File.Exists(Path.Combine(s.Folder, "Cache", "Shaft.dft")))
            Session.Check(form, 2)
            form.TSBOpenDraft.PerformClick()
            Assert.Equal("Shaft.dft", CType(s.App.ActiveDocument, StandInDocument).Name)
        End Using
    End Sub

    <Theory>
    <InlineData("Offline", "Teamcenter offline: the drafts in the cache", "Pin.par|Model|?/?|1||Pin.dft||yes||", False)>
    <InlineData("Concept", "Teamcenter concept: workspace Cache", "Pin.par|Model|?/?|1||||||", True)>
    Public Sub TeamcenterOfflineReadsTheCacheOnly_ConceptAsLoggedIn(mode As String, status As String, pinRow As String, canLoad As Boolean)
        ' Offline mode finds Pin.dft in the cache, but it cannot load drafts. Concept mode behaves
        ' like logged in.
        Using s As New Session(mode)
            Dim form = s.Start(Teamcenter(s))
            Assert.Equal({status, pinRow}, {form.StatusInfo.Text, Session.Rows(form).Last()})
            Assert.Equal(canLoad, form.TSBLoadDraft.Enabled)
        End Using
    End Sub

    <Fact>
    Public Sub BuiltInDataManagement_FindsTheDraftsOnTheFileSystem()
        Using s As New Session("BuildIn")
            Dim form = s.Start(s.Gearbox())
            Assert.Equal("Built-in data management", form.StatusInfo.Text)
            ' Column 5 holds the draft found on disk. Cover.asm has none, and loading is disabled
            ' because there is no server to load from.
            Assert.Equal({"Gearbox.dft", "Gearbox.dft", "", "Screw.dft"}, Session.Rows(form).Select(Function(r) r.Split("|"c)(5)))
            Assert.False(form.TSBLoadDraft.Enabled)
        End Using
    End Sub

    <Fact>
    Public Sub AModelWithoutDraftIsListedAlone_ADraftOrNoDocumentIsNotServed()
        Using s As New Session()
            Dim form = s.Start(s.Doc("Pin.par", "Part"))
            Assert.Equal({"Pin.par|Model|/|0|Available||"}, Session.Rows(form))
            ' With no draft in the list, there is nothing to open.
            Assert.False(form.TSBOpenDraft.Enabled)
            form.Close()
            form = s.Start(Path.Combine(s.Draft("Pin.dft", "Pin.par")))
            Assert.Empty(Session.Rows(form))
            Assert.False(form.TSBOpenDraft.Enabled)
            form.Close()
            Dim noDocument As Object = Nothing
            ' A command started with no document reports exactly one message and lists nothing.
            s.Run(Sub() s.Tool.StartCommand(0, noDocument))
            Assert.Equal({"Keine Referenz auf SE Dokument"}, s.Messages)
        End Using
    End Sub

    ''' <summary>Teamcenter: the item 1000/B (Gearbox.asm, Gearbox.dft showing it and Shaft.par) and 1001/A (Shaft.par,
    ''' Shaft.dft checked out by jdoe) on the server; Gearbox.asm (Shaft.par, Pin.par) and Pin.dft in the cache.</summary>
    Private Shared Function Teamcenter(s As Session) As String
        s.Doc("Cache/Shaft.par", "Part")
        s.Doc("Cache/Pin.par", "Part")
        s.Draft("Cache/Pin.dft", "Pin.par")
        Dim asm As String = s.Doc("Cache/Gearbox.asm", "Assembly", Session.Occ("Shaft.par") & Session.Occ("Pin.par"))
        ' Only Gearbox.asm and Shaft.par are copied to the server, so Pin.par stays cache-only and
        ' is listed with "?/?".
        For Each file As String In {"Gearbox.asm", "Shaft.par"}
            IO.File.Copy(Path.Combine(s.Folder, "Cache", file), Path.Combine(s.Folder, "Server", file))
        Next
        ' Gearbox.dft is one hour old and Gearbox.asm two hours old, so the draft is newer than
        ' the assembly. Shaft.par was copied just now, so the draft is older than Shaft.par, and
        ' only Shaft's row gets the "older" flag.
        IO.File.SetLastWriteTime(s.Draft("Server/Gearbox.dft", "Gearbox.asm", "Shaft.par"), DateTime.Now.AddHours(-1))
        IO.File.SetLastWriteTime(Path.Combine(s.Folder, "Server", "Gearbox.asm"), DateTime.Now.AddHours(-2))
        s.Draft("Server/Shaft.dft", "Shaft.par")
        ' The item types map SE_Part and SE_Asm to the display names shown in the element-type
        ' column.
        IO.File.WriteAllText(Path.Combine(s.Folder, "Server", "Teamcenter.xml"),
            "<Teamcenter><ItemType Name=""SE_Part"" DisplayName=""Part""/><ItemType Name=""SE_Asm"" DisplayName=""Assembly""/>" &
            "<Item Id=""1000"" Revision=""B"" Name=""Gearbox"" Type=""SE_Asm""><Dataset File=""Gearbox.asm"" Status=""Released""/><Dataset File=""Gearbox.dft"" Status=""Released""/></Item>" &
            "<Item Id=""1001"" Revision=""A"" Name=""Shaft"" Type=""SE_Part""><Dataset File=""Shaft.par"" Status=""In Work""/><Dataset File=""Shaft.dft"" Status=""In Work"" CheckedOutBy=""jdoe""/></Item></Teamcenter>")
        ' The tool is started on the cache copy of the assembly, not the server copy.
        Return asm
    End Function

End Class
