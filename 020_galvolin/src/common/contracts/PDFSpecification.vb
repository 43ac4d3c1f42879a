Namespace common.contracts
Public Enum PDFSpecification As Integer
    PDFSpecification_Auto = 0
    PDFSpecification_1_3 = 3
    ''' <summary>
    ''' Counts up from 3, so 1_4 to 1_7 equal their minor version.
    ''' </summary>
    PDFSpecification_1_4
    PDFSpecification_1_5
    PDFSpecification_1_6
    PDFSpecification_1_7
    PDFSpecification_PDFA = 999
    ''' <summary>
    ''' Each PDF/A value is 999 plus a power of two, e.g. 5095 = 999 + 4096.
    ''' </summary>
    PDFSpecification_PDFA_1A = 5095
    PDFSpecification_PDFA_1B = 9191
    PDFSpecification_PDFA_2A = 17383
    PDFSpecification_PDFA_2B = 33767
    PDFSpecification_PDFA_2U = 66535
    PDFSpecification_PDFA_3A = 132071
    PDFSpecification_PDFA_3B = 263143
    PDFSpecification_PDFA_3U = 525287
End Enum
End Namespace
