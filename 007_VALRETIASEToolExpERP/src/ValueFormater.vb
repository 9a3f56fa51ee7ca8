' Turns a transfer field's source value into its output text. The String entry points dispatch on
' field.SourceType and handle string, UOM and TRANSLATE values inline. DATE, INT, DOUBLE and BOOL
' text is parsed by overloads whose first argument only selects the type. Each parsed value, or a
' typed value passed directly by callers such as CustomPropertyReader, goes to a nullable
' overload. That overload writes OutValue using TargetFormat, or a fixed default pattern, through
' FormatProvider.
Imports VALRETIA.SETool.ExpERP.SEModelParser
Imports System.Globalization
Imports TransferField = VALRETIA.Framework.Interfaces.ITransferOptions.TransferField
Imports TransferFieldData = VALRETIA.Framework.Interfaces.ITransferOptions.TransferFieldData
Imports log4net

Public Class ValueFormater
    ''' <summary>
    ''' The logger is named after this class and records unparsable values and unsupported types.
    ''' </summary>
    Private _Logger As Log4NET.ILog = Log4NET.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)
    ''' <summary>
    ''' The formatted ToString calls below use this provider, but the TryParse calls do not take it
    ''' and use the current culture.
    ''' </summary>
    Public Property FormatProvider As CultureInfo

    Public Sub New()
        FormatProvider = CultureInfo.InvariantCulture
    End Sub

    ''' <summary>
    ''' Puts value into InValue of a new TransferFieldData, so the dispatch below sees the same text
    ''' in value and InValue.
    ''' </summary>
    Public Function FormatValue(ByVal value As String, _
                                ByVal field As TransferField) As String
        Dim ret As New TransferFieldData
        ret.InValue = value
        FormatValue(value, ret, field)

        Return ret.OutValue
    End Function

    Public Sub FormatValue(ByVal value As String, _
                           ByVal fieldData As TransferFieldData, _
                           ByVal field As TransferField)
        ' An empty SourceType is treated as STRING, and the other names are compared with the enum
        ' members' ToString text.
        Select Case field.SourceType
            Case "", ESourceType.STRING.ToString
                ' A Nothing value takes SourceDefault, but a non-empty TargetFormat overwrites it
                ' below. With an empty format, OutValue is copied from InValue, not from value.
                If value Is Nothing Then fieldData.OutValue = field.SourceDefault
                If field.TargetFormat = "" Then
                    If value IsNot Nothing Then fieldData.OutValue = fieldData.InValue
                Else
                    ' For example, TargetFormat "{0}-X" with value "A" yields "A-X".
                    fieldData.OutValue = String.Format(field.TargetFormat, value)
                End If
            Case ESourceType.DATE.ToString
                ' The New Date? argument is Nothing and only selects the overload, and the text
                ' parsed is InValue.
                fieldData.OutValue = FormatValue(New Date?, fieldData.InValue, field)
            Case ESourceType.INT.ToString
                fieldData.OutValue = FormatValue(New Integer?, fieldData.InValue, field)
            Case ESourceType.DOUBLE.ToString
                fieldData.OutValue = FormatValue(New Double?, fieldData.InValue, field)
            Case ESourceType.BOOL.ToString
                fieldData.OutValue = FormatValue(New Boolean?, fieldData.InValue, field)
            Case ESourceType.UOM.ToString
                ' For UOM, an empty value makes TargetFormat itself the output, and otherwise
                ' InValue passes through unchanged.
                If value = "" Then
                    fieldData.OutValue = field.TargetFormat
                Else
                    fieldData.OutValue = fieldData.InValue
                End If
            Case ESourceType.TRANSLATE.ToString
                ' The lookup is keyed on InValue. A missing key passes the value through, and a
                ' missing Translator yields an empty string.
                If field.Translator IsNot Nothing Then
                    If field.Translator.ContainsKey(fieldData.InValue) Then
                        fieldData.OutValue = field.Translator(fieldData.InValue)
                    Else
                        fieldData.OutValue = fieldData.InValue
                    End If
                Else
                    fieldData.OutValue = ""
                End If
            Case Else
                _Logger.Warn("Unsupported value type: " & field.SourceType)
                ' Any other SourceType is logged and then raised with a localized message, with
                ' the English text as fallback.
                Throw New NotSupportedException(GetLocalString("Parse.UnkownFormat", "Unknown Format in {0}: {1}", field.Name, field.SourceType))
        End Select
    End Sub

#Region "Format Integer"
    Private Function FormatValue(ByVal valueExpectedType As Integer?, _
                                 ByVal value As String, _
                                 ByVal field As TransferField) As String
        ' A fresh TransferFieldData is used, so the caller's data is untouched. On a parse
        ' failure, its OutValue is returned without this code setting it.
        Dim fieldData As New TransferFieldData

        Dim num As Integer
        If Integer.TryParse(value, num) Then
            FormatValue(num, fieldData, field)
        Else
            _Logger.Warn(String.Format("Unsupported value for {0}.{1} {2}: '{3}'",
                                       field.SourceElement, field.SourceName, field.SourceType, value))
        End If
        Return fieldData.OutValue
    End Function

    ''' <summary>
    ''' Nothing yields an empty OutValue and 0. An empty TargetFormat uses plain ToString, and
    ''' otherwise, for example, 42 with "D5" gives "00042".
    ''' </summary>
    Public Function FormatValue(ByVal value As Integer?, _
                                ByVal fieldData As TransferFieldData, _
                                ByVal field As TransferField) As Integer
        If value Is Nothing Then
            fieldData.OutValue = ""
            Return 0
        Else
            Dim num As Integer = value
            If field.TargetFormat = "" Then
                fieldData.OutValue = num.ToString()
            Else
                fieldData.OutValue = num.ToString(field.TargetFormat, FormatProvider)
            End If
            Return num
        End If
    End Function
#End Region

#Region "Format Double"
    Private Function FormatValue(ByVal valueExpectedType As Double?, _
                                 ByVal value As String, _
                                 ByVal field As TransferField) As String
        Dim fieldData As New TransferFieldData

        Dim num As Double
        If Double.TryParse(value, num) Then
            FormatValue(num, fieldData, field)
        Else
            _Logger.Warn(String.Format("Unsupported value for {0}.{1} {2}: '{3}'",
                                       field.SourceElement, field.SourceName, field.SourceType, value))
        End If
        Return fieldData.OutValue
    End Function

    Public Function FormatValue(ByVal value As Double?, _
                                ByVal fieldData As TransferFieldData, _
                                ByVal field As TransferField) As Double
        If value Is Nothing Then
            fieldData.OutValue = ""
            Return 0
        Else
            Dim num As Double = value
            If field.TargetFormat = "" Then
                ' The default pattern keeps one or two decimals, so 3 becomes "3.0", 2.5 stays
                ' "2.5" and 1.234 becomes "1.23".
                fieldData.OutValue = num.ToString("0.0#", FormatProvider)
            Else
                fieldData.OutValue = num.ToString(field.TargetFormat, FormatProvider)
            End If
            Return num
        End If
    End Function
#End Region

#Region "Format Date"
    Private Function FormatValue(ByVal valueExpectedType As Date?, _
                                 ByVal value As String, _
                                 ByVal field As TransferField) As String
        Dim fieldData As New TransferFieldData

        Dim cal As Date
        ' Date.TryParse uses the current culture, so the input layouts it accepts depend on the
        ' machine's settings.
        If Date.TryParse(value, cal) Then
            FormatValue(cal, fieldData, field)
        Else
            _Logger.Warn(String.Format("Unsupported value for {0}.{1} {2}: '{3}'",
                                       field.SourceElement, field.SourceName, field.SourceType, value))
        End If
        Return fieldData.OutValue
    End Function

    Public Function FormatValue(ByVal value As Date?, _
                                ByVal fieldData As TransferFieldData, _
                                ByVal field As TransferField) As DateTime
        If value Is Nothing Then
            fieldData.OutValue = ""
            ' Return Nothing for a DateTime gives its default value, not a null.
            Return Nothing
        Else
            Dim cal As DateTime = value
            If field.TargetFormat = "" Then
                ' The default pattern is an eight-digit year, month, day string with no
                ' separators.
                fieldData.OutValue = cal.ToString("yyyyMMdd", FormatProvider)
            Else
                fieldData.OutValue = cal.ToString(field.TargetFormat, FormatProvider)
            End If
            Return cal
        End If
    End Function
#End Region

#Region "Format Boolean"
    Public Function FormatValue(ByVal valueExpectedType As Boolean?, _
                                ByVal value As String, _
                                ByVal field As TransferField) As String
        Dim fieldData As TransferFieldData = New TransferFieldData()
        Dim cal As Boolean
        ' Boolean.TryParse accepts only True or False text, ignoring case and surrounding
        ' whitespace, and rejects 1 or 0.
        If Boolean.TryParse(value, cal) Then
            FormatValue(cal, fieldData, field)
        Else
            _Logger.Warn(String.Format("Unsupported value for {0}.{1} {2}: '{3}'",
                                       field.SourceElement, field.SourceName, field.SourceType, value))
        End If
        Return fieldData.OutValue
    End Function

    Public Function FormatValue(ByVal value As Boolean?, _
                                ByVal fieldData As TransferFieldData, _
                                ByVal field As TransferField) As Boolean
        If value Is Nothing Then
            fieldData.OutValue = ""
            Return Nothing
        Else
            Dim cal As Boolean = value
            ' The output is "True" or "False", and the provider does not change Boolean text.
            fieldData.OutValue = cal.ToString(FormatProvider)
            Return cal
        End If
    End Function
#End Region

End Class
