' Abstract holder for one model document found in an assembly: its item and revision identifiers,
' the model file, and the list of drawing files that refer to it. Subclasses fill the identifiers
' in their constructors and implement FindDraftDocuments, which adds drawing entries to
' DependentFiles and sets HasDraft. Two shared properties hold localized texts, a status name list
' and a default element type name, which every instance reads, so they need to be set before any
' subclass is constructed.
Imports VALRETIA.SolidEdge.Teamcenter
Imports VALRETIA.SETool.DrawingFinder.SolidEdge

''' <summary>
''' base class with file pointer list
''' </summary>
Friend MustInherit Class BaseModelInfo

    Public Sub New()
        ' DependentFiles starts as an empty list, so drawings can be added and Count read without
        ' a null check.
        DependentFiles = New List(Of BaseFileInfo)
    End Sub

    Public Sub New(ByVal OccDocInfo As Model.OccurrenceDocumentInfo)
        ' Only the assembly level and the assembly flag come from the occurrence info; all other
        ' fields keep their defaults.
        Me.New()
        AsmLevel = OccDocInfo.AsmLevelFirstFound
        IsAssembly = OccDocInfo.IsAssembly
    End Sub

    ''' <summary>
    ''' Shared by all instances and indexed by the numeric document status value, so it needs an
    ''' entry for every status number that can occur.
    ''' </summary>
    Private Shared _L10NStatusNames As List(Of String)
    ''' <summary>
    ''' Type name used when no classified directory matches a model's path.
    ''' </summary>
    Private Shared _L10NDefaultElementName As String
    Private _ModelFile As BaseFileInfo
    ''' <summary>
    ''' Each entry is one drawing, and its position is the index DisplayModelInfo uses to pick a
    ''' row's drawing.
    ''' </summary>
    Private _DependentFiles As List(Of BaseFileInfo)
    Private _AsmLevel As Integer
    Private _IsAssembly As Boolean
    ''' <summary>
    ''' Set True as soon as FindDraftDocuments adds one drawing.
    ''' </summary>
    Private _HasDraft As Boolean = False
    Private _ItemID As String = ""
    Private _RevID As String = ""
    Private _ItemType As String = ""
    Private _ItemName As String = ""
    Private _RevisionObjInfo As String = ""
    Private _RevisionType As String = ""
    ''' <summary>
    ''' Type name that ModelFilter compares against its filter list.
    ''' </summary>
    Private _ElementTypeDisplayName As String = ""
    '''<summary>called by Factory to find drafts for this model file</summary>
    Friend MustOverride Sub FindDraftDocuments(ByVal SEAppl As SolidEdgeFramework_VALRETIA.Application)

    Public Shared Property L10NStatusNames() As List(Of String)
        Get
            Return _L10NStatusNames
        End Get
        Set(ByVal value As List(Of String))
            _L10NStatusNames = value
        End Set
    End Property
    Public Shared Property L10NDefaultElementName() As String
        Get
            Return _L10NDefaultElementName
        End Get
        Set(ByVal value As String)
            _L10NDefaultElementName = value
        End Set
    End Property
    Public Property ModelFile() As BaseFileInfo
        Get
            Return _ModelFile
        End Get
        Set(ByVal value As BaseFileInfo)
            _ModelFile = value
        End Set
    End Property
    Public Property DependentFiles() As List(Of BaseFileInfo)
        Get
            Return _DependentFiles
        End Get
        Set(ByVal value As List(Of BaseFileInfo))
            _DependentFiles = value
        End Set
    End Property
    Public Property AsmLevel() As Integer
        Get
            Return _AsmLevel
        End Get
        Set(ByVal value As Integer)
            _AsmLevel = value
        End Set
    End Property
    Public Property IsAssembly() As Boolean
        Get
            Return _IsAssembly
        End Get
        Set(ByVal value As Boolean)
            _IsAssembly = value
        End Set
    End Property
    Public Property HasDraft() As Boolean
        Get
            Return _HasDraft
        End Get
        Set(ByVal value As Boolean)
            _HasDraft = value
        End Set
    End Property
    Public Property ItemID() As String
        Get
            Return _ItemID
        End Get
        Set(ByVal value As String)
            _ItemID = value
        End Set
    End Property
    Public Property RevID() As String
        Get
            Return _RevID
        End Get
        Set(ByVal value As String)
            _RevID = value
        End Set
    End Property
    Public Property ItemType() As String
        Get
            Return _ItemType
        End Get
        Set(ByVal value As String)
            _ItemType = value
        End Set
    End Property
    Public Property ItemName() As String
        Get
            Return _ItemName
        End Get
        Set(ByVal value As String)
            _ItemName = value
        End Set
    End Property
    Public Property RevisionObjInfo() As String
        Get
            Return _RevisionObjInfo
        End Get
        Set(ByVal value As String)
            _RevisionObjInfo = value
        End Set
    End Property
    Public Property RevisionType() As String
        Get
            Return _RevisionType
        End Get
        Set(ByVal value As String)
            _RevisionType = value
        End Set
    End Property
    Public Property ElementTypeDisplayName() As String
        Get
            Return _ElementTypeDisplayName
        End Get
        Set(ByVal value As String)
            _ElementTypeDisplayName = value
        End Set
    End Property
    ''' <summary>
    ''' for debugging only
    ''' </summary>
    Public Overrides Function ToString() As String
        ' Shows item/revision, name and number of drawings found, e.g. "ModelInfo: 1234/A-Bracket
        ' (2)".
        Return String.Format("ModelInfo: {0}/{1}-{2} ({3})", ItemID, RevID, ItemName, DependentFiles.Count)
    End Function
End Class
