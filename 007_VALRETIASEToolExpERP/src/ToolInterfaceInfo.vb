''' <summary>
''' Holds a tool command's text, tooltip, status text, group, icon and style; ToString returns
''' CommandText, so lists display that text.
''' </summary>
Friend Class ToolInterfaceInfo

    Public Property CommandText As String
    Public Property CommandToolTip As String
    Public Property CommandStatusText As String
    Public Property CommandGroup As String
    Public Property CommandIcon As String
    Public Property CommandStyle As Integer

    Public Overrides Function ToString() As String
        Return CommandText
    End Function
End Class
