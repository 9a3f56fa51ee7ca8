' Creates the right model info object for a top-level document or an assembly occurrence,
' according to the management mode in MgmMode. At construction it keeps only the configured
' classified directories that exist, and these feed the file-system model's type lookup.
' SetL10NStrings needs to be called before any model is created, because the model constructors
' read the shared localized texts. For TC modes, the connection object and cache path are fetched
' when a top-level document is processed, and sub-occurrence calls reuse them, so a top-level
' GetModelInfo call has to come first.
Imports VALRETIA.SETool.DrawingFinder.SolidEdge
Imports VALRETIA.Framework.Text
Imports VALRETIA.Teamcenter.Search
Imports VALRETIA.SolidEdge.Teamcenter

''' <summary>
''' Factory class creates ModelInfo classes - BiDM and unmanged
''' </summary>
Friend Class ModelInfoFactory

    ''' <summary>
    ''' Holds the directories that existed when the factory was built, in options order, which
    ''' decides which class wins for overlapping paths.
    ''' </summary>
    Private UnmangedDirectoryList As List(Of ClassifiedDirectory) = New List(Of ClassifiedDirectory)

    ''' <summary>
    ''' Private, so the factory cannot be built without options.
    ''' </summary>
    Private Sub New()
    End Sub
    Public Sub New(ByVal globalOptions As ToolGlobalOptions, ByVal myNls As NLS)
        For Each directory As ClassifiedDirectory In globalOptions.FilterDirectories
            ' A directory whose check throws is skipped, and the remaining directories are still
            ' processed.
            Try
                If System.IO.Directory.Exists(directory.DirectoryPath) Then
                    UnmangedDirectoryList.Add(directory)
                End If
            Catch ex As Exception
            End Try
        Next
    End Sub

    ''' <summary>
    ''' Unmanaged and BuildIn lead to FileSystemModelInfo, and the three TC values to
    ''' TeamcenterModelInfo.
    ''' </summary>
    Friend Enum EManagedMode
        Unmanaged = 0
        BuildIn = 1
        TeamcenterOffline = 2
        TeamcenterLoggedIn = 3
        TeamcenterConcept = 4
    End Enum
    ''' <summary>
    ''' Unmaged / BiDM ModelInfo modes'
    ''' </summary>
    Public Property MgmMode() As EManagedMode
        Get
            Return _MgmMode
        End Get
        Set(ByVal value As EManagedMode)
            _MgmMode = value
        End Set
    End Property
    Private _MgmMode As EManagedMode
    ''' <summary>
    ''' SEMainVersion info
    ''' </summary>
    Public Property SEMainVersion() As Integer
        Get
            Return _SEMainVersion
        End Get
        Set(ByVal value As Integer)
            _SEMainVersion = value
        End Set
    End Property
    Private _SEMainVersion As Integer

    ''' <summary>
    ''' pass LN names from Form1
    ''' </summary>
    Public Sub SetL10NStrings(ByVal DefaultElementName As String, ByVal StatNames As List(Of String))
        BaseModelInfo.L10NDefaultElementName = DefaultElementName
        BaseModelInfo.L10NStatusNames = StatNames
    End Sub
    ''' <summary>
    ''' TC login in elements
    ''' </summary>
    Private oTC As SolidEdgeFramework_VALRETIA.SolidEdgeTCE = Nothing
    ''' <summary>
    ''' TC cache path for secure storage
    ''' </summary>
    Private CachePath As String = ""

    ''' <summary>
    ''' The three top-level overloads differ only in document type; each wraps the document in
    ''' occurrence info and casts it to the common document type.
    ''' </summary>
    Public Function GetModelInfo(ByVal TopDoc As SolidEdgeAssembly_VALRETIA.AssemblyDocument) As BaseModelInfo
        Dim SEOccDoc As New SolidEdge.Model.OccurrenceDocumentInfo(TopDoc)
        Return GetTopModelInfo(TryCast(TopDoc, SolidEdgeFramework_VALRETIA.SolidEdgeDocument), SEOccDoc)
    End Function
    Public Function GetModelInfo(ByVal TopDoc As SolidEdgePart_VALRETIA.PartDocument) As BaseModelInfo
        Dim SEOccDoc As New SolidEdge.Model.OccurrenceDocumentInfo(TopDoc)
        Return GetTopModelInfo(TryCast(TopDoc, SolidEdgeFramework_VALRETIA.SolidEdgeDocument), SEOccDoc)
    End Function
    Public Function GetModelInfo(ByVal TopDoc As SolidEdgePart_VALRETIA.SheetMetalDocument) As BaseModelInfo
        Dim SEOccDoc As New SolidEdge.Model.OccurrenceDocumentInfo(TopDoc)
        Return GetTopModelInfo(TryCast(TopDoc, SolidEdgeFramework_VALRETIA.SolidEdgeDocument), SEOccDoc)
    End Function
    Public Function GetModelInfo(ByVal Occ As SolidEdgeAssembly_VALRETIA.Occurrence, ByVal OccNodeInfo As Model.OccurrenceNodeInfo, ByVal DoActivate As Boolean) As BaseModelInfo
        Dim SEDoc As SolidEdgeFramework_VALRETIA.SolidEdgeDocument = Nothing
        ' Reading OccurrenceDocument opens the document, so it happens only with DoActivate;
        ' otherwise a file-system model gets placeholder identifiers.
        If DoActivate Then
            SEDoc = CType(Occ.OccurrenceDocument, SolidEdgeFramework_VALRETIA.SolidEdgeDocument) 'Occ.Document opens the document
        End If
        Return GetSubModelInfo(SEDoc, OccNodeInfo.OccurrenceDocument)
    End Function
    Public Function GetModelInfo(ByVal SubOcc As SolidEdgeAssembly_VALRETIA.SubOccurrence, ByVal OccNodeInfo As Model.OccurrenceNodeInfo, ByVal DoActivate As Boolean) As BaseModelInfo
        Dim SEDoc As SolidEdgeFramework_VALRETIA.SolidEdgeDocument = Nothing
        If DoActivate Then
            SEDoc = CType(SubOcc.SubOccurrenceDocument, SolidEdgeFramework_VALRETIA.SolidEdgeDocument) 'Occ.Document opens the document
        End If
        Return GetSubModelInfo(SEDoc, OccNodeInfo.OccurrenceDocument)
    End Function
    Private Function GetTopModelInfo(ByVal TopDoc As SolidEdgeFramework_VALRETIA.SolidEdgeDocument, ByVal OccDocInfo As Model.OccurrenceDocumentInfo) As BaseModelInfo
        Select Case MgmMode
            Case EManagedMode.Unmanaged, EManagedMode.BuildIn
                ' The flag tells the file-system model which drawing search to run later: True for
                ' Unmanaged, False for BuildIn.
                Return New FileSystemModelInfo(OccDocInfo, (MgmMode = EManagedMode.Unmanaged), UnmangedDirectoryList, TopDoc)
            Case EManagedMode.TeamcenterConcept, EManagedMode.TeamcenterLoggedIn, EManagedMode.TeamcenterOffline
                ' Fetched here and kept in fields, so later sub-occurrence calls reuse the same
                ' connection and cache path.
                InitTeamcenter(TopDoc.Application)
                ' Only the offline mode passes True; logged-in and concept modes pass False.
                Return New TeamcenterModelInfo(OccDocInfo, (MgmMode = EManagedMode.TeamcenterOffline), oTC, CachePath)
        End Select
        ' Reached only for a mode value outside the enum's five members.
        Return Nothing
    End Function
    Private Function GetSubModelInfo(ByVal SubDoc As SolidEdgeFramework_VALRETIA.SolidEdgeDocument, ByVal OccDocInfo As Model.OccurrenceDocumentInfo) As BaseModelInfo
        ' Non-graphic occurrences get no model, so callers receive Nothing for them.
        If Not OccDocInfo.IsNonGraphic Then
            Select Case MgmMode
                Case EManagedMode.Unmanaged, EManagedMode.BuildIn
                    Return New FileSystemModelInfo(OccDocInfo, (MgmMode = EManagedMode.Unmanaged), UnmangedDirectoryList, SubDoc)
                Case EManagedMode.TeamcenterConcept, EManagedMode.TeamcenterLoggedIn, EManagedMode.TeamcenterOffline
                    ' Uses oTC and CachePath from the last top-level call; before any such call
                    ' they are still Nothing and empty.
                    Return New TeamcenterModelInfo(OccDocInfo, (MgmMode = EManagedMode.TeamcenterOffline), oTC, CachePath)
            End Select
        End If
        Return Nothing
    End Function
    ''' <summary>
    ''' get TC and path from application
    ''' </summary>
    Private Sub InitTeamcenter(ByVal SEAppl As Object)
        ' SEAppl is typed Object, so SolidEdgeTCE is resolved at run time; if that or the cache
        ' path lookup throws, the fields keep the values they had.
        Try
            oTC = SEAppl.SolidEdgeTCE
            CachePath = SE_Teamcenter.CachePath
        Catch ex As Exception
            'keep null
        End Try
    End Sub
End Class
