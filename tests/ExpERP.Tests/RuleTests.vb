Imports System.Globalization
Imports System.Threading
Imports VALRETIA.Framework.Interfaces

''' <summary>The rules the jobs rest on: value formats and cultures, the output's modes, separators and titles, the global
''' preferences and their checks.</summary>
Public Class RuleTests

    ''' <summary>
    ''' Only name, SourceType and TargetFormat are set, which is all FormatValue reads in these
    ''' cases.
    ''' </summary>
    Private Shared Function Field(type As String, Optional format As String = "") As ITransferOptions.TransferField
        Return New ITransferOptions.TransferField With {.Name = "F", .SourceType = type, .TargetFormat = format}
    End Function

    ''' <summary>
    ''' DOUBLE without a format keeps two decimals (3.14159 → 3.14). INT turns 12.5 into "". STRING
    ''' uses the format as a {0} pattern. UOM uses the format only when the value is empty.
    ''' </summary>
    <Theory>
    <InlineData("DOUBLE", "", "3.14159", "3.14")>
    <InlineData("DOUBLE", "0.000", "0.25", "0.250")>
    <InlineData("INT", "000000", "42", "000042")>
    <InlineData("INT", "", "12.5", "")>
    <InlineData("DATE", "yyyyMMdd", "2024-03-05", "20240305")>
    <InlineData("BOOL", "", "true", "True")>
    <InlineData("STRING", "ART-{0}", "42", "ART-42")>
    <InlineData("UOM", "PCE", "", "PCE")>
    <InlineData("UOM", "PCE", "kg", "kg")>
    Public Sub ValuesAreFormattedByTypeAndTargetFormat(type As String, format As String, value As String, expected As String)
        Assert.Equal(expected, New ValueFormater().FormatValue(value, Field(type, format)))
    End Sub

    <Fact>
    Public Sub NumbersFollowTheFormatProviderAndTheToolsCultureOption()
        ' The provider sets the decimal comma: 1234.5 with 0.00 gives 1234,50, with no grouping
        ' because the format has none.
        Dim formater As New ValueFormater With {.FormatProvider = CultureInfo.GetCultureInfo("de-DE")}
        Assert.Equal("1234,50", formater.FormatValue("1234.5", Field("DOUBLE", "0.00")))

        ' The thread culture is saved and restored in Finally so later tests in the process see
        ' the original one.
        Dim culture = Thread.CurrentThread.CurrentCulture
        Thread.CurrentThread.CurrentCulture = CultureInfo.GetCultureInfo("de-DE")
        Try
            ' With UseCurrentCulture true, the mass column (index 5) follows de-DE as 0,785. With
            ' false it stays 0.785 whatever the thread culture.
            For Each current In {"true", "false"}
                Using s As New Session({"UseCurrentCulture", current})
                    s.Gearbox()
                    s.Export("Shaft.par")
                    Assert.Equal(If(current = "true", "0,785", "0.785"), s.Files()("Nodes_SH-1_A_D.erp")(1).Split(";"c)(5))
                End Using
            Next
        Finally
            Thread.CurrentThread.CurrentCulture = culture
        End Try
    End Sub

    <Fact>
    Public Sub TranslateFieldsMapTheirValuesAndPassTheOthers()
        Dim options As New TransferOptions()
        options.IdentifierSource.SourceElement = "PROP"
        options.IdentifierSource.SourceName = "DocumentNumber"
        ' The spaces and lower case are deliberate. InitLists trims and upper-cases them, as the
        ' asserts show, and returns "" when nothing is invalid.
        options.ElementFields.Add(New ITransferOptions.TransferField With {.Name = "State", .SourceElement = " prop", .SourceName = "Status ", .SourceType = "translate", .TargetFormat = "0=Free;1=Work"})
        Assert.Equal("", options.InitLists({"PROP"}.ToList(), {"BL"}.ToList(), {"STRING", "TRANSLATE"}.ToList()))

        Dim state = options.ElementFields(0)
        Assert.Equal({"PROP", "Status", "TRANSLATE"}, {state.SourceElement, state.SourceName, state.SourceType})
        ' "1" maps to Work through 0=Free;1=Work; "7" has no entry and passes unchanged.
        Assert.Equal({"Work", "7"}, {New ValueFormater().FormatValue("1", state), New ValueFormater().FormatValue("7", state)})
    End Sub

    <Fact>
    Public Sub AllInOneFileHoldsBothSectionsWithTheSeparatorsAndEncodingConfigured()
        Using s As New Session({"OutputGeneralMode", "AllInOneFile", "NodeSectionName", "[NODES]", "BomSectionName", "[BOM]",
                                "NodeFieldSeparator", "/", "DoTrailingSeparators", "true", "OutputEncoding", "CP1252"})
            s.Export(s.Gearbox())

            Dim file = Directory.GetFiles(s.OutFolder).Single()
            ' Only the node section uses "/", so the title's slash becomes a space and cannot
            ' split a field. Both sections add a trailing separator to data lines but not to
            ' headers.
            Assert.Equal({"[NODES]", "Number/Revision/Title/File/Material/Mass kg/Supplier/Plant",
                          "TOP-1/B//Top.asm//2.625/In house/1000/", "SH-1/A/Welle Ø20 25/Shaft.par/Steel/0.785/ACME/1000/",
                          "SUB-1/A//Sub.asm//0.920/In house/1000/", "LD-1/A//Lid.psm/Alu/0.135/In house/1000/",
                          "[BOM]", "Assembly;Component;Quantity;Unit", "TOP-1;SH-1;3;PCE;", "TOP-1;SUB-1;1;PCE;", "SUB-1;LD-1;1;PCE;", "SUB-1;SH-1;1;PCE;"},
                         IO.File.ReadAllLines(file, Text.Encoding.GetEncoding(1252)))
            ' CP1252 writes Ø as the single byte D8.
            Assert.Contains(CByte(&HD8), IO.File.ReadAllBytes(file))
        End Using
    End Sub

    <Fact>
    Public Sub IndividualFilesHoldOneElementEachWithTheirOwnTitles()
        ' Empty patterns give default names per element: Node_…_D.art for every element, and
        ' Bom_…_D.list only for the two assemblies.
        Using s As New Session({"OutputNodesMode", "IndividualFiles", "OutputBomMode", "IndividualFiles", "NodeFilePattern", "", "BomFilePattern", "",
                                "EnableNodeHeader", "false", "EnableBomHeader", "false", "OneFieldPerLine", "true", "OneBomFieldPerLine", "true",
                                "EnableBomTitles", "true", "BomTitleSeparator", "="})
            s.Export(s.Gearbox())

            Dim files = s.Files()
            Assert.Equal({"Bom_TOP-1_B_SUB-1_D.list", "Bom_TOP-1_B_TOP-1_D.list", "Node_TOP-1_B_LD-1_D.art", "Node_TOP-1_B_SH-1_D.art",
                          "Node_TOP-1_B_SUB-1_D.art", "Node_TOP-1_B_TOP-1_D.art"}, files.Keys.OrderBy(Function(k) k))
            ' OneFieldPerLine puts each value on its own line, and no header is written.
            Assert.Equal({"LD-1", "A", "", "Lid.psm", "Alu", "0.135", "In house", "1000"}, files("Node_TOP-1_B_LD-1_D.art"))
            ' Each BOM value gets its header name and "=" in front.
            Assert.Equal({"Assembly=SUB-1", "Component=LD-1", "Quantity=1", "Unit=PCE", "Assembly=SUB-1", "Component=SH-1", "Quantity=1", "Unit=PCE"},
                         files("Bom_TOP-1_B_SUB-1_D.list"))
        End Using
    End Sub

    <Fact>
    Public Sub FilesOfTheSameNameAreReplacedOnlyWhenConfigured()
        For Each delete In {"true", "false"}
            Using s As New Session({"NodeFilePattern", "{0}.erp", "BomFilePattern", "{0}_bom.erp", "DeleteExistingFiles", delete})
                Dim top = s.Gearbox()
                ' An older TOP-1.erp already holds the name the node pattern produces.
                IO.File.WriteAllText(Path.Combine(s.OutFolder, "TOP-1.erp"), "old")
                s.Export(top)
                ' Only DeleteExistingFiles true replaces it. With false, "old" stays and the BOM
                ' file is not written either, while no .temp file remains in either case.
                Assert.Equal(If(delete = "true", "Number", "old"), IO.File.ReadAllLines(Path.Combine(s.OutFolder, "TOP-1.erp"))(0).Split(";"c)(0))
                Assert.Equal(delete = "true", IO.File.Exists(Path.Combine(s.OutFolder, "TOP-1_bom.erp")))
                Assert.Empty(Directory.GetFiles(s.OutFolder, "*.temp"))
            End Using
        Next
    End Sub

    <Theory>
    <InlineData("TargetPath=/no/such/folder", "Target path not found: /no/such/folder")>
    <InlineData("OutputGeneralMode=Combined", "Requested value 'Combined' was not found.")>
    <InlineData("DoNodeOutput=false;OutputGeneralMode=ModeNone", "No node and no BOM output: nothing would be written")>
    <InlineData("DoNodeOutput=false;OutputBomMode=OneFile", "Options not allowed together: OutputBomMode=OneFile and DoNodeOutput=False")>
    Public Sub GlobalPreferencesThatCannotWorkStopTheTool(options As String, error1 As String)
        ' "A=x;B=y" becomes the pairs {"A","x","B","y"} that WriteOptions sets in OutputOptions.
        Using s As New Session(options.Split(";"c).SelectMany(Function(o) o.Split("="c)).ToArray())
            Assert.False(s.Initialized)
            ' The single message holds the error on a line of its own.
            Assert.Contains(vbCrLf & error1 & vbCrLf, s.Messages.Single())
        End Using
    End Sub

    <Fact>
    Public Sub RereadPreferencesFindAFieldOfAnUnknownSource()
        ' With RereadPreferences true, the file is read again at export, so a change made after
        ' initialisation is checked then.
        Using s As New Session({"RereadPreferences", "true"})
            Dim file = Path.Combine(s.Folder, "ExpERP.xml")
            Dim transfer = XDocument.Load(file).Root.Element("TransferOptions")
            ' The first CONSTANT source becomes CONST2. The message names Plant as field 7, its
            ' zero-based column.
            transfer.Descendants("SourceElement").First(Function(e) e.Value = "CONSTANT").Value = "CONST2"
            s.WriteOptions(file, {"RereadPreferences", "true"}, transfer)
            s.Export(s.Gearbox())
            ' The message shows a backslash before ExpERP.xml, so the path is compared in that
            ' form.
            Assert.StartsWith("VALRETIASEToolExpERP: Configuration error in the global preferences " & file.Replace("/ExpERP", "\ExpERP") & vbCrLf &
                              "Element source element ""CONST2"" not valid for field ""Plant"" (7)", s.Messages.Single())
            Assert.Empty(s.Files())
        End Using
    End Sub

End Class
