Namespace Stamp
    ''' <summary>
    ''' Flags of PDFStampStyle.FontStyle: ExistingPDFFileDocument tests each with And.
    ''' </summary>
    <Flags()>
    Public Enum StampFontStyle
        Regular = 0
        Bold = 1
        Italic = 2
        Underline = 4
    End Enum
End Namespace
