''' <summary>
''' Writes a stand-in draft (one sheet) holding the given dimension, opens it in a new stand-in Solid Edge
''' and hands that to DimEdFunctions through VALRETIATool. The document's dimension style "ISO" has the
''' terminator docTerminator.
''' </summary>
Module Draft

    Function NewDraft(sheetXml As String, Optional docTerminator As String = "TriangleFilled") As StandInDraftDocument
        Threading.Thread.CurrentThread.CurrentCulture = Globalization.CultureInfo.InvariantCulture
        Dim folder As String = Path.Combine(Path.GetTempPath(), "DimEdit.Tests", Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(folder)
        Dim file As String = Path.Combine(folder, "Drawing.dft")
        System.IO.File.WriteAllText(file, "<SolidEdgeDocument Type=""Draft""><DimensionStyles><DimensionStyle Name=""ISO"" TerminatorType=""" &
                                    docTerminator & """/></DimensionStyles><Sheet Name=""Sheet1"">" & sheetXml & "</Sheet></SolidEdgeDocument>")
        Dim app As New StandInApplication()
        VALRETIATool.SEApplication = app
        Return app.Documents.Open(file)
    End Function

    ''' <summary>A dimension of the given attributes, style attributes and terminator points "x1,y1 x2,y2" (metres).</summary>
    Function NewDim(attributes As String, Optional style As String = "", Optional ends As String = "0,0 0.05,0",
                    Optional docTerminator As String = "TriangleFilled") As StandInDimension
        Dim terminators As String = ""
        For Each point As String In ends.Split(" "c)
            If point <> "" Then terminators &= "<Terminator X=""" & point.Split(","c)(0) & """ Y=""" & point.Split(","c)(1) & """/>"
        Next
        Return NewDraft("<Dimension Name=""D"" " & attributes & "><Style " & If(style.Contains("Name="), "", "Name='ISO' ") & style & "/>" & terminators & "</Dimension>",
                        docTerminator).Sheets(0).Dimensions(0)
    End Function

End Module
