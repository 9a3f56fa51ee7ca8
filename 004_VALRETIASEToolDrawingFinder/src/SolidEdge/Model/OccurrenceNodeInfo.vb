' Models one node of a Solid Edge assembly occurrence tree and collects counts, quantities,
' display flags, position numbers and selected custom property values for the reports built from
' that tree. A level-0 node comes from a document alone. Child nodes come from an Occurrence or a
' SubOccurrence, and each takes its path from the parent's path plus "/" and its own name. The
' shared mode flags and UserOccNames decide what the constructors read and how AddQuantity merges
' nodes, so they must be set before any nodes are built and left unchanged while repeated nodes
' are merged. GetOccObject walks a stored path back to the live occurrence object. OccUserProperty
' reads the name, description and behavior of an assembly property.
Imports VALRETIA.SearchHelper.TcBase.Document

Namespace SolidEdge.Model

 Public Class OccurrenceNodeInfo

    ''' <summary>
    ''' These shared flags apply to every instance. Constructors read them once when a node is
    ''' built, and AddQuantity reads ModeEnableOccUserQuantity again when nodes are merged.
    ''' </summary>
    Private Shared _ModeEnablePositionNumbers As Boolean

    Public Shared Property ModeEnablePositionNumbers() As Boolean
        Get
            Return _ModeEnablePositionNumbers
        End Get
        Set(ByVal value As Boolean)
            _ModeEnablePositionNumbers = value
        End Set
    End Property

    Private Shared _ModeEnableOccUserProperties As Boolean = False

    Public Shared Property ModeEnableOccUserProperties() As Boolean
        Get
            Return _ModeEnableOccUserProperties
        End Get
        Set(ByVal value As Boolean)
            _ModeEnableOccUserProperties = value
        End Set
    End Property

    Private Shared _ModeEnableOccUserQuantity As Boolean = False

    Friend Shared Property ModeEnableOccUserQuantity() As Boolean
        Get
            Return _ModeEnableOccUserQuantity
        End Get
        Set(ByVal value As Boolean)
            _ModeEnableOccUserQuantity = value
        End Set
    End Property


    ''' <summary>
    ''' Names of the occurrence custom properties to copy into each node's UserOccValues. They are
    ''' read only when ModeEnableOccUserProperties is on. The setter replaces the shared list for
    ''' all later nodes.
    ''' </summary>
    Private Shared _UserOccNames As List(Of String) = New List(Of String)()

    Friend Shared Property UserOccNames() As List(Of String)
        Get
            Return _UserOccNames
        End Get
        Set(ByVal value As List(Of String))
            _UserOccNames = value
        End Set
    End Property

    ''' <summary>
    ''' Copied from the document at construction time. It is not kept in step with the Children
    ''' dictionary.
    ''' </summary>
    Private _ChildrenCount As Integer
    Public ReadOnly Property ChildrenCount() As Integer
        Get
            Return _ChildrenCount
        End Get
    End Property

    ''' <summary>
    ''' Built from the hash of the document's FileKey. Every node that references the same file
    ''' therefore gets the same Key, whatever its occurrence path.
    ''' </summary>
    Public ReadOnly Property Key() As String
        Get
            Return _OccDocInfo.FileKey.GetHashCode().ToString()
        End Get
    End Property

    ''' <summary>
    ''' Starts at 1 in every constructor and grows only through AddOccCount.
    ''' </summary>
    Private _OccCount As Integer

    Public ReadOnly Property OccurrenceCount() As Integer
        Get
            Return _OccCount
        End Get
    End Property

    ''' <summary>
    ''' Nothing in this class adds to these child collections. Clone shares the same instances with
    ''' the copy.
    ''' </summary>
    Private _Children As Dictionary(Of String, OccurrenceNodeInfo) = New Dictionary(Of String, OccurrenceNodeInfo)()

    Public Property Children() As Dictionary(Of String, OccurrenceNodeInfo)
        Get
            Return _Children
        End Get
        Set(ByVal value As Dictionary(Of String, OccurrenceNodeInfo))
            _Children = value
        End Set
    End Property

    Private _AssemblyChildren As List(Of OccurrenceNodeInfo) = New List(Of OccurrenceNodeInfo)()

    Public Property AssemblyChildren() As List(Of OccurrenceNodeInfo)
        Get
            Return _AssemblyChildren
        End Get
        Set(ByVal value As List(Of OccurrenceNodeInfo))
            _AssemblyChildren = value
        End Set
    End Property

    Private _ExcludedChildren As List(Of OccurrenceNodeInfo) = New List(Of OccurrenceNodeInfo)()

    Public Property ExcludedChildren() As List(Of OccurrenceNodeInfo)
        Get
            Return _ExcludedChildren
        End Get
        Set(ByVal value As List(Of OccurrenceNodeInfo))
            _ExcludedChildren = value
        End Set
    End Property

    Private _Parent As OccurrenceNodeInfo = Nothing

    Public Property Parent() As OccurrenceNodeInfo
        Get
            Return _Parent
        End Get
        Set(ByVal value As OccurrenceNodeInfo)
            _Parent = value
        End Set
    End Property

    Private _Visible As Boolean

    Public Property Visible() As Boolean
        Get
            Return _Visible
        End Get
        Set(ByVal value As Boolean)
            _Visible = value
        End Set
    End Property

    Private _OccDocInfo As OccurrenceDocumentInfo = Nothing

    Public ReadOnly Property OccurrenceDocument() As OccurrenceDocumentInfo
        Get
            Return _OccDocInfo
        End Get
    End Property

    Private _OccName As String

    Public ReadOnly Property Name() As String
        Get
            Return _OccName
        End Get
    End Property

    Private _IsAssembly As Boolean = False

    Public ReadOnly Property IsAssembly() As Boolean
        Get
            Return _IsAssembly
        End Get
    End Property

    Private _AsmLevel As Integer = 0

    Public ReadOnly Property AsmLevel() As Integer
        Get
            Return _AsmLevel
        End Get
    End Property

    ''' <summary>
    ''' Slash-separated occurrence names from the top level down, such as "/Sub:1/Part:2". It is
    ''' empty for the level-0 node.
    ''' </summary>
    Private _OccPath As String = ""

    Public ReadOnly Property OccurrencePath() As String
        Get
            Return _OccPath
        End Get
    End Property

    ''' <summary>
    ''' These flags default to True, so a level-0 node, which has no occurrence to read, counts as
    ''' included and shown everywhere.
    ''' </summary>
    Private _IncludeInBom As Boolean = True

    Public ReadOnly Property IncludeInBom() As Boolean
        Get
            Return _IncludeInBom
        End Get
    End Property

    Private _ShowHigherLevel As Boolean = True

    Public ReadOnly Property ShowHigherLevel() As Boolean
        Get
            Return _ShowHigherLevel
        End Get
    End Property

    Private _DraftShowAsReference As Boolean = False

    Public ReadOnly Property DraftShowAsReference() As Boolean
        Get
            Return _DraftShowAsReference
        End Get
    End Property

    Private _DraftShowInViews As Boolean = True

    Public ReadOnly Property DraftShowInViews() As Boolean
        Get
            Return _DraftShowInViews
        End Get
    End Property

    Private _IncludeInPhysical As Boolean = True

    Public ReadOnly Property IncludeInPhysical() As Boolean
        Get
            Return _IncludeInPhysical
        End Get
    End Property

    Private _IncludeInInterference As Boolean = True

    Public ReadOnly Property IncludeInInterference() As Boolean
        Get
            Return _IncludeInInterference
        End Get
    End Property

    Private _IsSelectable As Boolean = True

    Public ReadOnly Property IsSelectable() As Boolean
        Get
            Return _IsSelectable
        End Get
    End Property

    Private _UserProps As Dictionary(Of String, String)

    Public ReadOnly Property UserOccValues() As System.Collections.Generic.Dictionary(Of String, String)
        Get
            Return _UserProps
        End Get
    End Property

    ''' <summary>
    ''' Set to 1 when user quantities are off. When they are on, it comes from the occurrence's
    ''' Quantity, or is 0 for non-graphic items. It also stays 0 when the document is missing or
    ''' invalid.
    ''' </summary>
    Private _QuantityCount As Integer

    Public ReadOnly Property QuantityCount() As Integer
        Get
            Return _QuantityCount
        End Get
    End Property

    Private _QuantityNonGraphic As Boolean = False

    Public ReadOnly Property QuantityNonGraphic() As Boolean
        Get
            Return _QuantityNonGraphic
        End Get
    End Property

    Private _QuantityDescription As String = ""

    Public ReadOnly Property QuantityDescription() As String
        Get
            Return _QuantityDescription
        End Get
    End Property

    Private _QuantityValue As Double = 0

    Public Property QuantityValue() As Double
        Get
            ' A count of 0 marks a non-graphic item, or a node whose document was invalid, so the
            ' stored decimal value is returned instead. For example, a count of 3 returns 3.0, and
            ' a count of 0 with a stored 2.5 returns 2.5.
            If Me.QuantityCount = 0 Then
                Return _QuantityValue
            Else
                Return CDbl(_QuantityCount)
            End If

        End Get
        Set(ByVal value As Double)
            ' Assigning adds the value to the stored non-graphic quantity instead of replacing it.
            _QuantityValue += value
        End Set
    End Property

    ''' <summary>
    ''' Stays 0 unless position numbers are enabled and the item number could be read.
    ''' </summary>
    Private _PositionNumber As Integer
    Public ReadOnly Property PositionNumber() As Integer
        Get
            Return _PositionNumber
        End Get
    End Property


    ''' <summary>
    ''' Used directly only for the level-0 node. Both occurrence constructors chain to it first,
    ''' then overwrite the name and path fields.
    ''' </summary>
    Public Sub New(OccDoc As OccurrenceDocumentInfo, Level As Integer, OccPath As String)
        _OccDocInfo = OccDoc
        _AsmLevel = Level
        _OccPath = OccPath
        ' OccDoc is dereferenced here with no check, so every constructor needs a non-null
        ' document.
        _ChildrenCount = OccDoc.ChildrenCount
        _OccCount = 1
        _IsAssembly = OccDoc.IsAssembly
        ' At level 0, the file name serves as the node name and the path is cleared. Child paths
        ' then start with "/".
        If Level = 0 Then
            _OccName = OccDoc.FileName
            _OccPath = ""
        End If
        _UserProps = New Dictionary(Of String, String)()
    End Sub

    Public Sub New(thisOcc As SolidEdgeAssembly_VALRETIA.Occurrence, occDoc As OccurrenceDocumentInfo, level As Integer, parent As OccurrenceNodeInfo)
        ' The child's path is the parent's path plus "/" plus this name. Under a root with an
        ' empty path, "Part:1" becomes "/Part:1".
        Me.New(occDoc, level, parent.OccurrencePath & "/" & thisOcc.Name)

        _OccName = thisOcc.Name
        Me.Visible = thisOcc.Visible
        _OccPath = OccurrencePath
        _Parent = parent

        ' With an invalid document, the quantity fields keep their defaults: count 0, value 0,
        ' empty description.
        If (occDoc IsNot Nothing) AndAlso occDoc.IsValid Then
            If ModeEnableOccUserQuantity Then
                If occDoc.IsNonGraphic Then
                    ' A count of 0 makes QuantityValue return the non-graphic value read below. If
                    ' reading the occurrence fails, the value is 0 and the description may be left
                    ' empty.
                    _QuantityCount = 0

                    Try
                        _QuantityNonGraphic = True

                        If occDoc.HasNonGraphicQuantity Then
                            _QuantityValue = CDbl(thisOcc.NongraphicQuantity)
                            _QuantityDescription = thisOcc.NongraphicDescription
                        Else
                            _QuantityDescription = thisOcc.NongraphicDescription
                        End If
                    Catch e As Exception

                    End Try
                Else
                    ' Graphic items with user quantities take the per-occurrence Quantity, which
                    ' AddQuantity later sums.
                    Me._QuantityCount = thisOcc.Quantity
                End If
            Else
                ' With user quantities off, each occurrence counts as one piece.
                Me._QuantityCount = 1
            End If
        End If


        ' ----------------------------
        ' Position Number
        ' ----------------------------
        _PositionNumber = 0
        ' If reading ItemNumber throws, the exception is swallowed and the position stays 0.
        If ModeEnablePositionNumbers Then
            Try
                _PositionNumber = thisOcc.ItemNumber
            Catch e As Exception

            End Try
        End If
        ' ----------------------------
        ' Bom hierarchy properties
        _IncludeInBom = thisOcc.IncludeInBom
        _ShowHigherLevel = thisOcc.DisplayInSubAssembly
        ' Draft hierarchy properties
        _DraftShowAsReference = thisOcc.DisplayAsReference
        _DraftShowInViews = thisOcc.DisplayInDrawings
        ' Physical properties usage
        _IncludeInPhysical = thisOcc.IncludeInPhysicalProperties
        ' Interference check usage
        _IncludeInInterference = thisOcc.IncludeInInterference
        ' Selectable
        _IsSelectable = thisOcc.Locatable

        ' ---------------------------
        ' Custom propoerties
        ' ---------------------------
        If ModeEnableOccUserProperties Then
            ' Each name is read separately, so a failure on one property does not stop the others.
            ' A duplicate name in UserOccNames makes Add throw inside the Try, and the first value
            ' is kept.
            For Each sUserPropName As String In OccurrenceNodeInfo._UserOccNames
                Try
                    Dim sValue As String = ""
                    sValue = thisOcc.CustomPropertyValue(sUserPropName)

                    ' A null value is skipped, and so is a value equal to the property name
                    ' itself.
                    If sValue IsNot Nothing AndAlso (sValue <> sUserPropName) Then
                        _UserProps.Add(sUserPropName, sValue)
                    End If

                Catch ex As Exception
                End Try
            Next
        End If


    End Sub

    ''' <summary>
    ''' Mirrors the Occurrence constructor for a SubOccurrence. Quantities come from its
    ''' ThisAsOccurrence view, and no custom properties are read here, so UserOccValues stays empty
    ''' for these nodes.
    ''' </summary>
    Public Sub New(thisSubOcc As SolidEdgeAssembly_VALRETIA.SubOccurrence, _
                   occDoc As OccurrenceDocumentInfo, _
                   level As Integer, _
                   parent As OccurrenceNodeInfo)

        Me.New(occDoc, level, parent.OccurrencePath & "/" & thisSubOcc.Name)

        _OccName = thisSubOcc.Name
        Me.Visible = thisSubOcc.Visible
        _OccPath = OccurrencePath
        _Parent = parent

        If (occDoc IsNot Nothing) AndAlso occDoc.IsValid Then
            If ModeEnableOccUserQuantity Then
                If occDoc.IsNonGraphic Then
                    _QuantityCount = 0

                    Try
                        _QuantityNonGraphic = True

                        If occDoc.HasNonGraphicQuantity Then
                            _QuantityValue = CDbl(thisSubOcc.ThisAsOccurrence.NongraphicQuantity)
                            _QuantityDescription = thisSubOcc.ThisAsOccurrence.NongraphicDescription
                        Else
                            _QuantityDescription = thisSubOcc.ThisAsOccurrence.NongraphicDescription
                        End If
                    Catch e As Exception

                    End Try
                Else
                    Me._QuantityCount = thisSubOcc.ThisAsOccurrence.Quantity
                End If
            Else
                Me._QuantityCount = 1
            End If
        End If

        ' ----------------------------
        ' Bom hierarchy properties
        _IncludeInBom = Not thisSubOcc.ExcludeFromReports
        ' The SubOccurrence flags are named as exclusions, so they are negated. That gives these
        ' fields the same meaning as in the Occurrence constructor: True means included or shown.
        _ShowHigherLevel = Not thisSubOcc.HideInSubassembly
        ' Draft hierarchy properties
        _DraftShowAsReference = thisSubOcc.DisplayAsDraftReference
        _DraftShowInViews = Not thisSubOcc.HideInDrawing
        ' Physical properties usage
        _IncludeInPhysical = Not thisSubOcc.ExcludeFromPhysicalProperties
        ' Interference check usage
        _IncludeInInterference = Not thisSubOcc.ExcludeFromInterference
        ' Selectable
        _IsSelectable = thisSubOcc.Locatable

        ' ----------------------------
        ' Position Number
        ' ----------------------------
        If OccurrenceNodeInfo.ModeEnablePositionNumbers Then
            ' Unlike the Occurrence constructor, the position number is reset only when the mode
            ' is on. It is otherwise 0 by field default anyway.
            Me._PositionNumber = 0
            Try
                _PositionNumber = thisSubOcc.ItemNumber
            Catch e As Exception

            End Try
        End If
        ' ----------------------------


    End Sub

    ''' <summary>
    ''' MemberwiseClone makes a shallow copy. Children, AssemblyChildren, ExcludedChildren,
    ''' UserOccValues and Parent are shared between the copy and the original.
    ''' </summary>
    Public Function Clone() As OccurrenceNodeInfo
        Return Me.MemberwiseClone()
    End Function

    ''' <summary>
    ''' Called when another occurrence of the same item is merged into this node. The count starts
    ''' at 1.
    ''' </summary>
    Public Sub AddOccCount()
        Me._OccCount += 1
    End Sub

    ''' <summary>
    ''' Merges the quantity of a repeated node into this one, following the same rules the
    ''' constructors used.
    ''' </summary>
    Public Sub AddQuantity(NextOcc As OccurrenceNodeInfo)
        If OccurrenceNodeInfo.ModeEnableOccUserQuantity Then
            If Me.OccurrenceDocument.IsNonGraphic Then
                If Me.OccurrenceDocument.HasNonGraphicQuantity Then
                    ' Non-graphic items with a quantity add up their decimal values. Non-graphic
                    ' items without one add nothing.
                    Me._QuantityValue += NextOcc.QuantityValue
                End If
            Else
                ' Graphic items add up their per-occurrence Quantity. For example, nodes with 2
                ' and 3 give 5.
                Me._QuantityCount += NextOcc.QuantityCount
            End If
        Else
            ' With user quantities off, each merged node adds one piece, matching the
            ' constructor's count of 1.
            Me._QuantityCount += 1
        End If
    End Sub

    ''' <summary>
    ''' Liefert das Occurrence Objekt
    ''' </summary>
    Public Function GetOccObject(AsmDoc As SolidEdgeAssembly_VALRETIA.AssemblyDocument) As Object

        ' The first path segment names a top-level occurrence. Any remaining segments are resolved
        ' through SubOccurrences, one level per recursive call.
        Dim sThisOccName As String = ""
        Dim sFullPath As String = Me._OccPath

        ' For "/Sub:1/Part:2", this returns "Sub:1" and leaves "/Part:2" in sThisOccName.
        Dim sNextLevelPath = Me.SplitRefPath(sFullPath, sThisOccName)

        Dim oOccsFirst As SolidEdgeAssembly_VALRETIA.Occurrences = Nothing
        Dim oFirstOcc As SolidEdgeAssembly_VALRETIA.Occurrence = Nothing

        Try
            oOccsFirst = AsmDoc.Occurrences
            oFirstOcc = Me.GetOcc(oOccsFirst, sNextLevelPath)

            ' An empty remainder means the path has a single segment, so the top-level occurrence
            ' itself is returned.
            If sThisOccName = "" Then
                Return oFirstOcc
            Else
                Return Me.GetSubOccByPath(oFirstOcc, sThisOccName)
            End If

        Catch ex As Exception
            ' When a call throws, the last object found so far is returned, which can be Nothing
            ' or an occurrence above the requested one.
            Return oFirstOcc
        End Try
    End Function

    ''' <summary>
    ''' Resolves the first segment of RefPath among the SubOccurrences of a top-level Occurrence. It
    ''' then hands the rest to the SubOccurrence overload.
    ''' </summary>
    Private Function GetSubOccByPath(Occ As SolidEdgeAssembly_VALRETIA.Occurrence, _
                                     RefPath As String) As SolidEdgeAssembly_VALRETIA.SubOccurrence
        Dim sThisOccName As String = ""
        Dim sFullPath As String = RefPath

        Dim sNextLevelPath = Me.SplitRefPath(sFullPath, sThisOccName)

        Dim oSubOccs As SolidEdgeAssembly_VALRETIA.SubOccurrences = Nothing
        Dim oFirstSubOcc As SolidEdgeAssembly_VALRETIA.SubOccurrence = Nothing

        Try
            oSubOccs = Occ.SubOccurrences

            ' If no name matches, oFirstSubOcc is Nothing. The next recursive call then throws,
            ' its Catch returns that Nothing, and the whole lookup yields Nothing.
            oFirstSubOcc = Me.GetSubOcc(oSubOccs, sNextLevelPath)

            If sThisOccName = "" Then
                Return oFirstSubOcc
            Else
                ' oFirstSubOcc is typed as SubOccurrence, so this call goes to the SubOccurrence
                ' overload below.
                Return Me.GetSubOccByPath(oFirstSubOcc, sThisOccName)
            End If

        Catch ex As Exception
            Return oFirstSubOcc
        End Try
    End Function

    ''' <summary>
    ''' Takes one path segment per call until the remainder is empty. The last SubOccurrence found
    ''' is the result.
    ''' </summary>
    Private Function GetSubOccByPath(SubOcc As SolidEdgeAssembly_VALRETIA.SubOccurrence, RefPath As String) As SolidEdgeAssembly_VALRETIA.SubOccurrence

        Dim sThisOccName As String = ""

        Dim oSubOccs As SolidEdgeAssembly_VALRETIA.SubOccurrences = Nothing
        Dim oFirstSubOcc As SolidEdgeAssembly_VALRETIA.SubOccurrence = Nothing

        Try
            oSubOccs = SubOcc.SubOccurrences

            oFirstSubOcc = Me.GetSubOcc(oSubOccs, SplitRefPath(RefPath, sThisOccName))

            If sThisOccName = "" Then
                Return oFirstSubOcc
            Else
                Return Me.GetSubOccByPath(oFirstSubOcc, sThisOccName)
            End If

        Catch ex As Exception
            Return oFirstSubOcc
        End Try
    End Function

    ''' <summary>
    ''' Splits off the first segment of a path that starts with "/". For "/AB/C", firstIndex is 1
    ''' and indexSlash is 3. The value becomes Substring(1, 2), which is "AB", and refPathNew
    ''' becomes "/C". The remainder keeps its leading slash for the next call.
    ''' </summary>
    Private Function SplitRefPath(refPath As String, ByRef refPathNew As String) As String

        Dim firstIndex As Integer = 0
        refPathNew = ""
        If refPath.StartsWith("/") Then
            firstIndex = 1
        End If

        ' The search starts after the leading slash, so that slash is not found as the separator.
        Dim indexSlash As Integer = refPath.IndexOf("/"c, firstIndex)
        Dim firstValue As String
        If indexSlash > 0 Then
            refPathNew = refPath.Substring(indexSlash)
            firstValue = refPath.Substring(firstIndex, indexSlash - 1)
        Else
            ' On the last segment, such as "/C", no further slash is found, so the value is "C"
            ' and refPathNew stays empty.
            firstValue = refPath.Substring(firstIndex)
        End If


        Return firstValue
    End Function

    ''' <summary>
    ''' A linear search that returns the first occurrence whose name matches exactly, or Nothing if
    ''' none does.
    ''' </summary>
    Private Function GetOcc(Occs As SolidEdgeAssembly_VALRETIA.Occurrences, OccName As String) As SolidEdgeAssembly_VALRETIA.Occurrence
        For Each Occ As SolidEdgeAssembly_VALRETIA.Occurrence In Occs
            If Occ.Name = OccName Then
                Return Occ
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' The same exact-name, first-match search over sub-occurrences. It returns Nothing when
    ''' nothing matches.
    ''' </summary>
    Private Function GetSubOcc(Occs As SolidEdgeAssembly_VALRETIA.SubOccurrences, OccName As String) As SolidEdgeAssembly_VALRETIA.SubOccurrence

        For Each occSub As SolidEdgeAssembly_VALRETIA.SubOccurrence In Occs
            If occSub.Name = OccName Then
                Return occSub
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Builds a debug label. A node at level 2 named "Bolt:1" with 3 occurrences and a count of 6
    ''' gives "L2-&gt;Bolt:1(#=3, Q=6)".
    ''' </summary>
    Public Overrides Function ToString() As String
        Dim sQuantity As String

        If Me.QuantityNonGraphic Then
            If Me.OccurrenceDocument.HasNonGraphicQuantity Then
                sQuantity = String.Format("QNG={0}{1}", Me.QuantityValue, Me.QuantityDescription)
            Else
                sQuantity = String.Format("NG='{0}'", Me.QuantityDescription)
            End If
        Else
            sQuantity = String.Format("Q={0}", Me.QuantityCount)
        End If

        ' Non-graphic nodes show "QNG=" followed by the value and description, or
        ' "NG='description'" when the item has no quantity.
        Return "L" & Me.AsmLevel.ToString & "->" & _OccName & "(#=" & Me.OccurrenceCount.ToString & ", " & sQuantity & ")"
    End Function
 End Class


    ''' <summary>
    ''' Holds the name, description and behavior read from one assembly property.
    ''' </summary>
    Public Class OccUserProperty

        Private _Name As String
        Private _Behavior As String
        Private _Description As String

        Public Property Name() As String
            Get
                Return _Name
            End Get
            Set(ByVal value As String)
                _Name = value
            End Set
        End Property

        Public Property Behavior() As String
            Get
                Return _Behavior
            End Get
            Set(ByVal value As String)
                _Behavior = value
            End Set
        End Property

        Public Property Description() As String
            Get
                Return _Description
            End Get
            Set(ByVal value As String)
                _Description = value
            End Set
        End Property


        ''' <summary>
        ''' Fills the three fields from the property's items. A field whose item is absent stays
        ''' Nothing.
        ''' </summary>
        Public Sub New(SEAProp As SolidEdgeAssembly_VALRETIA.AssemblyProperty)

            Dim iCount As Integer = SEAProp.Count
            ' Items are indexed from 1 to Count inclusive.
            For i As Integer = 1 To iCount
                ' The name is upper-cased only for matching, so "Name" and "NAME" both hit the
                ' same case. The value is read using the original name.
                Dim sPropName As String = SEAProp.GetNameByIndex(i).ToUpper

                Dim val1 As String = SEAProp.GetItemValue(SEAProp.GetNameByIndex(i)).ToString()
                Dim iType As Integer = SEAProp.GetItemType(SEAProp.GetNameByIndex(i))


                Select Case sPropName
                    Case "NAME"
                        Me.Name = val1

                    Case "DESCRIPTION"
                        Me.Description = val1

                    Case "PROPERTYBEHAVIOR"
                        Me.Behavior = val1

                    ' Items other than NAME, DESCRIPTION and PROPERTYBEHAVIOR are ignored.
                    Case Else


                End Select

            Next

        End Sub

    End Class
End Namespace
