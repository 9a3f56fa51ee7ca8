
''' <summary>
''' Holds a group's name and its commands in a list sorted by integer key, whose order sets the
''' order of commands in the environment arrays. AddCommandByKey returns the existing key when a
''' command with the same combined tool and command ID is already present, so duplicates are not
''' added. Otherwise it stores the command at the requested key, or at the next free key above it.
''' </summary>
Friend Class GroupInfo

    Friend GroupName As String
    Friend CmdList As SortedList(Of Integer, CommandInfo)

    Public Sub New()
        CmdList = New SortedList(Of Integer, CommandInfo)
    End Sub

    Public Overrides Function ToString() As String
        Return GroupName
    End Function

    Friend Function AddCommandByKey(ByVal CommandInGroupKey As Integer, ByVal ToolIndex As Integer,
                       ByVal CommandIndex As Short) As Integer
        Dim CheckIndex As Integer

        'get Dummy Key
        Dim tmpCommand As New CommandInfo
        tmpCommand.ToolID = ToolIndex
        tmpCommand.CommandID = CommandIndex
        Dim tmpCommandIndex As Integer = 0
        For i As Integer = 0 To CmdList.Count - 1
            If CmdList.Values(i).CombinedID = tmpCommand.CombinedID Then
                tmpCommandIndex = CmdList.Keys(i)
                Return tmpCommandIndex
            End If
        Next
        'GetNextCommandIndex
        CheckIndex = CommandInGroupKey
        Do While CmdList.ContainsKey(CheckIndex) = True
            CheckIndex += 1
            If CheckIndex > 100 AndAlso Not CmdList.ContainsKey(CheckIndex) Then Exit Do
        Loop
        '+ Add Command
        CmdList.Add(CheckIndex, tmpCommand)
        Return CheckIndex
    End Function

End Class
