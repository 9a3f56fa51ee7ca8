''' <summary>
''' Reads one property from a Solid Edge document's Custom property set and hands its value to a
''' ValueFormater. GetDocCustomProperty gets the set through GetCustomProps and looks up the field's
''' SourceName. It stores the raw text in InValue, casts the value by its Solid Edge type code, and
''' lets Formater write OutValue. Each COM wrapper it obtained is released through ReleaseCOM before
''' it returns.
''' </summary>
Public Class CustomPropertyReader
    Private Const CUSTOM_COLLECTION As String = "Custom"
    ''' <summary>
    ''' These codes are matched against Property.Type, and each one selects the cast and the
    ''' FormatValue overload used below.
    ''' </summary>
    Private Const SE_Proptype_Long As Integer = 3
    Private Const SE_Proptype_Double As Integer = 5
    Private Const SE_Proptype_Boolean As Integer = 11
    Private Const SE_Proptype_String As Integer = 31
    Private Const SE_Proptype_Date As Integer = 64
    ''' <summary>
    ''' This must be assigned before GetDocCustomProperty is called, because this class never
    ''' creates one.
    ''' </summary>
    Public Property Formater As ValueFormater

    Public Function GetDocCustomProperty(ByVal seDocument As SolidEdgeFramework_VALRETIA.SolidEdgeDocument, _
                                         ByVal field As Framework.Interfaces.ITransferOptions.TransferField, _
                                         ByRef fieldData As Framework.Interfaces.ITransferOptions.TransferFieldData) _
                 As Boolean
        Dim retVal As Boolean = False
        ' Both outputs are cleared first, so every early False return leaves them empty.
        fieldData.InValue = ""
        fieldData.OutValue = ""
        If seDocument Is Nothing Then Return retVal
        If String.IsNullOrEmpty(field.Name) Then Return retVal
        Dim props As SolidEdgeFramework_VALRETIA.Properties = GetCustomProps(seDocument)
        If props Is Nothing Then Return retVal
        Dim propCustom As SolidEdgeFramework_VALRETIA.Property = Nothing
        Try
            propCustom = props.Item(field.SourceName)
            If propCustom IsNot Nothing Then
                retVal = True
                ' The raw text is stored before the type switch, and the typed overloads below set
                ' only OutValue from the cast value.
                fieldData.InValue = propCustom.Value.ToString
                Select Case CInt(propCustom.Type)
                    Case SE_Proptype_Long
                        Dim castedValue As Integer
                        castedValue = CInt(propCustom.Value)
                        Formater.FormatValue(castedValue, fieldData, field)
                    Case SE_Proptype_Double
                        Dim castedValue As Double
                        castedValue = CDbl(propCustom.Value)
                        Formater.FormatValue(castedValue, fieldData, field)
                    Case SE_Proptype_Boolean
                        Dim castedValue As Boolean
                        castedValue = CBool(propCustom.Value)
                        Formater.FormatValue(castedValue, fieldData, field)
                    Case SE_Proptype_String
                        Dim castedValue As String
                        castedValue = CStr(propCustom.Value)
                        ' The String overload reads InValue in several branches, so InValue must
                        ' hold the cast text before the call.
                        fieldData.InValue = castedValue
                        Formater.FormatValue(castedValue, fieldData, field)
                    Case SE_Proptype_Date
                        Dim castedValue As DateTime
                        castedValue = CDate(propCustom.Value)
                        Formater.FormatValue(castedValue, fieldData, field)
                    Case Else
                        ' The Catch below catches this throw, so an unknown type returns True with
                        ' InValue set and OutValue still empty.
                        Throw New NotImplementedException("Unknown property type")
                End Select
            End If
        Catch ex As Exception
        End Try

        ' Release runs after the Try on every path that reaches it, and the caller's document is
        ' not released here.
        ReleaseCOM(propCustom)
        ReleaseCOM(props)

        Return retVal
    End Function

    ''' <summary>
    ''' Returns the Custom set, or Nothing if either lookup throws. The PropertySets wrapper is
    ''' released here, but the returned set must be released by the caller.
    ''' </summary>
    Private Function GetCustomProps(ByVal seDocument As SolidEdgeFramework_VALRETIA.SolidEdgeDocument) _
                    As SolidEdgeFramework_VALRETIA.Properties
        Dim docProps As SolidEdgeFramework_VALRETIA.PropertySets = Nothing
        Dim docCustomProps As SolidEdgeFramework_VALRETIA.Properties = Nothing
        Try
            docProps = CType(seDocument.Properties, SolidEdgeFramework_VALRETIA.PropertySets)
            docCustomProps = docProps.Item(CUSTOM_COLLECTION)
        Catch ex As Exception
        End Try
        ReleaseCOM(docProps)

        Return docCustomProps
    End Function

    Private Sub ReleaseCOM(ByVal this As Object)
        ' Nothing and plain managed objects are skipped, and only COM wrappers get their reference
        ' count decremented.
        If this IsNot Nothing AndAlso System.Runtime.InteropServices.Marshal.IsComObject(this) Then
            System.Runtime.InteropServices.Marshal.ReleaseComObject(this)
        End If
    End Sub

End Class
