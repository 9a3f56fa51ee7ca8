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
    Inherits OptionsBlock(Of ToolGlobalOptions)

    Public Property FilterDirectories As New List(Of ClassifiedDirectory)

    Public Overrides ReadOnly Property IsGlobal() As Boolean
        Get
            Return True
        End Get
    End Property

End Class

''' <summary>
''' The user's options: the dialog's place and size, the widths of the list's columns (file system and Teamcenter).
''' </summary>
Public Class ToolPrivateOptions
    Inherits OptionsBlock(Of ToolPrivateOptions)

    Public Property FormFloating As Boolean = True
    Public Property Left As Integer
    Public Property Top As Integer
    Public Property Width As Integer = 640
    Public Property Height As Integer = 400
    Public Property FileSystemColumnWidths As New List(Of Integer)
    Public Property TeamcenterColumnWidths As New List(Of Integer)

    Public Overrides ReadOnly Property IsGlobal() As Boolean
        Get
            Return False
        End Get
    End Property

End Class

''' <summary>
''' An option block stored as XML (XmlSerializer), its class name the element.
''' </summary>
Public MustInherit Class OptionsBlock(Of T As OptionsBlock(Of T))
    Implements IToolOptions(Of T)

    Public MustOverride ReadOnly Property IsGlobal() As Boolean Implements IToolOptions(Of T).IsGlobal

    Public Function ToXML() As String Implements IToolOptions(Of T).ToXML
        Using writer As New StringWriter()
            Call New XmlSerializer(GetType(T)).Serialize(writer, Me)
            Return writer.ToString()
        End Using
    End Function

    Public Function FromXML(ByVal serialString As String) As T Implements IToolOptions(Of T).FromXML
        Using reader As New StringReader(serialString)
            Return CType(New XmlSerializer(GetType(T)).Deserialize(reader), T)
        End Using
    End Function

    Public Function ShallowCopy() As T Implements IToolOptions(Of T).ShallowCopy
        Return CType(MemberwiseClone(), T)
    End Function

End Class
