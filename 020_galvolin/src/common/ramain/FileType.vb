' Explicit members run from ftUnknown = 0 to ftdoc_xml = 40 with no gaps, and the caller-named
' members continue implicitly from anothergraph = 41 to ZIP = 185. The two groups never share a
' value, so a pair of similar names such as ftPdf = 1 and PDF = 127, or ftUnknown = 0 and Unknown
' = 168, compares unequal, and a conversion between them needs an explicit mapping.
Imports galvolin.common.contracts.Exceptions
Imports galvolin.common.contracts
Imports galvolin.common.ramain

Namespace common.ramain
Public Enum FileType As Integer

    ''' <summary>
    ''' 0 is the value of an unassigned FileType variable.
    ''' </summary>
    ftUnknown = 0
    ftPdf = 1
    ftTiff = 2
    ftJpeg = 3
    ftRtf = 4
    ''' <summary>
    ''' ftRtfRA sits next to ftRtf = 4, but ftWmfRA = 9 is three away from ftWmf = 6, so no fixed
    ''' offset leads from a kind to its RA variant.
    ''' </summary>
    ftRtfRA = 5
    ftWmf = 6
    ftGif = 7
    ftHTML = 8
    ftWmfRA = 9
    ftdoc = 10
    ftDocx = 11
    ftMsg = 12
    ftBmp = 13
    ftTxt = 14
    ftXls = 15
    ftRACode = 16
    ftSff = 17
    ftCff = 18
    ftPng = 19
    ftMp3 = 20
    ftWav = 21
    ftAvi = 22
    ftRar = 23
    ftZip = 24
    ftRADC = 25
    ftPpt = 26
    ftPptx = 27
    ftXlsx = 28
    ftMime = 29
    ftHTML_MS = 30
    ''' <summary>
    ''' The _Enc members 31 to 36 follow the order doc, docx, ppt, pptx, xls, xlsx, while the plain
    ''' kinds are 10, 11, 26, 27, 15 and 28; mapping one to the other needs a lookup, not
    ''' arithmetic.
    ''' </summary>
    ftdoc_Enc = 31
    ftDocx_Enc = 32
    ftPpt_Enc = 33
    ftPptx_Enc = 34
    ftXls_Enc = 35
    ftXlsx_Enc = 36
    ft_Odt = 37
    ftEmf = 38
    ftEmz = 39
    ftdoc_xml = 40
    ' Named by callers in other parts.
    anothergraph
    anotherOffice
    anothertext
    anotherwebdata
    asciiText
    BatFile
    Begleitformular
    BegleitformularImage
    Bitmap
    BMP
    cff
    cms
    ctf
    cxt
    Deckblatt
    doc
    docm
    docx
    DOT
    EMAIL
    emailansichtdescriptor
    emessage
    EMF
    EMZ
    enc
    ExeFile
    Fax
    FAXTIFF
    FMF
    ft_doc
    ft_docx
    ft_htm
    ft_html
    ft_pdf
    ft_rtf
    ftActt
    ftAdobePDF
    ftExcel
    ftExcelx
    ftPapyreDe
    ftPapyreDeJCL
    ftPowerPoint
    ftPowerPointz
    ftWordDoc
    GIF
    graph
    Gzip
    htm
    HTML
    ico
    Innendeckblatt
    ipd
    jfif
    jpe
    JPEG
    JPG
    KeyTreeVoucher
    lwp
    lxb
    MailFile
    MESSAGE822
    mht
    mhtml
    mime
    msg
    MULTIPAGESTIFF
    MultiTIFF
    NA
    none
    OFFICE_FO_ODT
    OFFICE_PP_PMPT
    OFFICE_PP_PMPT_SECURED
    OFFICE_PP_PMPTX
    OFFICE_PP_PMPTX_SECURED
    OFFICE_WD_DOC
    OFFICE_WD_DOC_SECURED
    OFFICE_WD_DOCX
    OFFICE_WD_DOCX_SECURED
    OFFICE_XL_XLS
    OFFICE_XL_XLS_SECURED
    OFFICE_XL_XLSX
    OFFICE_XL_XLSX_SECURED
    Officel_2003_DOC
    OTHER_AUDIO
    pct
    PCX
    PDF
    PDFA
    PdfDocument
    PdfFile
    PDFX
    pgp
    PlainAnsiText
    PNG
    ppt
    pptx
    praeTxtEmailEpost
    PSD
    RA_DOCUMENT
    ra_eml
    ra_msg
    RA_TYPE_DOC
    RA_TYPE_DOCX
    RA_TYPE_HTM
    RA_TYPE_HTML
    RA_TYPE_ODT
    RA_TYPE_RTF
    RADC
    RAR
    rmc
    rtf
    rtf_doc
    RTF_SIGNATURE
    RTF_TEXT
    RtfFile
    sff
    SLIDE_ST_AVI
    SLIDE_ST_CFF
    SLIDE_ST_SFF
    text
    texts
    Textschablone
    Textverarbeitungsdokument
    tif
    TIFF
    TXT
    TxtFile
    Unknown
    Verschlussdeckblatt
    WAVE
    Weitere
    WMF
    WMF2
    wml
    Word
    WORD_HTML
    wpd
    xls
    XlsbFile
    XlsFile
    XlsmFile
    xlsx
    XlsxFile
    XML
    ZIP
End Enum
End Namespace
