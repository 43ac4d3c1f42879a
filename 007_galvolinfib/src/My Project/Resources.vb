Namespace My.Resources
    ''' <summary>
    ''' The images of the case account's document column and of the password dialog. The part's .resx
    ''' files are absent: plain stand-in images of the size the callers show.
    ''' </summary>
    Friend Module Resources
        Friend ReadOnly Property dms24 As Bitmap
            Get
                Return New Bitmap(24, 24)
            End Get
        End Property

        Friend ReadOnly Property lock As Bitmap
            Get
                Return New Bitmap(16, 16)
            End Get
        End Property
    End Module
End Namespace
