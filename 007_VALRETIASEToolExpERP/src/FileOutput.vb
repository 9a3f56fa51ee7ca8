' Collects named output files, writes text lines to each, then either renames temporary files to
' their final names or deletes them. FileOutput maps a caller-chosen key to a TargetFile. Each
' TargetFile owns a FileWriter and records the message of its last failed operation instead of
' throwing. WriteLine targets TempFileName when one is set. Finishing with RenameAllFiles moves
' those files to their final names, while DeleteAllTempFiles discards them. Each TargetFile
' operation first clears its error, so an error only describes the most recent call on that file.
Imports System.IO
Imports log4net

Friend Class FileOutput
    Dim logger As ILog = LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)

    Friend Sub New()
        OverwriteExistingTargets = False
    End Sub
    Property OverwriteExistingTargets As Boolean

    ''' <summary>
    ''' Returns the first non-empty error met while enumerating the files, so with several failures
    ''' only one message comes back; no files or no failures give "".
    ''' </summary>
    Public ReadOnly Property LastFileError As String
        Get
            If _OutFileList.Count = 0 Then
                Return ""
            End If
            For Each outFile As KeyValuePair(Of String, TargetFile) In _OutFileList
                If outFile.Value.LastFileError <> "" Then
                    Return outFile.Value.LastFileError
                End If
            Next
            Return ""
        End Get
    End Property

    ''' <summary>
    ''' Keys are unique and compared case-sensitively by the default Dictionary comparer.
    ''' </summary>
    Dim _OutFileList As New Dictionary(Of String, TargetFile)

    Public ReadOnly Property OutFiles As List(Of TargetFile)
        Get
            ' Builds a new list on each call; adding to it does not register a file.
            Return _OutFileList.Values.ToList
        End Get
    End Property

    ''' <summary>
    ''' Stops at the first file whose delete fails and logs that error, so files later in the
    ''' enumeration keep their temporary copies; returns False in that case.
    ''' </summary>
    Public Function DeleteAllTempFiles() As Boolean
        Dim ret As Boolean = True
        For Each outFile As KeyValuePair(Of String, TargetFile) In _OutFileList
            outFile.Value.DeleteTemp()
            If Not String.IsNullOrEmpty(outFile.Value.LastFileError) Then
                logger.Error(outFile.Value.LastFileError)
                ret = False
                Exit For
            End If
        Next
        Return ret
    End Function
    ''' <summary>
    ''' Same stop-at-first-failure rule as DeleteAllTempFiles: files after a failed rename stay
    ''' under their temporary names.
    ''' </summary>
    Public Function RenameAllFiles() As Boolean
        Dim ret As Boolean = True
        For Each outFile As KeyValuePair(Of String, TargetFile) In _OutFileList
            outFile.Value.RenameToFinal()
            If Not String.IsNullOrEmpty(outFile.Value.LastFileError) Then
                logger.Error(outFile.Value.LastFileError)
                ret = False
                Exit For
            End If
        Next
        Return ret
    End Function
    Public Function GetFile(Key As String) As TargetFile
        ' An unknown key throws KeyNotFoundException rather than returning Nothing.
        Return _OutFileList(Key)
    End Function
    Public Function Add(Key As String, Filename As String, TempFileName As String) As TargetFile
        Dim aFile As New TargetFile
        ' Only the key is checked; the two file names are stored as given.
        If ContainsInvalidFileNameCharacters(Key) Then Throw New InvalidExpressionException(String.Format("Name contains invalid characters: {0}.", Key))
        aFile = New TargetFile
        aFile.Filename = Filename
        aFile.TempFileName = TempFileName

        ' A key already present makes Dictionary.Add throw ArgumentException, so each key can be
        ' added only once.
        _OutFileList.Add(Key, aFile)
        Return aFile
    End Function
    ''' <summary>
    ''' Checks if an String contains invalid filename characters
    ''' </summary>
    ''' <param name="name">Input string</param>
    ''' <returns>True if one or more invalid characters are found</returns>
    ''' <remarks></remarks>
    Private Shared Function ContainsInvalidFileNameCharacters(ByVal name As String) As Boolean
        For Each c As Char In name
            ' Forward slash and colon are not in this list, so "a/b" passes, while any character
            ' below code 32, such as a tab, fails.
            If c = "\" OrElse c = """"c OrElse c = "<"c OrElse c = ">"c OrElse c = "|"c OrElse c = "*"c OrElse c = "?"c OrElse Asc(c) < 32 Then
                Return True
            End If
        Next
        Return False
    End Function
End Class
''' <summary>
''' One output file with an optional temporary name; the rename and delete methods report failures
''' through LastFileError rather than by raising exceptions, and WriteLine also returns success as a
''' Boolean.
''' </summary>
Class TargetFile
    Dim logger As ILog = LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)

    ''' <summary>
    ''' Built with the parameterless constructor, so output uses CRLF line ends and the enum default
    ''' UTF8_NoBOM unless the caller changes TargetWriter.
    ''' </summary>
    Dim _TargetWriter As New FileWriter
    Dim _LastFileError As String = ""
    Dim _Filename As String

    Public Property Filename() As String
        Get
            Return _Filename
        End Get
        Set(value As String)
            _Filename = value
        End Set
    End Property
    Dim _TempFileName As String

    Public Property TempFileName() As String
        Get
            Return _TempFileName
        End Get
        Set(value As String)
            _TempFileName = value
        End Set
    End Property
    Public ReadOnly Property TargetWriter() As FileWriter
        Get
            Return _TargetWriter
        End Get
    End Property
    Public ReadOnly Property LastFileError() As String
        Get
            Return _LastFileError
        End Get
    End Property
    Public Function WriteLine(OutText As String, Append As Boolean) As Boolean
        _LastFileError = ""
        ' A Nothing text counts as success and leaves the file untouched; an empty string still
        ' writes a line end.
        If OutText Is Nothing Then Return True
        Dim outFileName As String


        ' In VB a Nothing string compares equal to "", so an unset TempFileName also falls back to
        ' Filename.
        If TempFileName <> String.Empty Then
            outFileName = _TempFileName
        Else
            outFileName = _Filename
        End If
        ' A bare name such as "out.txt" has an empty directory part, which Directory.Exists
        ' reports as missing, so only paths with an existing folder can be written.
        If System.IO.Directory.Exists(IO.Path.GetDirectoryName(outFileName)) Then
            Try
                _TargetWriter.WriteLineToFile(outFileName, OutText, Append)

            Catch ex As Exception
                _LastFileError = ex.Message
            End Try
        Else
            _LastFileError = String.Format("Directory {0} does not exist", IO.Path.GetDirectoryName(outFileName))
        End If
        Return String.IsNullOrEmpty(_LastFileError)
    End Function
    Public Sub RenameToFinal()
        _LastFileError = ""
        ' Returns with no error when the temporary file does not exist, so a file that was never
        ' written is skipped silently.
        If _TempFileName = "" And _Filename = "" Then
            Exit Sub
        End If
        If Not File.Exists(_TempFileName) Then
            Exit Sub
        End If
        Try
            ' File.Move throws if Filename already exists; that message becomes LastFileError.
            File.Move(_TempFileName, _Filename)
            logger.Info("Generated file: " & _Filename)
        Catch ex As Exception
            _LastFileError = ex.Message
        End Try
    End Sub
    ''' <summary>
    ''' Removes the final file; an unset name or a missing file is not an error.
    ''' </summary>
    Public Sub DeleteTarget()
        _LastFileError = ""
        If _Filename = "" Then
            Exit Sub
        End If
        If Not File.Exists(_Filename) Then
            Exit Sub
        End If
        Try
            IO.File.Delete(_Filename)
        Catch ex As Exception
            _LastFileError = ex.Message
        End Try
    End Sub
    ''' <summary>
    ''' Unset or missing temporary files are skipped without error, so a second call does nothing.
    ''' </summary>
    Public Sub DeleteTemp()
        _LastFileError = ""
        If _TempFileName = "" Then
            Exit Sub
        End If
        If Not File.Exists(_TempFileName) Then
            Exit Sub
        End If
        Try
            IO.File.Delete(_TempFileName)
        Catch ex As Exception
            _LastFileError = ex.Message
        End Try

    End Sub
