Option Strict On
Option Explicit On

' Typed access to My/Resources.resx (toolbar images TBIMG_* and the RSS icon ico101; blank placeholders).
Namespace My.Resources

    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()>
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    resourceMan = New Global.System.Resources.ResourceManager("dalrelio.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend Property Culture() As Global.System.Globalization.CultureInfo

        Friend ReadOnly Property ico101() As Global.System.Drawing.Icon
            Get
                Return CType(ResourceManager.GetObject("ico101", Culture), Global.System.Drawing.Icon)
            End Get
        End Property

        Friend ReadOnly Property TBIMG_HTTP_PREV() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("TBIMG_HTTP_PREV", Culture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property TBIMG_HTTP_NEXT() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("TBIMG_HTTP_NEXT", Culture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property TBIMG_HTTP_STOP() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("TBIMG_HTTP_STOP", Culture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property TBIMG_HTTP_FAV() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("TBIMG_HTTP_FAV", Culture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property TBIMG_HTTP_RELOAD() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("TBIMG_HTTP_RELOAD", Culture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property TBIMG_HTTP_SAVE() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("TBIMG_HTTP_SAVE", Culture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property TBIMG_HTTP_FORM() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("TBIMG_HTTP_FORM", Culture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property TBIMG_HTTP_HIST() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("TBIMG_HTTP_HIST", Culture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property TBIMG_HTTP_RSS() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("TBIMG_HTTP_RSS", Culture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property TBIMG_HTTP_SRC() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("TBIMG_HTTP_SRC", Culture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property TBIMG_HTTP_BOX() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("TBIMG_HTTP_BOX", Culture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property TBIMG_PUBLIC_SETUP() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("TBIMG_PUBLIC_SETUP", Culture), Global.System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property TBIMG_PUBLIC_HELP() As Global.System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("TBIMG_PUBLIC_HELP", Culture), Global.System.Drawing.Bitmap)
            End Get
        End Property
    End Module
End Namespace
