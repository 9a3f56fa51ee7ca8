''' <summary>
''' The user's own DimEdit settings: the counts of the "n x" multiply buttons.
''' </summary>
Public Class ToolPrivateProperties

    ''' <summary>The count of MultiplyXn.</summary>
    Public Property DimCountNumber As Integer

    ''' <summary>The count of MultiplyXnFullCircle.</summary>
    Public Property DimCount360Number As Integer

End Class
