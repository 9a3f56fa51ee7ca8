' Wraps one occurrence document of a Solid Edge assembly structure as a transfer element and reads
' field values from it for export. The constructor classifies the document as part, sheet metal or
' assembly, records its full name, and then fills ID and Rev by evaluating the first and second ID
' fields of the transfer options through GetElementValue. GetElementValue sends a field to a node,
' file, property, custom property or material reader based on its source element.
' GetStructureValue handles bill-of-material fields, which need the parent occurrence node and a
' dictionary mapping occurrence documents to their transfer elements. BOM line values from
' matching child occurrences are accumulated in a TransferFieldDataEx, which joins unique strings,
' sums numbers or combines booleans. Reader errors are caught in the two public entry points,
' stored in ErrorText and logged.
Imports SolidEdgeFramework_VALRETIA
Imports SolidEdgePart_VALRETIA
Imports VALRETIA.SolidEdge.Basic
Imports VALRETIA.SETool.DrawingFinder.SolidEdge.Model

Public Class SETransferElement
   Inherits Framework.Interfaces.ITransferOptions.TransferElement

   ''' <summary>
   ''' Undefined stays in place when no document is loaded, when the document is of any other type,
   ''' or when IsFileFamilyByDocument is true for an assembly; the constructor skips GetElementID
   ''' for such elements.
   ''' </summary>
   Enum ESEModelType
      Undefined
      Part
      Sheet
      Assembly
   End Enum

#Region "Private data fields"
   Private _ModelType As ESEModelType

   ''' <summary>
   ''' Stays Nothing for internal and structure occurrences, so the PROP and CPROP readers return
   ''' without writing anything for them.
   ''' </summary>
   Private _ModelDoc As SolidEdgeDocument = Nothing
   Private _OccDocElement As DrawingFinder.SolidEdge.Model.OccurrenceDocumentInfo = Nothing
   ''' <summary>
   ''' Stays empty for internal elements and unclassified documents, so Filename and FileNameOnly
   ''' then return empty text.
   ''' </summary>
   Private _Fullname As String

   Private _Formater As ValueFormater
   ''' <summary>
   ''' The logger is named after this class, obtained by reflecting on the declaring type of the
   ''' current method.
   ''' </summary>
   Private _Logger As log4net.ILog = log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)

   ''' <summary>
   ''' Shared by all instances; while it is Nothing, GetLocalString falls back to formatting the
   ''' built-in default text.
   ''' </summary>
   Private Shared _Local As Framework.Text.NLS

   Private _IsInternal As Boolean
   ''' <summary>
   ''' Set only in the external assembly branch of the constructor, from the occurrence's weldment
   ''' flag.
   ''' </summary>
   Private _IsWeldAssembly As Boolean
   ''' <summary>
   ''' Both texts start empty; the catch handlers overwrite ErrorText rather than append, so only
   ''' the most recent error is kept.
   ''' </summary>
   Private _ErrorText As String = ""
   Private _WarningText As String = ""
#End Region

#Region "Constructors"
   ''' <summary>
   ''' Sets only the formatter, so ModelType keeps its default of Undefined and no document, full
   ''' name or ID is assigned.
   ''' </summary>
   Public Sub New(ByVal formater As ValueFormater)
      MyBase.New()
      _Formater = formater
   End Sub

   ''' <summary>
   ''' Classifies the occurrence and then derives ID and Rev from the transfer options. A Nothing
   ''' occurrence leaves the element in the same state as the formatter-only constructor.
   ''' </summary>
   Public Sub New(ByVal OccElement As DrawingFinder.SolidEdge.Model.OccurrenceDocumentInfo,
                  ByVal TOptions As Framework.Interfaces.ITransferOptions,
                  ByVal formater As ValueFormater)
      MyBase.New()
      _Formater = formater

      If OccElement IsNot Nothing Then

         _OccDocElement = OccElement
         _ModelType = ESEModelType.Undefined
         _Fullname = ""

         ' Structure and internal occurrences are classified from the occurrence info alone,
         ' without a document: Part, or Assembly when the occurrence reports itself as one.
         If OccElement.IsStructureElement Or OccElement.IsInternal Then
            _ModelDoc = Nothing
            _IsInternal = True
            _ModelType = ESEModelType.Part
            If (OccElement.IsAssembly) Then
               _ModelType = ESEModelType.Assembly
            End If
         Else
            ' For other occurrences the type comes from the loaded document. Any document type not
            ' listed below leaves the type Undefined and the full name empty.
            _ModelDoc = _OccDocElement.SEDocument
            If (_ModelDoc IsNot Nothing) Then
               Select Case _ModelDoc.Type
                  Case DocumentTypeConstants.igPartDocument
                     _ModelType = ESEModelType.Part
                     _Fullname = _ModelDoc.FullName

                  Case DocumentTypeConstants.igSheetMetalDocument
                     _ModelType = ESEModelType.Sheet
                     _Fullname = _ModelDoc.FullName

                  Case DocumentTypeConstants.igAssemblyDocument
                     ' An assembly is accepted only when the cast succeeds and it is not a file
                     ' family by document; otherwise it stays Undefined, with no full name and no
                     ' ID.
                     Dim asmSEDoc = TryCast(_ModelDoc, SolidEdgeAssembly_VALRETIA.AssemblyDocument)
                     If asmSEDoc IsNot Nothing AndAlso Not asmSEDoc.IsFileFamilyByDocument Then
                        _ModelType = ESEModelType.Assembly
                        _IsWeldAssembly = OccElement.IsWeldment
                        _Fullname = _ModelDoc.FullName
                        ' For external elements, only accepted assemblies are marked as having a
                        ' bill of material.
                        MyBase.HasBom = True
                     End If
               End Select
            End If
         End If

         ' Internal elements use the occurrence file name as their ID, take HasBom from
         ' IsAssembly, and do not assign Rev here.
         If _IsInternal Then
            MyBase.ID = _OccDocElement.FileName
            MyBase.HasBom = _OccDocElement.IsAssembly
         Else
            ' The ID lookup runs only for classified documents. If it throws, for example because
            ' no ID field is configured, a critical message box is shown and construction does not
            ' abort.
            If _ModelType <> ESEModelType.Undefined Then
               Try
                  GetElementID(TOptions)
               Catch ex As Exception
                  MsgBox(ex.Message, MsgBoxStyle.Critical)
               End Try
            End If
         End If
      End If

   End Sub
#End Region

#Region "Define identification fields"
   Friend Shared Property Local() As Framework.Text.NLS
      Get
         Return _Local
      End Get
      Set(ByVal value As Framework.Text.NLS)
         _Local = value
      End Set
   End Property

   ''' <summary>
   ''' When a shared NLS object is set, returns the localized message for messageKey with two
   ''' parameters. Otherwise formats messageDefault; e.g. "Error reading {0}: {1}" with "Name" and
   ''' "bad" gives "Error reading Name: bad". If the default text is malformed or refers past {1},
   ''' String.Format throws and the raw default is returned with "???" appended.
   ''' </summary>
   Friend Function GetLocalString(ByVal messageKey As String, ByVal messageDefault As String, ByVal p1 As String, ByVal p2 As String)
      If Local IsNot Nothing Then
         Return Local.GetNLString(messageKey, p1, p2)
      Else
         Try
            Return String.Format(messageDefault, p1, p2)
         Catch ex As Exception
            Return messageDefault & "???"
         End Try
      End If
   End Function
#End Region

#Region "Properties"
   Public ReadOnly Property ModelType() As ESEModelType
      Get
         Return _ModelType
      End Get
   End Property
   Public ReadOnly Property SEModelDoc() As SolidEdgeDocument
      Get
         Return _ModelDoc
      End Get
   End Property
   Public ReadOnly Property Fullname() As String
      Get
         Return _Fullname
      End Get
   End Property
   ''' <summary>
   ''' Both values come from _Fullname; for C:\x\a.par, Filename gives a.par and FileNameOnly gives
   ''' a.
   ''' </summary>
   Public ReadOnly Property Filename() As String
      Get
         Return IO.Path.GetFileName(_Fullname)
      End Get
   End Property
   Public ReadOnly Property FileNameOnly() As String
      Get
         Return IO.Path.GetFileNameWithoutExtension(_Fullname)
      End Get
   End Property

   Public ReadOnly Property ElementDocInfo() As DrawingFinder.SolidEdge.Model.OccurrenceDocumentInfo
      Get
         Return _OccDocElement
      End Get
   End Property
   Public ReadOnly Property IsInternal() As Boolean
      Get
         Return _IsInternal
      End Get
   End Property

   ''' <summary>
   ''' True only for external assemblies whose occurrence reports a weldment.
   ''' </summary>
   Public ReadOnly Property IsWeldAssembly() As Boolean
      Get
         Return _IsWeldAssembly
      End Get
   End Property

   ''' <summary>
   ''' Written by the catch handlers of GetElementValue and GetStructureValue, so callers can check
   ''' it after a read to detect a failure.
   ''' </summary>
   Public Property ErrorText() As String
      Get
         Return _ErrorText
      End Get
      Set(ByVal value As String)
         _ErrorText = value
      End Set
   End Property

   Public Property WarningText() As String
      Get
         Return _WarningText
      End Get
      Set(ByVal value As String)
         _WarningText = value
      End Set
   End Property
