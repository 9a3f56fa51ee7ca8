''' <summary>
''' The README's example (section "DimEdit library (005)"), line for line, with its results checked; outside the
''' root namespace, as in a program of one's own with the README's imports (the project's).
''' </summary>
Namespace Global.ReadmeExample
Public Class ExampleTest

    <Fact>
    Public Sub ReadmeExample()
        Dim drawingPath As String = VALRETIA.SETool.DimEdit.Tests.NewDraft("<Dimension Name=""A"" Type=""Linear"" Value=""0.1""><Style Name=""ISO""/></Dimension>").FullName
        Dim languagesFolder As String = Path.Combine(Path.GetDirectoryName(GetType(DimEdFunctions).Assembly.Location), "Languages")

        ' --- README example ---
        Dim app As New StandInApplication()
        Dim draft As StandInDraftDocument = app.Documents.Open(drawingPath)
        Dim dimension As Dimension = draft.Sheets(0).Dimensions(0)

        VALRETIA.SETool.DimEdit.VALRETIATool.SEApplication = app
        VALRETIA.SETool.DimEdit.VALRETIATool.ToolNls = New NLS("DimEdit", "en-US", languagesFolder)
        CType(VALRETIA.SETool.DimEdit.VALRETIATool.ToolOptions.GetPrivateOptionByType(GetType(ToolPrivateProperties)), ToolPrivateProperties).DimCountNumber = 4

        GenerateCountStrings(4, False)
        Dim multiplied As Boolean = SetDim(EDimFunctions.MultiplyXn, 0, dimension)   ' True: prefix "4 x 25 ( =", suffix ")"
        Dim arcLength As Boolean = SetDim(EDimFunctions.PrefixArcLength, 0, dimension) ' False: not an arc-length dimension
        Dim tip As String = GetSpecialToolTip(EDimFunctions.MultiplyXn, VALRETIA.SETool.DimEdit.VALRETIATool.ToolNls) ' "Multiply: 4 x"
        draft.Save()
        ' --- end of example ---

        Assert.True(multiplied)
        Assert.False(arcLength)
        Assert.Equal("Multiply: 4 x", tip)
        Dim saved As XElement = XDocument.Load(drawingPath).Root.Element("Sheet").Element("Dimension")
        Assert.Equal("4 x 25 ( =", saved.@Prefix)
        Assert.Equal(")", saved.@Suffix)
    End Sub

End Class
End Namespace
