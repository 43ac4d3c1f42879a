' Declares the resolution and bit-depth settings for bitmap output.
Namespace FileConversionTypes
    Public Interface IFileConversionBitmapProperties

        Property Resolution As Single
        Property BitsPerPixel As Integer

    End Interface
End Namespace