#End Region

#Region "Define getFromModels methods"
   ''' <summary>
   ''' Reads one field of this element into FieldData. The reader is chosen by comparing the field's
   ''' source element with ESourceNode member names as text; e.g. "CPROP" goes to the custom
   ''' property reader. Exceptions from the readers, including the NotImplementedException raised
   ''' for unknown field names, are caught here. The caller learns of a failure only through
   ''' ErrorText and the log.
   ''' </summary>
   Public Sub GetElementValue(ByVal Field As Framework.Interfaces.ITransferOptions.TransferField,
                              ByVal FieldData As Framework.Interfaces.ITransferOptions.TransferFieldData)

      Try
         Select Case Field.SourceElement
            Case SEModelParser.ESourceNode.NODE.ToString
               GetElementNodeValue(Field, FieldData)

            Case SEModelParser.ESourceNode.FILE.ToString
               GetElementFileValue(Field, FieldData)

            Case SEModelParser.ESourceNode.PROP.ToString
               GetElementPropValue(Field, FieldData)

            Case SEModelParser.ESourceNode.CPROP.ToString
               GetElementCustomPropValue(Field, FieldData)

            Case SEModelParser.ESourceNode.MAT.ToString
               ' MAT is routed by model type: parts and sheet metal read material data, assemblies
               ' read their physical mass, and an Undefined element gets an empty output.
               If ModelType = ESEModelType.Part Or ModelType = ESEModelType.Sheet Then
                  GetElementMaterialValue(Field, FieldData)
               ElseIf ModelType = ESEModelType.Assembly Then
                  GetElementAsmPhysicalValue(Field, FieldData)
               Else
                  FieldData.OutValue = ""
               End If

            ' Constant fields copy the target format text to the output without passing it through
            ' the formatter.
            Case SEModelParser.ESourceNode.CONSTANT.ToString, SEModelParser.ESourceNode.CONST.ToString
               FieldData.OutValue = Field.TargetFormat

            ' An unknown source only logs a warning; FieldData is left unchanged and ErrorText is
            ' not set.
            Case Else
               _Logger.Warn("Unknown source element: " & Field.SourceElement)
         End Select

      Catch ex As Exception
         ErrorText = GetLocalString("Parse.ReadingError", "Error reading {0}: {1}", Field.ToString, ex.Message)
         _Logger.Error(ErrorText)
      End Try
   End Sub

   ''' <summary>
   ''' Reads a field that depends on the assembly structure. AsmOccInfo is the parent node whose
   ''' children are searched, and SubTrElement is the element whose BOM line is wanted.
   ''' TransElementDict must hold an element for each child document and for the parent document,
   ''' because lookups use the indexer, which throws on a missing key.
   ''' </summary>
   Public Sub GetStructureValue(ByVal AsmOccInfo As DrawingFinder.SolidEdge.Model.OccurrenceNodeInfo,
                                ByVal SubTrElement As SETransferElement,
                                ByVal Field As Framework.Interfaces.ITransferOptions.TransferField,
                                ByVal TransElementDict As Dictionary(Of DrawingFinder.SolidEdge.Model.OccurrenceDocumentInfo, SETransferElement),
                                ByVal FieldData As Framework.Interfaces.ITransferOptions.TransferFieldData)
      Try

         Select Case Field.SourceElement
            ' Plain BL aggregates one BOM line value across all children that match SubTrElement.
            Case SEModelParser.ESourceBOM.BL.ToString
               GetBomLineValueExpanded(AsmOccInfo, SubTrElement, SEModelParser.ESourceBOM.BL, Field, TransElementDict, FieldData, Nothing)

            Case SEModelParser.ESourceBOM.PARENT.ToString
               ' PARENT is read only when the node's assembly level is zero or above; otherwise
               ' FieldData is left untouched.
               If AsmOccInfo.AsmLevel >= 0 Then
                  GetNodeInfoValue(AsmOccInfo, Field, TransElementDict, FieldData)
               End If

            Case SEModelParser.ESourceBOM.CONSTANT.ToString, SEModelParser.ESourceBOM.CONST.ToString
               FieldData.OutValue = Field.TargetFormat

            Case Else
               ' Dotted sources such as BL.PROP or PARENT.FILE are split at the first dot. The
               ' prefix selects which element is read, and the suffix becomes the source element
               ' of a copied field; e.g. "BL.CPROP" yields "CPROP".
               Dim startBL As String = SEModelParser.ESourceBOM.BL.ToString & "."
               Dim startPARENT As String = SEModelParser.ESourceBOM.PARENT.ToString & "."
               If Field.SourceElement.StartsWith(startBL) Or Field.SourceElement.StartsWith(startPARENT) Then
                  Dim TrElement As SETransferElement = Nothing
                  Dim SourceNode As String = Field.SourceElement.Substring(Field.SourceElement.IndexOf("."c) + 1)
                  Dim SubField As New Framework.Interfaces.ITransferOptions.TransferField(Field)
                  SubField.SourceElement = SourceNode

                  Try
                     If Field.SourceElement.StartsWith(startBL) Then
                        ' "BL_USER".Substring(3) gives "USER" and "BL_OCC".Substring(3) gives
                        ' "OCC". BL.USER and BL.OCC are therefore recognised here and later
                        ' aggregated across children instead of read from a single element.
                        If SourceNode <> SEModelParser.ESourceBOM.BL_USER.ToString.Substring(3) And
                           SourceNode <> SEModelParser.ESourceBOM.BL_OCC.ToString.Substring(3) Then
                           ' Search for valid bL
                           For Each ocChild In AsmOccInfo.Children.Values
                              ' The first child whose element matches SubTrElement by ID and full
                              ' name is taken, so BL.PROP, BL.CPROP and BL.FILE read only that one
                              ' element even when several children match.
                              Dim subElement As SETransferElement = TransElementDict(ocChild.OccurrenceDocument)
                              If subElement.ID = SubTrElement.ID AndAlso subElement.Fullname = SubTrElement.Fullname Then
                                 TrElement = subElement
                                 Exit For
                              End If
                           Next
                        End If
                     Else
                        If Field.SourceElement.StartsWith(startPARENT) Then
                           If AsmOccInfo.AsmLevel >= 0 Then
                              TrElement = TransElementDict(AsmOccInfo.OccurrenceDocument)
                           End If
                           'We dont need else condition because for PARENT we set it to nothing at the start
                        End If
                     End If
                  Catch ex As Exception
                  End Try

                  ' A lookup failure above is swallowed and leaves TrElement as Nothing, in which
                  ' case PROP, CPROP and FILE write nothing into FieldData.
                  Select Case SourceNode
                     Case SEModelParser.ESourceNode.PROP.ToString
                        If TrElement IsNot Nothing Then
                           TrElement.GetElementPropValue(SubField, FieldData)
                        End If
                     Case SEModelParser.ESourceNode.CPROP.ToString
                        If TrElement IsNot Nothing Then
                           TrElement.GetElementCustomPropValue(SubField, FieldData)
                        End If
                     Case SEModelParser.ESourceNode.FILE.ToString
                        If TrElement IsNot Nothing Then
                           TrElement.GetElementFileValue(SubField, FieldData)
                        End If
                     ' User and occurrence values are accumulated over all matching children of
                     ' AsmOccInfo rather than read from TrElement.
                     Case SEModelParser.ESourceBOM.BL_USER.ToString.Substring(3)
                        GetBomLineValueExpanded(AsmOccInfo, SubTrElement, SEModelParser.ESourceBOM.BL_USER, Field, TransElementDict, FieldData, Nothing)
                     Case SEModelParser.ESourceBOM.BL_OCC.ToString.Substring(3)
                        GetBomLineValueExpanded(AsmOccInfo, SubTrElement, SEModelParser.ESourceBOM.BL_OCC, SubField, TransElementDict, FieldData, Nothing)
                     Case Else
                        ' A suffix that has no reader only logs a warning; nothing is written.
                        _Logger.Warn("Unknown source element: " & Field.SourceElement)
                  End Select
               Else
                  _Logger.Warn("Unknown source element: " & Field.SourceElement)
               End If
         End Select

      Catch ex As Exception
         ErrorText = GetLocalString("Parse.ReadingError", "Error reading {0}: {1}", Field.ToString, ex.Message)
         _Logger.Error(ErrorText)
      End Try
   End Sub

   Public Overrides Function ToString() As String
      Return String.Format("TransferElement: ID={0}, REV={1}, Type={2}", ID, Rev, ModelType)
   End Function
#End Region

#Region "Private Shared functions "

   ''' <summary>
   ''' Gets Id, ID, REV and REVID information
   ''' hardware
   ''' </summary>
   Private Sub GetElementNodeValue(ByVal Field As Framework.Interfaces.ITransferOptions.TransferField,
                                   ByRef FieldData As Framework.Interfaces.ITransferOptions.TransferFieldData)

      ' Field names are compared in lower case, so ID, Id and ElementID all match.
      Select Case Field.SourceNameString.ToLower
         Case "id", "elementid"
            ' ID and Rev are the base values, assigned by GetElementID or, for internal elements,
            ' by the constructor.
            FieldData.InValue = ID
            _Formater.FormatValue(FieldData.InValue, FieldData, Field)
         Case "revid", "rev"
            FieldData.InValue = Rev
            _Formater.FormatValue(FieldData.InValue, FieldData, Field)
         Case "ishardware"
            Dim InVal = ElementDocInfo.IsHardwarePart
            FieldData.InValue = ElementDocInfo.IsHardwarePart.ToString
            ' The field's source type is forced to BOOL, and this change stays on the Field
            ' object. The formatter then treats the raw Boolean as a logical value, while InValue
            ' keeps its text form.
            Field.SourceType = SEModelParser.ESourceType.BOOL.ToString
            _Formater.FormatValue(InVal, FieldData, Field)
         ' An unknown name writes the field default to the output and then throws. GetElementValue
         ' catches the exception and sets ErrorText, so the default remains in FieldData.
         Case Else
            _Logger.Warn("Unknown field in Element: " & Field.SourceNameString)
            FieldData.InValue = ""
            FieldData.OutValue = Field.SourceDefault
            Throw New NotImplementedException(GetLocalString("Parse.UnkownElementField", "Unknown field in {0}: {1}", "Element", Field.SourceNameString))
      End Select
   End Sub

   ''' <summary>
   ''' Gets Name, Fullname and NamewithoutExtention information 
   ''' from the file name.
   ''' </summary>
   Private Sub GetElementFileValue(ByVal Field As Framework.Interfaces.ITransferOptions.TransferField,
                                   ByRef FieldData As Framework.Interfaces.ITransferOptions.TransferFieldData)

      Select Case Field.SourceNameString.ToLower
         Case "name"
            FieldData.InValue = Filename
            _Formater.FormatValue(FieldData.InValue, FieldData, Field)
         Case "fullname"
            FieldData.InValue = Fullname
            _Formater.FormatValue(FieldData.InValue, FieldData, Field)
         Case "namewithoutextension"
            FieldData.InValue = FileNameOnly
            _Formater.FormatValue(FieldData.InValue, FieldData, Field)
         Case Else
            _Logger.Warn("Unknown field in FILE: " & Field.SourceNameString)
            FieldData.InValue = ""
            FieldData.OutValue = Field.SourceDefault
            Throw New NotImplementedException(GetLocalString("Parse.UnkownElementField", "Unknown field in {0}: {1}", "FILE", Field.SourceNameString))
      End Select
   End Sub

   ''' <summary>
   ''' Gets standard properties from SE-DocumentInspector.
   ''' </summary>
   Private Sub GetElementPropValue(ByVal Field As Framework.Interfaces.ITransferOptions.TransferField,
                                   ByRef FieldData As Framework.Interfaces.ITransferOptions.TransferFieldData)

      Dim propId As SEModelParser.EValidPropertyIDs
      Dim Resolution As String = ""

      ' Without a document, as for internal elements, nothing is written.
      If SEModelDoc IsNot Nothing Then
         Try
            ' The field name must match an EValidPropertyIDs member name. A mismatch, or any
            ' failure in the property read, is reported as an unknown PROP field. CreationDate and
            ' Status force the DATE and INT source types so the formatter interprets them that
            ' way.
            propId = [Enum].Parse(GetType(SEModelParser.EValidPropertyIDs), Field.SourceNameString)
            If propId = SEModelParser.EValidPropertyIDs.CreationDate Then
               Field.SourceType = SEModelParser.ESourceType.DATE.ToString
            ElseIf propId = SEModelParser.EValidPropertyIDs.Status Then
               Field.SourceType = SEModelParser.ESourceType.INT.ToString
            End If

            FieldData.InValue = SEProperties.GetDocPropertyByID(SEModelDoc, propId, Resolution)
            ' An empty property value falls back to the field default before formatting.
            If String.IsNullOrEmpty(FieldData.InValue) Then FieldData.InValue = Field.SourceDefault
         Catch ex As Exception
            _Logger.Warn("Unknown field in PROP: " & Field.SourceNameString)
            FieldData.InValue = ""
            Throw New NotImplementedException(GetLocalString("Parse.UnkownElementField", "Unknown field in {0}: {1}", "PROP", Field.SourceNameString))
         End Try

         _Formater.FormatValue(FieldData.InValue, FieldData, Field)
      End If
   End Sub

   ''' <summary>
   ''' Gets a value by ID field as defined in TransferOptions
   ''' </summary>
   Private Sub GetElementID(ByVal TrOptions As TransferOptions)
      ' The first ID field gives ID and the optional second gives Rev. Each is evaluated into a
      ' fresh TransferFieldData, so values from the ID read do not carry into the revision read.
      ' GetElementValue catches its own errors, so a failed read leaves ID with whatever OutValue
      ' the read produced. Only an empty ID field list throws here.
      Dim MyFieldData As Framework.Interfaces.ITransferOptions.TransferFieldData = Nothing

      MyFieldData = New Framework.Interfaces.ITransferOptions.TransferFieldData
      If TrOptions.IDFields.Count > 0 Then
         GetElementValue(TrOptions.IDFields.Item(0), MyFieldData)
         ID = MyFieldData.OutValue
      Else
         Throw New NotImplementedException(GetLocalString("Parse.IdUndefined", "No ID value found", "", ""))
      End If

      If TrOptions.IDFields.Count > 1 Then
         MyFieldData = New Framework.Interfaces.ITransferOptions.TransferFieldData
         GetElementValue(TrOptions.IDFields.Item(1), MyFieldData)
         Rev = MyFieldData.OutValue
      Else
         ' With only one ID field, Rev becomes an empty string.
         Rev = ""
      End If
   End Sub

   Private Sub GetElementCustomPropValue(ByVal Field As Framework.Interfaces.ITransferOptions.TransferField,
                                         ByRef FieldData As Framework.Interfaces.ITransferOptions.TransferFieldData)
      ' The custom property reader uses this element's formatter. When the property is missing,
      ' the field default is formatted in the same way a value that was read would be.
      If SEModelDoc IsNot Nothing Then
         Dim CustomReader As New CustomPropertyReader With {.Formater = _Formater}
         Dim hasProperty As Boolean = CustomReader.GetDocCustomProperty(SEModelDoc, Field, FieldData)

         ' The default is formatted as a value read would be.
         If Not hasProperty Then
            _Logger.WarnFormat("Property {0} not defined in Custom properties", Field.SourceNameString)
            FieldData.InValue = Field.SourceDefault
            _Formater.FormatValue(FieldData.InValue, FieldData, Field)
         End If
      End If
   End Sub

   ''' <summary>
   ''' Gets material properties from SE-DocumentInspector.
   ''' </summary>
   Private Sub GetElementMaterialValue(ByVal Field As Framework.Interfaces.ITransferOptions.TransferField,
                                       ByRef FieldData As Framework.Interfaces.ITransferOptions.TransferFieldData)
      Dim materialTable As MatTable = Nothing

      ' Both outputs are cleared first, so a case that reads nothing, such as thickness on a part,
      ' ends with an empty output instead of leftover data.
      FieldData.InValue = ""
      FieldData.OutValue = ""

      Select Case Field.SourceNameString.ToLower
         Case "name"
            Dim materialName As Object = Nothing
            ' GetGlobalParameter is called late-bound through CObj and returns the material name
            ' in its by-reference object argument.
            CObj(_ModelDoc).GetGlobalParameter(PartGlobalConstants.igMaterialName, materialName)
            FieldData.InValue = materialName.ToString
            _Formater.FormatValue(FieldData.InValue, FieldData, Field)

         Case "smplate" 'GageName as in EX-Manger 
            Dim sMaterialGage As String = ""
            ' Gage names exist only for sheet metal. They are read through the material table of
            ' the document's parent, which is released in Finally even when the read fails. A
            ' failure leaves the gage empty, and the empty name is still formatted.
            If _ModelType = ESEModelType.Sheet Then
               Try
                  materialTable = _ModelDoc.Parent.GetMaterialTable
                  materialTable.GetCurrentGageName(_ModelDoc, sMaterialGage)
                  FieldData.InValue = sMaterialGage
               Catch ex As Exception
               Finally
                  ToolBase.ReleaseCOM(materialTable)
               End Try
            End If
            _Formater.FormatValue(sMaterialGage, FieldData, Field)

         Case "thickness"
            If _ModelType = ESEModelType.Sheet Then
               Dim xvalue As Object = Nothing
               CObj(_ModelDoc).GetGlobalParameter(SheetMetalGlobalConstants.igSheetMetalInBetweenThickness, xvalue)
               If TypeOf xvalue Is Double Then
                  ' The in-between thickness parameter is a Double in metres and is converted to
                  ' millimetres; e.g. 0.002 becomes 2. If any other type is returned, nothing is
                  ' written.
                  Dim metalThickness As Double = CType(xvalue, Double) * 1000 'as in mm
                  _Formater.FormatValue(metalThickness, FieldData, Field)
               End If
            End If

         Case "mass"
            ' The output starts as "?" or as the default when the default is not blank. It is
            ' replaced only when the physical status is positive and the mass is above zero, so a
            ' mass of zero keeps the placeholder.
            FieldData.OutValue = "?"
            If Not String.IsNullOrWhiteSpace(Field.SourceDefault) Then
               FieldData.OutValue = Field.SourceDefault
            End If

            Dim PhysicalStatus = PhysicalProperties.PartPhysicalStatus(_ModelDoc)
            If PhysicalStatus > 0 Then
               Dim mass As Double = PhysicalProperties.GetPartMass(_ModelDoc)
               If mass > 0 Then
                  FieldData.InValue = mass.ToString
                  _Formater.FormatValue(mass, FieldData, Field)
               End If
            End If

         Case Else
            _Logger.Warn("Unknown field in MAT: " & Field.SourceNameString)
            FieldData.InValue = ""
            FieldData.OutValue = Field.SourceDefault
            Throw New NotImplementedException(GetLocalString("Parse.UnkownElementField", "Unknown field in {0}: {1}", "MAT", Field.SourceNameString))
      End Select
   End Sub

   ''' <summary>
   ''' Gets material properties from SE-DocumentInspector.
   ''' </summary>
   Private Sub GetElementAsmPhysicalValue(ByVal Field As Framework.Interfaces.ITransferOptions.TransferField,
                                          ByRef FieldData As Framework.Interfaces.ITransferOptions.TransferFieldData)

      FieldData.InValue = ""
      FieldData.OutValue = ""

      Select Case Field.SourceNameString.ToLower
         Case "mass"
            FieldData.OutValue = "?"
            If Not String.IsNullOrWhiteSpace(Field.SourceDefault) Then
               FieldData.OutValue = Field.SourceDefault
            End If

            ' Same placeholder rule as for parts, except that the assembly status is used as a
            ' Boolean check instead of a positive number.
            If PhysicalProperties.AsmPhysicalStatus(_ModelDoc) Then
               Dim mass As Double = PhysicalProperties.GetAsmMass(_ModelDoc)
               If mass > 0 Then
                  FieldData.InValue = mass.ToString
                  _Formater.FormatValue(mass, FieldData, Field)
               End If
            End If

         Case "name", "thickness", "smplate"
            FieldData.OutValue = Field.SourceDefault   'Not available in an Assembly,  always returns default value.

         Case Else
            _Logger.Warn("Unknown field in MAT: " & Field.SourceNameString)
            FieldData.InValue = ""
            FieldData.OutValue = Field.SourceDefault
            Throw New NotImplementedException(GetLocalString("Parse.UnkownElementField", "Unknown field in {0}: {1}", "MAT", Field.SourceNameString))

      End Select
   End Sub

#End Region

#Region "Assembly Elements properties"
#Region "Private data elements"
   ''' <summary>
   ''' Accumulates values from several BOM lines into one result according to ValueType. Strings are
   ''' collected once each and joined in sorted order, doubles are summed, and booleans are combined
   ''' with And or Or depending on the default. ValueType and DefaultValue are both set through
   ''' DefaultValueAndType, so setting either one re-normalizes the pair.
   ''' </summary>
   Friend Class TransferFieldDataEx

      ''' <summary>
      ''' Starts as "string", so a new instance collects text.
      ''' </summary>
      Private _ValueType As String = "string"
