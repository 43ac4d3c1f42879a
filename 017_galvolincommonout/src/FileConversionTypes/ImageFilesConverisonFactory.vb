Imports galvolin.common.ramain

Namespace FileConversionTypes
    ''' <summary>
    ''' Factory of the image converter (ImageFilesConversion): found by FileConverterFactory among
    ''' the IFileConversionFactory types. It offers every raster image type to PDF, TIFF, PNG, JPEG
    ''' and BMP.
    ''' </summary>
    Public Class ImageFilesConverisonFactory
        Implements IFileConversionFactory

        Friend Shared _SupportedFileTypePairs As FileTypePair()

        Shared Sub New()
            Dim sources As FileType() = {FileType.BMP, FileType.JPEG, FileType.JPG, FileType.TIFF, FileType.MULTIPAGESTIFF, FileType.FAXTIFF, FileType.GIF, FileType.PNG}
            Dim targets As FileType() = {FileType.PDF, FileType.MULTIPAGESTIFF, FileType.FAXTIFF, FileType.PNG, FileType.JPG, FileType.BMP}
            Dim pairs As New List(Of FileTypePair)
            For Each s In sources
                For Each t In targets
                    If s <> t Then pairs.Add(New FileTypePair(s, t))
                Next
            Next
            _SupportedFileTypePairs = pairs.ToArray()
        End Sub

        Public ReadOnly Property SupportedFileTypePairs As FileTypePair() Implements IFileConversionFactory.SupportedFileTypePairs
            Get
                Return _SupportedFileTypePairs
            End Get
        End Property

        Public Function CreateInstance() As IFileConversion Implements IFileConversionFactory.CreateInstance
            Return New ImageFilesConversion()
        End Function
    End Class
End Namespace
