Imports System.Reflection
Imports System.Windows.Forms
Imports Tool = VALRETIA.SETool.ExpERP.VALRETIATool

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Plays the add-in for the ERP export tool: the stand-in Solid Edge with documents the test writes, the tool's
''' global preferences (the shipped ExpERP.xml with the test's changes) in a folder of its own, the tool initialised
''' with the application (InitializeToolEx) and its command started on a document (StartCommand); the message boxes
''' it shows are kept and closed.
''' </summary>
Friend Class Session
    Implements IDisposable

    Public ReadOnly App As New StandInApplication()
    Public ReadOnly Tool As New Tool()
    Public ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), "experp-tests", Guid.NewGuid().ToString("N"))
    Public ReadOnly OutFolder As String = Path.Combine(Folder, "out")
    Public ReadOnly Messages As New List(Of String)
    Public Initialized As Boolean

    ''' <param name="output">Values of OutputOptions by name, e.g. {"OutputGeneralMode", "AllInOneFile"}.</param>
    ''' <param name="transfer">The TransferOptions element to use instead of the shipped one.</param>
    ''' <param name="globals">False: no ExpERP.xml in the global preferences folder.</param>
    Public Sub New(Optional output As String() = Nothing, Optional transfer As XElement = Nothing, Optional globals As Boolean = True)
        Directory.CreateDirectory(OutFolder)
        If globals Then WriteOptions(Path.Combine(Folder, "ExpERP.xml"), output, transfer)
        Dim app As Object = Me.App
        Run(Sub() Initialized = Tool.InitializeToolEx("en-US", app, Folder))
    End Sub

    ''' <summary>The shipped ExpERP.xml with TargetPath the session's output folder and the changes given.</summary>
    Public Sub WriteOptions(file As String, Optional output As String() = Nothing, Optional transfer As XElement = Nothing)
        Dim doc = XDocument.Load(Path.Combine(Path.GetDirectoryName(GetType(Session).Assembly.Location), "GlobalPreferences", "ExpERP.xml"))
        Dim out = doc.Root.Element("OutputOptions")
        out.SetElementValue("TargetPath", OutFolder)
        For i As Integer = 0 To If(output, {}).Length - 1 Step 2
            out.SetElementValue(output(i), output(i + 1))
        Next
        If transfer IsNot Nothing Then doc.Root.Element("TransferOptions").ReplaceWith(transfer)
        doc.Save(file)
    End Sub

    ''' <summary>A document in the session's folder: root Type kind, the elements given, the document number and revision.</summary>
    Public Function Doc(name As String, kind As String, number As String, Optional revision As String = "A", Optional body As String = "") As String
        Dim file As String = Path.Combine(Folder, name)
        IO.File.WriteAllText(file, "<SolidEdgeDocument Type=""" & kind & """>" & body &
            If(number Is Nothing, "", "<PropertySet Name=""ProjectInformation""><Property Name=""Document Number"" Value=""" & number &
               """/><Property Name=""Revision"" Value=""" & revision & """/></PropertySet>") & "</SolidEdgeDocument>")
        Return file
    End Function

    ''' <summary>
    ''' A gearbox: Top.asm (TOP-1, rev B) holds Shaft.par twice (quantities 2 and 1), the subassembly Sub.asm and Lid.psm
    ''' left out of the BOM; Sub.asm (SUB-1) holds Lid.psm, Shaft.par and the internal component Seal; Top.dft shows Top.asm in
    ''' the first view of its active sheet. Returns the file of Top.asm.
    ''' </summary>
    Public Function Gearbox() As String
        Doc("Shaft.par", "Part", "SH-1", body:="<Material Name=""Steel"" Density=""7850""/><Model Volume=""0.0001""/><PhysicalProperties Status=""ModelBased""/>" &
            "<PropertySet Name=""SummaryInformation""><Property Name=""Title"" Value=""Welle Ø20/25""/></PropertySet>" &
            "<PropertySet Name=""Custom""><Property Name=""Supplier"" Value=""ACME""/></PropertySet>")
        Doc("Lid.psm", "SheetMetal", "LD-1", body:="<Material Name=""Alu"" Density=""2700"" Gage=""AL 2 mm"" Thickness=""0.002""/><Model Volume=""0.00005""/><PhysicalProperties Status=""ModelBased""/>")
        Doc("Sub.asm", "Assembly", "SUB-1", body:="<Occurrence File=""Lid.psm""/><Occurrence File=""Shaft.par""/><Occurrence Internal=""Seal"" Quantity=""4""/>")
        Doc("Top.dft", "Draft", Nothing, body:="<Sheet Name=""S1""><DrawingView Name=""A"" Model=""Shaft.par""/></Sheet><Sheet Name=""S2"" Active=""true""><DrawingView Name=""B"" Model=""Top.asm""/></Sheet>")
        Return Doc("Top.asm", "Assembly", "TOP-1", "B", "<Occurrence File=""Shaft.par"" Quantity=""2""/><Occurrence File=""Shaft.par""/><Occurrence File=""Sub.asm""/>" &
            "<Occurrence File=""Lid.psm"" IncludeInBom=""false""/>")
    End Function

    ''' <summary>Opens the file and starts the command on it, as the add-in does.</summary>
    Public Sub Export(file As String)
        Dim document As Object = App.Documents.Open(Path.Combine(Folder, file))
        Run(Sub() Tool.StartCommand(0, document))
    End Sub

    ''' <summary>Runs the action; each message box it shows is kept in Messages (caption: text) and closed.</summary>
    Public Sub Run(action As Action)
        Dim timer As New Timer With {.Interval = 50}
        AddHandler timer.Tick,
            Sub()
                For Each box As Form In Application.OpenForms.Cast(Of Form)().Where(Function(f) f.Modal).ToList()
                    Dim text = box.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
                    Messages.Add(box.Text & ": " & If(text Is Nothing, "", CStr(text.GetValue(box))))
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

    ''' <summary>The files written, by name with the date part as "D" ("Nodes_TOP_A_D.erp"), each with its lines.</summary>
    Public Function Files() As Dictionary(Of String, String())
        Return Directory.GetFiles(OutFolder).ToDictionary(
            Function(f) Text.RegularExpressions.Regex.Replace(Path.GetFileName(f), "\d{14}", "D"),
            Function(f) IO.File.ReadAllLines(f))
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Tool.TerminateTool()
        App.Quit()
        Directory.Delete(Folder, True)
    End Sub

End Class
