Namespace common.contracts
Public Enum PreviewType As Integer
    ''' <summary>
    ''' Standard is 0, the value of an unset field.
    ''' </summary>
    Standard = 0
    Tiff = 1
    PDF = 2
    ' Named by callers in other parts.
    [Default]
    EinzeldateiPDF
    Grafik
    Graphics
    ImagePrintDocument
    none
    Normal
    Null
    OnlyHashRequest
    PdfPrintdocument
    Preview
    PreviewPDF
    ptPDF
    Text
    Thumbnail
    tif
    TypeTIFF
End Enum
End Namespace
