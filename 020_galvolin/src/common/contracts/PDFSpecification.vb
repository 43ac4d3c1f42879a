' PDFSpecification_Auto is 0 and so the default; versions and PDFA members carry fixed values, and
' the caller-named members continue implicitly after PDFSpecification_PDFA_3U = 525287, from
' [Default] = 525288 to Standard = 525333.
Namespace common.contracts
Public Enum PDFSpecification As Integer
    PDFSpecification_Auto = 0
    PDFSpecification_1_3 = 3
    ''' <summary>
    ''' Takes 4 implicitly after _1_3 = 3, and _1_5 to _1_7 follow as 5 to 7, so here the value
    ''' matches the last digit of the name.
    ''' </summary>
    PDFSpecification_1_4
    PDFSpecification_1_5
    PDFSpecification_1_6
    PDFSpecification_1_7
    PDFSpecification_PDFA = 999
    PDFSpecification_PDFA_1A = 5095
    PDFSpecification_PDFA_1B = 9191
    PDFSpecification_PDFA_2A = 17383
    PDFSpecification_PDFA_2B = 33767
    PDFSpecification_PDFA_2U = 66535
    PDFSpecification_PDFA_3A = 132071
    PDFSpecification_PDFA_3B = 263143
    PDFSpecification_PDFA_3U = 525287
    ' Named by callers in other parts.
    [Default]
    ''' <summary>
    ''' Implicit values do not match explicit members of similar name: PDF13 is 525293 while
    ''' PDFSpecification_1_3 is 3.
    ''' </summary>
    DefaultPDFVersion
    none
    PDF11
    PDF12
    PDF13
    PDF14
    PDF15
    PDF16
    PDF17
    PDF1_0
    PDF1_3
    PDF1_4
    PDF1_5
    PDF1_6Opti_1_4
    PDF1_7
    PDF999Opti_1_4
    PDF_14
    PDFA
    PDFA1A
    PDFA1B
    PDFA2A
    PDFA2B
    PDFA2U
    PDFA3A
    PDFA3B
    PDFA3U
    PDFA_1_4
    PDFA_1A
    PDFA_1B
    PDFA_1B_0
    PDFA_2A
    PDFA_2B
    PDFA_2U
    PDFA_3A
    PDFA_3B
    PDFA_3U
    PDFA_999
    PDFDefault
    pdfversion13
    pdfversion14
    pdfversion15
    PDFVersion_1_3
    PDFVersion_1_4
    PDFVersion_1_5
    Standard
End Enum
End Namespace
