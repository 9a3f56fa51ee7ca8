Imports System.IO
Imports System.Xml.Serialization
Imports VALRETIA.SETool.DrawingFinder.SolidEdge

''' <summary>
''' The Drawing Finder's options: the global ones an administrator sets (&lt;global path&gt;\DftMgr.xml: the classified
''' folders) and the user's own (DftMgr.xml in the user's VALRETIA_Tools folder: the dialog's place, the list's columns).
''' Without a file the defaults hold.
''' </summary>
Friend Class MyProgramOptions
    Inherits ToolOptions

    Private _GlobalConfig As New ToolGlobalOptions
    Private _PrivateConfig As New ToolPrivateOptions
    Private _GlobalPrefsError As String = ""

    Public Sub New(ByVal GlobalPath As String)
        MyBase.New(GlobalPath, "DftMgr")
        If GlobalPrefsFilename = "" OrElse Not File.Exists(GlobalPrefsFilename) Then
            _GlobalPrefsError = "No preferences file " & GlobalPrefsFilename
        Else
            Try
                _GlobalConfig = ReadOptions(GlobalPrefsFilename, New ToolGlobalOptions)
            Catch ex As Exception
                _GlobalPrefsError = GlobalPrefsFilename & ": " & ex.Message
            End Try
        End If
        Try
            _PrivateConfig = ReadOptions(PrivatePrefsFilename, New ToolPrivateOptions)
        Catch ex As Exception
            ' a damaged file of the user's: the defaults hold and the next save replaces it
        End Try
    End Sub

    Friend ReadOnly Property GlobalConfig() As ToolGlobalOptions
        Get
            Return _GlobalConfig
        End Get
    End Property

    Friend ReadOnly Property PrivateConfig() As ToolPrivateOptions
        Get
            Return _PrivateConfig
        End Get
    End Property

    ''' <summary>
    ''' The global preferences file was read.
    ''' </summary>
    Friend ReadOnly Property HasGlobalPrefs() As Boolean
        Get
            Return _GlobalPrefsError = ""
        End Get
    End Property

    Friend ReadOnly Property GlobalPrefsError() As String
        Get
            Return _GlobalPrefsError
        End Get
    End Property

    Public Overrides Sub SaveMyUserChanges()
        WriteOptions(PrivatePrefsFilename, _PrivateConfig.ToXML())
    End Sub

End Class

''' <summary>
''' The global options: the folders whose models are of a class (element type) of their own.
''' </summary>
Public Class ToolGlobalOptions
    Implements IToolOptions(Of ToolGlobalOptions)

    Public Property FilterDirectories As New List(Of ClassifiedDirectory)

    Public ReadOnly Property IsGlobal() As Boolean Implements IToolOptions(Of ToolGlobalOptions).IsGlobal
        Get
            Return True
        End Get
    End Property

    Public Function ToXML() As String Implements IToolOptions(Of ToolGlobalOptions).ToXML
        Return OptionsXml.ToXML(Me)
    End Function

    Public Function FromXML(ByVal serialString As String) As ToolGlobalOptions Implements IToolOptions(Of ToolGlobalOptions).FromXML
        Return OptionsXml.FromXML(Of ToolGlobalOptions)(serialString)
    End Function

    Public Function ShallowCopy() As ToolGlobalOptions Implements IToolOptions(Of ToolGlobalOptions).ShallowCopy
        Return CType(MemberwiseClone(), ToolGlobalOptions)
    End Function

End Class

''' <summary>
''' The user's options: the dialog's place and size, the widths of the list's columns (file system and Teamcenter).
''' </summary>
Public Class ToolPrivateOptions
    Implements IToolOptions(Of ToolPrivateOptions)

    Public Property FormFloating As Boolean = True
    Public Property Left As Integer
    Public Property Top As Integer
    Public Property Width As Integer = 640
    Public Property Height As Integer = 400
    Public Property FileSystemColumnWidths As New List(Of Integer)
    Public Property TeamcenterColumnWidths As New List(Of Integer)

    Public ReadOnly Property IsGlobal() As Boolean Implements IToolOptions(Of ToolPrivateOptions).IsGlobal
        Get
            Return False
        End Get
    End Property

    Public Function ToXML() As String Implements IToolOptions(Of ToolPrivateOptions).ToXML
        Return OptionsXml.ToXML(Me)
    End Function

    Public Function FromXML(ByVal serialString As String) As ToolPrivateOptions Implements IToolOptions(Of ToolPrivateOptions).FromXML
        Return OptionsXml.FromXML(Of ToolPrivateOptions)(serialString)
    End Function

    Public Function ShallowCopy() As ToolPrivateOptions Implements IToolOptions(Of ToolPrivateOptions).ShallowCopy
        Return CType(MemberwiseClone(), ToolPrivateOptions)
    End Function

End Class

''' <summary>
''' An option block as XML (XmlSerializer), the block's class name its element.
''' </summary>
Friend Module OptionsXml

    Friend Function ToXML(ByVal block As Object) As String
        Using writer As New StringWriter()
            Call New XmlSerializer(block.GetType()).Serialize(writer, block)
            Return writer.ToString()
        End Using
    End Function

    Friend Function FromXML(Of T)(ByVal serialString As String) As T
        Using reader As New StringReader(serialString)
            Return CType(New XmlSerializer(GetType(T)).Deserialize(reader), T)
        End Using
    End Function

End Module
