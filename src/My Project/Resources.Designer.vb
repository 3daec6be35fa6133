Namespace My.Resources
    Friend Module Resources
        Private ReadOnly resourceMan As New Global.System.Resources.ResourceManager("JK_ImportVAT_CSV2.Resources", GetType(Resources).Assembly)

        Friend ReadOnly Property IMPORTUJ() As Global.System.Drawing.Bitmap
            Get
                Return CType(resourceMan.GetObject("IMPORTUJ"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property PIORUN() As Global.System.Drawing.Bitmap
            Get
                Return CType(resourceMan.GetObject("PIORUN"), Global.System.Drawing.Bitmap)
            End Get
        End Property
    End Module
End Namespace
