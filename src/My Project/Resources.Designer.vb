Namespace My.Resources
    ''' <summary>The program's images, from My Project/Resources.resx.</summary>
    <Global.Microsoft.VisualBasic.HideModuleName()> _
    Friend Module Resources
        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If resourceMan Is Nothing Then resourceMan = New Global.System.Resources.ResourceManager("JK_Import_HA_Evbeto.Resources", GetType(Resources).Assembly)
                Return resourceMan
            End Get
        End Property

        Private Function Obraz(Nazwa As String) As Bitmap
            Return CType(ResourceManager.GetObject(Nazwa), Bitmap)
        End Function

        Friend ReadOnly Property Uwaga_24x24() As Bitmap
            Get
                Return Obraz("Uwaga_24x24")
            End Get
        End Property

        Friend ReadOnly Property STOPY_16x16() As Bitmap
            Get
                Return Obraz("STOPY_16x16")
            End Get
        End Property

        Friend ReadOnly Property META_ZIELONA_32x32() As Bitmap
            Get
                Return Obraz("META_ZIELONA_32x32")
            End Get
        End Property

        Friend ReadOnly Property META_CZERWONA_32x32() As Bitmap
            Get
                Return Obraz("META_CZERWONA_32x32")
            End Get
        End Property

        Friend ReadOnly Property Zapisz_do_Optimy_24x24() As Bitmap
            Get
                Return Obraz("Zapisz_do_Optimy_24x24")
            End Get
        End Property

        Friend ReadOnly Property ZAPISZ_OK() As Bitmap
            Get
                Return Obraz("ZAPISZ_OK")
            End Get
        End Property
    End Module
End Namespace
