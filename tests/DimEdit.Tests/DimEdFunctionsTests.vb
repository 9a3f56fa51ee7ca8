''' <summary>
''' DimEdFunctions' jobs on stand-in draft dimensions: SetDim by function group, GenerateCountStrings,
''' GetSpecialToolTip, and the rules they rest on (direction of the dimension line, document style,
''' maintenance pack, tolerance texts).
''' </summary>
Public Class DimEdFunctionsTests

    ''' <summary>
    ''' Attribute texts for NewDim, the dimension's type.
    ''' </summary>
    Private Const Linear As String = "Type='Linear'"
    Private Const Radial As String = "Type='Radial'"
    ''' <summary>
    ''' Strokes gives both ends a stroke, so the tests can see whether SetDim puts the document
    ''' style's terminator in their place.
    ''' </summary>
    Private Const Strokes As String = "TerminatorType='Stroke' OriginTerminatorType='Stroke'"

    ' ---- SetDim, one test per function group ----

    <Fact>
    Public Sub SetDim_Arrows()
        Dim d As Dimension = NewDim(Linear, Strokes)             ' points right: direction 0
        ' On a dimension pointing right, LineArrowLeft shows the terminators outside and the
        ' projection lines normally, and it returns True for an accepted job.
        Assert.True(SetDim(EDimFunctions.LineArrowLeft, 0, d))
        Assert.Equal(DimTermDisplayTypeConstants.igDimTermDisplayOutside, d.Style.TerminatorDisplay)
        Assert.Equal(DimProjDisplayTypeConstants.igDimProjDisplayNormal, d.Style.ProjectionLineDisplay)
        Assert.Equal(DimTermTypeConstants.igTriangleFilled, d.Style.TerminatorType)   ' the document style's
        Assert.Equal(DimTermTypeConstants.igTriangleFilled, d.Style.OriginTerminatorType)
        ' LineArrowRight is the mirror: terminators inside, projection lines hidden.
        SetDim(EDimFunctions.LineArrowRight, 0, d)
        Assert.Equal(DimTermDisplayTypeConstants.igDimTermDisplayInside, d.Style.TerminatorDisplay)
        Assert.Equal(DimProjDisplayTypeConstants.igDimProjDisplayHide, d.Style.ProjectionLineDisplay)
        SetDim(EDimFunctions.LineArrowBoth, 0, d)
        Assert.Equal(DimTermDisplayTypeConstants.igDimTermDisplayDefault, d.Style.TerminatorDisplay)
        Assert.Equal(DimProjDisplayTypeConstants.igDimProjDisplayShow, d.Style.ProjectionLineDisplay)
        SetDim(EDimFunctions.LineArrowNone, 0, d)
        Assert.Equal(DimProjDisplayTypeConstants.igDimProjDisplayDefault, d.Style.ProjectionLineDisplay)
        SetDim(EDimFunctions.LineArrowsOutside, 0, d)
        Assert.True(d.TerminatorPosition)
        SetDim(EDimFunctions.LineArrowsInside, 0, d)
        Assert.False(d.TerminatorPosition)
        ' ShowIntersection toggles: the first call shows the projection lines at the intersection
        ' point, the second puts them back to Default.
        SetDim(EDimFunctions.ShowIntersection, 0, d)
        Assert.Equal(DimProjDisplayTypeConstants.igDimProjDisplayShow, d.Style.ProjectionLineDisplayForIntersectionPoint)
        SetDim(EDimFunctions.ShowIntersection, 0, d)
        Assert.Equal(DimProjDisplayTypeConstants.igDimProjDisplayDefault, d.Style.ProjectionLineDisplayForIntersectionPoint)

        ' Direction 4 swaps the sides, so LineArrowLeft here gives Inside, as LineArrowRight does
        ' on the dimension pointing right.
        Dim left As Dimension = NewDim(Linear, "", "0.05,0 0,0")    ' points left: direction 4
        SetDim(EDimFunctions.LineArrowLeft, 0, left)
        Assert.Equal(DimTermDisplayTypeConstants.igDimTermDisplayInside, left.Style.TerminatorDisplay)

        Dim r As Dimension = NewDim(Radial, Strokes, "")          ' no direction for other types
        ' Without a direction the arrow's side is taken as given, and the stroke terminators stay,
        ' so the document style's terminator is put in only on the linear dimension above.
        SetDim(EDimFunctions.LineArrowRight, 0, r)
        Assert.Equal(DimTermDisplayTypeConstants.igDimTermDisplayInside, r.Style.TerminatorDisplay)
        Assert.Equal(DimTermTypeConstants.igStroke, r.Style.TerminatorType)
    End Sub

    <Fact>
    Public Sub SetDim_Points()
        Dim d As Dimension = NewDim(Linear & " TerminatorPosition='true'")
        ' PointRight puts a stroke on the terminator and a filled triangle on the origin, and it
        ' leaves TerminatorPosition as it was (true).
        Assert.True(SetDim(EDimFunctions.PointRight, 0, d))
        Assert.Equal(DimTermTypeConstants.igStroke, d.Style.TerminatorType)
        Assert.Equal(DimTermTypeConstants.igTriangleFilled, d.Style.OriginTerminatorType)
        Assert.True(d.TerminatorPosition)
        ' PointLeft swaps the two ends, and PointBoth strokes both of them.
        SetDim(EDimFunctions.PointLeft, 0, d)
        Assert.Equal(DimTermTypeConstants.igTriangleFilled, d.Style.TerminatorType)
        Assert.Equal(DimTermTypeConstants.igStroke, d.Style.OriginTerminatorType)
        SetDim(EDimFunctions.PointBoth, 0, d)
        Assert.Equal(DimTermTypeConstants.igStroke, d.Style.TerminatorType)
        Assert.Equal(DimTermTypeConstants.igStroke, d.Style.OriginTerminatorType)
        Assert.True(d.TerminatorPosition)

        Dim r As Dimension = NewDim(Radial, "", "")
        ' A radial dimension takes PointLeft just as a linear one does.
        SetDim(EDimFunctions.PointLeft, 0, r)
        Assert.Equal(DimTermTypeConstants.igStroke, r.Style.OriginTerminatorType)
        Assert.Equal(DimTermTypeConstants.igTriangleFilled, r.Style.TerminatorType)
    End Sub

    <Fact>
    Public Sub SetDim_DiameterAndRadiusLines()
        Dim r As Dimension = NewDim(Radial & " TerminatorPosition='true'")
        ' Bent and not bent set the text orientation of a radial dimension; a linear one refuses
        ' these jobs, and its LineConnect stays false.
        Assert.True(SetDim(EDimFunctions.DiameterBent, 0, r))
        Assert.Equal(DimTextOrientationConstants.igDimTextOrientationBentHorizontal, r.Style.TextOrientation)
        SetDim(EDimFunctions.DiameterNotBent, 0, r)
        Assert.Equal(DimTextOrientationConstants.igDimTextOrientationHorizontal, r.Style.TextOrientation)
        ' RadiusLineConnect joins the line and clears TerminatorPosition; RadiusLineConnInside
        ' sets TerminatorPosition again.
        Assert.True(SetDim(EDimFunctions.RadiusLineConnect, 0, r))
        Assert.True(r.Style.LineConnect)
        Assert.False(r.TerminatorPosition)
        SetDim(EDimFunctions.RadiusLineConnInside, 0, r)
        Assert.True(r.TerminatorPosition)
        SetDim(EDimFunctions.RadiusLineNotConnect, 0, r)
        Assert.False(r.Style.LineConnect)

        Dim d As Dimension = NewDim(Linear)
        Assert.False(SetDim(EDimFunctions.DiameterBent, 0, d))
        Assert.False(SetDim(EDimFunctions.RadiusLineConnect, 0, d))
        Assert.False(SetDim(EDimFunctions.RadiusLineConnInside, 0, d))
        Assert.False(d.Style.LineConnect)
    End Sub

    <Fact>
    Public Sub SetDim_ValuePosition()
        Dim d As Dimension = NewDim(Linear, "Height='0.004'")
        ' The break distance is a quarter of the text height: 0.004 / 4 = 0.001, compared to 9
        ' decimals.
        Assert.True(SetDim(EDimFunctions.ValueRight, 0, d))
        Assert.Equal(DimBreakPositionConstants.igDimBreakTextRight, d.BreakPosition)
        Assert.Equal(0.001, d.BreakDistance, 9)
        SetDim(EDimFunctions.ValueLeft, 0, d)
        Assert.Equal(DimBreakPositionConstants.igDimBreakTextLeft, d.BreakPosition)
        SetDim(EDimFunctions.ValueCenter, 0, d)
        Assert.Equal(DimBreakPositionConstants.igDimBreakTextCenter, d.BreakPosition)
        ' Centred, the break distance is 0.5.
        Assert.Equal(0.5, d.BreakDistance)
        ' ValueBackground toggles the background fill on each call.
        SetDim(EDimFunctions.ValueBackground, 0, d)
        Assert.True(d.Style.TextAutoFillBackground)
        SetDim(EDimFunctions.ValueBackground, 0, d)
        Assert.False(d.Style.TextAutoFillBackground)

        Dim s As Dimension = NewDim("Type='SymmetricDiameter'", "Height='0.004'")
        SetDim(EDimFunctions.ValueRight, 0, s)
        ' A symmetric diameter dimension flips the side: ValueRight gives text left.
        Assert.Equal(DimBreakPositionConstants.igDimBreakTextLeft, s.BreakPosition)
        Dim a As Dimension = NewDim("Type='Angular'")              ' no position for other types
        ' The job is accepted even though the position stays centred.
        Assert.True(SetDim(EDimFunctions.ValueRight, 0, a))
        Assert.Equal(DimBreakPositionConstants.igDimBreakTextCenter, a.BreakPosition)
    End Sub

    <Fact>
    Public Sub SetDim_Prefixes()
        Dim d As Dimension = NewDim(Linear & " Prefix='SW'")
        ' PrefixDiameter toggles %DI; each job in the loop replaces the prefix left by the one
        ' before.
        Assert.True(SetDim(EDimFunctions.PrefixDiameter, 0, d))
        Assert.Equal("%DI", d.PrefixString)
        SetDim(EDimFunctions.PrefixDiameter, 0, d)
        Assert.Equal("", d.PrefixString)
        For Each c In {(EDimFunctions.PrefixSquare, "%SQ"), (EDimFunctions.PrefixWidthFlats, "SW"), (EDimFunctions.PrefixTilde, "~"),
                       (EDimFunctions.PrefixSystem, "Sys"), (EDimFunctions.PrefixSphereDiameter, "S%DI"), (EDimFunctions.PrefixDevelopedLength, "%IL")}
            Assert.True(SetDim(c.Item1, 0, d))
            Assert.Equal(c.Item2, d.PrefixString)
        Next
        SetDim(EDimFunctions.PrefixDiamOff, 0, d)
        Assert.Equal("", d.PrefixString)
        ' A linear dimension refuses the sphere radius and arc length prefixes.
        Assert.False(SetDim(EDimFunctions.PrefixSphereRadius, 0, d))
        Assert.False(SetDim(EDimFunctions.PrefixArcLength, 0, d))

        Dim r As Dimension = NewDim(Radial)
        SetDim(EDimFunctions.PrefixDiameter, 0, r)
        ' On a radial dimension PrefixDiameter sets AutoSuppressDiameter in the style rather than
        ' writing the prefix text.
        Assert.True(r.Style.AutoSuppressDiameter)
        Assert.True(SetDim(EDimFunctions.PrefixSphereRadius, 0, r))
        Assert.Equal("S", r.PrefixString)
        Assert.False(SetDim(EDimFunctions.PrefixSquare, 0, r))
        Assert.False(SetDim(EDimFunctions.PrefixWidthFlats, 0, r))
        Assert.False(SetDim(EDimFunctions.PrefixSphereDiameter, 0, r))
        Dim s As Dimension = NewDim("Type='SymmetricDiameter'")
        SetDim(EDimFunctions.PrefixDiameter, 0, s)
        ' A symmetric diameter dimension takes PrefixDiameter as SuppressSymmetricDiameterSymbol.
        Assert.True(s.Style.SuppressSymmetricDiameterSymbol)
        Assert.False(SetDim(EDimFunctions.PrefixSquare, 0, s))  ' only with symbol position 1
        Dim arc As Dimension = NewDim("Type='ArcLength'")
        Assert.True(SetDim(EDimFunctions.PrefixArcLength, 0, arc))
        Assert.Equal("%AL", arc.PrefixString)
    End Sub

    <Fact>
    Public Sub SetDim_ReferenceBasicInspectionEqual()
        Dim d As Dimension = NewDim(Linear & " Prefix='%TS' Superfix='a'")
        ' ReferenceDim toggles between the reference and default display types.
        SetDim(EDimFunctions.ReferenceDim, 0, d)
        Assert.Equal(DimDispTypeConstants.igDimDisplayReference, d.DisplayType)
        SetDim(EDimFunctions.ReferenceDim, 0, d)
        Assert.Equal(DimDispTypeConstants.igDimDisplayDefault, d.DisplayType)
        ' HoleCallout removes the %TS prefix and sets the hole callout display.
        Assert.True(SetDim(EDimFunctions.HoleCallout, 0, d))
        Assert.Equal("", d.PrefixString)
        Assert.Equal(DimDispTypeConstants.igDimDisplayHoleCallout, d.DisplayType)
        ' BaseSizeDim wraps the value in brackets and puts the display back to Default.
        SetDim(EDimFunctions.BaseSizeDim, 0, d)
        Assert.Equal("[", d.PrefixString)
        Assert.Equal("]", d.SuffixString)
        Assert.Equal(DimDispTypeConstants.igDimDisplayDefault, d.DisplayType)
        ' InspectionDim removes the brackets and toggles Inspection.
        SetDim(EDimFunctions.InspectionDim, 0, d)
        Assert.Equal("", d.PrefixString & d.SuffixString)
        Assert.True(d.Inspection)
        SetDim(EDimFunctions.InspectionDim, 0, d)
        Assert.False(d.Inspection)
        ' Equal writes "=" as the override text and clears the superfix; ReferenceEqual writes
        ' "(=)".
        Assert.True(SetDim(EDimFunctions.Equal, 0, d))
        Assert.Equal("=", d.OverrideString)
        Assert.Equal("", d.SuperfixString)
        SetDim(EDimFunctions.ReferenceEqual, 0, d)
        Assert.Equal("(=)", d.OverrideString)

        ' Refused: ReferenceEqual on a coordinate dimension, Equal on a radial one, HoleCallout on
        ' an angular one.
        Assert.False(SetDim(EDimFunctions.ReferenceEqual, 0, NewDim("Type='Coordinate'")))
        Assert.False(SetDim(EDimFunctions.Equal, 0, NewDim(Radial)))
        Assert.False(SetDim(EDimFunctions.HoleCallout, 0, NewDim("Type='Angular'")))
    End Sub

    <Fact>
    Public Sub SetDim_Postfixes()
        Dim d As Dimension = NewDim(Linear & " Superfix='a' Prefix='p'")
        ' Each postfix replaces the suffix and leaves the prefix alone.
        For Each c In {(EDimFunctions.PostX2, "(2x)"), (EDimFunctions.PostX4, "(4x)"), (EDimFunctions.MinDim, "min"),
                       (EDimFunctions.MaxDim, "max"), (EDimFunctions.X45Deg, "x45°")}
            Assert.True(SetDim(c.Item1, 0, d))
            Assert.Equal(c.Item2, d.SuffixString)
        Next
        ' PostXn takes its count from the last GenerateCountStrings call: 3 gives "(3x)".
        GenerateCountStrings(3, False)
        SetDim(EDimFunctions.PostXn, 0, d)
        Assert.Equal("(3x)", d.SuffixString)
        ' BaseDim clears the prefix, suffix and superfix and toggles the basic display.
        SetDim(EDimFunctions.BaseDim, 0, d)
        Assert.Equal("", d.PrefixString & d.SuffixString & d.SuperfixString)
        Assert.Equal(DimDispTypeConstants.igDimDisplayBasic, d.DisplayType)
        SetDim(EDimFunctions.BaseDim, 0, d)
        Assert.Equal(DimDispTypeConstants.igDimDisplayDefault, d.DisplayType)
    End Sub

    <Fact>
    Public Sub SetDim_Multiply()
        ' The count comes from GenerateCountStrings(4, False).
        GenerateCountStrings(4, False)
        ' Value 1.5707963267948966 is 90° in radians; 90 / 4 = 22.5 fills PrefixFormatAng "{0} x
        ' {1:0.#}° ( =", and the display goes from Equivalent back to Default.
        Dim a As Dimension = NewDim("Type='Angular' Value='1.5707963267948966' DisplayType='Equivalent'")
        Assert.True(SetDim(EDimFunctions.MultiplyX2, 0, a))
        Assert.Equal("4 x 22.5° ( =", a.PrefixString)
        Assert.Equal(")", a.SuffixString)
        Assert.Equal(DimDispTypeConstants.igDimDisplayDefault, a.DisplayType)
        Dim r As Dimension = NewDim(Radial & " Suffix='s'")
        ' The radial dimension gets only the plain "4 x" prefix and keeps its own suffix "s".
        Assert.True(SetDim(EDimFunctions.MultiplyX4, 0, r))
        Assert.Equal("4 x", r.PrefixString)
        Assert.Equal("s", r.SuffixString)
        Assert.False(SetDim(EDimFunctions.MultiplyXn, 0, NewDim("Type='ArcLength'")))

        ' Over the full circle with 8: 360 / 8 = 45 gives "8 x 45°" and the suffix "( = 360° )",
        ' with the display Equivalent and the terminators outside; a linear dimension refuses it.
        GenerateCountStrings(8, True)
        Assert.True(SetDim(EDimFunctions.MultiplyXnFullCircle, 0, a))
        Assert.Equal("8 x 45°", a.PrefixString)
        Assert.Equal("( = 360° )", a.SuffixString)
        Assert.Equal(DimDispTypeConstants.igDimDisplayEquivalent, a.DisplayType)
        Assert.Equal(DimTermDisplayTypeConstants.igDimTermDisplayOutside, a.Style.TerminatorDisplay)
        Assert.False(SetDim(EDimFunctions.MultiplyXnFullCircle, 0, NewDim(Linear)))
    End Sub

    <Fact>
    Public Sub SetDim_Resets()
        ' Every text, flag and tolerance set, so each reset shows what it clears and what it
        ' leaves.
        Dim all As String = " Prefix='p' Suffix='s' Superfix='a' Subfix='b' Subfix2='c' Override='o' DisplayType='Reference' Inspection='true'" &
                            " TerminatorPosition='true' UpperTolerance='+0.1' LowerTolerance='-0.1' ToleranceSymbol='H7'"
        Dim style As String = Strokes & " TextAutoFillBackground='true' TerminatorDisplay='Inside' ProjectionLineDisplay='Hide' SymbolPosition='1'"
        Dim d As Dimension = NewDim(Linear & all, style)
        ' ResetPrefix and ResetPostfix clear only their own string.
        SetDim(EDimFunctions.ResetPrefix, 0, d)
        Assert.Equal("", d.PrefixString)
        SetDim(EDimFunctions.ResetPostfix, 0, d)
        Assert.Equal("", d.SuffixString)
        ' ResetDim clears the display type, the override and the background fill, and keeps the
        ' superfix.
        SetDim(EDimFunctions.ResetDim, 0, d)
        Assert.Equal(DimDispTypeConstants.igDimDisplayDefault, d.DisplayType)
        Assert.Equal("", d.OverrideString)
        Assert.False(d.Style.TextAutoFillBackground)
        Assert.Equal("a", d.SuperfixString)

        d = NewDim(Linear & all, style)
        ' ResetAll also clears the tolerances and the style: filled terminators, default
        ' terminator display, projection lines shown, symbol either side of the value.
        Assert.True(SetDim(EDimFunctions.ResetAll, 0, d))
        Assert.Equal("", d.PrefixString & d.SuffixString & d.SuperfixString & d.SubfixString & d.SubfixString2 & d.OverrideString)
        Assert.Equal("", d.PrimaryUpperTolerance & d.PrimaryLowerTolerance & d.PrimaryToleranceSymbol)
        Assert.Equal(DimDispTypeConstants.igDimDisplayDefault, d.DisplayType)
        Assert.False(d.Inspection Or d.TerminatorPosition Or d.Style.TextAutoFillBackground)
        Assert.Equal(DimTermTypeConstants.igTriangleFilled, d.Style.TerminatorType)
        Assert.Equal(DimTermDisplayTypeConstants.igDimTermDisplayDefault, d.Style.TerminatorDisplay)
        Assert.Equal(DimProjDisplayTypeConstants.igDimProjDisplayShow, d.Style.ProjectionLineDisplay)
        Assert.Equal(DimSymbolPositionConstants.igDimSymbolPositionEitherSideOfNumericValue, d.Style.SymbolPosition)
    End Sub

    <Fact>
    Public Sub SetDim_ToleranceDisplay()
        Dim d As Dimension = NewDim(Linear & " UpperTolerance='+0.1' LowerTolerance='-0.05' Prefix='[' Suffix=']' DisplayType='Basic'")
        ' DimValueNominal drops the basic display and its brackets.
        SetDim(EDimFunctions.DimValueNominal, 0, d)
        Assert.Equal(DimDispTypeConstants.igDimDisplayDefault, d.DisplayType)
        Assert.Equal("", d.PrefixString & d.SuffixString)
        ' Mode 0 shows the tolerance as alphanumeric text without signs, mode 1 as inspection with
        ' signs, mode 2 as unilateral; it is refused when the dimension has no tolerance.
        Assert.True(SetDim(EDimFunctions.DimValueTolerance, 0, d))
        Assert.Equal(DimDispTypeConstants.igDimDisplayAlphaNumeric, d.DisplayType)
        Assert.Equal("0.1 0.05", d.PrimaryUpperTolerance & " " & d.PrimaryLowerTolerance)
        Assert.True(SetDim(EDimFunctions.DimValueTolerance, 1, d))
        Assert.Equal(DimDispTypeConstants.igDimDisplayInspection, d.DisplayType)
        Assert.Equal("+0.1 -0.05", d.PrimaryUpperTolerance & " " & d.PrimaryLowerTolerance)
        SetDim(EDimFunctions.DimValueTolerance, 2, d)
        Assert.Equal(DimDispTypeConstants.igDimDisplayUnilateral, d.DisplayType)
        SetDim(EDimFunctions.DimValueTolerance, 0, d)
        Assert.Equal(DimDispTypeConstants.igDimDisplayAlphaNumeric, d.DisplayType)
        Assert.False(SetDim(EDimFunctions.DimValueTolerance, 0, NewDim(Linear)))   ' no tolerance

        Dim c As Dimension = NewDim(Linear & " ToleranceSymbol='H7' HoleClass='H7'")
        ' Hole and shaft need both classes, so a dimension with only a hole class is refused and
        ' its display stays Default.
        Assert.False(SetDim(EDimFunctions.DimValueHoleShaft, 1, c))              ' needs both classes
        Assert.Equal(DimDispTypeConstants.igDimDisplayDefault, c.DisplayType)
        ' Mode 2 of the tolerance class display also switches on the standard limit and fit
        ' tolerance.
        Assert.True(SetDim(EDimFunctions.DimValueTolClass, 2, c))
        Assert.Equal(DimDispTypeConstants.igDimDisplayToleranceClass, c.DisplayType)
        Assert.True(c.UseStandardLimitAndFitTolerance)
        Dim hs As Dimension = NewDim(Linear & " ToleranceSymbol='H7/g6' HoleClass='H7' ShaftClass='g6'")
        Assert.True(SetDim(EDimFunctions.DimValueHoleShaft, 1, hs))
        Assert.Equal(DimDispTypeConstants.igDimDisplayInterference, hs.DisplayType)
        ' With a tolerance symbol but no hole class, the tolerance class job is refused; so is
        ' NoFunction.
        Assert.False(SetDim(EDimFunctions.DimValueTolClass, 0, NewDim(Linear & " ToleranceSymbol='H7'")))
        Assert.False(SetDim(EDimFunctions.NoFunction, 0, hs))
    End Sub

    ' ---- GenerateCountStrings ----

    <Fact>
    Public Sub GenerateCountStrings_BuildsTheNxTexts()
        GenerateCountStrings(3, False)
        ' With a sum the formats carry the value and the "( =" ... ")" pair; the count is kept in
        ' CurrentRepeatCount.
        Assert.Equal({"3 x", "{0} x {1:0.#} ( =", "{0} x {1:0.#}° ( =", ")"}, {Prefix, PrefixFormat, PrefixFormatAng, Suffix})
        Assert.Equal(3, CurrentRepeatCount)
        ' Full-circle counts go to RepeatCount360 and leave CurrentRepeatCount at 3; the suffix
        ' becomes "( = 360° )".
        GenerateCountStrings(6, True)
        Assert.Equal({"6 x", "{0} x {1:0.#}°", "( = 360° )"}, {Prefix, PrefixFormatAng, Suffix})
        Assert.Equal(6, RepeatCount360)
        Assert.Equal(3, CurrentRepeatCount)
        ' With DoSum off the formats drop the value and the suffix is empty; Finally turns DoSum
        ' back on, since it is shared and other tests rely on the sum.
        DoSum = False
        Try
            GenerateCountStrings(5, True)
            Assert.Equal({"5 x", "{0} x", "{0} x", ""}, {Prefix, PrefixFormat, PrefixFormatAng, Suffix})
            GenerateCountStrings(2, False)
            Assert.Equal({"2 x", "{0} x", "{0} x", ""}, {Prefix, PrefixFormat, PrefixFormatAng, Suffix})
        Finally
            DoSum = True
        End Try
    End Sub

    ' ---- GetSpecialToolTip ----

    <Fact>
    Public Sub GetSpecialToolTip_TextOfTheFunction()
        ' The language file is read from the Languages folder beside DimEdFunctions' library and
        ' set as the tool's texts.
        Dim nls As New NLS("DimEdit", "en-US", Path.Combine(Path.GetDirectoryName(GetType(DimEdFunctions).Assembly.Location), "Languages"))
        VALRETIATool.ToolNls = nls
        ' GetPrivateOptionByType keeps one object per type, so the counts set here are the ones
        ' GetSpecialToolTip reads.
        Dim counts As ToolPrivateProperties = VALRETIATool.ToolOptions.GetPrivateOptionByType(GetType(ToolPrivateProperties))
        counts.DimCountNumber = 6
        counts.DimCount360Number = 12
        Assert.Equal("Multiply: 6 x", GetSpecialToolTip(EDimFunctions.MultiplyXn, nls))
        Assert.Equal("Multiply over the full circle: 12 x (= 360°)", GetSpecialToolTip(EDimFunctions.MultiplyXnFullCircle, nls))
        ' A function with a fixed count has no special tooltip: "".
        Assert.Equal("", GetSpecialToolTip(EDimFunctions.MultiplyX2, nls))
    End Sub

    ' ---- Rules the jobs rest on ----

    <Fact>
    Public Sub Direction_OfTheDimensionLine_PicksTheSide()
        ' ValueRight: right/up (0-2, 7) -> text right, left/down (3-6) -> text left, no direction -> unchanged.
        For Each c In {({"0,0 0.05,0", "Right"}), ({"0,0 0,0.05", "Right"}), ({"0,0 0.05,-0.05", "Right"}),
                       ({"0,0 -0.05,0.05", "Left"}), ({"0,0 0,-0.05", "Left"}), ({"0,0", "Center"}), ({"0,0 0,0", "Center"})}
            ' Worked: "0,0 0.05,-0.05" points right and down (direction 7), so the text goes
            ' right; a single point or a line of zero length has no direction and stays centred.
            Dim d As Dimension = NewDim(Linear, "", c(0))
            SetDim(EDimFunctions.ValueRight, 0, d)
            Assert.Equal("igDimBreakText" & c(1), d.BreakPosition.ToString())
        Next
    End Sub

    <Fact>
    Public Sub DocumentStyle_OfTheSameName_GivesTheTerminator()
        ' The fourth argument names a document style; the style of the same name, with Stroke,
        ' gives the terminator.
        Dim d As Dimension = NewDim(Linear, "", "0,0 0.05,0", "Stroke")
        SetDim(EDimFunctions.LineArrowBoth, 0, d)
        Assert.Equal(DimTermTypeConstants.igStroke, d.Style.TerminatorType)
        ' With the name Other no document style matches, so a filled triangle is used.
        d = NewDim(Linear, "Name='Other' " & Strokes, "0,0 0.05,0", "Stroke")  ' no such document style: filled
        SetDim(EDimFunctions.LineArrowBoth, 0, d)
        Assert.Equal(DimTermTypeConstants.igTriangleFilled, d.Style.TerminatorType)
    End Sub

    <Fact>
    Public Sub Tolerance_FromInspection_NeedsMaintenancePack2()
        Dim d As Dimension = NewDim(Linear & " UpperTolerance='+0.1' DisplayType='Inspection'")
        ' The maintenance pack is the third part of the version: 1 here, so taking the tolerance
        ' from the inspection display is refused and the display stays.
        CType(VALRETIATool.SEApplication, StandInApplication).Version = "224.0.1.0"
        Assert.False(SetDim(EDimFunctions.DimValueTolerance, 0, d))
        Assert.Equal(DimDispTypeConstants.igDimDisplayInspection, d.DisplayType)
        ' Pack 2 is enough: the job is accepted and the display becomes alphanumeric.
        CType(VALRETIATool.SEApplication, StandInApplication).Version = "224.0.2.0"
        Assert.True(SetDim(EDimFunctions.DimValueTolerance, 0, d))
        Assert.Equal(DimDispTypeConstants.igDimDisplayAlphaNumeric, d.DisplayType)
    End Sub

    <Fact>
    Public Sub Tolerance_Texts_AreReadTheSameInACommaCulture()
        ' Tolerance texts are written with a point and must be read the same under a comma
        ' culture.
        Dim d As Dimension = NewDim(Linear & " UpperTolerance='0.05' LowerTolerance='0.02' DisplayType='AlphaNumeric'")
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("de-DE")
        Try
            Assert.True(SetDim(EDimFunctions.DimValueTolerance, 1, d))
            ' The signs are added and the output follows the current culture's comma; Finally puts
            ' the invariant culture back for the other tests.
            Assert.Equal("+0,05 -0,02", d.PrimaryUpperTolerance & " " & d.PrimaryLowerTolerance)
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = Globalization.CultureInfo.InvariantCulture
        End Try
    End Sub

End Class
