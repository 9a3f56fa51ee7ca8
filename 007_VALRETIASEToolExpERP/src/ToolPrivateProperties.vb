' Holds one form's floating flag and position and round-trips them through an XML string. Save
' serializes the current instance, and Load builds a new one from such a string, or returns a
' default instance when the string is empty. The Category, Description and DisplayName attributes
' group and label the properties in a property grid.
Option Explicit On

Imports System.ComponentModel
Imports System.Windows.Forms
Imports System.Xml.Serialization
Imports System.IO

Public Class ToolPrivateProperties
    ''' <summary>
    ''' Fallback position used by ToolCommands.SetFormMode whenever a stored position is rejected or
    ''' is (0, 0).
    ''' </summary>
    Public Const FORM_DEF_X As Integer = 10
    Public Const FORM_DEF_Y As Integer = 120

    Private _ToolForm1Floating As Boolean
    Private _ToolForm1Top As Integer
    Private _ToolForm1Left As Integer

    <CategoryAttribute("Form1"), _
    DescriptionAttribute("Form floating or bound"), _
    DisplayNameAttribute("FormFloating")> _
    Public Property ToolForm1Floating() As Boolean
        Get
            Return _ToolForm1Floating
        End Get
        Set(ByVal value As Boolean)
            _ToolForm1Floating = value
        End Set
    End Property

    <CategoryAttribute("Form1"), _
      DescriptionAttribute("Form top position"), _
      DisplayNameAttribute("FormTop")> _
    Public Property ToolForm1Top() As Integer
        Get
            Return _ToolForm1Top
        End Get
        Set(ByVal value As Integer)
            _ToolForm1Top = value
        End Set
    End Property

    <CategoryAttribute("Form1"), _
      DescriptionAttribute("Form left position"), _
      DisplayNameAttribute("FormLeft")> _
    Public Property ToolForm1Left() As Integer
        Get
            Return _ToolForm1Left
        End Get
        Set(ByVal value As Integer)
            _ToolForm1Left = value
        End Set
    End Property

    ''' <summary>
    ''' All fields are value types, so the copy is fully independent of the original.
    ''' </summary>
    Public Function ShallowCopy() As ToolPrivateProperties
        Return CType(Me.MemberwiseClone(), ToolPrivateProperties)
    End Function

    ' ----------------------------------------------------------------------
    ' Save the properties as an XML string
    ' ----------------------------------------------------------------------
    Public Function Save() As String

        ' XmlSerializer writes public read/write properties, so all three properties are saved and
        ' the constants are not.
        Dim serial As New XmlSerializer(GetType(ToolPrivateProperties))
        Dim writer As New StringWriter()

        serial.Serialize(writer, Me)
        writer.Close()

        ' StringWriter keeps its text after Close, so reading it here still works.
        Return writer.ToString()

    End Function

    ' ----------------------------------------------------------------------
    ' Load the properties from an XML string
    ' ----------------------------------------------------------------------
    Public Function Load(ByVal serialString As String) As ToolPrivateProperties

        ' Load does not change Me, so callers must use the returned instance; an empty string
        ' gives False, 0 and 0.
        Dim deserial As New XmlSerializer(GetType(ToolPrivateProperties))

        ' create the default data object if no properties are saved
        If serialString = "" Then
            Return New ToolPrivateProperties()
        End If

        Dim reader As New StringReader(serialString)

        ' Malformed XML makes Deserialize throw, and the exception reaches the caller.
        Load = CType(deserial.Deserialize(reader), ToolPrivateProperties)
        reader.Close()

    End Function

End Class
