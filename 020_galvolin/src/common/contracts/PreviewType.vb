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
    ImagePrintDocument
    none
    Normal
    Null
    OnlyHashRequest
    PdfPrintdocument
    Preview
    PreviewPDF
    Thumbnail
    ' The callers' other names of the two types: image (TIFF) documents of the scan split and the TIFF
    ' conversion, PDF documents (Text in the scan split, ptPDF in the presentation export).
    Grafik = Tiff
    Graphics = Tiff
    tif = Tiff
    TypeTIFF = Tiff
    Text = PDF
    ptPDF = PDF
End Enum
End Namespace
