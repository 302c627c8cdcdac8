Namespace My.Resources

    'Strongly-typed access to the images in Resources.resx.
    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()> _
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If resourceMan Is Nothing Then
                    resourceMan = New Global.System.Resources.ResourceManager("CyroTra.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend ReadOnly Property av_700() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("av_700"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property header() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("header"), System.Drawing.Bitmap)
            End Get
        End Property
    End Module
End Namespace
