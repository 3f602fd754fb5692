Namespace My.Resources
    ''' <summary>The library's images (Resources.resx); blank placeholders.</summary>
    Friend Module Resources
        Private _manager As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager As Global.System.Resources.ResourceManager
            Get
                If _manager Is Nothing Then _manager = New Global.System.Resources.ResourceManager("Resources", GetType(Resources).Assembly)
                Return _manager
            End Get
        End Property

        Friend ReadOnly Property NewRow As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("NewRow"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Arrow As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Arrow"), Global.System.Drawing.Bitmap)
            End Get
        End Property
    End Module
End Namespace
