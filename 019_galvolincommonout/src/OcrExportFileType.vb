' Lists the OCR export formats.
Imports System.ServiceModel
Public Enum OcrExportFileType

    Text
    RTF
    Doc
    Docx
    ''' <summary>
    ''' Txt aliases Text, so both equal 0.
    ''' </summary>
    Txt = Text


End Enum
