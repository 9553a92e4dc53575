Namespace My.Resources

    ''' <summary>
    ''' The project's images, read from Resources.resx (as Visual Studio generates this file).
    ''' </summary>
    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()>
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Private resourceCulture As Global.System.Globalization.CultureInfo

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    resourceMan = New Global.System.Resources.ResourceManager("LibLorbetoControls.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend ReadOnly Property leftarrow() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("leftarrow", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property rightarrow() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("rightarrow", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property thumbsideL() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("thumbsideL", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property thumbspanL() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("thumbspanL", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property thumbmiddleLR() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("thumbmiddleLR", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property thumbspanR() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("thumbspanR", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property thumbsideR() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("thumbsideR", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property uparrow() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("uparrow", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property downarrow() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("downarrow", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property thumbsideT() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("thumbsideT", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property thumbspanT() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("thumbspanT", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property thumbmiddleTB() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("thumbmiddleTB", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property thumbspanB() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("thumbspanB", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property thumbsideB() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("thumbsideB", resourceCulture), Global.System.Drawing.Bitmap)
            End Get
        End Property
    End Module
End Namespace
