Imports VALRETIA.Tools

''' <summary>The tool's jobs, each through VALRETIATool as the add-in calls it, on documents the test writes.</summary>
Public Class JobTests

    ''' <summary>
    ''' Whole lines are compared. Shaft's mass 0.785 is Steel's density 7850 times the volume 0.0001
    ''' written in Gearbox, and Lid's 0.135 is 2700 times 0.00005.
    ''' </summary>
    Private Const NodeHeader As String = "Number;Revision;Title;File;Material;Mass kg;Supplier;Plant"
    Private Const TopNode As String = "TOP-1;B;;Top.asm;;2.625;In house;1000"
    ''' <summary>
    ''' The Ø and the slash in the title matter later. The AllInOneFile test, with "/" as field
    ''' separator, expects the slash turned to a space.
    ''' </summary>
    Private Const ShaftNode As String = "SH-1;A;Welle Ø20/25;Shaft.par;Steel;0.785;ACME;1000"
    Private Const SubNode As String = "SUB-1;A;;Sub.asm;;0.920;In house;1000"
    Private Const LidNode As String = "LD-1;A;;Lid.psm;Alu;0.135;In house;1000"
    ''' <summary>
    ''' TOP-1;SH-1;3 adds the two Shaft.par occurrences (2 and 1). No TOP-1;LD-1 line appears
    ''' because that occurrence has IncludeInBom false, and the internal Seal never appears.
    ''' </summary>
    Private Shared ReadOnly TopDownBom As String() = {"Assembly;Component;Quantity;Unit", "TOP-1;SH-1;3;PCE", "TOP-1;SUB-1;1;PCE", "SUB-1;LD-1;1;PCE", "SUB-1;SH-1;1;PCE"}

    <Fact>
    Public Sub LoaderFindsAndInitialisesTheTool()
        Dim app As New StandInApplication()
        Dim licences As New VALRETIATools_Licenses()
        licences.ReadAllLicenses(224)
        ' The loader looks for tools in the Tools folder beside the test assembly.
        Dim tools As New SEAddinTools(False) With {.ToolPath = Path.Combine(Path.GetDirectoryName(GetType(JobTests).Assembly.Location), "Tools")}
        tools.LoadPBUSETools(app, Nothing, licences, True, Nothing)

        ' The test expects Export ERP at index 12 of the loaded tools.
        Dim tool As SEAddinTool = tools(12)
        Assert.Equal({"ExpERP", "Export ERP", "1"}, {tool.ToolShortName, tool.ToolName, tool.InterfaceVersion.ToString()})
        Assert.True(tool.IsInitalised)
        ' Initialisation and licensing are separate: the tool is initialised yet not licensed.
        Assert.False(tool.IsLicensed)
        Assert.Equal({"Export ERP"}, tool.Commands)
        Assert.Equal({"ERP"}, tool.Groups)
        Assert.Equal({"ExpERP.png"}, tool.Icons)
        Dim ipbu = CType(tool.Tool, VALRETIATool.VALRETIAToolInterfaces1.IPBUTool)
        ' The first environment offers command 0; the second returns Nothing, so no command is
        ' offered there.
        Assert.Equal({0}, ipbu.GetEnvironmentCommands("{26618395-09D6-11D1-BA07-080036230602}"))
        Assert.Null(ipbu.GetEnvironmentCommands("{2C3C2A72-3A4A-471D-98B5-E3A8CFA5A5E4}"))
        ' No Session owns this tool, so it is ended here.
        ipbu.TerminateTool()
    End Sub

    <Fact>
    Public Sub AssemblyExportWritesNodeAndBomFilesWithTheConfiguredFields()
        Using s As New Session()
            s.Export(s.Gearbox())

            ' The count names four distinct elements though Shaft.par occurs three times.
            Assert.Equal({"VALRETIASEToolExpERP: Export of TOP-1 done: 4 elements, 2 assemblies."}, s.Messages)
            Dim files = s.Files()
            ' File names carry number and revision; Files() turns the 14-digit date into D.
            Assert.Equal({"Bom_TOP-1_B_D.erp", "Nodes_TOP-1_B_D.erp"}, files.Keys.OrderBy(Function(k) k))
            Assert.Equal({NodeHeader, TopNode, ShaftNode, SubNode, LidNode}, files("Nodes_TOP-1_B_D.erp"))
            Assert.Equal(TopDownBom, files("Bom_TOP-1_B_D.erp"))
            For Each file In Directory.GetFiles(s.OutFolder)
                ' Each output file starts with EF BB BF, the UTF-8 byte-order mark.
                Assert.Equal({&HEF, &HBB, &HBF}, IO.File.ReadAllBytes(file).Take(3).Select(Function(b) CInt(b)))
            Next
        End Using
        Dim transfer = XDocument.Load(Path.Combine(Path.GetDirectoryName(GetType(Session).Assembly.Location), "GlobalPreferences", "ExpERP.xml")).Root.Element("TransferOptions")
        ' The second run adds a structure field Kind from BL ElementType, with Part as its
        ' default.
        transfer.Element("StructureFields").Add(<TransferField><Name>Kind</Name><SourceElement>BL</SourceElement><SourceName>ElementType</SourceName><SourceDefault>Part</SourceDefault></TransferField>)
        Using s As New Session(transfer:=transfer)
            s.Export(s.Gearbox())
            ' The header gains ";Kind" and each BOM row ";Part".
            Assert.Equal(TopDownBom.Select(Function(line, i) line & If(i = 0, ";Kind", ";Part")), s.Files()("Bom_TOP-1_B_D.erp"))
        End Using
    End Sub

    <Fact>
    Public Sub PartAndSheetMetalExportWriteTheirNodeFile()
        Using s As New Session()
            s.Gearbox()
            ' Parts and sheet metal write only a node file; no Bom file appears.
            s.Export("Shaft.par")
            s.Export("Lid.psm")

            Dim files = s.Files()
            Assert.Equal({"Nodes_LD-1_A_D.erp", "Nodes_SH-1_A_D.erp"}, files.Keys.OrderBy(Function(k) k))
            Assert.Equal({NodeHeader, ShaftNode}, files("Nodes_SH-1_A_D.erp"))
            Assert.Equal({NodeHeader, LidNode}, files("Nodes_LD-1_A_D.erp"))
        End Using
        Using s As New Session({"DoNodeOutput", "false"})
            s.Gearbox()
            s.App.Documents.Open(Path.Combine(s.Folder, "Shaft.par"))
            ' With node output off, the command is not offered for a part (0), and the export
            ' below writes nothing and shows no message.
            Assert.Equal(0, s.Tool.GetUpdatedUICommand(0))
            s.Export("Shaft.par")
            Assert.Empty(s.Files())
            Assert.Empty(s.Messages)
        End Using
    End Sub

    <Fact>
    Public Sub DraftExportsTheModelOfTheFirstViewOfTheActiveSheet()
        Using s As New Session()
            s.Gearbox()
            ' Top.dft's active sheet is S2, whose first view shows Top.asm. S1's Shaft.par view is
            ' ignored, so the files match the assembly export.
            s.App.Documents.Open(Path.Combine(s.Folder, "Top.dft"))
            Assert.Equal(1, s.Tool.GetUpdatedUICommand(0))
            s.Export("Top.dft")

            Dim files = s.Files()
            Assert.Equal({NodeHeader, TopNode, ShaftNode, SubNode, LidNode}, files("Nodes_TOP-1_B_D.erp"))
            Assert.Equal(TopDownBom, files("Bom_TOP-1_B_D.erp"))

            ' Number Nothing leaves out the property set, and the sheet has no view.
            s.Doc("Empty.dft", "Draft", Nothing, body:="<Sheet Name=""S1""/>")
            s.Export("Empty.dft")
            Assert.Equal("Export ERP: The active sheet of the draft has no drawing view.", s.Messages.Last())
        End Using
    End Sub

    <Fact>
    Public Sub BomTopDownAndBottomUpWithoutInternalElements()
        Using s As New Session({"DoNodeOutput", "false"})
            s.Export(s.Gearbox())
            ' Without node output, a line with an empty assembly and TOP-1 at quantity 0 follows
            ' the header.
            Assert.Equal(TopDownBom.Take(1).Concat({";TOP-1;0;PCE"}).Concat(TopDownBom.Skip(1)), s.Files()("Bom_TOP-1_B_D.erp"))
        End Using
        ' Bottom-up lists Sub.asm's lines first and the top line last. With
        ' SkipElementsWithBOMExclude false, TOP-1;LD-1 appears.
        Using s As New Session({"DoNodeOutput", "false", "DoBOMBottomUp", "true", "SkipElementsWithBOMExclude", "false"})
            s.Export(s.Gearbox())
            Assert.Equal({"Assembly;Component;Quantity;Unit", "SUB-1;LD-1;1;PCE", "SUB-1;SH-1;1;PCE",
                          "TOP-1;SH-1;3;PCE", "TOP-1;SUB-1;1;PCE", "TOP-1;LD-1;1;PCE", ";TOP-1;0;PCE"}, s.Files()("Bom_TOP-1_B_D.erp"))
        End Using
        ' SkipInternalElements false is refused as a configuration error, and no file is written.
        Using s As New Session({"SkipInternalElements", "false"})
            s.Export(s.Gearbox())
            Assert.Equal({"VALRETIASEToolExpERP: Configuration error in the global preferences " & s.Folder & "\ExpERP.xml" & vbCrLf &
                          "Internal assembly elements Not allowed"}, s.Messages)
            Assert.Empty(s.Files())
        End Using
    End Sub

    <Fact>
    Public Sub WithoutGlobalPreferencesTheCommandDoesNotStart()
        ' Without ExpERP.xml, initialisation fails with a message. After that, the command is not
        ' offered and an export writes nothing.
        Using s As New Session(globals:=False)
            Assert.False(s.Initialized)
            Assert.Equal({"Export ERP: Configuration error in the global preferences " & s.Folder & "\ExpERP.xml" & vbCrLf & vbCrLf &
                          "Global preferences not found" & vbCrLf & vbCrLf & "Please ask your administrator for the global preferences of Export ERP."}, s.Messages)
            s.Messages.Clear()
            s.Export(s.Gearbox())
            Assert.Equal(0, s.Tool.GetUpdatedUICommand(0))
            Assert.Empty(s.Messages)
            Assert.Empty(s.Files())
        End Using
    End Sub

End Class
