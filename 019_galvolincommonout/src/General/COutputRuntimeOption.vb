Namespace General

''' <summary>
''' Switches of the output libraries for this process (font embedding, font substitutes, PDF/A
''' level, OCR pre/post processing). The values are the defaults; a host may set them at start.
''' </summary>
Public Class COutputRuntimeOption

    ''' <summary>0: Word documents keep the caller's PDF specification; else PDF/A is created.</summary>
    Public Shared Property CreateDefaultPDFA4WordDocs As Integer = 1

    ''' <summary>Not 0: scans go through PDFPreNPostOCRProcessor around the OCR.</summary>
    Public Shared Property UseSelvoLioPreNPostOCRProcessor As Integer = 0

    ''' <summary>0: no font embedding; 1 (COnOff.OK): fonts are embedded on save.</summary>
    Public Shared Property FontEmbeddingProcOn As Integer = 1

    Public Shared Property UseDefaultFontSubtitutes As Integer = 1
    Public Shared Property UseType1FontSubtitutes As Integer = 1
    Public Shared Property UseWindowsFontSubtitutes As Integer = 1

    ''' <summary>Not 0: fonts are embedded by PDFFontEmbedding instead of the PDF/A converter.</summary>
    Public Shared Property UseSelvoLioFastFontEmbeddingRoutine As Integer = 0

    ''' <summary>The program registered as privileged for output (its file name).</summary>
    Public Shared Property RegisterApplicationPrivilege As String = String.Empty

    ''' <summary>PDF/A level used when none is given, as a conformance name (e.g. "e_Level2B"); empty gives e_Level2U.</summary>
    Public Shared Property SetDefaultPDFALevel As String = String.Empty

End Class

End Namespace
