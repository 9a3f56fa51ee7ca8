' Turns parsed transfer data into delimited text output files: node (element) records and BOM
' structure lines. Depending on ITransferOutputOptions, these go into one combined file or into
' one file per element. InitOutput must run first; it stores the options, builds the FileOutput
' set of target and temp names through GenerateOutputFileNames and the Add* helpers, clears old
' files and sets each writer's encoding. WriteNodes and WriteBom then look files up by key (the
' top element ID or an element Key, either optionally prefixed with BOM_) and format lines through
' GetDataHeader, GetNextDataLine and GetDataInOneLine, which share the _SB buffer and the
' _LineCount cursor. FinalizeOuput then hands over to FileOutput.RenameAllFiles, and ErrText
' carries failure reasons back to the caller.
Imports System.IO
Imports VALRETIA.Framework
Imports VALRETIA.Framework.Interfaces
Imports System.Text


''' <summary>
''' Holds per-run state: the options and file set captured by InitOutput, two flags fixed at
''' construction, and a line buffer plus field cursor that the line builders reuse from line to
''' line.
''' </summary>
Public Class OutputFormatter
    Implements ITransferOutputFormatter

    Private logger As log4net.ILog = log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)
    ''' <summary>
    ''' Stays Nothing until InitOutput has run; WriteNodes, WriteBom and FinalizeOuput all
    ''' dereference it, so they depend on that call having built the file set.
    ''' </summary>
    Private _OutFiles As FileOutput
    ''' <summary>
    ''' Same options object the caller passes to InitOutput; in all-in-one mode
    ''' GenerateOutputFileNames writes the node and BOM modes back into it.
    ''' </summary>
    Private _OutOptions As ITransferOutputOptions

    ''' <summary>
    ''' Only shapes file names: when True, individual node and BOM file names use ID-Rev instead of
    ''' ID (see GetElementKey), while the lookup keys stay Element.Key.
    ''' </summary>
    Private _AllowMultiRevisions As Boolean
    ''' <summary>
    ''' When False, WriteNodes writes nothing, no node files are registered, and WriteBom adds the
    ''' top element's own BOM to the combined structure file.
    ''' </summary>
    Private _DoNodeOutput As Boolean

    Public Sub New(ByVal allowMultiRevisions As Boolean, ByVal doNodeOutput As Boolean)
        _AllowMultiRevisions = allowMultiRevisions
        _DoNodeOutput = doNodeOutput
    End Sub

    ''' <summary>
    ''' Returns False when the file set can't be built, temp cleanup fails, an existing target can't
    ''' be deleted, or a target exists while DeleteExistingFiles is off; ErrText carries the reason.
    ''' ErrText is cleared first so a message from an earlier call does not carry over.
    ''' </summary>
    Public Function InitOutput(outOptions As ITransferOutputOptions, inParser As ITransferInputParser) As Boolean Implements ITransferOutputFormatter.InitOutput
        Dim overallFail As Boolean = False
        logger.Info("Initialize Output")
        ErrText = ""
        _OutOptions = outOptions
        ReportOutputOptions()

        ' Returns Nothing with ErrText set for a missing target directory or an empty
        ' structure-only file set; invalid name patterns or unknown modes surface as exceptions
        ' instead.
        _OutFiles = GenerateOutputFileNames(inParser, _DoNodeOutput)
        If _OutFiles Is Nothing Then
            Return False
        End If

        ' The loop runs only when DeleteAllTempFiles reports success; otherwise the method fails
        ' before touching any target file.
        If _OutFiles.DeleteAllTempFiles Then
            For Each file As TargetFile In _OutFiles.OutFiles
                If System.IO.File.Exists(file.FileName) Then
                    ' With DeleteExistingFiles off, an existing target marks failure, but that
                    ' file's encoding is still set before the loop exits below.
                    If _OutOptions.DeleteExistingFiles Then
                        file.DeleteTarget()
                        If Not String.IsNullOrEmpty(file.LastFileError) Then
                            logger.Error(file.LastFileError)
                            overallFail = True
                            Exit For
                        End If
                    Else
                        overallFail = True
                    End If
                End If
                ' Matching ignores case through ToUpper, so utf-8-no-bom selects UTF8_NoBOM; an
                ' empty name and any unrecognised name fall back to UTF8.
                Select Case _OutOptions.OutputEncoding.ToUpper
                    Case "", "UTF-8"
                        file.TargetWriter.OutEncoding = FileWriter.EOutEncodings.UTF8
                    Case "CP1252"
                        file.TargetWriter.OutEncoding = FileWriter.EOutEncodings.CP1252
                    Case "UTF-8-NO-BOM"
                        file.TargetWriter.OutEncoding = FileWriter.EOutEncodings.UTF8_NoBOM

                    Case Else
                        file.TargetWriter.OutEncoding = FileWriter.EOutEncodings.UTF8
                End Select
                If overallFail Then
                    Exit For
                End If
            Next
            ' The same text is used whether a target existed or its deletion failed; the delete
            ' error itself is only logged.
            If overallFail Then
                ErrText = "output file(s) exist"
            Else
                logger.InfoFormat("write to {0} files", _OutFiles.OutFiles.Count)
            End If

        Else
            overallFail = True
            ErrText = "Problem deleting temp files."
        End If
        Return Not overallFail
    End Function

#Region "Write nodes"

    ''' <summary>
    ''' Returns True at once when node output is off. Otherwise writes a header and then one record
    ''' per ElementList entry, either into the single file registered under the top element ID or
    ''' into each element's own file keyed by Element.Key.
    ''' </summary>
    Public Function WriteNodes(ByVal transOptions As ITransferOptions,
                               ByVal inParser As ITransferInputParser) As Boolean Implements ITransferOutputFormatter.WriteNodes
        Dim overallSuccess As Boolean = False
        If _DoNodeOutput = False Then
            Return True
        End If

        logger.Info("Write element information")
        ' In AllInOneFile general mode GenerateOutputFileNames has already forced this branch, and
        ' the shared file also receives the node section name ahead of the header.
        If _OutOptions.OutputNodesMode = ITransferOutputOptions.EOutputNodeMode.AllInOneFile Then
            Dim allFields As List(Of ITransferOptions.TransferFieldData) = Nothing
            Dim file As TargetFile = _OutFiles.GetFile(inParser.TopElement.ID)
            If _OutOptions.OutputGeneralMode = ITransferOutputOptions.EOutputMode.AllInOneFile Then
                overallSuccess = file.WriteLine(_OutOptions.NodeSectionName, False)
            End If
            overallSuccess = file.WriteLine(GetDataHeader(_OutOptions.EnableNodeHeader, transOptions.ElementFields, _OutOptions.NodeFieldSeparator), True)
            For Each Element As ITransferOptions.TransferElement In inParser.ElementList
                allFields = inParser.ReadInputNodeValuesForItem(Element)
                ' One field per line: _LineCount is reset so GetNextDataLine starts at the first
                ' value, and the inner loop calls it once per configured element field; values A,
                ' B, C give three lines A, B, C, or Name, NodeTitleSeparator and value when titles
                ' are on.
                If _OutOptions.OneFieldPerLine Then
                    _LineCount = 0
                    For Each field As ITransferOptions.TransferField In inParser.TConfig.ElementFields
                        overallSuccess = file.WriteLine(GetNextDataLine(inParser.TConfig.ElementFields, allFields, _OutOptions.EnableFieldTitles, _OutOptions.NodeTitleSeparator), True)
                        If Not overallSuccess Then
                            Exit For
                        End If
                    Next
                Else
                    ' Otherwise the whole record becomes a single line joined by
                    ' NodeFieldSeparator.
                    overallSuccess = file.WriteLine(GetDataInOneLine(inParser.TConfig.ElementFields, allFields, _OutOptions.NodeFieldSeparator), True)
                End If
                If Not overallSuccess Then
                    Exit For
                End If

            Next
            ' Takes whatever FileOutput last recorded, which may be empty when all writes
            ' succeeded.
            ErrText = _OutFiles.LastFileError

        ElseIf _OutOptions.OutputNodesMode = ITransferOutputOptions.EOutputNodeMode.IndividualFiles Then
            Dim allFields As List(Of ITransferOptions.TransferFieldData) = Nothing
            For Each Element As ITransferOptions.TransferElement In inParser.ElementList
                ' The key matches the one AddIndividualNodeFiles registered, so each element gets
                ' its own header and record in its own file.
                Dim file As TargetFile = _OutFiles.GetFile(Element.Key)
                overallSuccess = file.WriteLine(GetDataHeader(_OutOptions.EnableNodeHeader, transOptions.ElementFields, _OutOptions.NodeFieldSeparator), True)
                allFields = inParser.ReadInputNodeValuesForItem(Element)
                If _OutOptions.OneFieldPerLine Then
                    _LineCount = 0
                    For Each field As ITransferOptions.TransferField In inParser.TConfig.ElementFields
                        overallSuccess = file.WriteLine(GetNextDataLine(inParser.TConfig.ElementFields, allFields, _OutOptions.EnableFieldTitles, _OutOptions.NodeTitleSeparator), True)
                        If Not overallSuccess Then
                            Exit For
                        End If
                    Next
                Else
                    overallSuccess = file.WriteLine(GetDataInOneLine(inParser.TConfig.ElementFields, allFields, _OutOptions.NodeFieldSeparator), True)
                End If
                If Not overallSuccess Then
                    Exit For
                End If

            Next
            ErrText = _OutFiles.LastFileError

        Else
            Throw New NotImplementedException("write Nodes")
        End If

        ' The parser's ErrText is checked too, so an error reported while reading values fails the
        ' call even when every write succeeded.
        Return overallSuccess And inParser.ErrText = ""
    End Function

#End Region

#Region "write Structure"

    ''' <summary>
    ''' Skips entirely with True in NodeFilesOnly mode or when the top element has no BOM. In
    ''' combined mode all assembly BOMs from UniqueAsmElementList go into one file; in individual
    ''' mode each assembly gets its own file with its own header.
    ''' </summary>
    Public Function WriteBom(ByVal transOptions As ITransferOptions,
                             ByVal inParser As ITransferInputParser) As Boolean Implements ITransferOutputFormatter.WriteBom
        logger.Info("Write structure information")
        Dim overallConversionSuccess As Boolean = False

        If _OutOptions.OutputGeneralMode = ITransferOutputOptions.EOutputMode.NodeFilesOnly Then
            Return True
        End If
        If inParser.TopElement.HasBom = False Then
            Return True
        End If

        If _OutOptions.OutputBomMode = ITransferOutputOptions.EOutputBomMode.AllAssemblyBomInOneFile Then
            Dim bomDataList As List(Of List(Of ITransferOptions.TransferFieldData)) = Nothing
            Dim file As TargetFile

            ' The lookup key must match registration: AddAllInOneFile uses the bare top ID, while
            ' AddOneStructureFile prefixes it with BOM_.
            If _OutOptions.OutputGeneralMode = ITransferOutputOptions.EOutputMode.AllInOneFile Then
                file = _OutFiles.GetFile(inParser.TopElement.ID)
            Else
                file = _OutFiles.GetFile("BOM_" & inParser.TopElement.ID)
            End If
            If _OutOptions.OutputGeneralMode = ITransferOutputOptions.EOutputMode.AllInOneFile Then
                ' The section name marks the start of the BOM block in the shared file.
                overallConversionSuccess = file.WriteLine(_OutOptions.BomSectionName, True)
            End If
            overallConversionSuccess = file.WriteLine(GetDataHeader(_OutOptions.EnableBomHeader, transOptions.StructureFields, _OutOptions.BomFieldSeparator), True)
            'Depends on the use case: if EPX files are transfered individually by node tool, we do only write the node itself
            'if EPX files are all read from T7D directly, we need to write the BOM of all assemblies
            If inParser.UniqueAsmElementList.Count <= 0 Then
                ' The header, and in all-in-one mode the section name, are already written at this
                ' point, so an empty assembly list still leaves them in the file.
                logger.Info("No BOM found")
                Return True
            End If
            ' Without bottom-up order the top element's BOM comes before the assembly BOMs. With
            ' it, the top BOM comes last (see the DoBOMBottomUp block below). Either way it is written only when node output
            ' is off.
            If _OutOptions.DoBOMBottomUp = False AndAlso _DoNodeOutput = False Then
                bomDataList = inParser.ReadInputBomValuesForTopElement(inParser.TopElement)
                overallConversionSuccess = WriteBOMDataToFile(inParser, bomDataList, file, overallConversionSuccess)
            End If
            ' Each assembly's lines are appended in list order; the success value is threaded
            ' through WriteBOMDataToFile, so an assembly with an empty BOM keeps the previous
            ' result.
            For Each element As ITransferOptions.TransferElement In inParser.UniqueAsmElementList
                bomDataList = inParser.ReadInputBomValuesForItem(element)
                overallConversionSuccess = WriteBOMDataToFile(inParser, bomDataList, file, overallConversionSuccess)
                If overallConversionSuccess = False Then
                    Exit For
                End If
            Next
            If _OutOptions.DoBOMBottomUp AndAlso _DoNodeOutput = False Then
                bomDataList = inParser.ReadInputBomValuesForTopElement(inParser.TopElement)
                overallConversionSuccess = WriteBOMDataToFile(inParser, bomDataList, file, overallConversionSuccess)
            End If

        ElseIf _OutOptions.OutputBomMode = ITransferOutputOptions.EOutputBomMode.IndividualFiles Then
            Dim bomDataList As List(Of List(Of ITransferOptions.TransferFieldData)) = Nothing

            ' Starts True so an empty assembly list counts as success.
            overallConversionSuccess = True
            For Each element As ITransferOptions.TransferElement In inParser.UniqueAsmElementList
                Dim file As TargetFile
                ' Only elements with HasBom were registered under BOM_ plus Key by
                ' AddIndividualStructureFiles.
                file = _OutFiles.GetFile("BOM_" & element.Key)
                overallConversionSuccess = file.WriteLine(GetDataHeader(_OutOptions.EnableBomHeader, transOptions.StructureFields, _OutOptions.BomFieldSeparator), True)
                If overallConversionSuccess = False Then
                    Exit For
                End If
                bomDataList = inParser.ReadInputBomValuesForItem(element)
                ' Same per-field cursor scheme as the one-field-per-line branch of
                ' WriteBOMDataToFile: the cursor is reset per BOM line and advanced once per
                ' value.
                If _OutOptions.OneBomFieldPerLine Then
                    For Each bomLine As List(Of ITransferOptions.TransferFieldData) In bomDataList
                        _LineCount = 0
                        For Each field In bomLine
                            overallConversionSuccess = file.WriteLine(GetNextDataLine(inParser.TConfig.StructureFields, bomLine, _OutOptions.EnableBomTitles, _OutOptions.BomTitleSeparator), True)
                            If Not overallConversionSuccess Then
                                Exit For
                            End If
                        Next
                        If Not overallConversionSuccess Then
                            Exit For
                        End If
                    Next
                Else
                    For line As Integer = 0 To bomDataList.Count - 1
                        ' The second WriteLine argument is False only for the first data line when
                        ' EnableBomHeader is off; with the header on, or from the second line
                        ' onward, it is True.
                        overallConversionSuccess = file.WriteLine(GetDataInOneLine(inParser.TConfig.StructureFields, bomDataList(line), _OutOptions.BomFieldSeparator), _OutOptions.EnableBomHeader Or line > 0)
                        If Not overallConversionSuccess Then
                            Exit For
                        End If
                    Next
                End If

                If overallConversionSuccess = False Then
                    Exit For
                End If
            Next
        Else
            Throw New NotImplementedException("write BOM")
        End If

        Return overallConversionSuccess And inParser.ErrText = ""

    End Function

#End Region

#Region "Finalize Output"
    ''' <summary>
    ''' Depends on InitOutput having set _OutFiles; the result is whatever RenameAllFiles reports.
    ''' </summary>
    Public Function FinalizeOuput() As Boolean Implements ITransferOutputFormatter.FinalizeOuput
        logger.Info("Finalize all output file")
        Return _OutFiles.RenameAllFiles()

    End Function
#End Region

#Region "private methods"

    Private _ErrText As String
    ''' <summary>
    ''' Set by InitOutput, GenerateOutputFileNames and WriteNodes, and cleared only at the start of
    ''' InitOutput.
    ''' </summary>
    Public Property ErrText As String Implements ITransferOutputFormatter.ErrText
        Get
            Return _ErrText
        End Get
        Set(value As String)
            _ErrText = value
        End Set
    End Property

    ''' <summary>
    ''' Picks which files to register from the general mode, using one timestamp for every name so
    ''' all files of a run share the same date part. Returns Nothing when the target directory is
    ''' missing, or when structure output registered no files while node output is off. Unknown
    ''' modes, and a missing ElementList in the individual modes, raise NotImplementedException.
    ''' </summary>
    Private Function GenerateOutputFileNames(inParser As ITransferInputParser, doNodeOutput As Boolean) As FileOutput
        Dim result As New FileOutput
        Dim myTimeStamp As DateTime = Now()
        logger.InfoFormat("write to {0}", _OutOptions.TargetPath)
        If Directory.Exists(_OutOptions.TargetPath) = False Then
            ErrText = "Target directory not found"
            Return Nothing
        End If

        ' Forcing the combined node and BOM modes on the options is what later routes WriteNodes
        ' and WriteBom to their single-file branches.
        If _OutOptions.OutputGeneralMode = ITransferOutputOptions.EOutputMode.AllInOneFile Then
            'All nodes and optionally BOM for all elements goes to one output file
            _OutOptions.OutputNodesMode = ITransferOutputOptions.EOutputNodeMode.AllInOneFile
            _OutOptions.OutputBomMode = ITransferOutputOptions.EOutputBomMode.AllAssemblyBomInOneFile
            If inParser.ElementList IsNot Nothing Then
                ' With ElementList Nothing, nothing is registered and the empty set is returned
                ' rather than Nothing.
                AddAllInOneFile(result, myTimeStamp, inParser)
            End If

        ElseIf _OutOptions.OutputGeneralMode = ITransferOutputOptions.EOutputMode.IndividualNodeAndBomFiles Or
               _OutOptions.OutputGeneralMode = ITransferOutputOptions.EOutputMode.NodeFilesOnly Then
            If inParser.ElementList IsNot Nothing Then
                'Nodes
                If _DoNodeOutput Then
                    If _OutOptions.OutputNodesMode = ITransferOutputOptions.EOutputNodeMode.AllInOneFile Then
                        AddOneNodesFile(result, myTimeStamp, inParser)
                    ElseIf _OutOptions.OutputNodesMode = ITransferOutputOptions.EOutputNodeMode.IndividualFiles Then
                        AddIndividualNodeFiles(result, myTimeStamp, inParser)
                    Else
                        Throw New NotImplementedException("unknown nodes output mode")
                    End If
                Else
                    logger.Info("Output of Node files not enabled.")
                End If

                'structures
                If _OutOptions.OutputGeneralMode <> ITransferOutputOptions.EOutputMode.NodeFilesOnly Then
                    If _OutOptions.OutputBomMode = ITransferOutputOptions.EOutputBomMode.AllAssemblyBomInOneFile Then
                        AddOneStructureFile(result, myTimeStamp, inParser)
                    ElseIf _OutOptions.OutputBomMode = ITransferOutputOptions.EOutputBomMode.IndividualFiles Then
                        AddIndividualStructureFiles(result, myTimeStamp, inParser)
                    Else
                        Throw New NotImplementedException("Unknown structure output mode")
                    End If
                    ' Example: in individual structure mode with combined BOM, a top element
                    ' without a BOM registers nothing in AddOneStructureFile; with node output off
                    ' the set is empty, so the method returns Nothing.
                    If result.OutFiles.Count = 0 And doNodeOutput = False Then
                        logger.Warn("No structure elements found, so no files are generated if option DoNodeOutput is false!")
                        ErrText = "No files generated"
                        result = Nothing
                    End If

                End If

            Else
                Throw New NotImplementedException("No elements??")
            End If

        Else
            Throw New NotImplementedException("Unknown general nodes output mode")
        End If

        Return result
    End Function

    ''' <summary>
    ''' Appends every line of one BOM to tFile and returns the last write result, stopping at the
    ''' first failed write. When dataList is empty, the incoming success value is returned
    ''' unchanged, which lets callers chain calls.
    ''' </summary>
    Private Function WriteBOMDataToFile(ByVal inParser As ITransferInputParser,
                                        ByVal dataList As List(Of List(Of ITransferOptions.TransferFieldData)),
                                        ByVal tFile As TargetFile,
                                        ByVal success As Boolean) As Boolean
        ' For a BOM line with values 10, P-1, 2 the three GetNextDataLine calls yield those values
        ' one per line, or title, BomTitleSeparator and value when titles are on.
        If _OutOptions.OneBomFieldPerLine Then
            For Each bomLine As List(Of ITransferOptions.TransferFieldData) In dataList
                _LineCount = 0
                For Each field In bomLine
                    success = tFile.WriteLine(GetNextDataLine(inParser.TConfig.StructureFields, bomLine, _OutOptions.EnableBomTitles, _OutOptions.BomTitleSeparator), True)
                    If Not success Then
                        Exit For
                    End If
                Next
                If Not success Then
                    Exit For
                End If
            Next
        Else
            For line As Integer = 0 To dataList.Count - 1
                ' Each BOM line becomes one separator-joined line; unlike the individual-files
                ' branch of WriteBom, every line passes True.
                success = tFile.WriteLine(GetDataInOneLine(inParser.TConfig.StructureFields, dataList(line), _OutOptions.BomFieldSeparator), True)
                If Not success Then
                    Exit For
                End If
            Next
        End If
        Return success
    End Function

    ''' <summary>
    ''' Registers the single combined file under the top element ID, with a final name and a .temp
    ''' sibling built from the same pattern. Pattern arguments are {0} top ID, {1} top revision and
    ''' {2} timestamp; a custom NodeFilePattern using a higher index makes String.Format throw.
    ''' </summary>
    Private Sub AddAllInOneFile(ByVal outFiles As FileOutput,
                                ByVal timeStamp As DateTime,
                                ByVal inParser As ITransferInputParser)
        Dim namePattern As String
        Dim fileExtension As String = ""
        Dim nameTempPattern As String = ""

        ' VB string comparison treats Nothing as equal to an empty string, so an unset pattern
        ' also selects the default.
        If _OutOptions.NodeFilePattern = "" Then
            namePattern = "{0}_{1}_{2:yyyyMMddHHmmss}.erp"
        Else
            namePattern = _OutOptions.NodeFilePattern
        End If

        ' Every exception in this block, including the ArgumentException thrown for a rejected
        ' pattern, ends in the catch below, so callers always receive the Format of file pattern
        ' is invalid message.
        Try
            If ValidateNamePattern(namePattern, fileExtension, nameTempPattern) Then
                ' Formatting with placeholder strings logs the pattern's shape; the date format
                ' specifier has no effect on a string argument, so {Date} appears as written.
                logger.InfoFormat("File pattern: {0}", String.Format(namePattern, "{Top ID}", "{Top Rev}", "{Date}"))
                ' Example: top ID 4711 and revision A with the default pattern give 4711_A_
                ' followed by the yyyyMMddHHmmss timestamp and .erp, with the same name ending in
                ' .temp as the temp file, both under TargetPath.
                outFiles.Add(inParser.TopElement.ID, Path.Combine(_OutOptions.TargetPath, String.Format(namePattern, inParser.TopElement.ID, inParser.TopElement.Rev, timeStamp)), Path.Combine(_OutOptions.TargetPath, String.Format(nameTempPattern, inParser.TopElement.ID, inParser.TopElement.Rev, timeStamp)))
            Else
                logger.ErrorFormat("File pattern is invalid: {0}", namePattern)
                Throw New ArgumentException("File pattern is invalid: " & namePattern)
            End If
        Catch e As Exception
            logger.ErrorFormat("Format of file pattern is invalid: {0}", namePattern)
            Throw New ArgumentException("Format of file pattern is invalid: " & namePattern)
        End Try

    End Sub

    ''' <summary>
    ''' Same scheme as AddAllInOneFile with a Nodes_ default prefix; it registers under the top
    ''' element ID, which is the key WriteNodes looks up in combined node mode.
    ''' </summary>
    Private Sub AddOneNodesFile(ByVal outFiles As FileOutput,
                              ByVal timeStamp As DateTime,
                              ByVal inParser As ITransferInputParser)
        Dim namePattern As String
        Dim fileExtension As String = ""
        Dim nameTempPattern As String = ""
        If _OutOptions.NodeFilePattern = "" Then
            namePattern = "Nodes_{0}_{1}_{2:yyyyMMddHHmmss}.erp"
        Else
            namePattern = _OutOptions.NodeFilePattern
        End If

        Try
            If ValidateNamePattern(namePattern, fileExtension, nameTempPattern) Then
                logger.InfoFormat("Nodes file pattern: {0}", String.Format(namePattern, "{Top ID}", "{Top Rev}", "{Date}"))
                outFiles.Add(inParser.TopElement.ID, Path.Combine(_OutOptions.TargetPath, String.Format(namePattern, inParser.TopElement.ID, inParser.TopElement.Rev, timeStamp)), Path.Combine(_OutOptions.TargetPath, String.Format(nameTempPattern, inParser.TopElement.ID, inParser.TopElement.Rev, timeStamp)))
            Else
                logger.ErrorFormat("Node file pattern is invalid: {0}", namePattern)
                Throw New ArgumentException("Node file pattern is invalid: " & namePattern)
            End If
        Catch e As Exception
            logger.ErrorFormat("Format of Node file pattern is invalid: {0}", namePattern)
            Throw New ArgumentException("Format of Node file pattern is invalid: " & namePattern)
        End Try

    End Sub

    ''' <summary>
    ''' Registers one file per ElementList entry under Element.Key. Pattern arguments are {0} top
    ''' ID, {1} top revision, {2} the name key from GetElementKey and {3} timestamp, so top 4711/A
    ''' and element 123 revision B give Node_4711_A_123-B_ plus timestamp and .art when multiple
    ''' revisions are allowed.
    ''' </summary>
    Private Sub AddIndividualNodeFiles(ByVal outFiles As FileOutput,
                              ByVal timeStamp As DateTime,
                              ByVal inParser As ITransferInputParser)
        Dim namePattern As String
        Dim fileExtension As String = ""
        Dim nameTempPattern As String = ""
        If _OutOptions.NodeFilePattern = "" Then
            namePattern = "Node_{0}_{1}_{2}_{3:yyyyMMddHHmmss}.art"
        Else
            namePattern = _OutOptions.NodeFilePattern
        End If

        Dim index As Integer
        Try
            If ValidateNamePattern(namePattern, fileExtension, nameTempPattern) Then
                logger.InfoFormat("Node file pattern: {0}", String.Format(namePattern, "{Top ID}", "{Top Rev}", "{Node ID}", "{Date}"))
                Dim key As String
                For index = 0 To inParser.ElementList.Count - 1
                    key = GetElementKey(inParser.ElementList(index), _AllowMultiRevisions)
                    outFiles.Add(inParser.ElementList(index).Key, Path.Combine(_OutOptions.TargetPath, String.Format(namePattern, inParser.TopElement.ID, inParser.TopElement.Rev, key, timeStamp)), Path.Combine(_OutOptions.TargetPath, String.Format(nameTempPattern, inParser.TopElement.ID, inParser.TopElement.Rev, key, timeStamp)))
                Next
            Else
                logger.ErrorFormat("Node file pattern is invalid: {0}", namePattern)
                Throw New ArgumentException("Node file pattern is invalid: " & namePattern)
            End If
        Catch aExcept As ArgumentException
            logger.ErrorFormat("Filename for Node {0} already in file list", inParser.ElementList(index).ID)
            Throw New ArgumentException(aExcept.Message)
        Catch e As Exception
            logger.ErrorFormat("Format of Node file pattern is invalid: {0}", namePattern)
            Throw New ArgumentException("Format of Node file pattern is invalid: " & namePattern)
        End Try

    End Sub

    ''' <summary>
    ''' Registers nothing when the top element has no BOM, which matches WriteBom returning early in
    ''' that case. Otherwise the combined structure file is registered under BOM_ plus the top ID.
    ''' </summary>
    Private Sub AddOneStructureFile(ByVal outFiles As FileOutput,
                              ByVal timeStamp As DateTime,
                              ByVal inParser As ITransferInputParser)
        Dim namePattern As String
        Dim fileExtension As String = ""
        Dim nameTempPattern As String = ""

        If inParser.TopElement.HasBom = False Then
            Return
        End If
        If _OutOptions.BomFilePattern = "" Then
            namePattern = "Bom_{0}_{1}_{2:yyyyMMddHHmmss}.erp"
        Else
            namePattern = _OutOptions.BomFilePattern
        End If

        Try
            If ValidateNamePattern(namePattern, fileExtension, nameTempPattern) Then
                logger.InfoFormat("Structure file pattern: {0}", String.Format(namePattern, "{Top ID}", "{Top Rev}", "{Date}"))
                outFiles.Add("BOM_" & inParser.TopElement.ID, Path.Combine(_OutOptions.TargetPath, String.Format(namePattern, inParser.TopElement.ID, inParser.TopElement.Rev, timeStamp)), Path.Combine(_OutOptions.TargetPath, String.Format(nameTempPattern, inParser.TopElement.ID, inParser.TopElement.Rev, timeStamp)))
            Else
                logger.ErrorFormat("Structure file pattern is invalid: {0}", namePattern)
                Throw New ArgumentException("Structure file pattern is invalid: " & namePattern)
            End If
        Catch e As Exception
            logger.ErrorFormat("Format of Structure file pattern is invalid: {0}", namePattern)
            Throw New ArgumentException("Format of Structure file pattern is invalid: " & namePattern)
        End Try

    End Sub

    ''' <summary>
    ''' Registers a BOM_ plus Key file only for elements with HasBom, so elements without a BOM get
    ''' no structure file. The default .list pattern takes the same four arguments as the individual
    ''' node pattern.
    ''' </summary>
    Private Sub AddIndividualStructureFiles(ByVal outFiles As FileOutput,
                              ByVal timeStamp As DateTime,
                              ByVal inParser As ITransferInputParser)
        Dim namePattern As String
        Dim fileExtension As String = ""
        Dim nameTempPattern As String = ""
        If _OutOptions.BomFilePattern = "" Then
            namePattern = "Bom_{0}_{1}_{2}_{3:yyyyMMddHHmmss}.list"
        Else
            namePattern = _OutOptions.BomFilePattern
        End If

        Dim index As Integer
        Try
            If ValidateNamePattern(namePattern, fileExtension, nameTempPattern) Then
                logger.InfoFormat("Structure file pattern: {0}", String.Format(namePattern, "{Top ID}", "{Top Rev}", "{Node ID}", "{Date}"))
                Dim key As String
                For index = 0 To inParser.ElementList.Count - 1
                    key = GetElementKey(inParser.ElementList(index), _AllowMultiRevisions)
                    If inParser.ElementList(index).HasBom Then
                        outFiles.Add("BOM_" & inParser.ElementList(index).Key,
                                     Path.Combine(_OutOptions.TargetPath, String.Format(namePattern, inParser.TopElement.ID, inParser.TopElement.Rev, key, timeStamp)),
                                     Path.Combine(_OutOptions.TargetPath, String.Format(nameTempPattern, inParser.TopElement.ID, inParser.TopElement.Rev, key, timeStamp)))
                    End If
                Next
            Else
                logger.ErrorFormat("Structure file pattern is invalid: {0}", namePattern)
                Throw New ArgumentException("Structure file pattern is invalid: " & namePattern)
            End If
        Catch e As Exception
            ' Reports the original message and the element at the current index before the generic
            ' pattern error is thrown.
            logger.ErrorFormat("{0} -> {1}", e.Message, inParser.ElementList(index).ID)
            logger.ErrorFormat("Format of Structure file pattern is invalid: {0}", namePattern)
            Throw New ArgumentException("Format of Structure file pattern is invalid: " & namePattern)
        End Try

    End Sub

    ''' <summary>
    ''' Example: ID 123 with revision B gives 123-B when multiple revisions are allowed and 123
    ''' otherwise; without the revision, two revisions of one ID produce the same file name.
    ''' </summary>
    Private Function GetElementKey(ByVal element As ITransferOptions.TransferElement, ByVal multipleRevisions As Boolean) As String
        If multipleRevisions Then
            Return element.ID & "-" & element.Rev
        Else
            Return element.ID
        End If
    End Function

    ''' <summary>
    ''' Builds the header from field names: Pos, Part and Qty with separator ; give Pos;Part;Qty,
    ''' with no trailing separator. It resets _LineCount and clears _SB after reading, so the next
    ''' line starts from an empty buffer. Returns Nothing when headers are disabled.
    ''' </summary>
    Private Function GetDataHeader(ByVal doOutputHeader As Boolean, ByVal elements As List(Of ITransferOptions.TransferField), ByVal fieldSepChar As String) As String
        _LineCount = 0
        If doOutputHeader Then
            Dim limit As Integer = elements.Count - 1
            For num = 0 To limit
                AddToOutputLine(elements(num).Name, fieldSepChar, num >= limit)
            Next
            GetDataHeader = _SB.ToString
            _SB = Nothing
        Else
            GetDataHeader = Nothing
        End If

    End Function

    ''' <summary>
    ''' Each call advances _LineCount and returns the field at that position, so callers reset
    ''' _LineCount to 0 before each record. With titles on, fields Part and Qty, values X1 and 2,
    ''' and separator =, successive calls return Part=X1, Qty=2, then Nothing. fieldList is indexed
    ''' by the same position, so it must follow dataList's order and be at least as long.
    ''' </summary>
    Private Function GetNextDataLine(ByVal fieldList As List(Of ITransferOptions.TransferField),
                                     ByVal dataList As List(Of ITransferOptions.TransferFieldData),
                                     ByVal doFieldHeader As Boolean,
                                     ByVal fieldSeparator As String) As String

        _LineCount += 1
        If _LineCount <= dataList.Count Then
            If doFieldHeader Then
                GetNextDataLine = fieldList(_LineCount - 1).Name & fieldSeparator & dataList(_LineCount - 1).OutValue
            Else
                GetNextDataLine = dataList(_LineCount - 1).OutValue
            End If
        Else
            GetNextDataLine = Nothing
        End If

    End Function

    ''' <summary>
    ''' Joins all OutValues with the separator; with DoTrailingSeparators the last value gets one
    ''' too, so a and b become a;b; instead of a;b. fieldList is not read here, and _SB is cleared
    ''' afterwards.
    ''' </summary>
    Private Function GetDataInOneLine(ByVal fieldList As List(Of ITransferOptions.TransferField),
                                      ByVal dataList As List(Of ITransferOptions.TransferFieldData),
                                      ByVal fieldSepChar As String) As String
        Dim limit As Integer = dataList.Count - 1
        For num = 0 To limit
            If _OutOptions.DoTrailingSeparators = False Then
                AddToOutputLine(dataList(num).OutValue, fieldSepChar, num >= limit)
            Else
                AddToOutputLine(dataList(num).OutValue, fieldSepChar, False)
            End If
        Next
        GetDataInOneLine = _SB.ToString
        _SB = Nothing
    End Function


    ''' <summary>
    ''' Shared by GetDataHeader and GetDataInOneLine through AddToOutputLine; it is created lazily
    ''' and set to Nothing once each line has been taken.
    ''' </summary>
    Private _SB As StringBuilder
    ''' <summary>
    ''' Position cursor for GetNextDataLine, reset by GetDataHeader and by the write loops before
    ''' each record.
    ''' </summary>
    Private _LineCount As Integer

    ''' <summary>
    ''' The separator parameter is a Char, so the String separators passed by callers are narrowed
    ''' to their first character. A value containing the separator has it replaced by a space, so
    ''' a;b becomes a b with separator ;, and the value cannot split into extra fields.
    ''' </summary>
    Private Sub AddToOutputLine(ByVal outValue As String, ByVal sep As Char, ByVal isLast As Boolean)
        If _SB Is Nothing Then
            _SB = New StringBuilder(2000)
        End If
        If outValue.Contains(sep) Then
            outValue = outValue.Replace(sep, " "c)
        End If

        _SB.Append(outValue)
        If isLast = False Then
            _SB.Append(sep)
        End If
    End Sub

    ''' <summary>
    ''' Accepts a pattern only when it has an extension starting with a dot, and derives the temp
    ''' pattern by swapping that extension for .temp. For example,
    ''' Nodes_{0}_{1}_{2:yyyyMMddHHmmss}.erp gives extension .erp and temp pattern
    ''' Nodes_{0}_{1}_{2:yyyyMMddHHmmss}.temp, while a pattern with no dot or ending in a bare dot
    ''' yields an empty extension and False.
    ''' </summary>
    Private Function ValidateNamePattern(ByVal namePattern As String, ByRef fileExtension As String, ByRef namePatternTemp As String) As Boolean
        'get file extension from pattern
        Try
            ' An exception here leaves fileExtension as passed in, which every caller initialises
            ' to an empty string, so the check below returns False.
            fileExtension = Path.GetExtension(namePattern)
        Catch ex As Exception
            'do nothing
        End Try
        namePatternTemp = ""
        If fileExtension = "" Or Not fileExtension.StartsWith(".") Then
            Return False
        End If
        If namePattern.EndsWith(fileExtension) Then
            Dim startName As String = namePattern.Substring(0, namePattern.Length - fileExtension.Length)
            namePatternTemp = startName & ".temp"
            Return True
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Logs only the modes that apply: the node mode unless output is all-in-one, and the BOM mode
    ''' unless output is node files only.
    ''' </summary>
    Private Sub ReportOutputOptions()
        logger.Info($"Output mode: {_OutOptions.OutputGeneralMode}")
        If _OutOptions.OutputGeneralMode <> ITransferOutputOptions.EOutputMode.AllInOneFile Then
            logger.Info($"Nodes  mode: {_OutOptions.OutputNodesMode}")

            If _OutOptions.OutputGeneralMode <> ITransferOutputOptions.EOutputMode.NodeFilesOnly Then
                logger.Info($"BOM    mode: {_OutOptions.OutputBomMode}")
            End If
        End If
    End Sub

#End Region


End Class
