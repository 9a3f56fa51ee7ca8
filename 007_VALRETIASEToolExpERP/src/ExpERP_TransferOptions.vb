' Holds and checks the export settings that say where each transferred value is read from. The
' settings are two identifier sources plus lists of element and structure fields. InitLists must
' run before IDFields is used, because it builds that list and then checks every field against the
' lists of allowed elements and source types. While checking, InitTransferField trims and
' normalises each field in place, fills in a default type and format, and builds the lookup table
' for TRANSLATE fields. SourceFieldSE and its converter let a property grid show a source as one
' summary line that can be expanded.
Imports VALRETIA.SEInterface
Imports VALRETIA.Framework
Imports System.ComponentModel
Imports System.Reflection
Imports VALRETIA.Framework.Extenstions
Imports VALRETIA.Framework.Interfaces
Imports System.Windows.Forms

<Category("VALRETIAToolGlobalPreferences")>
Public Class TransferOptions
    Implements ITransferOptions
    ''' <summary>
    ''' Logger named after the declaring type; InitLists sends each validation error message here as
    ''' well as returning it.
    ''' </summary>
    Private logger As log4net.ILog = log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)

    Public Property AllowMultipleRevisions As Boolean Implements ITransferOptions.AllowMultipleRevisions
    Private Const TRANS_SECT As String = "Transfer"

    ''' <summary>
    ''' Source of the first ID field, which InitLists always creates and checks.
    ''' </summary>
    <Category("Transfer")>
    <Description("Use this field for a unique Identifier")>
    Public Property IdentifierSource() As SourceFieldSE

    ''' <summary>
    ''' Source of the optional second ID field; InitLists adds it only when its SourceName is not
    ''' empty.
    ''' </summary>
    <Category("Transfer")>
    <Description("Use this field for Revision information")>
    Public Property RevisionSource() As SourceFieldSE

    ''' <summary>
    ''' Checked against the node element list, with FromBom set to False.
    ''' </summary>
    Public Property ElementFields() As List(Of ITransferOptions.TransferField) Implements ITransferOptions.ElementFields

    ''' <summary>
    ''' Checked against the BOM element list, with FromBom set to True.
    ''' </summary>
    Public Property StructureFields() As List(Of ITransferOptions.TransferField) Implements ITransferOptions.StructureFields
    ''' <summary>
    ''' Hidden from the property grid; it stays Nothing until InitLists rebuilds it, which happens
    ''' on every call.
    ''' </summary>
    <Browsable(False)>
    Public ReadOnly Property IDFields As List(Of ITransferOptions.TransferField) Implements ITransferOptions.IDFields

    ''' <summary>
    ''' Creates every source and list up front so InitLists can read them without null checks.
    ''' </summary>
    Public Sub New()
        IdentifierSource = New SourceFieldSE
        RevisionSource = New SourceFieldSE
        ElementFields = New List(Of ITransferOptions.TransferField)
        StructureFields = New List(Of ITransferOptions.TransferField)
    End Sub

    ''' <summary>
    ''' Returns an empty string on success, otherwise an error text. An ID field error returns at
    ''' once. Errors in element and structure fields are logged but the loop goes on, so only the
    ''' last one is returned.
    ''' </summary>
    Public Function InitLists(ValidNodeElements As List(Of String), ValidBOMElements As List(Of String), ValidSourceTypes As List(Of String)) As String Implements ITransferOptions.InitLists
        Dim strResult As String = ""
        Dim strResultFields As String = ""
        _IDFields = New List(Of ITransferOptions.TransferField)
        _IDFields.Add(New ITransferOptions.TransferField(IdentifierSource))
        _IDFields(0).Name = "Global Element ID"
        strResult = InitTransferField(_IDFields(0), False, ValidNodeElements, ValidBOMElements, ValidSourceTypes)
        If strResult <> "" Then
            logger.Error(strResult)
            Return strResult
        End If
        If RevisionSource.SourceName <> "" Then
            _IDFields.Add(New ITransferOptions.TransferField(RevisionSource))
            _IDFields(1).Name = "Global Element Revision ID"
            strResult = InitTransferField(_IDFields(1), False, ValidNodeElements, ValidBOMElements, ValidSourceTypes)
            If strResult <> "" Then
                logger.Error(strResult)
                Return strResult
            End If
        End If

        logger.DebugFormat("Init {0} element fields", ElementFields.Count)

        ' FieldID is set to the index within its own list, so element and structure fields can
        ' both have ID 0; the error messages print it.
        For i = 0 To ElementFields.Count - 1
            ElementFields(i).FieldID = i
            strResult = InitTransferField(ElementFields(i), False, ValidNodeElements, ValidBOMElements, ValidSourceTypes)
            If strResult <> "" Then
                logger.Error(strResult)
                strResultFields = strResult
            End If
        Next
        logger.DebugFormat("Init {0} structure fields", StructureFields.Count)

        For i = 0 To StructureFields.Count - 1
            StructureFields(i).FieldID = i
            strResult = InitTransferField(StructureFields(i), True, ValidNodeElements, ValidBOMElements, ValidSourceTypes)
            If strResult <> "" Then
                logger.Error(strResult)
                strResultFields = strResult
            End If
        Next

        Return strResultFields
    End Function


    ''' <summary>
    ''' Each rule that fails replaces the result text, so the last failed rule wins. Because the
    ''' argument is ByRef, VB writes the normalised field back into the list slot it was passed
    ''' from.
    ''' </summary>
    Private Function InitTransferField(ByRef transferField As ITransferOptions.TransferField, FromBom As Boolean, ValidNodeElements As List(Of String), ValidBOMElements As List(Of String), ValidSourceTypes As List(Of String)) As String
        Dim strResult As String = ""
        ' Element and type are upper-cased before the Contains checks, so the valid lists must
        ' hold upper-case entries; the name is only trimmed.
        transferField.SourceElement = transferField.SourceElement.Trim.ToUpper
        transferField.SourceName = transferField.SourceName.Trim
        transferField.SourceType = transferField.SourceType.Trim.ToUpper

        If FromBom Then
            If Not ValidBOMElements.Contains(transferField.SourceElement) Then
                strResult = String.Format("BOM source element ""{0}"" not valid for field ""{1}""({2})", transferField.SourceElement, transferField.Name, transferField.FieldID.ToString)
                strResult = ReportValidValidStrings(strResult, ValidBOMElements)
            End If
        Else
            If Not ValidNodeElements.Contains(transferField.SourceElement) Then

                strResult = String.Format("Element source element ""{0}"" not valid for field ""{1}"" ({2})", transferField.SourceElement, transferField.Name, transferField.FieldID.ToString)
                strResult = ReportValidValidStrings(strResult, ValidNodeElements)
            End If
        End If

        ' An empty type falls back to the first valid type, so ValidSourceTypes needs at least one
        ' entry.
        If transferField.SourceType = "" Then
            transferField.SourceType = ValidSourceTypes(0)
        Else
            If Not ValidSourceTypes.Contains(transferField.SourceType) Then
                strResult = String.Format("Element source type ""{0}"" not valid for field ""{1}"" ({2})", transferField.SourceType, transferField.Name, transferField.FieldID.ToString)
                strResult = ReportValidValidStrings(strResult, ValidSourceTypes)

            End If
        End If

        ' Transform in Lists
        If transferField.SourceType = SEModelParser.ESourceType.DOUBLE.ToString AndAlso String.IsNullOrEmpty(transferField.TargetFormat) Then
            ' A format given by the user is kept; DOUBLE gets "#.#" and DATE gets "yyyyMMdd" only
            ' when none is set.
            transferField.TargetFormat = "#.#"
        End If

        If transferField.SourceType = SEModelParser.ESourceType.DATE.ToString AndAlso String.IsNullOrEmpty(transferField.TargetFormat) Then
            transferField.TargetFormat = "yyyyMMdd"
        End If

        ' TargetFormat holds "key=value" pairs separated by semicolons. For example, "A=1;B=2"
        ' gives A→1 and B→2. "A=1=2" splits into three parts and is reported, and so is an empty
        ' segment such as the one a trailing semicolon leaves.
        If transferField.SourceType = "TRANSLATE" Then
            transferField.Translator = New Dictionary(Of String, String)
            Dim ValueStrings() As String = transferField.TargetFormat.Split(";"c)
            Dim TValues() As String
            Dim ValueLine As String
            Dim idx As Integer = 0
            While idx < ValueStrings.Length
                ValueLine = ValueStrings(idx)
                If ValueLine.Contains("=") Then
                    TValues = ValueLine.Split("="c)
                    If TValues.Length = 2 Then
                        ' Dictionary.Add throws on a key that appears twice, for example
                        ' "A=1;A=2".
                        transferField.Translator.Add(TValues(0), TValues(1))
                    Else
                        strResult = String.Format("No valid translate string {0}", ValueLine)
                    End If
                Else
                    strResult = String.Format("No valid translate string {0}", ValueLine)
                End If

                idx = idx + 1
            End While
        End If
        Return strResult
    End Function
    ''' <summary>
    ''' Adds the allowed values to an error text. For ["X","Y"] the last line becomes ` "X", "Y"`.
    ''' </summary>
    Private Function ReportValidValidStrings(ErrorText As String, ValidList As List(Of String))
        Dim sb As New System.Text.StringBuilder
        sb.Append(ErrorText)
        sb.AppendLine()
        sb.AppendLine("Possible values:")
        For Each s As String In ValidList
            sb.AppendFormat(" ""{0}"",", s)
        Next
        ' Drops the comma after the last value.
        sb.Remove(sb.Length - 1, 1)
        Return sb.ToString
    End Function
End Class
''' <summary>
''' The converter attribute makes the property grid show this source as an expandable object with a
''' one-line summary.
''' </summary>
<TypeConverter(GetType(SourceFieldConverter))>
Public Class SourceFieldSE
    Inherits ITransferOptions.SourceField
    Public Sub New()
        MyBase.New()
    End Sub
End Class
Class SourceFieldConverter
    Inherits ExpandableObjectConverter

    'Overrides the ConvertTo method of TypeConverter.
    Public Overrides Function ConvertTo(context As ITypeDescriptorContext,
       culture As System.Globalization.CultureInfo, value As Object,
       destinationType As Type) As Object

        ' Renders a source as element, name and type; for example, element PART, name Number and
        ' type STRING show as "PART.Number (STRING)".
        If (destinationType Is GetType(System.String)) AndAlso (TypeOf value Is SourceFieldSE) Then

            Dim sourceFieldSE As SourceFieldSE = CType(value, SourceFieldSE)

            Return String.Format("{0}.{1} ({2})", sourceFieldSE.SourceElement, sourceFieldSE.SourceName, sourceFieldSE.SourceType)

        End If
        Return MyBase.ConvertTo(context, culture, value, destinationType)

    End Function

    ' Overrides the CanConvertTo method of TypeConverter.
    Public Overrides Function CanConvertTo(context As ITypeDescriptorContext,
       destinationType As Type) As Boolean

        ' Reports that conversion to SourceFieldSE is possible; string conversion is left to the
        ' base converter.
        If destinationType Is GetType(SourceFieldSE) Then
            Return True
        End If
        Return MyBase.CanConvertTo(context, destinationType)

    End Function

End Class
