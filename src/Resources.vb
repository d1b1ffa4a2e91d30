Namespace My.Resources

    ''' <summary>
    ''' The add-in's images. Both are blank placeholders of the size their controls show.
    ''' </summary>
    Friend Module Resources

        Friend ReadOnly Property smsc7() As System.Drawing.Bitmap
            Get
                Return New System.Drawing.Bitmap(32, 32)
            End Get
        End Property

        Friend ReadOnly Property SelvaLia() As System.Drawing.Bitmap
            Get
                Return New System.Drawing.Bitmap(120, 60)
            End Get
        End Property
    End Module
End Namespace
