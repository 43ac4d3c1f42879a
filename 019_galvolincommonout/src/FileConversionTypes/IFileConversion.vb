' Declares a converter that writes srcfile to destfile in a target FileType and returns a string.
Imports galvolin.common.ramain
Imports galvolin.common.contracts

Namespace FileConversionTypes
    Public Interface IFileConversion

        <Obsolete>
        ReadOnly Property SupportedFileTypePairs As FileTypePair()

        ''' <summary>
        ''' This obsolete overload also takes bit depth, resolution and a PDF specification, while
        ''' the newer overload takes only the target type.
        ''' </summary>
        <Obsolete>
        Function Convert(srcfile As String, destfile As String, destConversionType As FileType, bitsPerPixel As Integer, resolution As Single, pdfSpecification As PDFSpecification) As String

        Function Convert(srcfile As String, destfile As String, destConversionType As FileType) As String

    End Interface
End Namespace
