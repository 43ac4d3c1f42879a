Namespace bu.dms
    ''' <summary>
    ''' How scans are saved as PDF (RMEnvironment.PrintingSettings.PDFSaveMode of galvolin.common.out:
    ''' INI 32EloAkt [Allgemein] Komprimieren=1 gives Image, else PagePerTiff).
    ''' </summary>
    Public Enum PDFSaveMode
        PagePerTiff
        Image
    End Enum
End Namespace
