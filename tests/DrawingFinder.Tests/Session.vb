Imports System.Reflection

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Plays the add-in for the Drawing Finder: the stand-in Solid Edge with documents the test writes in its folder, the
''' tool initialised with the stand-in's add-in object (InitializeToolEx2) and its command started on a document
''' (StartCommand). The global options class the folder Bought as "Bought part".
''' </summary>
Friend Class Session
    Implements IDisposable

    Friend ReadOnly App As New StandInApplication()
    Friend ReadOnly Tool As New VALRETIA.SETool.DrawingFinder.VALRETIATool()
    Friend ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), "drawingfinder-tests", Guid.NewGuid().ToString("N"))
    Friend ReadOnly Messages As New List(Of String)

    ''' <param name="managed">"" unmanaged files, "BuildIn", or the Teamcenter session: "Online", "Offline", "Concept"
    ''' (cache folder Folder/Cache, server folder Folder/Server).</param>
    Friend Sub New(Optional managed As String = "")
        ' the user's options (DftMgr.xml) are kept in the test's folder
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", Folder)
        Directory.CreateDirectory(Path.Combine(Folder, "Bought"))
        Directory.CreateDirectory(Path.Combine(Folder, "Global"))
        File.WriteAllText(Path.Combine(Folder, "Global", "DftMgr.xml"), "<Options><ToolGlobalOptions><FilterDirectories><ClassifiedDirectory><DirectoryPath>" &
                          Path.Combine(Folder, "Bought") & "</DirectoryPath><ClassName>Bought part</ClassName></ClassifiedDirectory></FilterDirectories></ToolGlobalOptions></Options>")
        App.Get_Set_UseBiDM_SEOption(False, managed = "BuildIn")
        If managed <> "" AndAlso managed <> "BuildIn" Then
            App.Teamcenter.CacheFolder = Directory.CreateDirectory(Path.Combine(Folder, "Cache")).FullName
            App.Teamcenter.ServerFolder = Directory.CreateDirectory(Path.Combine(Folder, "Server")).FullName
            App.Teamcenter.SessionMode = managed
        End If
        Dim addIn As Object = New StandInAddIn(App, Guid.NewGuid())
        Assert.True(Tool.InitializeToolEx2("en-US", addIn, Path.Combine(Folder, "Global")))
    End Sub

    ''' <summary>Writes a document of that kind (Part, SheetMetal, Assembly, Draft) and body; its full name.</summary>
    Friend Function Doc(name As String, kind As String, Optional body As String = "") As String
        Dim file As String = Path.Combine(Folder, name)
        IO.File.WriteAllText(file, "<SolidEdgeDocument Type=""" & kind & """>" & body & "</SolidEdgeDocument>")
        Return file
    End Function

    ''' <summary>Gearbox.asm: Shaft.par (SH-200/A, in work), Cover.asm (Lid.psm, Bought/Screw.par), Bought/Screw.par; the
    ''' draft Gearbox.dft (older than its models) shows Gearbox.asm and Shaft.par, Lid.dft Lid.psm, Bought/Screw.dft Screw.par.</summary>
    Friend Function Gearbox() As String
        Doc("Shaft.par", "Part", "<PropertySet Name=""ProjectInformation""><Property Name=""Document Number"" Value=""SH-200""/><Property Name=""Revision"" Value=""A""/></PropertySet>" &
            "<PropertySet Name=""ExtendedSummaryInformation""><Property Name=""Status"" Type=""Integer"" Value=""1""/></PropertySet>")
        Doc("Lid.psm", "SheetMetal")
        Doc("Bought/Screw.par", "Part")
        Doc("Cover.asm", "Assembly", Occ("Lid.psm") & Occ("Bought/Screw.par"))
        Dim asm As String = Doc("Gearbox.asm", "Assembly", Occ("Shaft.par") & Occ("Cover.asm") & Occ("Bought/Screw.par"))
        File.SetLastWriteTime(Draft("Gearbox.dft", "Gearbox.asm", "Shaft.par"), DateTime.Now.AddHours(-1))
        Draft("Lid.dft", "Lid.psm")
        Draft("Bought/Screw.dft", "Screw.par")
        Return asm
    End Function

    Friend Shared Function Occ(file As String, Optional more As String = "") As String
        Return "<Occurrence File=""" & file & """ " & more & "/>"
    End Function

    ''' <summary>A draft whose views show the models.</summary>
    Friend Function Draft(name As String, ParamArray models() As String) As String
        Return Doc(name, "Draft", "<Sheet Name=""Sheet1"">" & String.Concat(models.Select(Function(m) "<DrawingView Model=""" & m & """/>")) & "</Sheet>")
    End Function

    ''' <summary>Opens the document and starts the command on it, as the add-in does; message boxes are kept in Messages
    ''' and answered.</summary>
    Friend Function Start(file As String, Optional answer As DialogResult = DialogResult.No) As ModelsAndDrafts
        App.Documents.Open(file)
        Run(Sub()
                Dim doc As Object = App.ActiveDocument
                Tool.StartCommand(0, doc)
            End Sub, answer)
        Return Form()
    End Function

    ''' <summary>Runs the action; each message box it shows is kept in Messages and answered.</summary>
    Friend Sub Run(action As Action, Optional answer As DialogResult = DialogResult.OK)
        Dim timer As New Timer With {.Interval = 50}
        AddHandler timer.Tick,
            Sub()
                For Each box As Form In Application.OpenForms.Cast(Of Form)().Where(Function(f) f.Modal).ToList()
                    Messages.Add(CStr(box.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)?.GetValue(box)))
                    box.DialogResult = answer
                    box.Close()
                Next
            End Sub
        timer.Start()
        Try
            action()
        Finally
            timer.Dispose()
        End Try
    End Sub

    Friend Shared Function Form() As ModelsAndDrafts
        Return Application.OpenForms.OfType(Of ModelsAndDrafts)().FirstOrDefault(Function(f) f.Visible)
    End Function

    ''' <summary>The list's rows: each column's text, joined by "|".</summary>
    Friend Shared Function Rows(form As ModelsAndDrafts) As String()
        Return form.ObjectListView1.Items.Cast(Of ListViewItem)().Select(Function(i) String.Join("|", i.SubItems.Cast(Of ListViewItem.ListViewSubItem)().Select(Function(s) s.Text))).ToArray()
    End Function

    Friend Shared Sub Check(form As ModelsAndDrafts, ParamArray rows() As Integer)
        For Each row As Integer In rows
            form.ObjectListView1.Items(row).Checked = True
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        For Each f As Form In Application.OpenForms.Cast(Of Form)().ToList()
            f.Dispose()
        Next
        Tool.TerminateTool()
        App.Quit()
    End Sub

End Class
