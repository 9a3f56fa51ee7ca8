''' <summary>
''' The DimEdit tool's options: one object of each private option type, made when first asked for.
''' </summary>
Public Class MyProgramOptions

    Private ReadOnly _PrivateOptions As New Dictionary(Of Type, Object)

    Public Function GetPrivateOptionByType(ByVal OptionType As Type) As Object
        If Not _PrivateOptions.ContainsKey(OptionType) Then
            _PrivateOptions(OptionType) = Activator.CreateInstance(OptionType)
        End If
        Return _PrivateOptions(OptionType)
    End Function

End Class
