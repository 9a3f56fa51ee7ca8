' Wraps one file path: the constructors derive file name, extension and bare name from the path,
' and record whether the file exists, its last write time and optionally a TC time in seconds.
' Refresh rereads existence and write time from disk for the same path. CompareTo orders two
' entries by newness, using the TC times when both are positive and the disk write times
' otherwise. The dataset name, status and checkout properties start empty or False and are set by
' callers.
Imports System.IO

''' <summary>
''' base class with name and time of file sources
''' </summary>
Friend Class BaseFileInfo
    Implements IFileInfo, IComparable

    ''' <summary>
    ''' Empty placeholder with no path: FileExists is False, so CompareTo against it returns 0, and
    ''' _Name and _LastSaveDate keep their defaults.
    ''' </summary>
    Public Sub New()
        _FullFileName = ""
        _FileName = ""
        _Extension = ""
        _FileExists = False
    End Sub

    ''' <summary>
    ''' Existence is checked before FillFileStrings runs; the write time is read only for an
    ''' existing file, otherwise _LastSaveDate stays DateTime.MinValue.
    ''' </summary>
    Public Sub New(ByVal FullFileName As String)
        _FullFileName = FullFileName
        _FileExists = File.Exists(FullFileName)
        FillFileStrings()
        If _FileExists Then
            _LastSaveDate = File.GetLastWriteTime(FullFileName)
        End If
    End Sub
    ''' <summary>
    ''' TCTime is in seconds; 0, the default, makes CompareTo fall back to the disk write times.
    ''' </summary>
    Public Sub New(ByVal FullFileName As String, ByVal TCTime As Integer)
        Me.New(FullFileName)
        _TCTimeSeconds = TCTime
    End Sub
    Public Sub New(ByVal FilePath As String, ByVal Filename As String, ByVal TCTime As Integer)
        ' Path.Combine joins folder and name, e.g. "C:\Parts" and "a.par" give "C:\Parts\a.par".
        Me.New(Path.Combine(FilePath, Filename), TCTime)
    End Sub

    Private _Name As String
    Private _FullFileName As String
    Private _FileName As String
    Private _Extension As String
    Private _FileExists As String
    Private _DatasetName As String = ""
    Private _Status As String = ""
    Private _IsCheckedOut As Boolean = False
    Private _IsCheckedOutOther As Boolean = False
    Private _CheckedOutByUser As String = ""
    Private _LastSaveDate As DateTime
    ''' <summary>
    ''' Used by CompareTo only when both compared entries hold a value above 0.
    ''' </summary>
    Private _TCTimeSeconds As Integer

    Public ReadOnly Property Name() As String Implements IFileInfo.Name
        Get
            Return _Name
        End Get
    End Property
    Public ReadOnly Property FullFileName() As String Implements IFileInfo.FullFileName
        Get
            Return _FullFileName
        End Get
    End Property
    Public ReadOnly Property FileName() As String Implements IFileInfo.FileName
        Get
            Return _FileName
        End Get
    End Property
    Public ReadOnly Property Extension() As String Implements IFileInfo.Extension
        Get
            Return _Extension
        End Get
    End Property
    Public ReadOnly Property FileExists() As Boolean Implements IFileInfo.FileExists
        Get
            Return _FileExists
        End Get
    End Property
    Public ReadOnly Property Key() As String Implements IFileInfo.Key
        Get
            ' Decimal text of the full path's string hash, so equal paths give equal keys within
            ' one run.
            Return FullFileName.GetHashCode().ToString
        End Get
    End Property
    Public Property DatasetName() As String Implements IFileInfo.DatasetName
        Get
            Return _DatasetName
        End Get
        Set(ByVal value As String)
            _DatasetName = value
        End Set
    End Property
    Public Property Status() As String Implements IFileInfo.Status
        Get
            Return _Status
        End Get
        Set(ByVal value As String)
            _Status = value
        End Set
    End Property
    Public Property IsCheckedOut() As Boolean Implements IFileInfo.IsCheckedOut
        Get
            Return _IsCheckedOut
        End Get
        Set(ByVal value As Boolean)
            _IsCheckedOut = value
        End Set
    End Property
    Public Property IsCheckedOutOther() As Boolean Implements IFileInfo.IsCheckedOutOther
        Get
            Return _IsCheckedOutOther
        End Get
        Set(ByVal value As Boolean)
            _IsCheckedOutOther = value
        End Set
    End Property
    Public Property CheckedOutByUser() As String Implements IFileInfo.CheckedOutByUser
        Get
            Return _CheckedOutByUser
        End Get
        Set(ByVal value As String)
            _CheckedOutByUser = value
        End Set
    End Property
    ''' <summary>
    ''' sync update with a same file
    ''' </summary>
    Public Sub Refresh(ByVal TCTime As Integer)
        ' Rereads disk state for the same path; if the file has vanished, the old write time is
        ' kept, but FileExists turns False and CompareTo then yields 0.
        _FileExists = File.Exists(FullFileName)
        If _FileExists Then _LastSaveDate = File.GetLastWriteTime(FullFileName)
        _TCTimeSeconds = TCTime
    End Sub
    ''' <summary>
    '''  compare checks newestfile - IMPROVEMENT with TC times
    ''' </summary>
    Public Function CompareTo(ByVal obj As Object) As Integer Implements IComparable.CompareTo
        Dim ret As Integer
        ' obj must be a BaseFileInfo; any other type makes CType throw InvalidCastException.
        Dim other As BaseFileInfo = CType(obj, BaseFileInfo)
        ' If either file is missing, the result is 0, so neither side counts as newer.
        If Not (FileExists And other.FileExists) Then
            ret = 0
        ElseIf other._TCTimeSeconds > 0 And _TCTimeSeconds > 0 Then
            'compare TC
            ret = _TCTimeSeconds.CompareTo(other._TCTimeSeconds)
        Else
            ' Example: this file written at 10:05 and the other at 10:00 gives 1, meaning this
            ' file is the newer one.
            ret = _LastSaveDate.CompareTo(other._LastSaveDate)
        End If
        Return ret
    End Function
    Public Overrides Function ToString() As String
        Return String.Format("FInfo: {0}", FileName)
    End Function

    Private Sub FillFileStrings()
        _FileName = Path.GetFileName(FullFileName)
        _Extension = Path.GetExtension(FullFileName)
        ' Bare name is the file name minus its extension, e.g. "bracket.par" gives "bracket"; a
        ' name without an extension is kept whole.
        _Name = FileName.Substring(0, FileName.Length - Extension.Length)
    End Sub

End Class
