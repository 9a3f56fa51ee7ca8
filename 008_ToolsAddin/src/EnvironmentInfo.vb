''' <summary>
''' Describes one environment by name and ID and keeps its command groups in a list sorted by
''' integer key. The parallel arrays are sized and filled by GenerateEnvironmentCommands, so the
''' same index refers to one command across all of them. CommandCount is the sum of the groups'
''' command counts and sets those array sizes. AddGroupByKey returns the key of an existing group
''' with the same name. Otherwise it probes upward from the requested key for a free one and stops
''' probing once past 100.
''' </summary>
Friend Class EnvironmentInfo

    Public Property Name As String
    Public Property ID As String

    Friend Groups As SortedList(Of Integer, GroupInfo)
    Friend GroupNames() As String
    Friend Buttons() As SolidEdgeFramework_VALRETIA.CommandBarButton

    Friend CommandIds() As Integer
    Friend SECommandIds() As Integer
    Friend CommandIcons() As String
    Friend CommandStyles() As Integer
    Friend CommandHelpFile() As String
    Friend CommandHelpIndex() As Integer

    Public ReadOnly Property CommandCount As Integer
        Get
            Dim totalCount As Integer = 0
            For i As Integer = 0 To Groups.Values.Count - 1
                totalCount += Groups.Values(i).CmdList.Count
            Next
            Return totalCount
        End Get
    End Property

    Public Shadows Function ToString() As String
        Return $"{Name}({ID})"
    End Function

    Public Function AddGroupByKey(ByVal GroupKey As Integer, ByVal Groupname As String) As Integer
        Dim CheckIndex As Integer

        'GetNextGroupIndex
        CheckIndex = GroupKey
        Dim tmpGroupIndex = -1
        For i As Integer = 0 To Groups.Count - 1
            If Groups.Values(i).GroupName = Groupname Then
                tmpGroupIndex = Groups.Keys(i)
                Return tmpGroupIndex
            End If
        Next
        Do While Groups.ContainsKey(CheckIndex) = True
            CheckIndex += 1
            If CheckIndex > 100 Then Exit Do
        Loop
        '+ Add Group
        Groups.Add(CheckIndex, New GroupInfo)
        Groups(CheckIndex).GroupName = Groupname
        Return CheckIndex
    End Function

End Class