#Region "Private data fields"
      Private _DefaultValue As String = ""
      Private _UniqueValueList As New SortedList(Of String, String)

      Private _Sum As Double? = 0
      Private _DoubleDefault As Double = 0
      ''' <summary>
      ''' _Logical stays Nothing until the first Boolean is added, which is how ResultValue tells
      ''' that only the default applies.
      ''' </summary>
      Private _Logical As Boolean? 'Holds true/false/nothing, if nothing not processed or only default used
      Private _LogicalDefault As Boolean = False
      Private _Delimiter As String = ","
#End Region

      Public Sub New()
         MyBase.new()
         Delimiter = ","
      End Sub

      ''' <summary>
      ''' Text can be added only while ValueType is "string" in any letter case. Duplicates are
      ''' ignored; e.g. adding A, B, A keeps A and B.
      ''' </summary>
      Friend Sub AddValue(ByVal value As String)
         If ValueType.ToLower <> "string" Then Throw New NotSupportedException("Only strings")
         If Not _UniqueValueList.ContainsKey(value) Then
            _UniqueValueList.Add(value, value)
         End If
      End Sub

      ''' <summary>
      ''' The first Boolean seeds the accumulator from DefaultValue. A true default then ANDs each
      ''' value, so every value must be true; a false default ORs them, so any true value wins. E.g.
      ''' with default false and values False then True: False Or False gives False, then True Or
      ''' False gives True.
      ''' </summary>
      Friend Sub AddValue(ByVal value As Boolean)
         If _Logical Is Nothing Then
            _Logical = CType(DefaultValue, Boolean)
         End If
         If DefaultValue.ToLower = "true" Then
            _Logical = value And _Logical
         Else
            _Logical = value Or _Logical
         End If
      End Sub

      Friend Sub AddValue(ByVal value As Double)
         ' Adds to the running total; e.g. quantities 2 and 3 give 5.
         _Sum = _Sum + value
      End Sub

      ''' <summary>
      ''' Restores the parsed defaults rather than Nothing: the string list is emptied and the
      ''' logical and numeric accumulators return to their defaults.
      ''' </summary>
      Friend Sub ResetValue()
         _UniqueValueList.Clear()
         _Logical = _LogicalDefault
         _Sum = _DoubleDefault
      End Sub

      Friend Property Delimiter() As String
         Get
            Return _Delimiter
         End Get
         Set(ByVal value As String)
            _Delimiter = value
         End Set
      End Property

      ''' <summary>
      ''' Setting the type re-applies the current default under the new type; e.g. switching to
      ''' "double" with default "abc" makes the default "0" and the numeric default 0.
      ''' </summary>
      Friend Property ValueType() As String
         Get
            Return _ValueType
         End Get
         Set(ByVal value As String)
            DefaultValueAndType(value, _DefaultValue)
         End Set
      End Property

      ''' <summary>
      ''' The new default is parsed under the current type, so the order in which type and default
      ''' are assigned decides how the default is read.
      ''' </summary>
      Friend Property DefaultValue() As String
         Get
            Return _DefaultValue
         End Get
         Set(ByVal value As String)
            DefaultValueAndType(_ValueType, value)
         End Set
      End Property

      ''' <summary>
      ''' For "string", unique values are joined with Delimiter; e.g. A and B with "," give "A,B",
      ''' and with no values the default text is returned. For "double" and "bool", the accumulated
      ''' value is returned as text, or the parsed default when the accumulator is Nothing. Any
      ''' other type gives an empty string.
      ''' </summary>
      Friend ReadOnly Property ResultValue() As String
         Get
            Select Case ValueType.ToLower
               Case "string"
                  Dim cValue As String = ""
                  Dim cDelim As String = ""
                  If _UniqueValueList.Count > 0 Then
                     For Each vValue In _UniqueValueList.Values()
                        cValue = cValue & cDelim & vValue
                        cDelim = Delimiter
                     Next
                  Else
                     cValue = _DefaultValue
                  End If
                  Return cValue

               Case "double"
                  If _Sum IsNot Nothing Then
                     Return _Sum.ToString
                  Else
                     Return _DoubleDefault
                  End If

               Case "bool"
                  If _Logical IsNot Nothing Then
                     Return _Logical.ToString
                  Else
                     Return _LogicalDefault
                  End If

               Case Else
                  Return ""
            End Select
         End Get
      End Property

      ''' <summary>
      ''' Normalizes a type and default pair. Known types keep the given type text; any other type
      ''' becomes "String" and keeps the default text. Numeric or Boolean defaults that do not parse
      ''' become "0" or "false"; e.g. "bool" with "yes" gives "false".
      ''' </summary>
      Private Sub DefaultValueAndType(ByVal VType As String, ByVal DefaultV As String)
         Select Case VType.ToLower
            Case "string"
               _ValueType = VType
               If String.IsNullOrEmpty(DefaultV) Then
                  _DefaultValue = ""
               Else
                  ' Remains as entered on the dictionary.
                  ' We do not know what delimeter is being used and how ResultValue is interpreted.
                  _DefaultValue = DefaultV
               End If

            Case "double"
               Dim DoubleVal As Double = 0.0
               _ValueType = VType
               If Double.TryParse(DefaultV, DoubleVal) Then
                  _DoubleDefault = DoubleVal
                  _DefaultValue = _DoubleDefault.ToString
               Else
                  _DoubleDefault = 0
                  _DefaultValue = "0"
               End If

            Case "bool"
               Dim BoolVal As Boolean = False
               _ValueType = VType
               If Boolean.TryParse(DefaultV, BoolVal) Then
                  _LogicalDefault = BoolVal
                  _DefaultValue = _LogicalDefault.ToString
               Else
                  _LogicalDefault = False
                  _DefaultValue = "false"
               End If

            Case Else
               _ValueType = "String"
               If String.IsNullOrEmpty(DefaultV) Then
                  _DefaultValue = ""
               Else
                  _DefaultValue = DefaultV
               End If
         End Select
      End Sub
   End Class
#End Region

   ''' <summary>
   ''' Merges one BOM line value over every child of AsmInfo whose element has the same ID and full
   ''' name as SubTrElement, so repeated occurrences of one document produce a single result.
   ''' FieldData.OutValue receives the accumulated ResultValue, which is the field default when no
   ''' child matches.
   ''' </summary>
   Private Sub GetBomLineValueExpanded(ByVal AsmInfo As DrawingFinder.SolidEdge.Model.OccurrenceNodeInfo,
                                       ByVal SubTrElement As SETransferElement,
                                       ByVal SourceElement As SEModelParser.ESourceBOM,
                                       ByVal Field As Framework.Interfaces.ITransferOptions.TransferField,
                                       ByVal TransElementDict As Dictionary(Of DrawingFinder.SolidEdge.Model.OccurrenceDocumentInfo, SETransferElement),
                                       ByVal FieldData As Framework.Interfaces.ITransferOptions.TransferFieldData,
                                       ByVal Filter As List(Of Framework.Interfaces.ITransferOptions.TransferField))
      ' The accumulator starts as a string collector holding the field default; the readers below
      ' may switch its type when they handle each child.
      Dim MyFieldData As New TransferFieldDataEx With {.DefaultValue = Field.SourceDefault}

      For Each ocInfo In AsmInfo.Children.Values
         Dim subElement As SETransferElement = TransElementDict(ocInfo.OccurrenceDocument)
         If subElement.ID = SubTrElement.ID AndAlso subElement.Fullname = SubTrElement.Fullname Then
            Select Case SourceElement
               Case SEModelParser.ESourceBOM.BL
                  GetBomLineBomValue(ocInfo, Field, TransElementDict, MyFieldData)

               Case SEModelParser.ESourceBOM.BL_OCC
                  GetBomLineOccValue(ocInfo, Field, MyFieldData)

               Case SEModelParser.ESourceBOM.BL_USER
                  GetBomLineUserValue(ocInfo, Field, MyFieldData)

               Case Else
                  _Logger.Warn("Unknown source element: " & Field.SourceElement)
            End Select
         End If
      Next
      FieldData.OutValue = MyFieldData.ResultValue
   End Sub

   ''' <summary>
   ''' Adds one child's BOM value to the accumulator. Quantity is summed as a double; e.g. two
   ''' matching children with quantities 2 and 1 give "3". Unit, ID and revision are formatted texts
   ''' collected once each.
   ''' </summary>
   Private Sub GetBomLineBomValue(ByVal o As DrawingFinder.SolidEdge.Model.OccurrenceNodeInfo,
                                  ByVal Field As Framework.Interfaces.ITransferOptions.TransferField,
                                  ByVal TransElementDict As Dictionary(Of DrawingFinder.SolidEdge.Model.OccurrenceDocumentInfo, SETransferElement),
                                  ByVal MyFieldData As TransferFieldDataEx)

      Dim ohTrElement As SETransferElement
      Select Case Field.SourceNameString.ToLower
         Case "quantity"
            MyFieldData.ValueType = "double"
            MyFieldData.AddValue(o.QuantityValue)

         Case "unitofmeasure", "unit", "uom"
            ' The unit description is trimmed before formatting so padded variants merge into one
            ' value.
            MyFieldData.AddValue(_Formater.FormatValue(o.QuantityDescription.Trim, Field))

         Case "id", "elementid"
            ohTrElement = TransElementDict(o.OccurrenceDocument)
            MyFieldData.AddValue(_Formater.FormatValue(ohTrElement.ID, Field))

         Case "revid", "rev"
            ohTrElement = TransElementDict(o.OccurrenceDocument)
            MyFieldData.AddValue(_Formater.FormatValue(ohTrElement.Rev, Field))

         ' Each call resets the type and default to string. Assemblies report only Weldment, and
         ' other kinds are tested in a fixed order, so the first flag that matches decides the
         ' text. Unmatched kinds add nothing and leave the default.
         Case "elementtype"
            MyFieldData.ValueType = "string"
            MyFieldData.DefaultValue = Field.SourceDefault
            If o.OccurrenceDocument.IsAssembly Then
               If o.OccurrenceDocument.IsWeldment Then
                  MyFieldData.AddValue("Weldment")
               Else
                  ' Dont set any value
               End If
            Else
               If o.OccurrenceDocument.IsPipeFittingElement Then
                  MyFieldData.AddValue("PipeFitting")
               ElseIf o.OccurrenceDocument.IsPipeSegmentElement Then
                  MyFieldData.AddValue("PipeElement")
               ElseIf o.OccurrenceDocument.IsStructuralFrameElement Then
                  MyFieldData.AddValue("FrameElement")
               ElseIf o.OccurrenceDocument.IsTubeElement Then
                  MyFieldData.AddValue("Tube")
               ElseIf o.OccurrenceDocument.IsStructureElement Then
                  MyFieldData.AddValue("OtherElement")
               Else
                  ' Dont set any value
               End If
            End If

         ' Hardware flags follow the Boolean rules of TransferFieldDataEx; with a false default,
         ' the line is true when any matching occurrence is hardware.
         Case "ishardware"
            MyFieldData.ValueType = "bool"
            MyFieldData.DefaultValue = Field.SourceDefault
            MyFieldData.AddValue(o.OccurrenceDocument.IsHardwarePart)

         ' Unknown names reset the accumulator and throw. The exception passes through
         ' GetBomLineValueExpanded to the catch in GetStructureValue, so FieldData.OutValue is not
         ' written.
         Case Else
            _Logger.Warn("Unknown field in BL: " & Field.SourceNameString)
            MyFieldData.ResetValue()
            Throw New NotImplementedException(GetLocalString("Parse.UnkownElementField", "Unknown field in {0}: {1}", "BL", Field.SourceNameString))
      End Select
   End Sub

   ''' <summary>
   ''' Each occurrence flag is a Boolean combined across matching children; e.g. with a true
   ''' default, IncludeInBom is true only if every matching occurrence includes it.
   ''' </summary>
   Private Sub GetBomLineOccValue(ByVal o As DrawingFinder.SolidEdge.Model.OccurrenceNodeInfo,
                                  ByVal Field As Framework.Interfaces.ITransferOptions.TransferField,
                                  ByVal MyFieldData As TransferFieldDataEx)

      MyFieldData.ValueType = "bool"
      MyFieldData.DefaultValue = Field.SourceDefault

      Select Case Field.SourceNameString.ToLower
         Case "includeinbom"
            MyFieldData.AddValue(o.IncludeInBom)

         Case "showhigherlevel"
            MyFieldData.AddValue(o.ShowHigherLevel)

         Case "draftshowasreference"
            MyFieldData.AddValue(o.DraftShowAsReference)

         Case "draftshowinviews"
            MyFieldData.AddValue(o.DraftShowInViews)

         Case "includeinphysical"
            MyFieldData.AddValue(o.IncludeInPhysical)

         Case "includeininterference"
            MyFieldData.AddValue(o.IncludeInInterference)

         Case "isselectable"
            MyFieldData.AddValue(o.IsSelectable)

         Case Else
            _Logger.Warn("Unknown field in BL.OCC: " & Field.SourceNameString)
            MyFieldData.ResetValue()
            Throw New NotImplementedException(GetLocalString("Parse.UnkownElementField", "Unknown field in {0}: {1}", "BL.OCC", Field.SourceNameString))
      End Select
   End Sub

   ''' <summary>
   ''' The accumulator takes the field's source type, so an unrecognised type becomes String. A
   ''' missing key adds nothing, leaving the default.
   ''' </summary>
   Private Sub GetBomLineUserValue(ByVal o As DrawingFinder.SolidEdge.Model.OccurrenceNodeInfo,
                                   ByVal Field As Framework.Interfaces.ITransferOptions.TransferField,
                                   ByVal MyFieldData As TransferFieldDataEx)
      MyFieldData.ValueType = Field.SourceType
      If o.UserOccValues.ContainsKey(Field.SourceNameString) Then
         MyFieldData.AddValue(o.UserOccValues.Item(Field.SourceNameString))
      End If
   End Sub

   ''' <summary>
   ''' Reads the ID or revision of the element registered for NodeInfo's own document, which for
   ''' PARENT requests is the parent assembly. Unknown names clear both outputs instead of writing
   ''' the default, and then throw.
   ''' </summary>
   Private Sub GetNodeInfoValue(ByVal NodeInfo As DrawingFinder.SolidEdge.Model.OccurrenceNodeInfo,
                                ByVal Field As Framework.Interfaces.ITransferOptions.TransferField,
                                ByVal TransElementDict As Dictionary(Of DrawingFinder.SolidEdge.Model.OccurrenceDocumentInfo, SETransferElement),
                                ByRef FieldData As Framework.Interfaces.ITransferOptions.TransferFieldData)
      Dim ohTrElement As SETransferElement = TransElementDict(NodeInfo.OccurrenceDocument)
      Select Case Field.SourceNameString.ToLower
         Case "id", "elementid"
            FieldData.InValue = ohTrElement.ID
            _Formater.FormatValue(FieldData.InValue, FieldData, Field)

         Case "revid", "rev"
            FieldData.InValue = ohTrElement.Rev
            _Formater.FormatValue(FieldData.InValue, FieldData, Field)

         Case Else
            _Logger.Warn("Unknown field in Element: " & Field.SourceNameString)
            FieldData.InValue = ""
            FieldData.OutValue = ""
            Throw New NotImplementedException(GetLocalString("Parse.UnkownElementField", "Unknown field in {0}: {1}", "Element", Field.SourceNameString))
      End Select
   End Sub
#End Region

End Class
