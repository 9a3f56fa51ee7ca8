Imports System.IO
Imports System.Collections.Generic

Imports SolidEdgeAssembly_VALRETIA
Imports SolidEdgePart_VALRETIA
Imports SolidEdgeFramework_VALRETIA

Namespace SolidEdge.Model
''' <summary>
''' Holds one document of the assembly tree. SubDocNames and the four counters track how many
''' distinct and total child documents were passed to UpdateStatistics.
''' </summary>
Public Class OccurrenceDocumentInfo

    ''' <summary>
    ''' This leaves IsValid False and FileName, FullFileName and FileKey as Nothing.
    ''' </summary>
    Public Sub New()

        _SubDocNames = New List(Of String)()
        OccError = ""
        QuantityDescription = ""
        IsHardwarePart = False

        IsStructureElement = False
        IsStructuralFrameElement = False
        IsTubeElement = False
        IsPipeFittingElement = False
        IsPipeSegmentElement = False

        IsValid = False
    End Sub

    ''' <summary>
    ''' Constructor for an assembly OccurrenceDocumentInfo record when the occurrence info is not available.
    ''' This occurs with all top level documents.
    ''' </summary>
    ''' <param name="TopAsm"></param>

    Public Sub New(ByVal TopAsm As AssemblyDocument)

        _SubDocNames = New List(Of String)()
        OccError = ""
        QuantityDescription = ""
        IsHardwarePart = False

        IsStructureElement = False
        IsStructuralFrameElement = False
        IsTubeElement = False
        IsPipeFittingElement = False
        IsPipeSegmentElement = False

        IsAssembly = True
        HasNonGraphicQuantity = False
        IsWeldment = TopAsm.WeldmentAssembly

        ' A top-level document appears exactly once, so its counts start at one.
        TotalOccCount = 1 ' Only used for the top level occurrence
        TotalQuantityCount = 1 ' Only used for the top level occurrence
        TotalQuantityValue = 1.0 ' Only used for the top level occurrence

        ' Setup default values for valid document
        IsValid = True

        'Let's strip the member name from the full name
        FullFileName = FileNameWithoutMemberName(TopAsm.FullName)
        FileName = Path.GetFileName(FullFileName)
        ' For top-level documents the key is the full path with the member name already stripped.
        FileKey = FullFileName
        ' For an assembly, ChildrenCount is the number of direct occurrences. The part and sheet
        ' metal constructors set it to 0.
        _ChildrenCount = TopAsm.Occurrences.Count

        ' Assign Solid Edge Document, if required by configuration
        If CollectSEOccDocuments Then SEDocument = CType(TopAsm, SolidEdgeDocument)

    End Sub

    ''' <summary>
    ''' Constructor for a part OccurrenceDocumentInfo record when the occurrence info is not available.
    ''' This occurs with all top level documents.
    ''' </summary>
    ''' <param name="TopPart">SolidEdgePart_VALRETIA.PartDocument|SolidEdgePart_VALRETIA.SheetMetalDocument</param>
    Public Sub New(ByVal TopPart As PartDocument)

        _SubDocNames = New List(Of String)()
        OccError = ""
        QuantityDescription = ""
        IsHardwarePart = False

        IsStructureElement = False
        IsStructuralFrameElement = False
        IsTubeElement = False
        IsPipeFittingElement = False
        IsPipeSegmentElement = False

        IsAssembly = False
        IsWeldment = False
        HasNonGraphicQuantity = False

        TotalOccCount = 1 ' Only used for the top level occurrence
        TotalQuantityCount = 1 ' Only used for the top level occurrence
        TotalQuantityValue = 1.0 ' Only used for the top level occurrence

        ' Setup default values for valid document
        IsValid = True

        'Let's strip the member name from the full name
        FullFileName = FileNameWithoutMemberName(TopPart.FullName)
        FileName = Path.GetFileName(FullFileName)
        FileKey = FullFileName
        _ChildrenCount = 0

        ' Assign Solid Edge Document, if required by configuration
        If CollectSEOccDocuments Then SEDocument = CType(TopPart, SolidEdgeDocument)

    End Sub

    ''' <summary>
    ''' Constructor for a part OccurrenceDocumentInfo record when the occurrence info is not available.
    ''' This occurs with all top level documents.
    ''' </summary>
    ''' <param name="TopPart">SolidEdgePart_VALRETIA.PartDocument|SolidEdgePart_VALRETIA.SheetMetalDocument</param>
    Public Sub New(ByVal TopPart As SheetMetalDocument)

        _SubDocNames = New List(Of String)()
        OccError = ""
        QuantityDescription = ""
        IsHardwarePart = False

        IsStructureElement = False
        IsStructuralFrameElement = False
        IsTubeElement = False
        IsPipeFittingElement = False
        IsPipeSegmentElement = False

        IsAssembly = False
        IsWeldment = False
        HasNonGraphicQuantity = False

        TotalOccCount = 1 ' Only used for the top level occurrence
        TotalQuantityCount = 1 ' Only used for the top level occurrence
        TotalQuantityValue = 1.0 ' Only used for the top level occurrence

        ' Setup default values for valid document
        IsValid = True

        'Let's strip the member name from the full name
        FullFileName = FileNameWithoutMemberName(TopPart.FullName)
        FileName = Path.GetFileName(FullFileName)
        FileKey = FullFileName
        _ChildrenCount = 0

        ' Assign Solid Edge Document, if required by configuration
        If CollectSEOccDocuments Then SEDocument = CType(TopPart, SolidEdgeDocument)

    End Sub

    ''' <summary>
    ''' Constructor for an assembly OccurrenceDocumentInfo record where the occurrence information is available.
    ''' This occurs with all subdocuments and subassemblies (not used for subparts).
    ''' </summary>
    ''' <param name="ThisOcc">SolidEdgeAssembly_VALRETIA.Occurrence</param>
    Public Sub New(ByVal ThisOcc As SolidEdgeAssembly_VALRETIA.Occurrence, _
                   ByVal Level As Integer, ByVal occFileKey As String, ByVal seVersion As Integer)
        _SubDocNames = New List(Of String)()

        OccError = ""
        QuantityDescription = ""
        IsHardwarePart = False

        IsStructureElement = False
        IsStructuralFrameElement = False
        IsTubeElement = False
        IsPipeFittingElement = False
        IsPipeSegmentElement = False

        Try
            ' Stores the level as passed by the caller. Nothing here checks it.
            AsmLevelFirstFound = Level

            'Setup default values for valid document
            IsAssembly = ThisOcc.Subassembly

            ' FileName is passed ByRef as a property, so VB copies the Name set by GetFullFileName
            ' back into FileName after the call returns. The returned value goes to FullFileName,
            ' which is empty for internal components.
            FullFileName = GetFullFileName(ThisOcc, seVersion, FileName)
            FileKey = occFileKey

            ' Check for SubOccurrences
            Try
                ' If SubOccurrences is Nothing or throws, ChildrenCount stays at its default of 0.
                If ThisOcc.SubOccurrences IsNot Nothing Then _ChildrenCount = ThisOcc.SubOccurrences.Count
            Catch ex As Exception
            End Try

            ' Check for Internal Components
            If seVersion >= 221 Then
                ' Below version 221 this is never queried, so IsInternal stays False and internal
                ' components are treated as real files.
                IsInternal = ThisOcc.IsInternalComponent
            End If


            ' Non Graphic Occurrences do not take any space in the 3D model.
            IsNonGraphic = False
            ' Child records start their quantity and counts at zero, unlike top-level records,
            ' which start at one.
            HasNonGraphicQuantity = False
            TotalQuantityValue = 0.0

            IsNonGraphic = ThisOcc.IsNongraphic
            HasNonGraphicQuantity = ThisOcc.HasNongraphicQuantity
            TotalOccCount = 0
            TotalQuantityCount = 0

            ' Check if the occurrence has a parent body override from which we can determine structure type
            IsStructureElement = ThisOcc.HasBodyOverride And FullFileName = ""

            ' The IsStructureElement test above depends on FullFileName being empty.
            ' GetFullFileName leaves it empty for internal components and for body overrides whose
            ' file name cannot be read.
            IsStructuralFrameElement = ThisOcc.IsStructuralFrameItem

            ' Check if item is from a Tube Region, Do not care about internal or hardware status for this part selection
            IsTubeElement = ThisOcc.IsTube()

            ' Check if item is from a Pipe Fitting, Do not care about internal or hardware status for this part selection
            IsPipeFittingElement = ThisOcc.IsPipeFitting

            ' Check if item is from a Pipe Segment, Do not care about internal or hardware status for this part selection
            IsPipeSegmentElement = ThisOcc.IsPipeSegment

            ' A sheet metal part without a flange does not record the IsHardwarePart property which causes an error in Solid Edge
            IsHardwarePart = False
            ' Every error while reading the occurrence document is swallowed here. IsHardwarePart
            ' and IsWeldment then keep False, and the record still ends up valid.
            Try
                ' Internal Components are not real files and do not have any content  to check
                If IsInternal = False Then
                    If CollectSEOccDocuments Then
                        SEDocument = CType(ThisOcc.OccurrenceDocument, SolidEdgeDocument)
                    End If
                    ' The weldment flag always opens OccurrenceDocument for assemblies, whatever
                    ' CollectSEOccDocuments says.
                    If IsAssembly Then
                        ' Only an experiement, we should not open the file to check if it is a weldment, 
                        ' we could lock out an open document SolidEdgeLockEvents programming through events
                        IsWeldment = CType(ThisOcc.OccurrenceDocument, AssemblyDocument).WeldmentAssembly
                    ElseIf FullFileName <> "" And CollectSEOccDocuments And FollowOccurrences Then

                        ' The hardware flag is read only from SEDocument. It stays False unless
                        ' CollectSEOccDocuments and FollowOccurrences are both on and the file
                        ' name is not empty.
                        Dim p As PartDocument = TryCast(SEDocument, PartDocument)
                        If p IsNot Nothing Then
                            IsHardwarePart = p.HardwareFile
                        Else
                            Dim sp As SheetMetalDocument = TryCast(SEDocument, SheetMetalDocument)
                            If sp IsNot Nothing Then IsHardwarePart = sp.HardwareFile
                        End If
                    End If
                End If
            Catch
            End Try

            ' This line is reached only if nothing outside the inner Try blocks threw. Otherwise
            ' the record is marked invalid and the exception message is kept in OccError.
            IsValid = True
        Catch ex As Exception
            IsValid = False
            OccError = ex.Message
        End Try
    End Sub

    ''' <summary>
    ''' Constructor for a part OccurrenceDocumentInfo record where the subOccurrence information is available.
    ''' This occurs with all parts, it does capture the structured parts (multi-body parts)
    ''' </summary>
    ''' <param name="thisOcc">SolidEdgeAssembly_VALRETIA.SubOccurrence</param>
    Public Sub New(ByVal thisOcc As SolidEdgeAssembly_VALRETIA.SubOccurrence, _
                   ByVal level As Integer, ByVal occFileKey As String, ByVal seVersion As Integer)
        _SubDocNames = New List(Of String)()

        OccError = ""
        QuantityDescription = ""
        IsHardwarePart = False

        IsStructureElement = False
        IsStructuralFrameElement = False
        IsTubeElement = False
        IsPipeFittingElement = False
        IsPipeSegmentElement = False

        Try
            AsmLevelFirstFound = level

            'Setup default values for valid document
            IsAssembly = thisOcc.Subassembly

            FullFileName = GetFullFileName(thisOcc, seVersion, FileName)
            FileKey = occFileKey

            ' Check for SubOccurrences
            Try
                If thisOcc.SubOccurrences IsNot Nothing Then _ChildrenCount = thisOcc.SubOccurrences.Count
            Catch
            End Try

            ' Check for Internal Components
            If seVersion >= 221 Then
                IsInternal = thisOcc.IsInternalComponent
            End If

            ' Non Graphic Occurrences do not take any space in the 3D model.
            IsNonGraphic = False
            HasNonGraphicQuantity = False
            TotalQuantityValue = 0.0

            ' The graphic, frame, tube and pipe flags are read through ThisAsOccurrence, while the
            ' internal and body override flags come from the SubOccurrence itself.
            IsNonGraphic = thisOcc.ThisAsOccurrence.IsNongraphic
            HasNonGraphicQuantity = thisOcc.ThisAsOccurrence.HasNongraphicQuantity
            TotalOccCount = 0
            TotalQuantityCount = 0

            ' Check if the occurrence has a parent body override from which we can determine structure type
            IsStructureElement = thisOcc.HasBodyOverride And FullFileName = ""

            IsStructuralFrameElement = thisOcc.ThisAsOccurrence.IsStructuralFrameItem

            ' Check if item is from a Tube Region, Do not care about internal or hardware status for this part selection
            IsTubeElement = thisOcc.ThisAsOccurrence.IsTube()

            ' Check if item is from a Pipe Fitting, Do not care about internal or hardware status for this part selection
            IsPipeFittingElement = thisOcc.ThisAsOccurrence.IsPipeFitting

            ' Check if item is from a Pipe Segment, Do not care about internal or hardware status for this part selection
            IsPipeSegmentElement = thisOcc.ThisAsOccurrence.IsPipeSegment

            ' A sheet metal part without a flange does not record the IsHardwarePart property which causes an error in Solid Edge
            IsHardwarePart = False
            Try
                ' Internal Components are not real files and do not have any content  to check
                If IsInternal = False Then
                    If CollectSEOccDocuments Then
                        SEDocument = CType(thisOcc.SubOccurrenceDocument, SolidEdgeDocument)
                    End If
                    If IsAssembly Then
                        ' Only an experiement, we should not open the file to check if it is a weldment, 
                        ' we could lock out an open document SolidEdgeLockEvents programming through events
                        IsWeldment = CType(thisOcc.SubOccurrenceDocument, AssemblyDocument).WeldmentAssembly

                    ElseIf CollectSEOccDocuments Then
                        ' Unlike the Occurrence constructor, this branch needs only
                        ' CollectSEOccDocuments. It does not check FollowOccurrences or an empty
                        ' file name.
                        Dim p As PartDocument = TryCast(SEDocument, PartDocument)
                        If p IsNot Nothing Then
                            IsHardwarePart = p.HardwareFile
                        Else
                            Dim sp As SheetMetalDocument = TryCast(SEDocument, SheetMetalDocument)
                            IsHardwarePart = sp.HardwareFile
                        End If
                    End If
                End If
            Catch
            End Try

            IsValid = True
        Catch ex As Exception
            IsValid = False
            OccError = ex.Message
        End Try
    End Sub

    ''' <summary>
    ''' This setting is shared by all instances and is read inside the constructors, so it must be
    ''' set before any records are built.
    ''' </summary>
    Private Shared _CollectSEOccDocuments As Boolean = False

    Public Shared Property CollectSEOccDocuments() As Boolean
        Get
            Return _CollectSEOccDocuments
        End Get
        Set(ByVal value As Boolean)
            _CollectSEOccDocuments = value
        End Set
    End Property

    ''' <summary>
    ''' This setting is shared by all instances. It is read only by the Occurrence constructor,
    ''' where it gates the hardware check.
    ''' </summary>
    Private Shared _FollowOccurrences As Boolean = False

    Public Shared Property FollowOccurrences() As Boolean
        Get
            Return _FollowOccurrences
        End Get
        Set(ByVal value As Boolean)
            _FollowOccurrences = value
        End Set
    End Property

    ''' <summary>
    ''' The four count fields are changed only by UpdateStatistics and ResetStatistics, apart from
    ''' Friend or derived access.
    ''' </summary>
    Protected Friend _UniqueAsmOccCount As Integer = 0
    Public ReadOnly Property UniqueAsmOccCount() As Integer
        Get
            Return _UniqueAsmOccCount
        End Get
    End Property

    Protected Friend _UniqueLeafOccCount As Integer = 0
    Public ReadOnly Property UniqueLeafOccCount() As Integer
        Get
            Return _UniqueLeafOccCount
        End Get
    End Property

    Protected Friend _TotalAsmOccCount As Integer = 0
    Public ReadOnly Property TotalAsmOccCount() As Integer
        Get
            Return _TotalAsmOccCount
        End Get
    End Property

    Protected Friend _TotalLeafOccCount As Integer = 0
    Public ReadOnly Property TotalLeafOccCount() As Integer
        Get
            Return _TotalLeafOccCount
        End Get
    End Property

    Private _ChildrenCount As Integer

    Public ReadOnly Property ChildrenCount() As Integer
        Get
            Return _ChildrenCount
        End Get
    End Property

    'Keep track of documents that we already processed
    Private _SubDocNames As List(Of String)

    ''' <summary>
    ''' This returns the live list, not a copy. Anything added to it changes what UpdateStatistics
    ''' treats as already seen.
    ''' </summary>
    Public ReadOnly Property SubDocNames() As List(Of String)
        Get
            Return _SubDocNames
        End Get
    End Property

    Private _IsValid As Boolean

    Public Property IsValid() As Boolean
        Get
            Return _IsValid
        End Get
        Set(ByVal value As Boolean)
            _IsValid = value
        End Set
    End Property

    Private _OccError As String

    Public Property OccError() As String
        Get
            Return _OccError
        End Get
        Set(ByVal value As String)
            _OccError = value
        End Set
    End Property

    Private _FullFileName As String

    Public Property FullFileName() As String
        Get
            Return _FullFileName
        End Get
        Set(ByVal value As String)
            _FullFileName = value
        End Set
    End Property

    Private _FileName As String

    Public Property FileName() As String
        Get
            Return _FileName
        End Get
        Set(ByVal value As String)
            _FileName = value
        End Set
    End Property

    Private _FileKey As String

    Public Property FileKey() As String
        Get
            Return _FileKey
        End Get
        Set(ByVal value As String)
            _FileKey = value
        End Set
    End Property

    Private _TotalOccCount As Integer

    Public Property TotalOccCount() As Integer
        Get
            Return _TotalOccCount
        End Get
        Set(ByVal value As Integer)
            _TotalOccCount = value
        End Set
    End Property

    Private _TotalQuantityCount As Integer

    Public Property TotalQuantityCount() As Integer
        Get
            Return _TotalQuantityCount
        End Get
        Set(ByVal value As Integer)
            _TotalQuantityCount = value
        End Set
    End Property

    Private _TotalQuantityValue As Double

    Public Property TotalQuantityValue() As Double
        Get
            Return _TotalQuantityValue
        End Get
        Set(ByVal value As Double)
            _TotalQuantityValue = value
        End Set
    End Property

    Private _QuantityDescription As String

    Public Property QuantityDescription() As String
        Get
            Return _QuantityDescription
        End Get
        Set(ByVal value As String)
            _QuantityDescription = value
        End Set
    End Property

    Private _IsAssembly As Boolean

    Public Property IsAssembly() As Boolean
        Get
            Return _IsAssembly
        End Get
        Set(ByVal value As Boolean)
            _IsAssembly = value
        End Set
    End Property

    Private _IsWeldment As Boolean

    Public Property IsWeldment() As Boolean
        Get
            Return _IsWeldment
        End Get
        Set(ByVal value As Boolean)
            _IsWeldment = value
        End Set
    End Property

    Private _IsNonGraphic As Boolean

    Public Property IsNonGraphic() As Boolean
        Get
            Return _IsNonGraphic
        End Get
        Set(ByVal value As Boolean)
            _IsNonGraphic = value
        End Set
    End Property

    Private _IsInternal As Boolean

    Public Property IsInternal() As Boolean
        Get
            Return _IsInternal
        End Get
        Set(ByVal value As Boolean)
            _IsInternal = value
        End Set
    End Property

    Private _HasNonGraphicQuantity As Boolean

    Public Property HasNonGraphicQuantity() As Boolean
        Get
            Return _HasNonGraphicQuantity
        End Get
        Set(ByVal value As Boolean)
            _HasNonGraphicQuantity = value
        End Set
    End Property

    Private _AsmLevelFirstFound As Integer

    Public Property AsmLevelFirstFound() As Integer
        Get
            Return _AsmLevelFirstFound
        End Get
        Set(ByVal value As Integer)
            _AsmLevelFirstFound = value
        End Set
    End Property

    Private _IsHardwarePart As Boolean

    Public Property IsHardwarePart() As Boolean
        Get
            Return _IsHardwarePart
        End Get
        Set(ByVal value As Boolean)
            _IsHardwarePart = value
        End Set
    End Property

    Private _IsStructureElement As Boolean

    Public Property IsStructureElement() As Boolean
        Get
            Return _IsStructureElement
        End Get
        Set(ByVal value As Boolean)
            _IsStructureElement = value
        End Set
    End Property

    Private _IsStructuralFrameElement As Boolean

    Public Property IsStructuralFrameElement() As Boolean
        Get
            Return _IsStructuralFrameElement
        End Get
        Set(ByVal value As Boolean)
            _IsStructuralFrameElement = value
        End Set
    End Property

    Private _IsTubeElement As Boolean

    Public Property IsTubeElement() As Boolean
        Get
            Return _IsTubeElement
        End Get
        Set(ByVal value As Boolean)
            _IsTubeElement = value
        End Set
    End Property

    Private _IsPipeFittingElement As Boolean

    Public Property IsPipeFittingElement() As Boolean
        Get
            Return _IsPipeFittingElement
        End Get
        Set(ByVal value As Boolean)
            _IsPipeFittingElement = value
        End Set
    End Property

    Private _IsPipeSegmentElement As Boolean

    Public Property IsPipeSegmentElement() As Boolean
        Get
            Return _IsPipeSegmentElement
        End Get
        Set(ByVal value As Boolean)
            _IsPipeSegmentElement = value
        End Set
    End Property

    ''' <summary>
    ''' A Solid Edge Document Pointer is used during testing and debugging of the application.
    ''' We may want to disconnect this later.
    ''' We may not want this pointer to be part of debug code.
    ''' </summary>
    ''' <remarks></remarks>

    Private _SEDocument As SolidEdgeDocument

    Public Property SEDocument() As SolidEdgeDocument
        Get
            Return _SEDocument
        End Get
        Set(ByVal value As SolidEdgeDocument)
            _SEDocument = value
        End Set
    End Property

    ''' <summary>
    ''' Example outputs are "OccDoc: b.par, Total Count=4" and "OccDoc: b.par, Internal, Total
    ''' Count=2". QuantityDescription is appended directly after the quantity value with no
    ''' separator.
    ''' </summary>
    Public Overrides Function ToString() As String
        Dim occCountText As String
        If IsNonGraphic Then
            If HasNonGraphicQuantity Then
                occCountText = String.Format("Total Quantity={0}{1} ({2})", TotalQuantityValue, QuantityDescription, TotalOccCount)
            Else
                occCountText = String.Format("Non Graphic Quantity={0}", QuantityDescription)
            End If
        Else
            If IsInternal Then
                occCountText = String.Format("Internal, Total Count={0}", TotalOccCount)
            Else
                occCountText = String.Format("Total Count={0}", TotalOccCount)
            End If
        End If

        Return String.Format("OccDoc: {0}, {1}", FileName, occCountText)
    End Function

    ''' <summary>
    ''' SubDocNames is not cleared, so keys seen before a reset add only to the totals afterwards,
    ''' never to the unique counts.
    ''' </summary>
    Public Sub ResetStatistics()
        _UniqueAsmOccCount = 0
        _UniqueLeafOccCount = 0
        _TotalAsmOccCount = 0
        _TotalLeafOccCount = 0
    End Sub

    ''' <summary>
    ''' Uniqueness is decided by FileKey with a case-sensitive list lookup. Example: child keys A, A
    ''' and an assembly B give UniqueLeafOccCount 1, TotalLeafOccCount 2, UniqueAsmOccCount 1 and
    ''' TotalAsmOccCount 1.
    ''' </summary>
    Public Sub UpdateStatistics(ByVal ChildInfo As OccurrenceDocumentInfo)
        If _SubDocNames.Contains(ChildInfo.FileKey) Then
            If ChildInfo.IsAssembly Then
                _TotalAsmOccCount += 1
            Else
                _TotalLeafOccCount += 1
            End If
        Else
            _SubDocNames.Add(ChildInfo.FileKey)
            If ChildInfo.IsAssembly Then
                _UniqueAsmOccCount += 1
                _TotalAsmOccCount += 1
            Else
                _UniqueLeafOccCount += 1
                _TotalLeafOccCount += 1
            End If
        End If
    End Sub

    ''' <summary>
    ''' The key is chosen in this order. An internal component uses its file name, or else the
    ''' parent path plus "/" plus the component name. A body override uses its file name, or else
    ''' the parent path plus "/" plus the occurrence name without its index. Otherwise the file name
    ''' is used, with the member name stripped only for subassemblies. The first two cases are
    ''' checked only when seVersion is 221 or higher.
    ''' </summary>
    Public Shared Function GetFileKey(ByVal Occ As Occurrence, ByVal parent As OccurrenceNodeInfo, ByVal seVersion As Integer) As String
        Dim fileKey As String = ""

        If seVersion >= 221 Then

            ' If OccurrenceFileName returns an empty string without throwing, the key is still
            ' empty. The body override check and the plain file name below then get their turn.
            If Occ.IsInternalComponent Then
                Try
                    fileKey = Occ.OccurrenceFileName
                Catch ex As Exception
                    fileKey = parent.OccurrencePath & "/" & Occ.InternalComponent.Name
                End Try
            End If

            If fileKey = "" AndAlso Occ.HasBodyOverride Then

                Try
                    fileKey = Occ.OccurrenceFileName
                Catch ex As Exception
                    fileKey = parent.OccurrencePath & "/" & RemoveOccNameIndex(Occ.Name)
                End Try
            End If

        End If

        If fileKey = "" Then
            If Occ.Subassembly Then
                fileKey = FileNameWithoutMemberName(Occ.OccurrenceFileName)
            Else

                fileKey = Occ.OccurrenceFileName
            End If
        End If

        Return fileKey
    End Function

    Public Shared Function GetFileKey(ByVal SubOcc As SubOccurrence, ByVal parent As OccurrenceNodeInfo, ByVal seVersion As Integer) As String
        Dim fileKey As String = ""

        If seVersion >= 221 Then

            If SubOcc.IsInternalComponent Then
                Try
                    fileKey = SubOcc.SubOccurrenceFileName
                Catch ex As Exception
                    fileKey = parent.OccurrencePath & "/" & SubOcc.InternalComponent.Name
                End Try
            End If

            If fileKey = "" AndAlso SubOcc.HasBodyOverride Then

                Try
                    fileKey = SubOcc.SubOccurrenceFileName
                Catch ex As Exception
                    fileKey = parent.OccurrencePath & "/" & RemoveOccNameIndex(SubOcc.Name)
                End Try
            End If

        End If

        If fileKey = "" Then
            If SubOcc.Subassembly Then
                fileKey = FileNameWithoutMemberName(SubOcc.SubOccurrenceFileName)
            Else

                fileKey = SubOcc.SubOccurrenceFileName
            End If
        End If

        Return fileKey
    End Function

    ''' <summary>
    ''' Name receives the display name. The return value is empty for internal components and for
    ''' body overrides whose file name cannot be read.
    ''' </summary>
    Public Shared Function GetFullFileName(ByVal Occ As Occurrence, ByVal seVersion As Integer, ByRef Name As String) As String
        Dim fullFileName As String = ""
        Name = ""

        If seVersion >= 221 Then

            If Occ.IsInternalComponent Then
                ' This overload uses InternalComponent.Name, while the SubOccurrence overload uses
                ' the occurrence name without its index.
                Name = Occ.InternalComponent.Name
            End If

            If Name = "" AndAlso Occ.HasBodyOverride Then

                Try
                    fullFileName = Occ.OccurrenceFileName
                    Name = RemoveOccNameIndex(Occ.Name)
                Catch ex As Exception
                    fullFileName = ""
                    Name = RemoveOccNameIndex(Occ.Name)
                End Try
            End If

        End If

        If Name = "" Then

            If Occ.Subassembly Then
                fullFileName = FileNameWithoutMemberName(Occ.OccurrenceFileName)
            Else

                fullFileName = Occ.OccurrenceFileName
            End If

            ' Takes everything after the last backslash, e.g. "C:\a\b.asm" gives "b.asm". With no
            ' backslash, LastIndexOf returns -1 and the whole string is kept.
            Name = fullFileName.Substring(fullFileName.LastIndexOf("\") + 1)

        End If

        Return fullFileName
    End Function

    Public Shared Function GetFullFileName(ByVal SubOcc As SubOccurrence, ByVal seVersion As Integer, ByRef Name As String) As String
        Dim fullFileName As String = ""
        Name = ""

        If seVersion >= 221 Then

            If SubOcc.IsInternalComponent Then
                Name = RemoveOccNameIndex(SubOcc.Name)
            End If

            If Name = "" AndAlso SubOcc.HasBodyOverride Then

                Try
                    fullFileName = SubOcc.SubOccurrenceFileName
                    Name = RemoveOccNameIndex(SubOcc.Name)
                Catch ex As Exception
                    ' The assignment above threw, so fullFileName is still empty here.
                    Name = RemoveOccNameIndex(SubOcc.Name)
                End Try
            End If

        End If

        If Name = "" Then

            If SubOcc.Subassembly Then
                fullFileName = FileNameWithoutMemberName(SubOcc.SubOccurrenceFileName)
            Else

                fullFileName = SubOcc.SubOccurrenceFileName
            End If

            Name = fullFileName.Substring(fullFileName.LastIndexOf("\") + 1)

        End If

        Return fullFileName
    End Function

    ''' <summary>
    ''' Cuts at the first colon, e.g. "Bracket:2" gives "Bracket". A name without a colon is
    ''' returned unchanged.
    ''' </summary>
    Private Shared Function RemoveOccNameIndex(ByVal occName As String) As String
        If occName.Contains(":") Then
            RemoveOccNameIndex = occName.Substring(0, occName.IndexOf(":"))
        Else
            RemoveOccNameIndex = occName
        End If
    End Function

    ''' <summary>
    ''' Cuts at the last "!", e.g. "C:\x\a.asm!m1" gives "C:\x\a.asm". A name without "!" is
    ''' returned unchanged.
    ''' </summary>
    Public Shared Function FileNameWithoutMemberName(ByVal RawName As String) As String
        If RawName.Contains("!") Then
            Dim delimiterChar As Integer = RawName.LastIndexOf("!"c)
            FileNameWithoutMemberName = RawName.Substring(0, delimiterChar)
        Else
            FileNameWithoutMemberName = RawName
        End If

    End Function

End Class
End Namespace
