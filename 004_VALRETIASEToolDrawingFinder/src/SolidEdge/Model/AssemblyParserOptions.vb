' Holds the switches that steer an assembly parse: walk direction, whether occurrences are
' followed, whether each node is visited, which component kinds, BOM exclusions, position numbers
' and occurrence properties are considered, and a level limit. Most properties only wrap their
' field. Several setters also switch on related flags, so the final state depends on the order in
' which properties are assigned. Turning on BOM exclusions, occurrence user properties or a
' user-defined quantity forces node-by-node visiting, and the latter two also force occurrence
' following. Turning those options back off does not undo the forced flags.
Namespace SolidEdge.Model

    Friend Class AssemblyParserOptions
        Enum EParseMode
            ParseUniqueAssembliesTopDown = 0    'Parser goes from top of assembly structure down to the lowest level
            ParseUniqueAssembliesBottomUp = 1   'Parser goes from given assembly to the upper assembly levels
        End Enum

#Region " Attributes "
        ''' <summary>
        ''' Every option starts as false, zero or top-down, so a freshly created instance asks for
        ''' the plainest parse until a caller sets something.
        ''' </summary>
        Private _SEVersion As Integer = 0
        Private _ParseMode As EParseMode = EParseMode.ParseUniqueAssembliesTopDown
        Private _FollowOccurrences As Boolean = False
        Private _VisitEachNode As Boolean = False
        Private _EnableBOMExclusions As Boolean = False
        Private _OverrideHigherLevelExclusion As Boolean = False

        Private _EnableInternalComponents As Boolean = False
        Private _EnableSpecialComponents As Boolean = False
        Private _EnablePositionNumbers As Boolean = False
        Private _AllowOccurrenceOverrides As Boolean = False
        Private _EnableOccurrenceUserProperties As Boolean = False
        Private _EnableUserDefinedQuantity As Boolean = False
        Private _GetSEOccDocuments As Boolean = False
        Private _MaxLevel As Integer = 0
#End Region

#Region "Properties"
        Public Property SEVersion() As Integer
            Get
                Return (_SEVersion)
            End Get
            Set(ByVal value As Integer)
                _SEVersion = value
            End Set
        End Property

        Public Property ParseMode() As EParseMode
            Get
                Return _ParseMode
            End Get
            Set(ByVal value As EParseMode)
                _ParseMode = value
            End Set
        End Property

        Public Property FollowOccurrences() As Boolean
            Get
                Return _FollowOccurrences
            End Get
            Set(ByVal value As Boolean)
                ' Enabling occurrence following clears AllowOccurrenceOverrides at field level, so
                ' both are not left true after this setter runs with True; setting False leaves
                ' the overrides flag as it was.
                If value Then
                    _AllowOccurrenceOverrides = False
                End If
                _FollowOccurrences = value
            End Set
        End Property

      

        Public Property VisitEachNode() As Boolean
            Get
                Return _VisitEachNode
            End Get
            Set(ByVal value As Boolean)
                ' The requested value is ignored while BOM exclusions or occurrence overrides are
                ' active and the flag is forced True, so setting False right after
                ' EnableBomExclusions = True still leaves VisitEachNode True.
                If AllowOccurrenceOverrides = True Or EnableBomExclusions = True Then
                    _VisitEachNode = True
                Else
                    _VisitEachNode = value
                End If

            End Set
        End Property

        Public Property EnableBomExclusions() As Boolean
            Get
                Return (_EnableBOMExclusions)
            End Get
            Set(ByVal value As Boolean)
                _EnableBOMExclusions = value
                ' Only the True case touches the visit flag; switching exclusions back off leaves
                ' the earlier forced True in place until VisitEachNode is assigned again.
                If _EnableBOMExclusions Then
                    _VisitEachNode = True
                End If
            End Set
        End Property

        Public Property OverrideHigherLevelExclusion() As Boolean
            Get
                Return (_OverrideHigherLevelExclusion)
            End Get
            Set(ByVal value As Boolean)
                _OverrideHigherLevelExclusion = value
            End Set
        End Property

        Public Property EnableInternalComponents() As Boolean
            Get
                Return (_EnableInternalComponents)
            End Get
            Set(ByVal value As Boolean)
                _EnableInternalComponents = value
            End Set
        End Property


        Public Property EnableSpecialComponents() As Boolean
            Get
                Return (_EnableSpecialComponents)
            End Get
            Set(ByVal value As Boolean)
                _EnableSpecialComponents = value
            End Set
        End Property
        Public Property EnablePositionNumbers() As Boolean
            Get
                Return (_EnablePositionNumbers)
            End Get
            Set(ByVal value As Boolean)
                _EnablePositionNumbers = value
            End Set
        End Property
        Public Property AllowOccurrenceOverrides() As Boolean
            Get
                Return (_AllowOccurrenceOverrides)
            End Get
            Set(ByVal value As Boolean)
                _AllowOccurrenceOverrides = value
                If _AllowOccurrenceOverrides Then
                    Throw New NotImplementedException
                End If
            End Set
        End Property
        Public Property EnableOccurrenceUserProperties() As Boolean
            Get
                Return (_EnableOccurrenceUserProperties)
            End Get
            Set(ByVal value As Boolean)
                _EnableOccurrenceUserProperties = value
                ' Writes the fields directly rather than through the FollowOccurrences and
                ' VisitEachNode setters, so the clearing and forcing checks inside those setters
                ' do not run here.
                If _EnableOccurrenceUserProperties Then
                    _FollowOccurrences = True
                    _VisitEachNode = True
                End If
            End Set
        End Property
        Public Property EnableUserDefinedQuantity() As Boolean
            Get
                Return (_EnableUserDefinedQuantity)
            End Get
            Set(ByVal value As Boolean)
                _EnableUserDefinedQuantity = value
                ' Same forcing as EnableOccurrenceUserProperties, with the same order rule: a
                ' later FollowOccurrences = False can still turn following off, and a later
                ' VisitEachNode = False is honoured unless BOM exclusions or overrides are on.
                If _EnableUserDefinedQuantity Then
                    _FollowOccurrences = True
                    _VisitEachNode = True
                End If
            End Set
        End Property

        Public Property GetSEOccDocuments() As Boolean
            Get
                Return _GetSEOccDocuments
            End Get
            Set(ByVal value As Boolean)
                _GetSEOccDocuments = value
            End Set
        End Property

        Public Property MaxLevel As Integer
            Get
                Return _MaxLevel
            End Get
            Set(value As Integer)
                _MaxLevel = value
            End Set
        End Property
#End Region
    End Class
End Namespace
