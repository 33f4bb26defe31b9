Option Strict On
Option Explicit On

Namespace My.Resources

    ' The program's images (blank placeholders).
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    resourceMan = New Global.System.Resources.ResourceManager("JK_Import_RO_Callanor.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend ReadOnly Property IMPORTUJ() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("IMPORTUJ"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property META_ZIELONA_16x16() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("META_ZIELONA_16x16"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property META_CZERWONA_16x16() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("META_CZERWONA_16x16"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property META_ZIELONA_32x32() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("META_ZIELONA_32x32"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property META_CZERWONA_32x32() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("META_CZERWONA_32x32"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property ZAPISZ_OK() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("ZAPISZ_OK"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property ZAPISZ_OK_16x16() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("ZAPISZ_OK_16x16"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property STOPY_16x16() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("STOPY_16x16"), System.Drawing.Bitmap)
            End Get
        End Property

        Friend ReadOnly Property Zapisz_do_Optimy_24x24() As System.Drawing.Bitmap
            Get
                Return CType(ResourceManager.GetObject("Zapisz_do_Optimy_24x24"), System.Drawing.Bitmap)
            End Get
        End Property

    End Module

End Namespace
