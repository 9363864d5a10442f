' 表單按鈕圖示。原圖未隨程式提供, 以空白圖片代替。
Namespace My.Resources
    ''' <summary>
    ''' Every property returns a new bitmap on each read, so two reads of the same property give two
    ''' separate objects, and each caller owns the one it gets.
    ''' </summary>
    Friend Module Resources
        Private Function blankImage() As System.Drawing.Bitmap
            ' A Bitmap created with only a size is 32-bit ARGB with every pixel zero, so it is
            ' fully transparent.
            Return New System.Drawing.Bitmap(16, 16)
        End Function
        ''' <summary>
        ''' All eighteen properties share the same body. The name only decides which button or menu
        ''' item asks for the image, not what it looks like.
        ''' </summary>
        Friend ReadOnly Property BINOCULR As System.Drawing.Bitmap
            Get
                Return blankImage()
            End Get
        End Property
        Friend ReadOnly Property DISKS04 As System.Drawing.Bitmap
            Get
                Return blankImage()
            End Get
        End Property
        Friend ReadOnly Property cnl011 As System.Drawing.Bitmap
            Get
                Return blankImage()
            End Get
        End Property
        Friend ReadOnly Property cnl021 As System.Drawing.Bitmap
            Get
                Return blankImage()
            End Get
        End Property
        Friend ReadOnly Property copy01 As System.Drawing.Bitmap
            Get
                Return blankImage()
            End Get
        End Property
        Friend ReadOnly Property del As System.Drawing.Bitmap
            Get
                Return blankImage()
            End Get
        End Property
        Friend ReadOnly Property dn02 As System.Drawing.Bitmap
            Get
                Return blankImage()
            End Get
        End Property
        Friend ReadOnly Property init01 As System.Drawing.Bitmap
            Get
                Return blankImage()
            End Get
        End Property
        Friend ReadOnly Property ins As System.Drawing.Bitmap
            Get
                Return blankImage()
            End Get
        End Property
        Friend ReadOnly Property printer As System.Drawing.Bitmap
            Get
                Return blankImage()
            End Get
        End Property
        Friend ReadOnly Property prt02 As System.Drawing.Bitmap
            Get
                Return blankImage()
            End Get
        End Property
        Friend ReadOnly Property question1 As System.Drawing.Bitmap
            Get
                Return blankImage()
            End Get
        End Property
        Friend ReadOnly Property save As System.Drawing.Bitmap
            Get
                Return blankImage()
            End Get
        End Property
        Friend ReadOnly Property trs As System.Drawing.Bitmap
            Get
                Return blankImage()
            End Get
        End Property
        Friend ReadOnly Property up02 As System.Drawing.Bitmap
            Get
                Return blankImage()
            End Get
        End Property
        Friend ReadOnly Property upd As System.Drawing.Bitmap
            Get
                Return blankImage()
            End Get
        End Property
        Friend ReadOnly Property xls01 As System.Drawing.Bitmap
            Get
                Return blankImage()
            End Get
        End Property
        ''' <summary>
        ''' Like every other property, this returns a 16×16 image from blankImage.
        ''' </summary>
        Friend ReadOnly Property xls011 As System.Drawing.Bitmap
            Get
                Return blankImage()
            End Get
        End Property
    End Module
End Namespace