End Class
''' <summary>
''' Writes one line per call, either appended or replacing the file, with line end and encoding
''' chosen by its properties.
''' </summary>
Class FileWriter
    ''' <summary>
    ''' Determines whether the output file gets Windows or Linux End of Line markers. Default is Windows (Sep. 2011)
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property WindowsLineEnd As Boolean
        Get
            Return _WindowsLineEnd
        End Get
        Set(value As Boolean)
            _WindowsLineEnd = value
            ' Setting this property is what fills _LineEnd; the constructor sets it to True so
            ' _LineEnd is never left empty.
            If value Then
                _LineEnd = vbCrLf
            Else
                _LineEnd = vbLf
            End If
        End Set
    End Property
    Dim _LineEnd As String

    Dim _WindowsLineEnd As Boolean

    Public Sub New()
        WindowsLineEnd = True
    End Sub

    ''' <summary>
    ''' Chains to New() first so the CRLF line end is set before the encoding is stored.
    ''' </summary>
    Public Sub New(OutEncoding As EOutEncodings)
        Me.New()
        _OutEncoding = OutEncoding
    End Sub

    Dim _OutEncoding As EOutEncodings
    Public Property OutEncoding As EOutEncodings
        Get
            Return _OutEncoding
        End Get
        Set(value As EOutEncodings)
            _OutEncoding = value
        End Set
    End Property


    Public Sub WriteLineToFile(DataFileName As String, OutText As String, Append As Boolean)
        Dim Encoding As System.Text.Encoding = System.Text.Encoding.GetEncoding(1252)
        ' Every branch assigns, so the initial code page 1252 value is always replaced; UTF8
        ' writes a byte order mark, UTF8_NoBOM does not.
        Select Case OutEncoding

            Case EOutEncodings.UTF8_NoBOM
                Encoding = New System.Text.UTF8Encoding(False)
            Case EOutEncodings.CP1252
                Encoding = System.Text.Encoding.GetEncoding(1252)
            Case EOutEncodings.UTF8
                Encoding = System.Text.Encoding.GetEncoding("utf-8")
            Case Else
                Encoding = System.Text.Encoding.GetEncoding("utf-8")
        End Select


        ' Each call opens, writes and closes the file; with Append False the file ends up holding
        ' only this line.
        My.Computer.FileSystem.WriteAllText(DataFileName, OutText & _LineEnd, Append, Encoding)

    End Sub
    Enum EOutEncodings
        UTF8_NoBOM
        UTF8
        CP1252
    End Enum

End Class
