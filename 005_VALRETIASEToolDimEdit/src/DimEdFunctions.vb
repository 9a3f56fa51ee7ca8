Imports VALRETIA.Framework.Text
Imports SolidEdgeAssembly_VALRETIA
Imports SolidEdgeDraft_VALRETIA
Imports SolidEdgeFramework_VALRETIA
Imports SolidEdgeFrameworkSupport_VALRETIA
Imports SolidEdgePart_VALRETIA

Public Module DimEdFunctions

#Region "DimEdFunctions"

    Enum ENavGroups
        NGFavorites
        NGLinesAndSymbols
        NGArrows
        NGPosition
        NGPrefix
        NGSpecial
        NGReset
        NGDimType
    End Enum

    ''' <summary>
    ''' Function codes passed to SetDim, grouped in blocks of one hundred. The numeric values matter
    ''' beyond SetDim: GetSpecialToolTip formats the value with four digits into a resource key, so
    ''' MultiplyXn (1202) reads "ToolTips.Button1202". Renumbering a member changes which tooltip
    ''' text it gets.
    ''' </summary>
    Public Enum EDimFunctions
        ''' <summary>
        ''' SetDim returns False for this code without touching the dimension.
        ''' </summary>
        NoFunction = -1
        LineArrowLeft = 0
        LineArrowRight = 1
        LineArrowBoth = 2
        LineArrowNone = 3
        LineArrowsInside = 100
        LineArrowsOutside = 101
        ShowIntersection = 102
        PointRight = 200
        PointLeft = 201
        PointBoth = 202
        DiameterBent = 300
        DiameterNotBent = 301
        RadiusLineNotConnect = 400
        RadiusLineConnect = 401
        RadiusLineConnInside = 402
        ValueCenter = 500
        ValueRight = 501
        ValueLeft = 502
        ValueBackground = 503
        PrefixDiameter = 600
        PrefixDiamOff = 601
        PrefixSquare = 602
        PrefixWidthFlats = 603
        PrefixTilde = 700
        PrefixSystem = 701
        PrefixSphereDiameter = 702
        PrefixSphereRadius = 703
        PrefixArcLength = 800
        PrefixDevelopedLength = 801
        ReferenceDim = 802
        BaseSizeDim = 803
        InspectionDim = 900
        [Equal] = 901
        ReferenceEqual = 902
        HoleCallout = 903
        PostX2 = 1000
        PostX4 = 1001
        PostXn = 1002
        BaseDim = 1003
        MinDim = 1100
        MaxDim = 1101
        ''' <summary>
        ''' SetDim has no Case for this member, so it falls to Case Else, which shows a message box
        ''' and returns False.
        ''' </summary>
        D1102 = 1102
        X45Deg = 1103
        MultiplyX2 = 1200
        MultiplyX4 = 1201
        MultiplyXn = 1202
        MultiplyXnFullCircle = 1203
        ResetPrefix = 1300
        ResetDim = 1301
        ResetPostfix = 1302
        ResetAll = 1303
        DimValueNominal = 1400
        DimValueTolerance = 1401
        DimValueTolClass = 1402
        DimValueHoleShaft = 1403
   End Enum


    Public RepeatCount As Integer
    ''' <summary>
    ''' Count for the X2, X4, Xn and PostXn functions. GenerateCountStrings sets it only when
    ''' IsFullCircle is False.
    ''' </summary>
    Public CurrentRepeatCount As Integer 'huidige herhaling
    ''' <summary>
    ''' Count for MultiplyXnFullCircle. GenerateCountStrings sets it only when IsFullCircle is True,
    ''' and SetDim divides 360 by it.
    ''' </summary>
    Public RepeatCount360 As Integer 'huidige 360-herhaling
    ''' <summary>
    ''' Plain "n x" prefix, for example "3 x". It is used as is for radial, diameter and coordinate
    ''' dimensions, where no per-item value is computed.
    ''' </summary>
    Public Prefix As String
    ''' <summary>
    ''' Composite format for linear multiply prefixes: {0} takes the count and {1} the per-item
    ''' length in thousandths of the model value.
    ''' </summary>
    Public PrefixFormat As String
    ''' <summary>
    ''' Composite format for angular multiply prefixes: {0} takes the count and {1} the per-item
    ''' angle in degrees.
    ''' </summary>
    Public PrefixFormatAng As String
    ''' <summary>
    ''' Text written to the dimension's suffix by the linear and angular multiply functions, closing
    ''' what the prefix format opened.
    ''' </summary>
    Public Suffix As String
    Public SuffixFormat As String
    ''' <summary>
    ''' Bepaal of het product het totaal (x8 ( = 360°) laat zien
    ''' </summary>
    Public DoSum As Boolean = True

    ''' <summary>
    ''' Prepares the shared count and format fields that SetDim reads for the multiply functions. It
    ''' must run before SetDim whenever the count or DoSum changes, because SetDim reads whatever
    ''' the last call left. Example with Count 4, IsFullCircle False and DoSum True:
    ''' CurrentRepeatCount becomes 4 and PrefixFormat becomes "{0} x {1:0.#} ( =". A linear value of
    ''' 0.1 then gives the prefix "4 x 25 ( =" and the suffix ")".
    ''' </summary>
    Public Sub GenerateCountStrings(Count As Integer, IsFullCircle As Boolean)


        ' Only one of the two counters is written, and the other keeps its earlier value. The
        ' format strings are shared, though, so a full-circle call also changes what the next X2,
        ' X4 or Xn call formats.
        If IsFullCircle Then
            RepeatCount360 = Count
        Else
            CurrentRepeatCount = Count
        End If


        'Set the prefix and suffix for Multiply X2, X4, Xn and Xc (= 360°)
        Prefix = Count.ToString & " x"
        PrefixFormat = "{0} x"
        PrefixFormatAng = ""
        Suffix = ""

        ' With DoSum on, the prefix shows the per-item value and "( =", so the dimension's own
        ' value reads as the total inside the brackets that Suffix closes.
        If DoSum Then
            ' For a full circle the total is always 360°, so the suffix carries it as fixed text.
            ' PrefixFormat stays "{0} x" here because only angular dimensions use the full-circle
            ' function.
            If IsFullCircle Then
                PrefixFormatAng = "{0} x {1:0.#}°"
                Suffix = "( = 360° )"
            Else
                ' "{1:0.#}" rounds to at most one decimal. For example, 100 / 3 gives "3 x 33.3 (
                ' =", and 25 gives "4 x 25 ( =".
                PrefixFormat = "{0} x {1:0.#} ( ="
                PrefixFormatAng = "{0} x {1:0.#}° ( ="
                Suffix = ")"
            End If
        Else
            ' Without DoSum only the count is shown. String.Format ignores the extra per-item
            ' argument that SetDim still passes.
            PrefixFormat = "{0} x"
            PrefixFormatAng = "{0} x"
            Suffix = ""
        End If

    End Sub

    ''' <summary>
    ''' A window handle of 0 asks for the device context of the whole screen.
    ''' </summary>
    Private Declare Function GetDC Lib "user32" (ByVal hwnd As Integer) As Integer

    Private Declare Function GetDeviceCaps Lib "gdi32" (ByVal hdc As Integer, ByVal nIndex As Integer) As Integer

    Private Const LOGPIXELSX As Integer = 88
    Private Const LOGPIXELSY As Integer = 90
    ''' <summary>
    ''' Returns the screen's horizontal logical pixels per inch, read from GetDeviceCaps with index
    ''' LOGPIXELSX on the screen device context. It is commonly 96 at normal scaling.
    ''' </summary>
    Public Function GetDisplayResolution() As Integer

        GetDisplayResolution = GetDeviceCaps(GetDC(0), LOGPIXELSX)

    End Function

    ''' <summary>
    ''' Applies one EDimFunctions code to SelectedDim and returns True unless the function was
    ''' rejected. Most cases first check CurrentDimType and leave the dimension unchanged with a
    ''' False result when the type does not apply. Cases whose type check fails silently (for
    ''' example PrefixDiameter on an angular dimension) still return True. SubFunction is read only
    ''' by DimValueTolerance, DimValueTolClass and DimValueHoleShaft. Tolerance rejections also call
    ''' Beep. The multiply and PostXn cases depend on GenerateCountStrings having run first.
    ''' </summary>
    Public Function SetDim(ByVal FunctionNumber As EDimFunctions, SubFunction As Integer, ByRef SelectedDim As Dimension) As Boolean

        Dim Enabled As Boolean
        Dim RetVal As Boolean
        Dim TerminatorPosition As Boolean

        Dim CurrentDimType As DimTypeConstants
        ' Fallback terminator, kept when the named-style lookup below throws for any reason.
        Dim CurrentDocStyleTerminatorType As DimTermTypeConstants = DimTermTypeConstants.igTriangleFilled
        Dim Info As Integer
        Dim ValLength As Double

        Dim Is3dDoc As Boolean

        ' Enabled is only consulted by the three tolerance cases. They overwrite it before use.
        Enabled = True
        ' Any active document type other than a draft takes the 3D direction path in
        ' GetDimensionLineDirection.
        Is3dDoc = (VALRETIATool.SEApplication.ActiveDocumentType <> DocumentTypeConstants.igDraftDocument)
        RetVal = True

        With SelectedDim
            CurrentDimType = .DimensionType
            'Op basis van welke terminator is er gekozen in de SE settings?
            Try
                ' The dimension's style name is looked up among the document's named styles. Arrow
                ' functions thus restore the named style's terminator type, not whatever the
                ' dimension itself currently carries. If no style matches, TestStyle is Nothing
                ' and the next line throws, which the empty Catch absorbs.
                Dim TestStyle As DimensionStyle = GetStyleByName(SelectedDim.Document, SelectedDim.Style.Name)
                CurrentDocStyleTerminatorType = TestStyle.TerminatorType
            Catch ex As Exception
            End Try

            Select Case FunctionNumber
                Case EDimFunctions.NoFunction
                    RetVal = False

                Case EDimFunctions.LineArrowLeft
                    ' Direction matters only for linear and coordinate dimensions. Direction codes
                    ' 3 to 6 (end point left of, or straight below, the start) and codes 0 to 2 or
                    ' 7 get mirrored settings, so "left" means the same screen side whichever way
                    ' the dimension was drawn.
                    If (CurrentDimType = DimTypeConstants.igDimTypeLinear) Or _
                        (CurrentDimType = DimTypeConstants.igDimTypeCoordinate) Then
                        ' This call also leaves TerminatorDisplay at Default and
                        ' ProjectionLineDisplay at Show. The branches below overwrite both for
                        ' every code except -1.
                        Info = GetDimensionLineDirection(SelectedDim, Is3dDoc)

                        If Info >= 3 And Info <= 6 Then
                            .Style.TerminatorDisplay = DimTermDisplayTypeConstants.igDimTermDisplayInside
                            .Style.ProjectionLineDisplay = DimProjDisplayTypeConstants.igDimProjDisplayHide
                        ElseIf (Info >= 0 And Info <= 2) Or (Info = 7) Then
                            .Style.TerminatorDisplay = DimTermDisplayTypeConstants.igDimTermDisplayOutside
                            .Style.ProjectionLineDisplay = DimProjDisplayTypeConstants.igDimProjDisplayNormal
                        End If
                        .Style.OriginTerminatorType = CurrentDocStyleTerminatorType
                        .Style.TerminatorType = CurrentDocStyleTerminatorType
                    Else
                        ' Other dimension types have no direction to test and always get outside
                        ' terminators with normal projection lines.
                        .Style.TerminatorDisplay = DimTermDisplayTypeConstants.igDimTermDisplayOutside
                        .Style.ProjectionLineDisplay = DimProjDisplayTypeConstants.igDimProjDisplayNormal
                    End If

                Case EDimFunctions.LineArrowRight
                    If (CurrentDimType = DimTypeConstants.igDimTypeLinear) Or _
                        (CurrentDimType = DimTypeConstants.igDimTypeCoordinate) Then

                        ' Same direction split as LineArrowLeft with the two display settings
                        ' swapped, so the arrow lands on the other screen side.
                        Info = GetDimensionLineDirection(SelectedDim, Is3dDoc)

                        If Info >= 3 And Info <= 6 Then
                            .Style.TerminatorDisplay = DimTermDisplayTypeConstants.igDimTermDisplayOutside
                            .Style.ProjectionLineDisplay = DimProjDisplayTypeConstants.igDimProjDisplayNormal
                        ElseIf (Info >= 0 And Info <= 2) Or (Info = 7) Then
                            .Style.TerminatorDisplay = DimTermDisplayTypeConstants.igDimTermDisplayInside
                            .Style.ProjectionLineDisplay = DimProjDisplayTypeConstants.igDimProjDisplayHide
                        End If

                        .Style.OriginTerminatorType = CurrentDocStyleTerminatorType
                        .Style.TerminatorType = CurrentDocStyleTerminatorType
                    Else
                        ' For non-linear types this is the mirror of LineArrowLeft's fallback:
                        ' terminators inside and projection lines hidden.
                        .Style.TerminatorDisplay = DimTermDisplayTypeConstants.igDimTermDisplayInside
                        .Style.ProjectionLineDisplay = DimProjDisplayTypeConstants.igDimProjDisplayHide
                    End If

                ' Shows both terminators with the document style's type and forces projection
                ' lines to Show.
                Case EDimFunctions.LineArrowBoth
                    'Lijn
                    'Vorm
                    .Style.TerminatorDisplay = DimTermDisplayTypeConstants.igDimTermDisplayDefault
                    .Style.ProjectionLineDisplay = DimProjDisplayTypeConstants.igDimProjDisplayShow

                    'terminator
                    .Style.OriginTerminatorType = CurrentDocStyleTerminatorType
                    .Style.TerminatorType = CurrentDocStyleTerminatorType
                    'speciaal geval eerste en tweede terminator allebei default

                Case EDimFunctions.LineArrowNone
                    'Lijn
                    'Vorm
                    .Style.TerminatorDisplay = DimTermDisplayTypeConstants.igDimTermDisplayDefault
                    ' Differs from LineArrowBoth only in leaving projection lines at Default
                    ' instead of Show.
                    .Style.ProjectionLineDisplay = DimProjDisplayTypeConstants.igDimProjDisplayDefault
                    'terminator
                    .Style.OriginTerminatorType = CurrentDocStyleTerminatorType
                    .Style.TerminatorType = CurrentDocStyleTerminatorType
                    'speciaal geval eerste en tweede terminator allebei default

                Case EDimFunctions.LineArrowsInside
                    'Lijn
                    'Vorm
                    .Style.TerminatorDisplay = DimTermDisplayTypeConstants.igDimTermDisplayDefault
                    .Style.ProjectionLineDisplay = DimProjDisplayTypeConstants.igDimProjDisplayShow
                    'terminator
                    'speciaal geval eerste en tweede terminator tekenen, na de plaatsbepaling kan deze weer worden omgezet
                    .Style.OriginTerminatorType = CurrentDocStyleTerminatorType
                    .Style.TerminatorType = CurrentDocStyleTerminatorType

                    ' The inside and outside variants share the same style settings and differ
                    ' only in this flag: False here, True for LineArrowsOutside.
                    .TerminatorPosition = False

                Case EDimFunctions.LineArrowsOutside
                    'Lijn
                    'Vorm
                    .Style.TerminatorDisplay = DimTermDisplayTypeConstants.igDimTermDisplayDefault
                    .Style.ProjectionLineDisplay = DimProjDisplayTypeConstants.igDimProjDisplayShow
                    'terminator
                    'speciaal geval eerste en tweede terminator tekenen, na de plaats bepaling kan
                    'deze weer worden omgezet
                    .Style.OriginTerminatorType = CurrentDocStyleTerminatorType
                    .Style.TerminatorType = CurrentDocStyleTerminatorType

                    .TerminatorPosition = True

                Case EDimFunctions.PointRight
                    'werk alleen in Ortho view
                    If (CurrentDimType = DimTypeConstants.igDimTypeLinear) Or _
                        (CurrentDimType = DimTypeConstants.igDimTypeCoordinate) Then

                        ' The current TerminatorPosition is saved and written back after the
                        ' terminator types change, so the flag ends as it was before the change.
                        TerminatorPosition = .TerminatorPosition

                        Info = GetDimensionLineDirection(SelectedDim, Is3dDoc)

                        ' Codes 3 to 6 put the document terminator on the end and a stroke on the
                        ' origin; codes 0 to 2 and 7 reverse them. The arrow stays on the right of
                        ' the screen either way. Code -1 leaves both types as the direction call
                        ' restored them.
                        If Info >= 3 And Info <= 6 Then
                            .Style.TerminatorType = CurrentDocStyleTerminatorType
                            .Style.OriginTerminatorType = DimTermTypeConstants.igStroke
                        ElseIf (Info >= 0 And Info <= 2) Or (Info = 7) Then
                            .Style.TerminatorType = DimTermTypeConstants.igStroke
                            .Style.OriginTerminatorType = CurrentDocStyleTerminatorType
                        End If
                        .TerminatorPosition = TerminatorPosition
                    Else
                        TerminatorPosition = .TerminatorPosition

                        ' Non-linear types get a fixed layout: a stroke on the end and a filled
                        ' triangle on the origin, regardless of the document style.
                        .Style.TerminatorType = DimTermTypeConstants.igStroke
                        .Style.OriginTerminatorType = DimTermTypeConstants.igTriangleFilled

                        .TerminatorPosition = TerminatorPosition
                    End If

                ' Mirror of PointRight. Each branch swaps which end gets the stroke, and the
                ' non-linear fallback uses the document terminator instead of a fixed filled
                ' triangle.
                Case EDimFunctions.PointLeft
                    'werk alleen in Ortho view
                    If (CurrentDimType = DimTypeConstants.igDimTypeLinear) Or _
                        (CurrentDimType = DimTypeConstants.igDimTypeCoordinate) Then

                        TerminatorPosition = .TerminatorPosition

                        Info = GetDimensionLineDirection(SelectedDim, Is3dDoc)

                        If Info >= 3 And Info <= 6 Then
                            .Style.TerminatorType = DimTermTypeConstants.igStroke
                            .Style.OriginTerminatorType = CurrentDocStyleTerminatorType
                        ElseIf (Info >= 0 And Info <= 2) Or (Info = 7) Then
                            .Style.TerminatorType = CurrentDocStyleTerminatorType
                            .Style.OriginTerminatorType = DimTermTypeConstants.igStroke
                        End If
                        .TerminatorPosition = TerminatorPosition
                    Else
                        TerminatorPosition = .TerminatorPosition

                        .Style.OriginTerminatorType = DimTermTypeConstants.igStroke
                        .Style.TerminatorType = CurrentDocStyleTerminatorType

                        .TerminatorPosition = TerminatorPosition
                    End If

                ' Puts strokes on both ends with no direction check, keeping the saved
                ' TerminatorPosition.
                Case EDimFunctions.PointBoth
                    TerminatorPosition = .TerminatorPosition
                    .Style.OriginTerminatorType = DimTermTypeConstants.igStroke
                    .Style.TerminatorType = DimTermTypeConstants.igStroke
                    .Style.TerminatorDisplay = DimTermDisplayTypeConstants.igDimTermDisplayDefault
                    .Style.ProjectionLineDisplay = DimProjDisplayTypeConstants.igDimProjDisplayShow
                    .TerminatorPosition = TerminatorPosition

                ' Text orientation changes apply only to radial and radial-diameter dimensions;
                ' other types return False.
                Case EDimFunctions.DiameterBent
                    'werk alleen in Axonometric view
                    If (CurrentDimType = DimTypeConstants.igDimTypeRadialDiameter) Or _
                        (CurrentDimType = DimTypeConstants.igDimTypeRadial) Then
                        .Style.TextOrientation = DimTextOrientationConstants.igDimTextOrientationBentHorizontal
                    Else
                        RetVal = False
                    End If

                Case EDimFunctions.DiameterNotBent
                    'hoeksymmetrisch valt onder deze functie mee
                    'werk alleen in Axonometric view
                    If (CurrentDimType = DimTypeConstants.igDimTypeRadialDiameter) Or _
                        (CurrentDimType = DimTypeConstants.igDimTypeRadial) Then
                        .Style.TextOrientation = DimTextOrientationConstants.igDimTextOrientationHorizontal

                    Else
                        RetVal = False
                    End If

                ' Toggles between Show and Default only. Any other current value is left alone,
                ' and an exception from a style without this setting is ignored.
                Case EDimFunctions.ShowIntersection
                    Try
                        If .Style.ProjectionLineDisplayForIntersectionPoint = DimProjDisplayTypeConstants.igDimProjDisplayShow Then
                            .Style.ProjectionLineDisplayForIntersectionPoint = DimProjDisplayTypeConstants.igDimProjDisplayDefault
                        ElseIf .Style.ProjectionLineDisplayForIntersectionPoint = DimProjDisplayTypeConstants.igDimProjDisplayDefault Then
                            .Style.ProjectionLineDisplayForIntersectionPoint = DimProjDisplayTypeConstants.igDimProjDisplayShow
                        End If
                    Catch ex As Exception

                    End Try

                ' Radial only. Clears LineConnect and resets TerminatorPosition to False.
                Case EDimFunctions.RadiusLineNotConnect

                    ' Normale ronde radius
                    'werk alleen in Axonometric view
                    If (CurrentDimType = DimTypeConstants.igDimTypeRadial) Then
                        .Style.LineConnect = False
                        'wil nog geen optie geven
                        .TerminatorPosition = False
                    Else
                        RetVal = False
                    End If

                Case EDimFunctions.RadiusLineConnect

                    'werk alleen in Axonometric view
                    If (CurrentDimType = DimTypeConstants.igDimTypeRadial) Then
                        .Style.LineConnect = True
                        'wil nog geen optie geven
                        .TerminatorPosition = False
                    Else
                        RetVal = False
                    End If

                ' Radial only. Sets TerminatorPosition to True and leaves LineConnect as it is.
                Case EDimFunctions.RadiusLineConnInside

                    'werk alleen in Axonometric view
                    If (CurrentDimType = DimTypeConstants.igDimTypeRadial) Then
                        .TerminatorPosition = True
                    Else
                        RetVal = False
                    End If

                Case EDimFunctions.ValueCenter
                    'werk alleen in Axonometric view en in Ortho
                    .BreakPosition = DimBreakPositionConstants.igDimBreakTextCenter
                    ' A fixed break distance, unlike ValueRight and ValueLeft, which scale it from
                    ' the text height.
                    .BreakDistance = 0.5

                Case EDimFunctions.ValueRight
                    ' -1 marks "no placement" and is kept for dimension types not listed below.
                    ' The Select then changes nothing, and the result stays True.
                    Info = -1

                    If (CurrentDimType = DimTypeConstants.igDimTypeLinear) Or _
                        (CurrentDimType = DimTypeConstants.igDimTypeCoordinate) Then
                        Info = GetDimensionLineDirection(SelectedDim, Is3dDoc)
                    ElseIf CurrentDimType = DimTypeConstants.igDimTypeRadial Then
                        ' Radial and radial-diameter dimensions are treated like a rightward line
                        ' (code 0); symmetric diameters like a leftward one (code 3).
                        Info = 0
                    ElseIf CurrentDimType = DimTypeConstants.igDimTypeRadialDiameter Then
                        Info = 0
                    ElseIf CurrentDimType = DimTypeConstants.igDimTypeSymmetricDiameter Then
                        Info = 3
                    End If

                    Select Case Info
                        Case -1
                        ' For lines running left, the text break goes to the left end so the text
                        ' still sits on the screen's right. The break distance is a quarter of the
                        ' style's text height, so a height of 0.0035 gives 0.000875.
                        Case 3 To 6
                            .BreakPosition = DimBreakPositionConstants.igDimBreakTextLeft

                            ValLength = .Style.Height
                            .BreakDistance = ValLength / 4
                        Case 0 To 2, 7
                            .BreakPosition = DimBreakPositionConstants.igDimBreakTextRight

                            ValLength = .Style.Height
                            .BreakDistance = ValLength / 4
                    End Select

                Case EDimFunctions.ValueLeft
                    'werk alleen in Axonometric view en in Ortho
                    Info = -1

                    If (CurrentDimType = DimTypeConstants.igDimTypeLinear) Or _
                        (CurrentDimType = DimTypeConstants.igDimTypeCoordinate) Then
                        Info = GetDimensionLineDirection(SelectedDim, Is3dDoc)
                    ElseIf (CurrentDimType = DimTypeConstants.igDimTypeRadial) Then
                        ' Radial dimensions always count as leftward here. Half-displayed
                        ' diameters do too; full diameters count as rightward.
                        Info = 3
                    ElseIf (CurrentDimType = DimTypeConstants.igDimTypeRadialDiameter) Then
                        If .DisplayHalf = True Then
                            Info = 3
                        Else
                            Info = 0
                        End If
                    ElseIf (CurrentDimType = DimTypeConstants.igDimTypeSymmetricDiameter) Then
                        If .DisplayHalf = True Then
                            Info = 3
                        Else
                            Info = 0
                        End If
                    End If

                    Select Case Info
                        Case -1
                        ' Mirror of ValueRight: leftward lines get a right break so the text sits
                        ' on the screen's left, again with a quarter text height as distance.
                        Case 3 To 6
                            .BreakPosition = DimBreakPositionConstants.igDimBreakTextRight
                            ValLength = .Style.Height
                            .BreakDistance = ValLength / 4
                        Case 0 To 2, 7
                            .BreakPosition = DimBreakPositionConstants.igDimBreakTextLeft
                            ValLength = .Style.Height
                            .BreakDistance = ValLength / 4
                    End Select

                Case EDimFunctions.ValueBackground
                    'Selected Dimension
                    .Style.TextAutoFillBackground = .Style.TextAutoFillBackground = False
                    .BringToFront()

                Case EDimFunctions.PrefixDiameter
                    'Selected Dimension
                    'Prefix %DI en een supressie optie
                    If CurrentDimType = DimTypeConstants.igDimTypeLinear Then
                        ' OrElse keeps Contains from running on a Nothing prefix. The prefix is
                        ' replaced as a whole, so a prefix holding "%DI" plus other text, such as
                        ' "2x %DI", is cleared entirely.
                        If String.IsNullOrEmpty(.PrefixString) OrElse (Not .PrefixString.Contains("%DI")) Then
                            .PrefixString = "%DI"
                        Else
                            If .PrefixString.Contains("%DI") = True Then
                                .PrefixString = ""
                            End If
                        End If
                    Else
                        If (CurrentDimType = DimTypeConstants.igDimTypeRadial) _
                           Or (CurrentDimType = DimTypeConstants.igDimTypeRadialDiameter) _
                           Or (CurrentDimType = DimTypeConstants.igDimTypeCoordinate) Then

                            ' The right-hand "=" is a comparison, so this flips
                            ' AutoSuppressDiameter for these types.
                            .Style.AutoSuppressDiameter = .Style.AutoSuppressDiameter = False
                        Else
                            If CurrentDimType = DimTypeConstants.igDimTypeSymmetricDiameter Then
                                ' Symmetric diameters have their own suppression flag, which is
                                ' flipped instead.
                                .Style.SuppressSymmetricDiameterSymbol = Not .Style.SuppressSymmetricDiameterSymbol
                            End If
                        End If
                    End If

                Case EDimFunctions.PrefixDiamOff
                    'Selected Dimension
                    If CurrentDimType = DimTypeConstants.igDimTypeLinear Then
                        .PrefixString = ""
                    Else
                        If (CurrentDimType = DimTypeConstants.igDimTypeRadial) _
                           Or (CurrentDimType = DimTypeConstants.igDimTypeRadialDiameter) _
                           Or (CurrentDimType = DimTypeConstants.igDimTypeCoordinate) _
                           Or (CurrentDimType = DimTypeConstants.igDimTypeSymmetricDiameter) Then

                            ' Turns suppression on rather than toggling it, for every non-linear
                            ' type that carries a diameter symbol. Other types are left unchanged
                            ' and still return True.
                            .Style.AutoSuppressDiameter = True
                        End If
                    End If

                ' Linear dimensions always get the "%SQ" prefix. Symmetric diameters get it only
                ' when their style's SymbolPosition is 1; every other case returns False.
                Case EDimFunctions.PrefixSquare

                    'Selected Dimension
                    If CurrentDimType = DimTypeConstants.igDimTypeLinear Then
                        '%SQ plaatsen
                        .PrefixString = "%SQ"
                    ElseIf (CurrentDimType = DimTypeConstants.igDimTypeSymmetricDiameter) _
                    And (.Style.SymbolPosition = 1) Then
                        'niet echt nuttig
                        .PrefixString = "%SQ"
                    Else
                        RetVal = False
                    End If

                Case EDimFunctions.PrefixWidthFlats

                    'Selected Dimension
                    'SW plaatsen
                    If CurrentDimType = DimTypeConstants.igDimTypeLinear Then
                        .PrefixString = "SW"
                    Else
                        RetVal = False
                    End If

                ' Tilde and system prefixes apply to any dimension type and replace the whole
                ' prefix.
                Case EDimFunctions.PrefixTilde
                    'Selected Dimension
                    .PrefixString = "~"

                Case EDimFunctions.PrefixSystem
                    'Selected Dimension
                    .PrefixString = "Sys"

                ' The sphere-diameter prefix is allowed for linear, radial-diameter, coordinate
                ' and symmetric-diameter types; the sphere-radius prefix for radial only.
                Case EDimFunctions.PrefixSphereDiameter
                    'Selected Dimension
                    'sphere diameter kan maar werkte niet
                    If CurrentDimType = DimTypeConstants.igDimTypeLinear _
                       Or CurrentDimType = DimTypeConstants.igDimTypeRadialDiameter _
                       Or CurrentDimType = DimTypeConstants.igDimTypeCoordinate _
                       Or CurrentDimType = DimTypeConstants.igDimTypeSymmetricDiameter Then
                        .PrefixString = "S%DI"
                    Else
                        RetVal = False
                    End If

                Case EDimFunctions.PrefixSphereRadius
                    'Selected Dimension
                    'sphere radius kan maar werkte niet
                    If CurrentDimType = DimTypeConstants.igDimTypeRadial Then
                        .PrefixString = "S"
                    Else
                        RetVal = False
                    End If

                Case EDimFunctions.PrefixArcLength
                    'Selected Dimension
                    'kan pas vanaf v4.2
                    If CurrentDimType = DimTypeConstants.igDimTypeArcLength Then
                        .PrefixString = "%AL"
                    Else
                        RetVal = False
                    End If

                Case EDimFunctions.PrefixDevelopedLength
                    'kan pas vanaf v4.2
                    If (CurrentDimType = DimTypeConstants.igDimTypeLinear) Then
                        .PrefixString = "%IL"
                    Else
                        RetVal = False
                    End If

                ' Toggles between reference and default display. Any display type other than
                ' reference becomes reference.
                Case EDimFunctions.ReferenceDim
                    If .DisplayType = DimDispTypeConstants.igDimDisplayReference Then
                        .DisplayType = DimDispTypeConstants.igDimDisplayDefault
                    Else
                        .DisplayType = DimDispTypeConstants.igDimDisplayReference
                    End If

                Case EDimFunctions.BaseSizeDim
                    'Selected Dimension
                    If (.PrefixString = "[" And .SuffixString = "]") Then
                        .PrefixString = ""
                        .SuffixString = ""
                    Else
                        .PrefixString = "["
                        .SuffixString = "]"
                    End If
                    .Inspection = False
                    .DisplayType = DimDispTypeConstants.igDimDisplayDefault

                Case EDimFunctions.InspectionDim
                    ' Basic display and bracket strings are cleared before inspection is toggled,
                    ' so a dimension never ends up boxed in more than one way at once.
                    If .DisplayType = DimDispTypeConstants.igDimDisplayBasic Then
                        .DisplayType = DimDispTypeConstants.igDimDisplayDefault
                    End If
                    If (.PrefixString = "[" And .SuffixString = "]") Then
                        .PrefixString = ""
                        .SuffixString = ""
                    End If
                    .Inspection = Not .Inspection

                ' Clears all four text strings and inspection, then toggles between basic and
                ' default display.
                Case EDimFunctions.BaseDim
                    .SuperfixString = ""
                    .SubfixString = ""
                    .PrefixString = ""
                    .SuffixString = ""
                    .Inspection = False
                    If .DisplayType = DimDispTypeConstants.igDimDisplayBasic Then
                        .DisplayType = DimDispTypeConstants.igDimDisplayDefault
                    Else
                        .DisplayType = DimDispTypeConstants.igDimDisplayBasic
                    End If

                ' Replaces the shown value with "=" through the override string and clears the
                ' four text strings. Symmetric-diameter, radial and other unlisted types return
                ' False.
                Case EDimFunctions.Equal 'hoeksymmetrisch valt onder deze functie mee
                    'Selected Dimension
                    If CurrentDimType = DimTypeConstants.igDimTypeLinear _
                        Or CurrentDimType = DimTypeConstants.igDimTypeAngular _
                        Or CurrentDimType = DimTypeConstants.igDimTypeArcLength _
                        Or CurrentDimType = DimTypeConstants.igDimTypeArcAngle _
                        Or CurrentDimType = DimTypeConstants.igDimTypeCoordinate _
                        Then
                        .SuperfixString = ""
                        .SubfixString = ""
                        .PrefixString = ""
                        .SuffixString = ""
                        .OverrideString = "="
                        .Style.NTSSymbol = DimNTSTypeConstants.igNormalText
                    Else
                        RetVal = False
                    End If

                ' Same as Equal with "(=)". Coordinate dimensions are not accepted here, unlike in
                ' Equal.
                Case EDimFunctions.ReferenceEqual 'hoeksymmetrisch valt onder deze functie mee
                    'Selected Dimension
                    'Reference maken
                    'Geen speciale situatie
                    If CurrentDimType = DimTypeConstants.igDimTypeLinear _
                        Or CurrentDimType = DimTypeConstants.igDimTypeAngular _
                        Or CurrentDimType = DimTypeConstants.igDimTypeArcLength _
                        Or CurrentDimType = DimTypeConstants.igDimTypeArcAngle _
                        Then
                        .SuperfixString = ""
                        .SubfixString = ""
                        .PrefixString = ""
                        .SuffixString = ""
                        .OverrideString = "(=)"
                        .Style.NTSSymbol = DimNTSTypeConstants.igNormalText
                    Else
                        RetVal = False
                    End If

                Case EDimFunctions.HoleCallout
                    'Selected Dimension
                    If CurrentDimType = DimTypeConstants.igDimTypeRadialDiameter _
                       Or CurrentDimType = DimTypeConstants.igDimTypeCoordinate _
                       Or CurrentDimType = DimTypeConstants.igDimTypeLinear _
                       Or CurrentDimType = DimTypeConstants.igDimTypeRadial Then

                        ' Only a prefix that is exactly "%TS" is cleared; any other prefix stays
                        ' in front of the hole callout.
                        If (.PrefixString = "%TS") Then
                            .PrefixString = ""
                        End If
                        .DisplayType = DimDispTypeConstants.igDimDisplayHoleCallout
                    Else
                        RetVal = False
                    End If

                Case EDimFunctions.PostX2
                    'Selected Dimension
                    .SuffixString = "(2x)"

                Case EDimFunctions.PostX4
                    'Selected Dimension
                    .SuffixString = "(4x)"

                ' Like PostX2 and PostX4, with the count GenerateCountStrings last set.
                Case EDimFunctions.PostXn
                    'Selected Dimension
                    .SuffixString = "(" & CurrentRepeatCount & "x)"

                Case EDimFunctions.MinDim
                    'Selected Dimension
                    .SuffixString = "min"

                Case EDimFunctions.MaxDim
                    'Selected Dimension
                    .SuffixString = "max"

                Case EDimFunctions.X45Deg
                    'Selected Dimension
                    .SuffixString = "x45°"

                ' The count comes from CurrentRepeatCount, not from the function code, so
                ' GenerateCountStrings has to have been called with 2 beforehand. Angular values
                ' are radians and become degrees per item: a value of π/2 with count 3 gives 30,
                ' so the prefix is "3 x 30° ( =" when DoSum is on.
                Case EDimFunctions.MultiplyX2
                    'Selected Dimension
                    If CurrentDimType = DimTypeConstants.igDimTypeAngular Then
                        'twee maal hetzelfde
                        .PrefixString = String.Format(PrefixFormatAng, CurrentRepeatCount, .Value / CurrentRepeatCount * 180 / Math.PI)
                        .SuffixString = Suffix
                        ' MultiplyXnFullCircle switches a dimension to equivalent display, so
                        ' every other multiply case switches it back to default.
                        If .DisplayType = DimDispTypeConstants.igDimDisplayEquivalent Then
                            .DisplayType = DimDispTypeConstants.igDimDisplayDefault
                        End If
                    ElseIf CurrentDimType = DimTypeConstants.igDimTypeLinear Then
                        'twee maal hetzelfde
                        .PrefixString = String.Format(PrefixFormat, CurrentRepeatCount, .Value * 1000 / CurrentRepeatCount)
                        .SuffixString = Suffix
                        If .DisplayType = DimDispTypeConstants.igDimDisplayEquivalent Then
                            .DisplayType = DimDispTypeConstants.igDimDisplayDefault
                        End If
                    ElseIf (CurrentDimType = DimTypeConstants.igDimTypeRadial) _
                    Or (CurrentDimType = DimTypeConstants.igDimTypeRadialDiameter) _
                    Or (CurrentDimType = DimTypeConstants.igDimTypeCoordinate) Then
                        'twee maal hetzelfde

                        .PrefixString = Prefix
                        If .DisplayType = DimDispTypeConstants.igDimDisplayEquivalent Then
                            .DisplayType = DimDispTypeConstants.igDimDisplayDefault
                        End If
                    Else
                        RetVal = False
                    End If

                ' Same steps as MultiplyX2, again using CurrentRepeatCount as set by
                ' GenerateCountStrings.
                Case EDimFunctions.MultiplyX4
                    'Selected Dimension
                    If CurrentDimType = DimTypeConstants.igDimTypeAngular Then
                        'twee maal hetzelfde
                        .PrefixString = String.Format(PrefixFormatAng, CurrentRepeatCount, .Value / CurrentRepeatCount * 180 / Math.PI)
                        .SuffixString = Suffix
                        If .DisplayType = DimDispTypeConstants.igDimDisplayEquivalent Then
                            .DisplayType = DimDispTypeConstants.igDimDisplayDefault
                        End If
                    ElseIf CurrentDimType = DimTypeConstants.igDimTypeLinear Then
                        'twee maal hetzelfde
                        .PrefixString = String.Format(PrefixFormat, CurrentRepeatCount, .Value * 1000 / CurrentRepeatCount)
                        .SuffixString = Suffix
                        If .DisplayType = DimDispTypeConstants.igDimDisplayEquivalent Then
                            .DisplayType = DimDispTypeConstants.igDimDisplayDefault
                        End If
                    ElseIf (CurrentDimType = DimTypeConstants.igDimTypeRadial) _
                    Or (CurrentDimType = DimTypeConstants.igDimTypeRadialDiameter) _
                    Or (CurrentDimType = DimTypeConstants.igDimTypeCoordinate) Then
                        'twee maal hetzelfde

                        .PrefixString = Prefix
                        If .DisplayType = DimDispTypeConstants.igDimDisplayEquivalent Then
                            .DisplayType = DimDispTypeConstants.igDimDisplayDefault
                        End If
                    Else
                        RetVal = False
                    End If

                ' Same steps as MultiplyX2 and MultiplyX4. Only the caller's GenerateCountStrings
                ' call sets the count.
                Case EDimFunctions.MultiplyXn
                    'Selected Dimension
                    If CurrentDimType = DimTypeConstants.igDimTypeAngular Then
                        'twee maal hetzelfde
                        .PrefixString = String.Format(PrefixFormatAng, CurrentRepeatCount, .Value / CurrentRepeatCount * 180 / Math.PI)
                        .SuffixString = Suffix
                        If .DisplayType = DimDispTypeConstants.igDimDisplayEquivalent Then
                            .DisplayType = DimDispTypeConstants.igDimDisplayDefault
                        End If
                    ElseIf CurrentDimType = DimTypeConstants.igDimTypeLinear Then
                        'twee maal hetzelfde
                        .PrefixString = String.Format(PrefixFormat, CurrentRepeatCount, .Value * 1000 / CurrentRepeatCount)
                        .SuffixString = Suffix
                        If .DisplayType = DimDispTypeConstants.igDimDisplayEquivalent Then
                            .DisplayType = DimDispTypeConstants.igDimDisplayDefault
                        End If
                    ElseIf (CurrentDimType = DimTypeConstants.igDimTypeRadial) _
                    Or (CurrentDimType = DimTypeConstants.igDimTypeRadialDiameter) _
                    Or (CurrentDimType = DimTypeConstants.igDimTypeCoordinate) Then
                        'twee maal hetzelfde

                        .PrefixString = Prefix
                        If .DisplayType = DimDispTypeConstants.igDimDisplayEquivalent Then
                            .DisplayType = DimDispTypeConstants.igDimDisplayDefault
                        End If
                    Else
                        RetVal = False
                    End If

                Case EDimFunctions.MultiplyXnFullCircle
                    'Selected Dimension
                    'twee maal hetzelfde
                    If CurrentDimType = DimTypeConstants.igDimTypeAngular Then
                        ' The per-item angle comes from 360 rather than from the dimension's
                        ' value. With RepeatCount360 set to 8 the prefix is "8 x 45°" and the
                        ' suffix "( = 360° )". Equivalent display and outside terminators are then
                        ' applied, and other multiply cases undo the display change.
                        .PrefixString = String.Format(PrefixFormatAng, RepeatCount360, 360 / RepeatCount360)
                        .SuffixString = Suffix
                        .DisplayType = DimDispTypeConstants.igDimDisplayEquivalent
                        .Style.TerminatorDisplay = DimTermDisplayTypeConstants.igDimTermDisplayOutside
                        .Style.ProjectionLineDisplay = DimProjDisplayTypeConstants.igDimProjDisplayNormal
                    Else
                        RetVal = False
                    End If

                Case EDimFunctions.ResetPrefix
                    'Selected Dimension
                    .PrefixString = ""

                ' Clears the override and background fill and returns to default display; prefix
                ' and suffix strings stay.
                Case EDimFunctions.ResetDim
                    'Selected Dimension
                    .DisplayType = DimDispTypeConstants.igDimDisplayDefault
                    .Style.TextAutoFillBackground = False
                    .OverrideString = ""

                Case EDimFunctions.ResetPostfix
                    'Selected Dimension
                    .SuffixString = ""

                ' Restores text strings, display, inspection, override, symbol position,
                ' background, terminators and tolerances. Terminator types go back to the document
                ' style's terminator found at the top of SetDim.
                Case EDimFunctions.ResetAll
                    'Selected Dimension
                    .SuperfixString = ""
                    .SubfixString = ""
                    .SubfixString2 = ""
                    .PrefixString = ""
                    .SuffixString = ""
                    .DisplayType = DimDispTypeConstants.igDimDisplayDefault
                    .Inspection = False
                    .OverrideString = ""
                    .Style.NTSSymbol = DimNTSTypeConstants.igNormalText

                    .Style.TerminatorType = CurrentDocStyleTerminatorType
                    .Style.OriginTerminatorType = CurrentDocStyleTerminatorType
                    .Style.TerminatorDisplay = DimTermDisplayTypeConstants.igDimTermDisplayDefault
                    .Style.ProjectionLineDisplay = DimProjDisplayTypeConstants.igDimProjDisplayShow
                    .Style.OriginTerminatorType = CurrentDocStyleTerminatorType
                    .Style.TerminatorType = CurrentDocStyleTerminatorType
                    .Style.SymbolPosition = DimSymbolPositionConstants.igDimSymbolPositionEitherSideOfNumericValue
                    .Style.TextAutoFillBackground = False

                    .TerminatorPosition = False
                    .PrimaryUpperTolerance = ""
                    .PrimaryToleranceSymbol = ""
                    .PrimaryLowerTolerance = ""

                ' Returns to default display and removes base-size brackets only when both are
                ' exactly "[" and "]".
                Case EDimFunctions.DimValueNominal
                    'Selected Dimension
                    .DisplayType = DimDispTypeConstants.igDimDisplayDefault
                    If (.PrefixString = "[" And .SuffixString = "]") Then
                        .PrefixString = ""
                        .SuffixString = ""
                    End If

                Case EDimFunctions.DimValueTolerance
                    'dimension needs to be alpha numeric or inspection
                    'Selected Dimension
                    'essential toleranc must be in the dimension
                    If VALRETIATool.SolidEdgeMPack > 1 Then
                        Enabled = ((.DisplayType = DimDispTypeConstants.igDimDisplayDefault) Or _
                            (.DisplayType = DimDispTypeConstants.igDimDisplayAlphaNumeric) Or _
                            (.DisplayType = DimDispTypeConstants.igDimDisplayInspection) Or
                            (.DisplayType = DimDispTypeConstants.igDimDisplayUnilateral))
                    Else
                        Enabled = ((.DisplayType = DimDispTypeConstants.igDimDisplayDefault) Or _
                                   (.DisplayType = DimDispTypeConstants.igDimDisplayAlphaNumeric))
                    End If

                    If Enabled Then
                        ' At least one of the upper and lower tolerances must be non-empty before
                        ' any conversion is tried.
                        Enabled = Not ((String.IsNullOrEmpty(SelectedDim.PrimaryUpperTolerance)) And _
                                       (String.IsNullOrEmpty(SelectedDim.PrimaryLowerTolerance)))
                    End If

                    If Enabled Then
                        ' SubFunction picks the target form: 0 alphanumeric, 1 inspection, 2
                        ' unilateral. An already matching display is left alone, and values other
                        ' than 0 to 2 change nothing and return True.
                        Select Case SubFunction
                            ' Unilateral, Aan en afzetten
                            Case 0
                                If (.DisplayType = DimDispTypeConstants.igDimDisplayAlphaNumeric) Then
                                ElseIf (.DisplayType = DimDispTypeConstants.igDimDisplayInspection) _
                                    Or (.DisplayType = DimDispTypeConstants.igDimDisplayUnilateral) Then
                                    ' Inspection and unilateral values lose their "±" through
                                    ' UnitToAlphaTol. Any other display has its leading "+" and
                                    ' "-" removed and is switched to alphanumeric.
                                    UnitToAlphaTol(SelectedDim)
                                Else
                                    RemoveAlphaTolSigns(SelectedDim)

                                    .DisplayType = DimDispTypeConstants.igDimDisplayAlphaNumeric
                                End If

                            Case 1
                                If (.DisplayType = DimDispTypeConstants.igDimDisplayInspection) Then
                                ElseIf (.DisplayType = DimDispTypeConstants.igDimDisplayUnilateral) Then
                                    .DisplayType = DimDispTypeConstants.igDimDisplayInspection
                                Else


                                    ' AlphaToUnitTol itself sets inspection display on success. A
                                    ' failed parse leaves the dimension unchanged, returns False
                                    ' and beeps.
                                    If AlphaToUnitTol(SelectedDim) = True Then
                                        'unit tolerance is gelukt
                                    Else
                                        RetVal = False
                                        Beep()
                                    End If

                                End If

                            Case 2
                                If (.DisplayType = DimDispTypeConstants.igDimDisplayUnilateral) Then
                                ElseIf (.DisplayType = DimDispTypeConstants.igDimDisplayInspection) Then
                                    .DisplayType = DimDispTypeConstants.igDimDisplayUnilateral
                                Else

                                    ' Unilateral is reached in two steps: AlphaToUnitTol switches
                                    ' to inspection, then this line switches to unilateral.
                                    If AlphaToUnitTol(SelectedDim) = True Then
                                        .DisplayType = DimDispTypeConstants.igDimDisplayUnilateral
                                    Else
                                        RetVal = False
                                        Beep()
                                    End If

                                End If
                        End Select
                    Else
                        RetVal = False
                        Beep()
                    End If

                Case EDimFunctions.DimValueTolClass
                    'essential toleranc must be in the dimension
                    Enabled = ((.DisplayType = DimDispTypeConstants.igDimDisplayDefault) Or _
                        (.DisplayType = DimDispTypeConstants.igDimDisplayAlphaNumeric) Or _
                                   (.DisplayType = DimDispTypeConstants.igDimDisplayStandardLimitAndFit) Or
                               (.DisplayType = DimDispTypeConstants.igDimDisplayToleranceClass) Or
                            (.DisplayType = DimDispTypeConstants.igDimDisplayCombinedUnilateralAndNormal) _
                            )
                    If Enabled Then
                        If (.DisplayType = DimDispTypeConstants.igDimDisplayDefault) Then
                            ' From default display a tolerance symbol plus a shaft or a hole class
                            ' string is needed. UseStandardLimitAndFitTolerance is switched on
                            ' before Enabled is checked, so it is on even when the case then
                            ' returns False.
                            Enabled = (Not (SelectedDim.PrimaryToleranceSymbol = "")) And _
                                        ((Not (SelectedDim.ShaftClassString = "")) Or (Not (SelectedDim.HoleClassString = "")))
                            .UseStandardLimitAndFitTolerance = True
                        ElseIf (.DisplayType = DimDispTypeConstants.igDimDisplayAlphaNumeric) Then
                            ' From any other accepted display, the dimension must already use
                            ' standard limit-and-fit tolerance.
                            Enabled = .UseStandardLimitAndFitTolerance
                        Else
                            Enabled = .UseStandardLimitAndFitTolerance
                        End If
                    End If

                    If Enabled Then
                        ' 0 limit-and-fit, 1 alphanumeric, 2 tolerance class, 3 combined. Other
                        ' values change nothing and return True.
                        Select Case SubFunction
                            ' Nominaal, tolerantie, toleranstiklasse, en beide
                            Case 0
                                .DisplayType = DimDispTypeConstants.igDimDisplayStandardLimitAndFit
                            Case 1
                                .DisplayType = DimDispTypeConstants.igDimDisplayAlphaNumeric
                            Case 2
                                .DisplayType = DimDispTypeConstants.igDimDisplayToleranceClass
                            Case 3
                                .DisplayType = DimDispTypeConstants.igDimDisplayCombinedUnilateralAndNormal
                        End Select
                    Else
                        RetVal = False
                        Beep()
                    End If

                Case EDimFunctions.DimValueHoleShaft
                    ' Hole and shaft forms can start only from default, limit, interference or
                    ' transition display.
                    Enabled = ((.DisplayType = DimDispTypeConstants.igDimDisplayDefault) Or _
                                (.DisplayType = DimDispTypeConstants.igDimDisplayLimit) Or
                                (.DisplayType = DimDispTypeConstants.igDimDisplayInterference) Or
                                (.DisplayType = DimDispTypeConstants.igDimDisplayTransition _
                                )
                    )
                    If Enabled Then
                        If (.DisplayType = DimDispTypeConstants.igDimDisplayDefault) Then
                            ' Unlike DimValueTolClass, both shaft and hole class strings must be
                            ' present here. The standard limit-and-fit flag is again set before
                            ' Enabled is checked.
                            Enabled = (Not (SelectedDim.PrimaryToleranceSymbol = "")) And _
                                        ((Not (SelectedDim.ShaftClassString = "")) And (Not (SelectedDim.HoleClassString = "")))
                            .UseStandardLimitAndFitTolerance = True
                        Else
                            Enabled = .UseStandardLimitAndFitTolerance
                        End If
                    End If

                    If Enabled Then
                        ' 0 limit, 1 interference, 2 transition. Other values change nothing and
                        ' return True.
                        Select Case SubFunction
                            ' Nominaal, tolerantie, toleranstiklasse, en beide
                            Case 0
                                .DisplayType = DimDispTypeConstants.igDimDisplayLimit
                            Case 1
                                .DisplayType = DimDispTypeConstants.igDimDisplayInterference
                            Case 2
                                .DisplayType = DimDispTypeConstants.igDimDisplayTransition
                        End Select
                    Else
                        RetVal = False
                        Beep()
                    End If


                ' Any code without its own Case, D1102 among them, shows a message box and returns
                ' False.
                Case Else
                    RetVal = False
                    MsgBox("Wat is?")

            End Select

        End With

        Return RetVal

    End Function
    ''' <summary>
    ''' Returns 0 to 7 for the direction from the first to the second terminator point (see
    ''' CalcVectorDirection), or -1 when fewer than two terminators are found or both points
    ''' coincide. In 3D documents a point off the Z = 0 plane makes the result 1. The style is
    ''' changed temporarily to take the reading. Only the two terminator types are restored
    ''' afterwards; TerminatorDisplay and ProjectionLineDisplay stay at Default and Show until the
    ''' caller sets them.
    ''' </summary>
    Private Function GetDimensionLineDirection(ByVal seDim As Dimension, ByVal Is3dDocument As Boolean) As Short

        Dim RetVal As Short = -1
        Dim seDisplayData As DisplayData
        Dim seOriginTerminatorType As DimTermTypeConstants
        Dim seTerminatorType As DimTermTypeConstants

        'Save the dimension's terminator values
        seTerminatorType = seDim.Style.TerminatorType
        seOriginTerminatorType = seDim.Style.OriginTerminatorType

        'Write to the dimension's terminator values
        seDim.Style.TerminatorDisplay = DimTermDisplayTypeConstants.igDimTermDisplayDefault
        seDim.Style.ProjectionLineDisplay = DimProjDisplayTypeConstants.igDimProjDisplayShow
        seDim.Style.OriginTerminatorType = DimTermTypeConstants.igTriangleFilled
        seDim.Style.TerminatorType = DimTermTypeConstants.igTriangleFilled

        seDisplayData = seDim.GetDisplayData()

        ' Fewer than two terminators leaves RetVal at -1. Callers then skip their
        ' direction-dependent branch.
        If seDisplayData.GetTerminatorCount() >= 2 Then

            Dim TerminatorOriginX1 As Double
            Dim TerminatorOriginY1 As Double
            Dim TerminatorOriginZ1 As Double
            Dim TerminatorPointX1 As Double
            Dim TerminatorPointY1 As Double
            Dim TerminatorPointZ1 As Double
            Dim TerminatorOriginX2 As Double
            Dim TerminatorOriginY2 As Double
            Dim TerminatorOriginZ2 As Double
            Dim TerminatorPointX2 As Double
            Dim TerminatorPointY2 As Double
            Dim TerminatorPointZ2 As Double
            Dim TerminatorOwnerViewX1 As Double
            Dim TerminatorOwnerViewY1 As Double
            Dim TerminatorOwnerViewX2 As Double
            Dim TerminatorOwnerViewY2 As Double

            Dim TerminatorType1 As DimTermTypeConstants
            Dim TerminatorType2 As DimTermTypeConstants
            Dim IsBroken1 As Boolean
            Dim IsBroken2 As Boolean

            'Get first terminator
            seDisplayData.GetTerminatorAtIndex(0, TerminatorType1, IsBroken1, TerminatorPointX1, TerminatorPointY1, TerminatorPointZ1, TerminatorOriginX1, TerminatorOriginY1, TerminatorOriginZ1, TerminatorOwnerViewX1, TerminatorOwnerViewY1, 0, 0)
            'Get second terminator
            seDisplayData.GetTerminatorAtIndex(1, TerminatorType2, IsBroken2, TerminatorPointX2, TerminatorPointY2, TerminatorPointZ2, TerminatorOriginX2, TerminatorOriginY2, TerminatorOriginZ2, TerminatorOwnerViewX2, TerminatorOwnerViewY2, 0, 0)

            If Is3dDocument Then
                RetVal = Calc3dVectorDirection(TerminatorPointX1, TerminatorPointY1, TerminatorPointZ1, TerminatorPointX2, TerminatorPointY2, TerminatorPointZ2)
            Else
                RetVal = CalcVectorDirection(TerminatorPointX1, TerminatorPointY1, TerminatorPointX2, TerminatorPointY2)
            End If


        End If

        'Restore the dimension's terminator values
        seDim.Style.TerminatorType = seTerminatorType
        seDim.Style.OriginTerminatorType = seOriginTerminatorType

        Return RetVal

    End Function
    ''' <summary>
    ''' Walks the document's dimension styles and returns the first whose Name equals name, or
    ''' Nothing when none matches. If GetDocDimStyles returns Nothing, the For Each throws, and
    ''' SetDim's Try keeps its default terminator.
    ''' </summary>
    Private Function GetStyleByName(ByVal document As Object, ByVal name As String) As DimensionStyle
        ' Get the dimension styles for the document.
        Dim DimStyles As DimensionStyles = GetDocDimStyles(document)
        Dim Style As DimensionStyle = Nothing

        ' Loop through the styles, checking for the one you need.
        For Each TestStyle As DimensionStyle In DimStyles
            If TestStyle.Name = name Then
                Style = TestStyle
                Exit For
            End If
        Next TestStyle

        Return Style
    End Function

    ''' <summary>
    ''' Finds the DimensionStyles collection of a Solid Edge document passed as Object. It tries
    ''' draft, part, sheet metal and assembly in that order and returns Nothing for any other kind
    ''' of object.
    ''' </summary>
    Private Function GetDocDimStyles(ByVal doc As Object) As DimensionStyles
        Dim DimStyles As DimensionStyles = Nothing

        ' All documents (Part, Assembly, Draft, etc.) support Styles.
        ' Cast the general "On Object" type to one of these
        ' supported types.
        Dim seDimStyles As Object = Nothing
        Dim seDraftDocument As DraftDocument = Nothing
        Dim sePartDocument As PartDocument = Nothing
        Dim seSheetMetalDocument As SheetMetalDocument = Nothing
        Dim seAssemblyDocument As AssemblyDocument = Nothing

        ' Is this a Draft session document?
        seDraftDocument = TryCast(doc, DraftDocument)

        If seDraftDocument Is Nothing Then
            ' No. Could this be a part session?
            sePartDocument = TryCast(doc, PartDocument)

            If sePartDocument Is Nothing Then
                ' No. Could this be a sheet metal session?
                seSheetMetalDocument = TryCast(doc, SheetMetalDocument)

                If seSheetMetalDocument Is Nothing Then
                    ' No. Could this be an assembly session?
                    seAssemblyDocument = TryCast(doc, AssemblyDocument)

                    ' If not, you have no content and nothing happens.
                    If seAssemblyDocument IsNot Nothing Then
                        seDimStyles = seAssemblyDocument.DimensionStyles
                    End If
                Else
                    seDimStyles = seSheetMetalDocument.DimensionStyles
                End If
            Else
                seDimStyles = sePartDocument.DimensionStyles
            End If
        Else
            seDimStyles = seDraftDocument.DimensionStyles
        End If

        If seDimStyles IsNot Nothing Then
            ' The property is read into an Object first, so a value that is not a DimensionStyles
            ' collection also ends as Nothing.
            DimStyles = TryCast(seDimStyles, DimensionStyles)
        End If

        Return DimStyles
    End Function

    ''' <summary>
    ''' Gives tooltip text only for the two variable-count buttons; every other function returns "".
    ''' The key is "ToolTips.Button" plus the code in four digits, and the configured count is
    ''' passed as an argument into the localized text. For example, MultiplyXnFullCircle uses
    ''' "ToolTips.Button1203" with DimCount360Number.
    ''' </summary>
    Public Function GetSpecialToolTip(Func As EDimFunctions, TNls As NLS) As String

        Dim RetStr As String
        Dim NlsError As Integer
        Dim CountString As String
        If Func = EDimFunctions.MultiplyXn Then
            ' The count shown is the one stored in the tool's private options, read at call time,
            ' so the tooltip follows option changes.
            CountString = CType(VALRETIATool.ToolOptions.GetPrivateOptionByType(GetType(ToolPrivateProperties)), ToolPrivateProperties).DimCountNumber
            RetStr = VALRETIATool.ToolNls.GetNLString("ToolTips.Button" & Format(CInt(Func), "0000"), NlsError, CountString)
        ElseIf Func = EDimFunctions.MultiplyXnFullCircle Then
            CountString = CType(VALRETIATool.ToolOptions.GetPrivateOptionByType(GetType(ToolPrivateProperties)), ToolPrivateProperties).DimCount360Number
            RetStr = VALRETIATool.ToolNls.GetNLString("ToolTips.Button" & Format(CInt(Func), "0000"), NlsError, CountString)
        Else
            RetStr = ""
        End If

        Return RetStr

    End Function

    ''' <summary>
    ''' Converts the upper and lower tolerance texts into signed inspection form and returns True,
    ''' or returns False and writes nothing if either text cannot be parsed. Examples: upper "0.05"
    ''' becomes "+0.05", lower "0.02" becomes "-0.02", and lower "-0.02" stays "-0.02". Format uses
    ''' the current culture, so under a comma-decimal culture "+0.05" is written as "+0,05".
    ''' </summary>
    Private Function AlphaToUnitTol(ByVal SelectedDim As Dimension) As Boolean

        Dim RetVal As Boolean

        Dim Deviation1 As Double
        Dim Deviation2 As Double

        Dim UsTol1 As String
        Dim UsTol2 As String

        Dim Sign1 As String
        Dim Sign2 As String
        Dim Error1 As Boolean
        Dim Error2 As Boolean

        UsTol1 = ""
        UsTol2 = ""
        Sign1 = ""
        Sign2 = ""
        Error1 = False
        Error2 = False

        ' An empty or missing tolerance stays empty and is not an error.
        If String.IsNullOrEmpty(SelectedDim.PrimaryUpperTolerance) Then
            'geen tolerantie
            UsTol1 = ""
        Else
            Try
                ' An invariant-culture parse comes first, then the implicit conversion in the
                ' current culture and the fallback below, so "0.05" is accepted under a
                ' comma-decimal culture too.
                If Not Double.TryParse(SelectedDim.PrimaryUpperTolerance, Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, Deviation1) Then Deviation1 = SelectedDim.PrimaryUpperTolerance
            Catch ex As Exception
                Try
                    Deviation1 = Double.Parse(SelectedDim.PrimaryUpperTolerance, System.Globalization.CultureInfo.InvariantCulture)
                Catch ex2 As Exception
                    Error1 = True
                End Try
            End Try
            ' The sign comes from the first character of the original text. Without an explicit
            ' "+" or "-", the upper tolerance defaults to "+".
            Sign1 = SelectedDim.PrimaryUpperTolerance.Substring(0, 1)
            If Not (Sign1 = "+" Or Sign1 = "-") Then
                Sign1 = "+"
            End If

            ' A negative parsed value already carries its minus in the formatted text, so the sign
            ' is not added a second time. "#0.0##" keeps one to three decimals: 0.1 gives "0.1",
            ' 0.0125 gives "0.013".
            If Deviation1 < 0 Then
                UsTol1 = Format(Deviation1, "#0.0##")
            Else
                UsTol1 = Sign1 & Format(Deviation1, "#0.0##")
            End If
        End If

        If String.IsNullOrEmpty(SelectedDim.PrimaryLowerTolerance) Then
            'geen tolerantie
            UsTol2 = ""
        Else
            Try
                ' Same three-step parse as for the upper tolerance. A text that none of the steps
                ' accepts sets Error2.
                If Not Double.TryParse(SelectedDim.PrimaryLowerTolerance, Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, Deviation2) Then Deviation2 = SelectedDim.PrimaryLowerTolerance
            Catch ex As Exception
                Try
                    Deviation2 = Double.Parse(SelectedDim.PrimaryLowerTolerance, System.Globalization.CultureInfo.InvariantCulture)
                Catch ex2 As Exception
                    Error2 = True
                End Try
            End Try

            Sign2 = SelectedDim.PrimaryLowerTolerance.Substring(0, 1)
            If Not (Sign2 = "+" Or Sign2 = "-") Then
                ' The lower tolerance defaults to "-" when its text has no sign, so "0.02" becomes
                ' "-0.02".
                Sign2 = "-"
            End If
            If Deviation2 < 0 Then
                UsTol2 = Format(Deviation2, "0.0##")
            Else
                UsTol2 = Sign2 & Format(Deviation2, "#0.0##")
            End If
        End If

        ' Nothing is written if either side failed, so a half-converted pair never reaches the
        ' dimension.
        If Error1 Or Error2 Then
            RetVal = False
        Else

            ' The display type is switched before the new tolerance strings are written.
            SelectedDim.DisplayType = DimDispTypeConstants.igDimDisplayInspection
            SelectedDim.PrimaryUpperTolerance = UsTol1
            SelectedDim.PrimaryLowerTolerance = UsTol2
            RetVal = True
        End If

        Return RetVal
    End Function

    ''' <summary>
    ''' Takes an inspection or unilateral dimension back to alphanumeric display, removing one
    ''' leading "±" from each tolerance: "±0.1" becomes "0.1". Unilateral is first set to inspection
    ''' on the way. Any exception is absorbed, which can leave the dimension at inspection display
    ''' with its tolerances unchanged.
    ''' </summary>
    Private Sub UnitToAlphaTol(ByVal SelectedDim As Dimension)

        Dim UsTol1 As String
        Dim UsTol2 As String

        With SelectedDim

            Try
                If .DisplayType = DimDispTypeConstants.igDimDisplayUnilateral Then
                    .DisplayType = DimDispTypeConstants.igDimDisplayInspection
                End If

                UsTol1 = .PrimaryUpperTolerance
                UsTol2 = .PrimaryLowerTolerance

                ' Only the first character is checked, and only "±" is removed; "+" and "-" signs
                ' stay.
                If Not (String.IsNullOrEmpty(UsTol1)) Then
                    If (UsTol1.Substring(0, 1) = "±") Then
                        UsTol1 = UsTol1.Substring(1)
                    End If
                End If

                If Not (String.IsNullOrEmpty(UsTol2)) Then
                    If (UsTol2.Substring(0, 1) = "±") Then
                        UsTol2 = UsTol2.Substring(1)
                    End If
                End If

                .DisplayType = DimDispTypeConstants.igDimDisplayAlphaNumeric

                ' The stripped tolerances are written back after the display type has changed to
                ' alphanumeric.
                .PrimaryUpperTolerance = UsTol1
                .PrimaryLowerTolerance = UsTol2
            Catch ex As Exception

            End Try
        End With

    End Sub

    ''' <summary>
    ''' Removes a leading "+" from the upper tolerance and a leading "-" from the lower one, one
    ''' character each: "+0.05" becomes "0.05" and "-0.02" becomes "0.02". Other first characters
    ''' and empty values are left as they are.
    ''' </summary>
    Private Sub RemoveAlphaTolSigns(ByVal SelectedDim As Dimension)
        Dim UsTol1 As String
        With SelectedDim
            UsTol1 = .PrimaryUpperTolerance
            If Not (String.IsNullOrEmpty(UsTol1)) Then
                If (UsTol1.StartsWith("+")) Then
                    .PrimaryUpperTolerance = UsTol1.Substring(1)
                End If
            End If

            UsTol1 = .PrimaryLowerTolerance
            If Not (String.IsNullOrEmpty(UsTol1)) Then
                If (UsTol1.StartsWith("-")) Then
                    .PrimaryLowerTolerance = UsTol1.Substring(1)
                End If
            End If

        End With

    End Sub

    ''' <summary>
    ''' Codes the direction from (X1, Y1) to (X2, Y2) counterclockwise from east: 0 right, 1
    ''' up-right, 2 up, 3 up-left, 4 left, 5 down-left, 6 down, 7 down-right, and -1 for identical
    ''' points. SetDim treats codes 3 to 6 as one side and 0 to 2 and 7 as the other, so straight up
    ''' goes with rightward lines and straight down with leftward ones. Example: (0, 0) to (-0.02,
    ''' 0.01) gives 3.
    ''' </summary>
    Private Function CalcVectorDirection(ByVal X1 As Double, ByVal Y1 As Double, _
                                            ByVal X2 As Double, ByVal Y2 As Double) As Short
        Dim RetVal As Short
        ' Bepalen van de richting

        RetVal = -1

        ' Coordinates are compared exactly. A line that is horizontal but for a tiny rounding
        ' difference in Y falls into a diagonal code on the same side, for example 1 or 7 instead
        ' of 0.
        If (Y1 = Y2) And (X1 < X2) Then
            ' Vorm 1 is een horizontale lijn
            ' Het eindpunt ligt rechts
            RetVal = 0
        ElseIf (Y1 < Y2) And (X1 < X2) Then
            ' Vorm 2 is een tegenwijzerlijn
            ' Het eindpunt ligt rechts omhoog
            RetVal = 1
        ElseIf (Y1 < Y2) And (X1 = X2) Then
            ' Vorm 3 is een verticale lijn 
            ' Het eindpunt ligt boven de beginpunt
            RetVal = 2
        ElseIf (Y1 < Y2) And (X1 > X2) Then
            ' Vorm 4 is een tegenwijzerlijn
            ' Het eindpunt ligt links omhoog tov het beginpunt
            RetVal = 3
        ElseIf (Y1 = Y2) And (X1 > X2) Then
            ' Vorm 5 is een horizontale lijn
            ' het eindpunt ligt naar links tov het beginpunt
            RetVal = 4
        ElseIf (Y1 > Y2) And (X1 > X2) Then
            ' Vorm 6 is een tegenwijzerlijn
            ' het eindpunt ligt naar links omlaag tov het beginpunt
            RetVal = 5
        ElseIf (Y1 > Y2) And (X1 = X2) Then
            ' Vorm 7 is een verticale lijn
            ' het eindpunt ligt omlaag tov het beginpunt
            RetVal = 6
        ElseIf (Y1 > Y2) And (X1 < X2) Then
            ' Vorm 8 is een tegenwijzerlijn
            ' het eindpunt ligt rechts omlaag tov het beginpunt
            RetVal = 7
        Else
            ' Reached only when both points are equal, since every other combination of
            ' comparisons is covered above.
            RetVal = -1
        End If

        Return RetVal
    End Function

    ''' <summary>
    ''' Uses the 2D coding when both Z values are within 1E-7 of zero. Otherwise it returns 1, which
    ''' SetDim places with the rightward group.
    ''' </summary>
    Private Function Calc3dVectorDirection(ByVal X1 As Double, ByVal Y1 As Double, ByVal Z1 As Double, _
                                               ByVal X2 As Double, ByVal Y2 As Double, ByVal Z2 As Double) As Short


        ' Bepalen van de 3d richting
        If Math.Abs(Z1) < 0.0000001 And Math.Abs(Z2) < 0.0000001 Then
            Return CalcVectorDirection(X1, Y1, X2, Y2)
        Else
            Return 1
        End If


    End Function

    ''' <summary>
    ''' Writes a line as two points joined by "-", for example "(0.00:0.00)-(12.50:3.00)".
    ''' </summary>
    Private Function Line2String(ByVal x1 As Double, ByVal y1 As Double, ByVal x2 As Double, ByVal y2 As Double) As String

        Return Point2String(x1, y1) & "-" & Point2String(x2, y2)

    End Function

    Private Function Line3String(ByVal x1 As Double, ByVal y1 As Double, ByVal z1 As Double, ByVal x2 As Double, ByVal y2 As Double, ByVal z2 As Double) As String

        Return Point3String(x1, y1, z1) & "-" & Point3String(x2, y2, z2)

    End Function

    ''' <summary>
    ''' Writes a point as its coordinates in thousandths, separated by ":" inside brackets.
    ''' </summary>
    Private Function Point2String(ByVal x1 As Double, ByVal y1 As Double) As String

        Return "(" & Distance2String(x1) & ":" & Distance2String(y1) & ")"

    End Function

    ''' <summary>
    ''' The 3D form adds Z as a third ":"-separated value.
    ''' </summary>
    Private Function Point3String(ByVal x1 As Double, ByVal y1 As Double, ByVal z1 As Double) As String

        Return "(" & Distance2String(x1) & ":" & Distance2String(y1) & ":" & Distance2String(z1) & ")"

    End Function


    ''' <summary>
    ''' Multiplies by 1000 and keeps two decimals, so 0.0125 gives "12.50". The decimal separator
    ''' follows the current culture.
    ''' </summary>
    Private Function Distance2String(ByVal val As Double) As String

        Return Format(val * 1000, "0.00")

    End Function
#End Region

End Module
