''' <summary>
''' Holds a tool index and a command index and packs them into one integer: ToolID × 100 +
''' CommandID, or the negated command index when ToolID is negative. For example, tool 3 with
''' command 5 gives 305 and the text "T:3C5".
''' </summary>
Friend Class CommandInfo

    Public Sub New()

    End Sub

    Public Property ToolID As Integer
    Public Property CommandID As Short

    Public ReadOnly Property CombinedID As Integer
        Get
            Return CombineCommandID(_ToolID, _CommandID)
        End Get
    End Property

    Public Overrides Function ToString() As String
        Return "T:" & Me._ToolID.ToString & "C" & _CommandID
    End Function

    Private Function CombineCommandID(ByVal ToolIndex As Integer, ByVal CommandIndex As Integer) As Integer
        If ToolIndex < 0 Then
            Return -CommandIndex
        Else
            Return ToolIndex * 100 + CommandIndex
        End If
    End Function
End Class
