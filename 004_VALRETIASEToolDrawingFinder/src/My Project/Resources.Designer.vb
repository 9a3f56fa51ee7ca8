Namespace My.Resources

    ''' <summary>
    ''' The project's resources (My Project/Resources.resx): the images of the filter button and of the filter's type items.
    ''' </summary>
    Friend Module Resources

        Private _ResourceManager As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If _ResourceManager Is Nothing Then
                    _ResourceManager = New Global.System.Resources.ResourceManager("VALRETIA.SETool.DrawingFinder.Resources", GetType(Resources).Assembly)
                End If
                Return _ResourceManager
            End Get
        End Property

        Friend ReadOnly Property filterON() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("filterON"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property filterOFF() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("filterOFF"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Check() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Check"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Uncheck() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Uncheck"), Global.System.Drawing.Bitmap)
            End Get
        End Property

    End Module

End Namespace
