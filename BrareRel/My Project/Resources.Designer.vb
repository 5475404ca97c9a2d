Namespace My.Resources
    ''' <summary>The utility's images, kept in Resources.resx.</summary>
    Friend Module Resources
        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If resourceMan Is Nothing Then
                    resourceMan = New Global.System.Resources.ResourceManager("BrareRel.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend ReadOnly Property ASCOM() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("ASCOM"), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property LA56() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("LA56"), Global.System.Drawing.Bitmap)
            End Get
        End Property
    End Module
End Namespace
