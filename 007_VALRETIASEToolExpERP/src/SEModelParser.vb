' Reads a Solid Edge part, sheet or assembly and supplies its elements and BOM rows to the
' transfer framework through ITransferInputParser. The constructor stores the options and sorts
' the configured element and structure fields into lists by source. ReadInputItems must run first.
' For an assembly it traverses the model with SEAssemblyParser and builds one SETransferElement
' per document info, kept both by ID and by document info. It also records elements that fail the
' ID checks and collects the unique assemblies. The ReadInput...ForItem methods then read field
' values from these maps and from _AsmParser, and ErrText mostly keeps the first error met.
Imports TransferField = VALRETIA.Framework.Interfaces.ITransferOptions.TransferField
Imports TransferFieldData = VALRETIA.Framework.Interfaces.ITransferOptions.TransferFieldData
Imports VALRETIA.SETool.DrawingFinder.SolidEdge.Model

Public Class SEModelParser
    Implements VALRETIA.Framework.Interfaces.ITransferInputParser
    ''' <summary>
    ''' Enum.GetNames turns these names into the source keys for element fields. InitClassVariables
    ''' sorts FILE fields into file fields, PROP and CPROP into property fields, and MAT into
    ''' material fields. NODE, CONSTANT and CONST fields are passed to InitLists but are not sorted
    ''' into any list here.
    ''' </summary>
    Friend Enum ESourceNode
        FILE
        PROP
        CPROP
        MAT
        NODE
        CONSTANT
        [CONST]
    End Enum

    ''' <summary>
    ''' InitClassVariables turns underscores into dots before structure fields are matched, so
    ''' BL_PROP becomes the key "BL.PROP" and PARENT_CPROP becomes "PARENT.CPROP".
    ''' </summary>
    Friend Enum ESourceBOM
        BL
        PARENT
        BL_FILE
        BL_PROP
        BL_CPROP
        BL_OCC
        BL_USER
        PARENT_FILE
        PARENT_PROP
        PARENT_CPROP
        CONSTANT
        [CONST]
    End Enum
    ''' <summary>
    ''' Only the names are used here, and they are passed to InitLists as the known value types.
    ''' </summary>
    Friend Enum ESourceType
        [STRING]
        [DOUBLE]
        [DATE]
        [UOM]
        [TRANSLATE]
        [BOOL]
        [INT]
    End Enum
    ''' <summary>
    ''' The values are set explicitly and are not in declaration order: Status = 4 follows Hardware
    ''' = 8, and 3, 6 and 18 have no member.
    ''' </summary>
    Public Enum EValidPropertyIDs
        Category = 0
        Manager = 1
        Company = 2
        UserName = 5
        DocumentID = 7
        Hardware = 8
        Status = 4
        Material = 9
        DocumentNumber = 10
        Revision = 11
        ProjectName = 12
        Title = 13
        Subject = 14
        Author = 15
        Keywords = 16
        Comments = 17
        LastAutor = 19
        CreationDate = 20
    End Enum
    Private _OutputFormater As ValueFormater
    Private _Logger As log4net.ILog = log4net.LogManager.GetLogger(Reflection.MethodBase.GetCurrentMethod().DeclaringType)
    ''' <summary>
    ''' Filled in ReadInputItems with every document info from the assembly parser, including
    ''' elements that failed the ID checks, so that the BOM reads can look up any child occurrence.
    ''' </summary>
    Private _TransferDictByElement As Dictionary(Of OccurrenceDocumentInfo, SETransferElement)
    ''' <summary>
    ''' Elements rejected by CheckElement or IsDuplicateElement. ReadInputItems turns their texts
    ''' into lines of ErrText.
    ''' </summary>
    Private _FailedNodeElements As List(Of SETransferElement)

    Private _SrcNodeElements() As String = System.Enum.GetNames(GetType(ESourceNode))
    ''' <summary>
    ''' This array is an instance field and InitClassVariables rewrites it in place to the dotted
    ''' form, so each parser instance gets its own converted copy.
    ''' </summary>
    Private _SrcBOMElements() As String = System.Enum.GetNames(GetType(ESourceBOM))
    Private _SrcTypes() As String = System.Enum.GetNames(GetType(ESourceType))
    Private _AsmParser As DrawingFinder.SolidEdge.Model.SEAssemblyParser
    Private _tranferOptions As TransferOptions = Nothing
    ''' <summary>
    ''' Element fields whose source is PROP or CPROP. When the list is not empty, DoPropertyValues
    ''' returns True.
    ''' </summary>
    Private _PropertyFields As List(Of TransferField)
    Private _MaterialFields As List(Of TransferField)
    Private _FileFields As List(Of TransferField)
    Private _BOMLineFields As List(Of TransferField)
    ''' <summary>
    ''' Structure fields with source BL.OCC or BL.USER. When the list is not empty, the assembly
    ''' parser reads occurrence user properties.
    ''' </summary>
    Private _BOMLineExtraFields As List(Of TransferField)
    Private _BOMParentFields As List(Of TransferField)
    Private _transferTopElement As SETransferElement
    Private _FormatProvider As Globalization.CultureInfo

    Public Sub New(ByVal tOptions As Framework.Interfaces.ITransferOptions, ByVal oOptions As OutputOptions, outputFormater As ValueFormater)

        _tranferOptions = tOptions
        _OutputFormater = outputFormater
        ' This needs _tranferOptions assigned above, because InitClassVariables calls InitLists on
        ' it. The option flags below are copied afterwards, so they still hold their defaults
        ' while the fields are split.
        Call InitClassVariables(tOptions)

        _skipNotToBOMElements = oOptions.SkipElementsWithBOMExclude
        ' _skipInternalElements stays True whatever the option says. When the option asks not to
        ' skip, only ErrText records that internal elements are not allowed.
        _skipInternalElements = True
        If oOptions.SkipInternalElements = False Then
            ErrText = "Internal assembly elements Not allowed"
        End If
        _skipWeldAssemblies = oOptions.SkipWeldAssemblies
        _doNodeOutput = oOptions.DoNodeOutput
        _doBOMBottomUp = oOptions.DoBOMBottomUp


        _Logger.Info($"Output general mode: {oOptions.OutputGeneralMode}")
        _Logger.Info($"Output nodes mode  : {oOptions.OutputNodesMode}")
        _Logger.Info($"Output BOM mode    : {oOptions.OutputBomMode}")
        _Logger.Info($"Output nodes       : {oOptions.DoNodeOutput}")
        _Logger.Info($"Skip element with 'Reports / Parts List' = No: {_skipNotToBOMElements}")
        _Logger.Info($"Skip weldment assemblies                     : {_skipWeldAssemblies}")
        ' Exactly one of the two direction messages is logged, because DoBOMBottomUp is a plain
        ' Boolean.
        If Me.DoBOMBottomUp = False Then
            _Logger.Info($"Process assemblies direction top down")
        End If
        If Me.DoBOMBottomUp = True Then
            _Logger.Info($"Process assemblies direction: bottom up")
        End If


    End Sub


    Public ReadOnly Property TConfig As Framework.Interfaces.ITransferOptions Implements Framework.Interfaces.ITransferInputParser.TConfig
        Get
            Return _tranferOptions
        End Get
    End Property

    Public Property TopElement As Framework.Interfaces.ITransferOptions.TransferElement Implements Framework.Interfaces.ITransferInputParser.TopElement
        Get
            Return _transferTopElement
        End Get
        Set(value As Framework.Interfaces.ITransferOptions.TransferElement)
            _transferTopElement = value

        End Set
    End Property

    Private _transferNodeElements As Dictionary(Of String, Framework.Interfaces.ITransferOptions.TransferElement)
    ''' <summary>
    ''' The getter returns a new list built from the ID-keyed node map on each call, and writing the
    ''' list throws.
    ''' </summary>
    Public Property ElementList As List(Of Framework.Interfaces.ITransferOptions.TransferElement) Implements Framework.Interfaces.ITransferInputParser.ElementList
        Get
            Return _transferNodeElements.Values.ToList
        End Get
        Set(value As List(Of Framework.Interfaces.ITransferOptions.TransferElement))
            Throw New NotImplementedException("no write To Element list")
        End Set
    End Property

    ''' <summary>
    ''' ReadInputItems fills this list with the elements whose FileKey matches a unique assembly
    ''' node of the parser.
    ''' </summary>
    Public Property UniqueAsmElementList As List(Of Framework.Interfaces.ITransferOptions.TransferElement) Implements Framework.Interfaces.ITransferInputParser.UniqueAsmElementList

    ''' <summary>
    ''' The getter gives the number of distinct IDs collected, and an assigned value is ignored.
    ''' </summary>
    Public Property NodeCount As Integer Implements Framework.Interfaces.ITransferInputParser.NodeCount
        Get
            Return _transferNodeElements.Count
        End Get
        Set(value As Integer)

        End Set
    End Property

    ''' <summary>
    ''' InitClassVariables sets this to -1, and no code in this class changes it afterwards.
    ''' </summary>
    Public Property BomLevelMax As Integer Implements Framework.Interfaces.ITransferInputParser.BomLevelMax

    ''' <summary>
    ''' The setter also passes the culture to the shared output formatter, so values formatted
    ''' afterwards follow it. The default is InvariantCulture.
    ''' </summary>
    Public Property FormatProvider As Globalization.CultureInfo Implements Framework.Interfaces.ITransferInputParser.FormatProvider
        Get
            Return Me._FormatProvider
        End Get
        Set(value As Globalization.CultureInfo)
            Me._FormatProvider = value
            _OutputFormater.FormatProvider = _FormatProvider
        End Set
    End Property


    ''' <summary>
    ''' Several steps assign this only while it is empty, so it usually keeps the first error text.
    ''' </summary>
    Public Property ErrText As String Implements Framework.Interfaces.ITransferInputParser.ErrText
    ''' <summary>
    ''' This reads and writes the shared SETransferElement.Local, so setting it here changes message
    ''' lookup for every element.
    ''' </summary>
    Friend Shared Property Locals As VALRETIA.Framework.Text.NLS
        Get
            Return SETransferElement.Local
        End Get
        Set(value As VALRETIA.Framework.Text.NLS)
            SETransferElement.Local = value
        End Set
    End Property

    ''' <summary>
    ''' When an NLS table is loaded, the key is looked up there. Otherwise the default text is
    ''' returned unchanged.
    ''' </summary>
    Friend Shared Function GetLocalString(ByVal MessageKey As String, ByVal MessageDefault As String) As Object
        Dim iMsgNbr As Integer

        If SETransferElement.Local IsNot Nothing Then
            Return Locals.GetNLString(MessageKey, iMsgNbr)
        Else
            Return MessageDefault
        End If
    End Function

    ''' <summary>
    ''' Without an NLS table the default is filled in with String.Format. For example, "File {0} has
    ''' no unique ID {1}" with "a.par" and "" gives "File a.par has no unique ID ". If formatting
    ''' throws, the raw default with "???" appended is returned instead.
    ''' </summary>
    Friend Shared Function GetLocalString(ByVal MessageKey As String, ByVal MessageDefault As String, ByVal P1 As String, ByVal P2 As String) As Object
        Dim iMsgNbr As Integer

        If SETransferElement.Local IsNot Nothing Then
            Return Locals.GetNLString(MessageKey, iMsgNbr, P1, P2)
        Else
            Try
                Return String.Format(MessageDefault, P1, P2)
            Catch ex As Exception
                Return MessageDefault & "???"
            End Try

        End If
    End Function

    ''' <summary>
    ''' This is the same as the two-parameter overload, with a third placeholder {2}.
    ''' </summary>
    Friend Shared Function GetLocalString(ByVal MessageKey As String, ByVal MessageDefault As String, ByVal P1 As String, ByVal P2 As String, ByVal P3 As String) As Object
        Dim iMsgNbr As Integer

        If SETransferElement.Local IsNot Nothing Then
            Return Locals.GetNLString(MessageKey, iMsgNbr, P1, P2, P3)
        Else
            Try
                Return String.Format(MessageDefault, P1, P2, P3)
            Catch ex As Exception
                Return MessageDefault & "???"
            End Try
        End If
    End Function

    ''' <summary>
    ''' Resets all parse state, gives InitLists the known source and type names, and sorts the
    ''' configured fields into the per-source lists. Each field list is logged once.
    ''' </summary>
    Private Sub InitClassVariables(ByVal TOptions As VALRETIA.Framework.Interfaces.ITransferOptions)

        _transferTopElement = Nothing
        _BomLevelMax = -1
        _ErrText = ""
        _FormatProvider = System.Globalization.CultureInfo.InvariantCulture
        _transferNodeElements = New Dictionary(Of String, Framework.Interfaces.ITransferOptions.TransferElement)
        _TransferDictByElement = New Dictionary(Of OccurrenceDocumentInfo, SETransferElement)
        _FailedNodeElements = New List(Of SETransferElement)
        Me.UniqueAsmElementList = New List(Of Framework.Interfaces.ITransferOptions.TransferElement)
        'field split
        'property fields

        _FileFields = New List(Of TransferField)
        _PropertyFields = New List(Of TransferField)
        _MaterialFields = New List(Of TransferField)
        _BOMLineFields = New List(Of TransferField)
        _BOMLineExtraFields = New List(Of TransferField)
        _BOMParentFields = New List(Of TransferField)

        ' Enum names cannot contain dots, so the dotted keys are made here, for example BL_FILE
        ' becomes "BL.FILE". ESourceBOM indexes into this array keep working because only the text
        ' changes.
        For i As Integer = 0 To _SrcBOMElements.Length - 1
            _SrcBOMElements(i) = _SrcBOMElements(i).Replace("_", ".")
        Next

        ' The result of InitLists replaces ErrText, which was cleared a few lines above.
        _ErrText = _tranferOptions.InitLists(_SrcNodeElements.ToList(), _SrcBOMElements.ToList(), _SrcTypes.ToList)
        Dim sb As New Text.StringBuilder()
        sb.AppendLine()

        For Each sourcefield In _tranferOptions.ElementFields
            Dim src = sourcefield.SourceElement
            ' Element sources are compared as given and are case-sensitive, while structure
            ' sources are uppercased before comparing. A field with any other source stays only in
            ' ElementFields.
            If src = _SrcNodeElements(ESourceNode.FILE) Then
                _FileFields.Add(sourcefield)
            ElseIf src = _SrcNodeElements(ESourceNode.PROP) OrElse src = _SrcNodeElements(ESourceNode.CPROP) Then
                _PropertyFields.Add(sourcefield)
            ElseIf src = _SrcNodeElements(ESourceNode.MAT) Then
                _MaterialFields.Add(sourcefield)
            End If
            sb.AppendLine(sourcefield.ToString)
        Next
        _Logger.InfoFormat("Element fields: {0}", sb.ToString)

        sb = New Text.StringBuilder()
        sb.AppendLine()

        For Each sourcefield In _tranferOptions.StructureFields
            ' Uppercasing lets a configured "bl.prop" match the key "BL.PROP".
            Dim src = sourcefield.SourceElement.ToUpper
            If src = _SrcBOMElements(ESourceBOM.BL) OrElse src = _SrcBOMElements(ESourceBOM.BL_FILE) _
                OrElse src = _SrcBOMElements(ESourceBOM.BL_PROP) OrElse src = _SrcBOMElements(ESourceBOM.BL_CPROP) Then
                _BOMLineFields.Add(sourcefield)
            ElseIf src = _SrcBOMElements(ESourceBOM.BL_OCC) OrElse src = _SrcBOMElements(ESourceBOM.BL_USER) Then
                _BOMLineExtraFields.Add(sourcefield)
            ElseIf src = _SrcBOMElements(ESourceBOM.PARENT) OrElse src = _SrcBOMElements(ESourceBOM.PARENT_FILE) _
                OrElse src = _SrcBOMElements(ESourceBOM.PARENT_PROP) OrElse src = _SrcBOMElements(ESourceBOM.PARENT_CPROP) Then
                _BOMParentFields.Add(sourcefield)
            End If
            sb.AppendLine(sourcefield.ToString)
        Next
        _Logger.InfoFormat("BOM fields: {0}", sb.ToString)
    End Sub

    ''' <summary>
    ''' Builds a new SEAssemblyParser whose options come from the flags copied in the constructor.
    ''' SEVersion is the major part of the running application's version string.
    ''' </summary>
    Private Function GetAssemblyParser() As SEAssemblyParser
        Dim parser = New DrawingFinder.SolidEdge.Model.SEAssemblyParser()
        parser.ParserOptions.SEVersion = New Version(VALRETIATool.SEApplication.Version).Major
        parser.ParserOptions.ParseMode = DrawingFinder.SolidEdge.Model.AssemblyParserOptions.EParseMode.ParseUniqueAssembliesTopDown
        ' The default mode is top down. The bottom-up option only changes which unique-assembly
        ' order the parser uses.
        If _doBOMBottomUp = True Then
            parser.ParserOptions.ParseMode = DrawingFinder.SolidEdge.Model.AssemblyParserOptions.EParseMode.ParseUniqueAssembliesBottomUp
        End If
        parser.ParserOptions.FollowOccurrences = True
        parser.ParserOptions.VisitEachNode = True

        'When document doesn't contains Excluded from BOM, Include in BOM..
        parser.ParserOptions.EnableUserDefinedQuantity = True
        parser.ParserOptions.GetSEOccDocuments = True

        parser.ParserOptions.OverrideHigherLevelExclusion = False
        ' When the option to skip elements excluded from the BOM is off, the parser keeps those
        ' elements.
        parser.ParserOptions.EnableBomExclusions = SkipNotToBOMElements
        parser.ParserOptions.EnableInternalComponents = Not SkipInternalElements
        parser.ParserOptions.EnableSpecialComponents = Not SkipInternalElements
        ' Occurrence user properties are read only when at least one BL.OCC or BL.USER structure
        ' field is configured.
        parser.ParserOptions.EnableOccurrenceUserProperties = Me.DoBomExtraValues
        If parser.ParserOptions.EnableBomExclusions = True Then
            _Logger.Info("Preference: Skip elements with ""Reports/Parts List"" = No")
        End If
        If parser.ParserOptions.EnableOccurrenceUserProperties = True Then
            _Logger.Info("Preference: Enable read of occurrence user properties")
        End If
        If parser.ParserOptions.EnableInternalComponents = True Then
            _Logger.Info("Preference: Enable read of internal components")
        End If
        If parser.ParserOptions.EnableSpecialComponents = True Then
            _Logger.Info("Preference: Enable read of special components (Enc Caps, Gussets)")
        End If
        If parser.ParserOptions.ParseMode <> AssemblyParserOptions.EParseMode.ParseUniqueAssembliesTopDown Then
            _Logger.Info($"Preference: Assembly output mode {parser.ParserOptions.ParseMode}")
        End If

        Return parser
    End Function

    ''' <summary>
    ''' For each structure field in order, this creates a field data object with the field ID and
    ''' lets the parent element fill it from the occurrence node and the component element.
    ''' FieldValues is replaced by a new list, so after a full pass it holds one entry per structure
    ''' field.
    ''' </summary>
    Private Sub GetStructureValues(ByVal AsmOccInfo As OccurrenceNodeInfo,
                                         ByVal SubTrElement As SETransferElement,
                                         ByRef FieldValues As List(Of TransferFieldData))

        FieldValues = New List(Of TransferFieldData)
        Dim trElement As SETransferElement


        ' A level below zero marks the made-up node from ReadInputBomValuesForTopElement. Its
        ' empty document info is not in the dictionary, so a fresh empty element acts as the
        ' parent there.
        If AsmOccInfo.AsmLevel >= 0 Then
            ' Item throws KeyNotFoundException for an unknown document info. This relies on
            ' ReadInputItems having added every DocumentInfos entry.
            trElement = _TransferDictByElement.Item(AsmOccInfo.OccurrenceDocument)
        Else
            trElement = New SETransferElement(_OutputFormater)
        End If
        _Logger.Debug($"Read BOM data from {SubTrElement.ID}")
        Try
            For Each sourceField As TransferField In _tranferOptions.StructureFields
                ' get subelement when is already processed
                Dim fieldData = New TransferFieldData With
                    {.FieldID = sourceField.FieldID}
                'bom
                'fill single item, output orientation does not matter.
                'parent = element to add to element list
                'bomLine = component element info
                trElement.GetStructureValue(AsmOccInfo, SubTrElement, sourceField, _TransferDictByElement, fieldData)
                If ErrText = "" Then
                    ErrText = trElement.ErrorText
                End If

                FieldValues.Add(fieldData)
            Next
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Writes one log line per BOM row. Entry f of each row is paired with StructureFields(f),
    ''' which matches the order GetStructureValues builds.
    ''' </summary>
    Private Sub WriteStuctureFieldsToLog(ByVal FieldValues As List(Of List(Of TransferFieldData)))
        Dim sb As New Text.StringBuilder
        sb.AppendLine()
        For i As Integer = 0 To FieldValues.Count - 1
            For f As Integer = 0 To _tranferOptions.StructureFields.Count - 1
                sb.AppendFormat("{0}='{1}'-->'{2}', ", _tranferOptions.StructureFields(f).Name, FieldValues(i)(f).InValue, FieldValues(i)(f).OutValue)
            Next
            sb.AppendLine()
        Next
        _Logger.Debug(sb.ToString)
    End Sub


    ''' <summary>
    ''' An empty ID fails the check. The element is logged, put on the failed list and given an
    ''' ErrorText, so ReadInputItems counts it as an error and not as a warning.
    ''' </summary>
    Private Function CheckElement(ByVal NodeElement As SETransferElement) As Boolean
        Dim msgText As String
        Dim retval As Boolean

        If (NodeElement.ID <> "") Then
            retval = True
        Else
            msgText = GetLocalString("Parse.MissingID", "File {0} has no unique ID {1}", NodeElement.Filename, NodeElement.ID)
            _Logger.Error(msgText)

            _FailedNodeElements.Add(NodeElement)
            NodeElement.ErrorText = msgText
            retval = False
        End If
        Return retval
    End Function

    ''' <summary>
    ''' Only the same ID on a different Fullname counts as a duplicate. The same ID on the same
    ''' Fullname returns False. A duplicate gets WarningText and not ErrorText, so it alone does not
    ''' make ReadInputItems return False.
    ''' </summary>
    Private Function IsDuplicateElement(ByVal NodeElement As SETransferElement, ByVal NodesList As Dictionary(Of String, Framework.Interfaces.ITransferOptions.TransferElement))
        Dim msgText As String
        Dim retval As Boolean = False

        If (NodesList.ContainsKey(NodeElement.ID)) Then
            If (CType(NodesList.Item(NodeElement.ID), SETransferElement).Fullname <> NodeElement.Fullname) Then
                msgText = GetLocalString("Parse.DuplicateID", "ID {0} in {1} is already used in {2}", NodeElement.ID, NodeElement.Filename, CType(NodesList.Item(NodeElement.ID), SETransferElement).Filename)
                _Logger.Error(msgText)
                _FailedNodeElements.Add(NodeElement)
                NodeElement.WarningText = msgText
                retval = True
            End If
        End If
        Return retval
    End Function

    Private Sub AsmParserDebugPrint()
        For Each asmInfo In _AsmParser.UniqueAsmNodes
            For Each compInfo In asmInfo.Children.Values

                Dim ExcludeLine As String = IIf(compInfo.IncludeInBom = False, ", exclude BOM", "")
                Dim UserQuantity = (compInfo.QuantityDescription <> "")
            Next
        Next

    End Sub
    Public ReadOnly Property SkipNotToBOMElements As Boolean
        Get
            Return _skipNotToBOMElements
        End Get
    End Property
    Private _skipNotToBOMElements As Boolean = False

    Public ReadOnly Property SkipInternalElements As Boolean
        Get
            Return _skipInternalElements
        End Get
    End Property
    Private _skipInternalElements As Boolean = True

    Public ReadOnly Property SkipWeldAssemblies As Boolean
        Get
            Return _skipWeldAssemblies
        End Get
    End Property
    Private _skipWeldAssemblies = False
    Public ReadOnly Property DoNodeOutput As Boolean
        Get
            Return _doNodeOutput
        End Get
    End Property
    Private _doNodeOutput As Boolean

    Public ReadOnly Property DoBOMBottomUp As Boolean
        Get
            Return _doBOMBottomUp
        End Get
    End Property
    Private _doBOMBottomUp As Boolean
    Public ReadOnly Property DoPropertyValues As Boolean
        Get
            ' True when at least one element field has the source PROP or CPROP.
            Return _PropertyFields.Count > 0
        End Get
    End Property
    Public ReadOnly Property DoMaterialValues As Boolean
        Get
            Return _MaterialFields.Count > 0
        End Get
    End Property
    Public ReadOnly Property DoBomValues As Boolean
        Get
            ' True when at least one structure field has the source BL, BL.FILE, BL.PROP or
            ' BL.CPROP.
            Return _BOMLineFields.Count > 0
        End Get
    End Property
    Public ReadOnly Property DoBomExtraValues As Boolean
        Get
            Return _BOMLineExtraFields.Count > 0
        End Get
    End Property

    ''' <summary>
    ''' Appends each error or warning text as a " * " line while CurrentLine is below MaxLines, and
    ''' counts every text. ErrorFound is set only for an ErrorText. With MaxLines 10 and one text
    ''' per element, texts 1 to 10 are appended, the 10th raises CurrentLine to 10 so "..." is
    ''' added, and later texts are only counted.
    ''' </summary>
    Private Sub AddToErrorText(ByVal TrElement As SETransferElement, ByVal MaxLines As Integer, ByRef MessageText As String, ByRef CurrentLine As Integer, ByRef ErrorFound As Boolean)
        If Not String.IsNullOrEmpty(TrElement.ErrorText) Then
            If CurrentLine < MaxLines Then
                MessageText = MessageText & vbNewLine & " * " & TrElement.ErrorText
            End If
            CurrentLine += 1
            ErrorFound = True
        End If

        If Not String.IsNullOrEmpty(TrElement.WarningText) Then
            If CurrentLine < MaxLines Then
                MessageText = MessageText & vbNewLine & " * " & TrElement.WarningText
            End If
            CurrentLine += 1
        End If

        If CurrentLine = MaxLines Then
            MessageText = MessageText & vbNewLine & "..."
        End If

    End Sub


    Public Function ReadInputItems() As Boolean Implements VALRETIA.Framework.Interfaces.ITransferInputParser.ReadInputItems
        ' True means a failure was found, and the function returns Not errorFound. Invalid document
        ' infos, elements with an ErrorText and any exception set it. Elements with only a WarningText (ID clashes) do not.
        Dim errorFound As Boolean = False
        'option none, Part, assembly

        Try
            ' Without a top element nothing is parsed and the method returns False.
            If _transferTopElement Is Nothing Then
                ErrText = GetLocalString("Parse.ParserNoTopElement", "No top occurrence found")
                Return False
            End If
            'first check top element is valid
            If (CheckElement(_transferTopElement) = False) Then
                ErrText = _transferTopElement.ErrorText
                Return False
            End If
            _Logger.Info($"Start read of {_transferTopElement.Filename}")

            ' A part or sheet needs no traversal: only the top element is listed and True is
            ' returned. _AsmParser stays unset, so the BOM reads apply only after an assembly has
            ' been read.
            If _transferTopElement.ModelType = SETransferElement.ESEModelType.Part Or _transferTopElement.ModelType = SETransferElement.ESEModelType.Sheet Then
                _transferNodeElements.Add(TopElement.ID, TopElement)
                Return True

            ElseIf _transferTopElement.ModelType = SETransferElement.ESEModelType.Assembly Then
                _AsmParser = GetAssemblyParser()
                ' Traversal fills DocumentInfos and UniqueAsmNodes, and the loops below read both.
                _AsmParser.TraverseAssembly(_transferTopElement.SEModelDoc)
                Dim subElement As SETransferElement
                ' Each invalid document info overwrites ErrText, so the last one found remains
                ' until the ID checks may replace it.
                For Each docInfo In _AsmParser.DocumentInfos.Values
                    If docInfo.IsValid = False Then
                        errorFound = True
                        ErrText = docInfo.FileKey & vbNewLine & docInfo.OccError
                        _Logger.ErrorFormat("Level: {0} : {1}, Error: {2} ", docInfo.AsmLevelFirstFound.ToString, docInfo.FullFileName, docInfo.OccError)
                    End If
                Next
                AsmParserDebugPrint()
                Dim hasDuplicates As Boolean = False
                ' Every document info gets its own SETransferElement. In the ID map the first
                ' element per ID wins: a later one with the same ID and the same Fullname is
                ' neither a duplicate nor added.
                For Each docInfo In _AsmParser.DocumentInfos.Values
                    subElement = New SETransferElement(docInfo, TConfig, _OutputFormater)
                    'new check not valid repeator
                    If CheckElement(subElement) Then

                        If Not IsDuplicateElement(subElement, _transferNodeElements) Then
                            If Not _transferNodeElements.ContainsKey(subElement.ID) Then
                                _transferNodeElements.Add(subElement.ID, subElement)
                            End If
                        Else
                            hasDuplicates = True
                        End If
                    Else
                        hasDuplicates = True
                    End If
                    ' This map is filled even for elements that failed a check, so BOM rows can
                    ' still be read for them.
                    If Not _TransferDictByElement.ContainsKey(docInfo) Then
                        _TransferDictByElement.Add(docInfo, subElement)
                    End If

                Next
                ' Missing IDs also set this flag. ErrText is replaced by the heading, and the
                ' failed elements' texts are then appended under it.
                If hasDuplicates = True Then

                    ErrText = GetLocalString("Parse.InvalidElementsFound", "Found documents with invalid ID.")
                    Dim currentLine As Integer = 0
                    For Each sElement In _FailedNodeElements
                        ' Lists at most 10 messages in ErrText. errorFound becomes True only for
                        ' elements with an ErrorText.
                        AddToErrorText(sElement, 10, ErrText, currentLine, errorFound)
                    Next
                End If
                ' recursive unique assembly list
                For Each asmNode In _AsmParser.UniqueAsmNodes
                    ' Node elements are matched to the assembly node by FileKey, and only the
                    ' first match is taken.
                    For Each element In _transferNodeElements.Values
                        'if asmnode meet content of until list: add to element
                        If asmNode.OccurrenceDocument.FileKey = CType(element, SETransferElement).ElementDocInfo.FileKey Then
                            ' Weld assemblies are left out of the unique list only when
                            ' SkipWeldAssemblies is set. Other matched assemblies are always
                            ' added.
                            If CType(element, SETransferElement).IsWeldAssembly Then
                                If Me.SkipWeldAssemblies = True Then
                                Else
                                    UniqueAsmElementList.Add(DirectCast(element, SETransferElement))
                                End If
                            Else
                                UniqueAsmElementList.Add(DirectCast(element, SETransferElement))
                            End If
                            Exit For

                        End If
                    Next
                Next
            End If

        Catch ex As Exception
            ' Any exception counts as a failure, and its message replaces ErrText.
            errorFound = True
            ErrText = ex.Message
        End Try


        Return Not errorFound

    End Function


    ''' <summary>
    ''' Returns one TransferFieldData per configured element field, in ElementFields order. Item
    ''' must be an SETransferElement, because the CType cast throws otherwise.
    ''' </summary>
    Public Function ReadInputNodeValuesForItem(ByVal Item As Framework.Interfaces.ITransferOptions.TransferElement) As List(Of Framework.Interfaces.ITransferOptions.TransferFieldData) Implements Framework.Interfaces.ITransferInputParser.ReadInputNodeValuesForItem
        Dim result As New List(Of Framework.Interfaces.ITransferOptions.TransferFieldData)
        _Logger.Info($"Read data from {Item.ID}, {_tranferOptions.ElementFields.Count} fields")
        Dim fd As Framework.Interfaces.ITransferOptions.TransferFieldData
        For Each field In _tranferOptions.ElementFields
            fd = New Framework.Interfaces.ITransferOptions.TransferFieldData With {.FieldID = field.FieldID}
            CType(Item, SETransferElement).GetElementValue(field, fd)
            ' Only the first element error is kept, so later field errors do not overwrite it.
            If ErrText = "" Then
                ErrText = CType(Item, SETransferElement).ErrorText
            End If
            result.Add(fd)
        Next
        Dim sb As New Text.StringBuilder()
        ' The log pairs result(i) with ElementFields(i), which relies on the order built by the
        ' loop above.
        For i = 0 To _tranferOptions.ElementFields.Count - 1
            sb.AppendFormat("{0}=""{1}""-->""{2}"",", _tranferOptions.ElementFields(i).Name, result(i).InValue, result(i).OutValue)
        Next
        _Logger.Debug(sb.ToString)
        Return result

    End Function


    ''' <summary>
    ''' Finds the unique assembly node with the item's FileKey and returns one row of structure
    ''' values per child occurrence. For a FileKey with no assembly node, such as a part, the result
    ''' is an empty list.
    ''' </summary>
    Public Function ReadInputBomValuesForItem(ByVal Item As VALRETIA.Framework.Interfaces.ITransferOptions.TransferElement) As List(Of List(Of VALRETIA.Framework.Interfaces.ITransferOptions.TransferFieldData)) Implements VALRETIA.Framework.Interfaces.ITransferInputParser.ReadInputBomValuesForItem

        Dim result As New List(Of List(Of Framework.Interfaces.ITransferOptions.TransferFieldData))
        Dim nodeInfo As OccurrenceNodeInfo = Nothing

        'get the assemblynode of the transferelement
        For Each ainfo As OccurrenceNodeInfo In _AsmParser.UniqueAsmNodes
            If ainfo.OccurrenceDocument.FileKey = CType(Item, SETransferElement).ElementDocInfo.FileKey Then
                nodeInfo = ainfo
                Exit For
            End If
        Next
        If nodeInfo IsNot Nothing Then
            _Logger.Debug($"Read BOM data from {Item.ID}, {_tranferOptions.StructureFields.Count} fields")
            Dim fieldValues As List(Of Framework.Interfaces.ITransferOptions.TransferFieldData) = Nothing
            Dim subElement As SETransferElement
            For Each occInfo As OccurrenceNodeInfo In nodeInfo.Children.Values
                fieldValues = Nothing

                ' The child's component element comes from its document info. The parent element
                ' is looked up inside GetStructureValues from nodeInfo.
                subElement = _TransferDictByElement.Item(occInfo.OccurrenceDocument)
                GetStructureValues(nodeInfo, subElement, fieldValues)
                result.Add(fieldValues)
            Next
        End If
        WriteStuctureFieldsToLog(result)

        Return result
    End Function


    ''' <summary>
    ''' Returns at most one row: the top assembly read as a BOM line of a made-up parent node. This
    ''' gives values that normally come from a parent for the top element itself.
    ''' </summary>
    Public Function ReadInputBomValuesForTopElement(ByVal TopElement As VALRETIA.Framework.Interfaces.ITransferOptions.TransferElement) As List(Of List(Of VALRETIA.Framework.Interfaces.ITransferOptions.TransferFieldData)) Implements VALRETIA.Framework.Interfaces.ITransferInputParser.ReadInputBomValuesForTopElement
        Dim result As New List(Of List(Of Framework.Interfaces.ITransferOptions.TransferFieldData))
        Dim nodeInfo As OccurrenceNodeInfo = Nothing

        'get the assemblynode of the transferelement
        For Each ainfo As OccurrenceNodeInfo In _AsmParser.UniqueAsmNodes
            If ainfo.OccurrenceDocument.FileKey = CType(TopElement, SETransferElement).ElementDocInfo.FileKey Then
                nodeInfo = ainfo
                Exit For
            End If
        Next
        If nodeInfo IsNot Nothing Then
            'create assembly part with top in childnode
            Dim assemblyPart As New OccurrenceDocumentInfo
            ' Level -1 makes GetStructureValues use an empty element as the parent, because this
            ' new document info is not in _TransferDictByElement.
            Dim assemblyListAddPart = New OccurrenceNodeInfo(assemblyPart, -1, "")
            ' The top node is the only child, so the empty key cannot clash with another entry.
            assemblyListAddPart.Children.Add("", nodeInfo)
            _Logger.Debug($"Read top element extra data from {TopElement.ID}, {_tranferOptions.StructureFields.Count} fields")

            Dim fieldValues As List(Of Framework.Interfaces.ITransferOptions.TransferFieldData) = Nothing
            Dim subElement As SETransferElement
            For Each occInfo As OccurrenceNodeInfo In assemblyListAddPart.Children.Values
                fieldValues = Nothing

                ' Here the top assembly's own document info is looked up, so its element acts as
                ' the BOM line.
                subElement = _TransferDictByElement.Item(occInfo.OccurrenceDocument)
                GetStructureValues(assemblyListAddPart, subElement, fieldValues)
                result.Add(fieldValues)
            Next
        End If
        WriteStuctureFieldsToLog(result)
        Return result
    End Function
End Class
