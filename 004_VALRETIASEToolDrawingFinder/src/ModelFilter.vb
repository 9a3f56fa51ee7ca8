Imports VALRETIA.SolidEdge.Teamcenter

''' <summary>
''' Filter
''' </summary>
Friend Module ModelFilter
    ''' <summary>
    ''' 1: Unmanaged or BiDM image type
    ''' 2: for TC profile lovValue/Description, all other: visibleName
    ''' </summary>
    Friend TCTypeDictionary As New Dictionary(Of String, String)
    ''' <summary>clear and set all types to the name of current file</summary>
    Friend Sub InitModelFilter(ByVal ManagedMode As ModelInfoFactory.EManagedMode, ByVal SEApplication As SolidEdgeFramework_VALRETIA.Application)
        ' In the Teamcenter modes the dictionary is replaced by the fetched one. In BuildIn and
        ' Unmanaged modes it stays empty.
        TCTypeDictionary.Clear()
        If ManagedMode = ModelInfoFactory.EManagedMode.TeamcenterLoggedIn Or _
            ManagedMode = ModelInfoFactory.EManagedMode.TeamcenterOffline Or _
            ManagedMode = ModelInfoFactory.EManagedMode.TeamcenterConcept Then
            GetTeamcenterTypes(SEApplication)
        ElseIf ManagedMode = ModelInfoFactory.EManagedMode.BuildIn Then
            GetBiDMTypes(SEApplication)
        End If
    End Sub
    ''' <summary>
    ''' all 3D elements if active document
    ''' </summary>
    Friend DisplayTypes As New List(Of String)
    ''' <summary>
    ''' called from Form1 to fill the active assembly type information
    ''' </summary>
    Friend Sub AddFoundTypesInAssembly(ByVal Elements As ElementData)
        ' Holds one entry per distinct display type among the loaded elements.
        DisplayTypes = Elements.ElementDict.Values.Select(Function(o) o.ElementTypeDisplayName).Distinct.ToList
        'Filter<> cehck for new items
        If FilterOn Then
            ' With the filter on, only selected types still present in the new assembly are kept.
            ' With the filter off, all selections are dropped.
            Dim oldFilterTypes As List(Of String) = New List(Of String)
            oldFilterTypes.AddRange(FilterTypes)
            FilterTypes.Clear()
            For Each ftyp As String In oldFilterTypes
                If DisplayTypes.Contains(ftyp) Then
                    FilterTypes.Add(ftyp)
                End If
            Next
        Else
            FilterTypes.Clear()
        End If
    End Sub
    Friend FilterTypes As New List(Of String)
    Friend FilterOn As Boolean
    ''' <summary>
    ''' Returns True when the type is now selected and False when it was removed.
    ''' </summary>
    Friend Function ToggleFilterType(ByVal TypeName As String) As Boolean
        Dim retval As Boolean = False
        If FilterTypes.Contains(TypeName) Then
            retval = False
            FilterTypes.Remove(TypeName)
        Else
            FilterTypes.Add(TypeName)
            retval = True
        End If
        Return retval
    End Function
    ''' <summary>
    ''' Filter out(true) inactive types that are not in the view results
    ''' </summary>
    Friend Function FilterThisElement(ByRef ThisElement As BaseModelInfo) As Boolean
        ' Returns True only when the filter is on and the element's type is selected. With the
        ' filter on and the type not selected, the function ends without a Return and yields
        ' False.
        If ModelFilter.FilterOn Then
            Dim typeName As String = ThisElement.ElementTypeDisplayName
            If FilterTypes.Contains(typeName) Then
                Return True
            End If
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Empty, so BuildIn mode gets no type dictionary.
    ''' </summary>
    Private Sub GetBiDMTypes(ByVal SeAppl As SolidEdgeFramework_VALRETIA.Application)
    End Sub
    Private Sub GetTeamcenterTypes(ByVal SeAppl As SolidEdgeFramework_VALRETIA.Application)
        TCTypeDictionary = SE_Teamcenter.GetTCTypeDictionary(SeAppl.SolidEdgeTCE)
    End Sub
End Module
