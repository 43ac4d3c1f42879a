Imports galvolin.common.contracts.Exceptions
Imports galvolin.common.contracts
Imports galvolin.common.ramain

Namespace common.ramain
Public Enum FileType As Integer

    ''' <summary>
    ''' ftUnknown is 0, the value of an unset field. Values run 0 to 40 without gaps; each is
    ''' explicit, so order here does not set the number.
    ''' </summary>
    ftUnknown = 0
    ftPdf = 1
    ftTiff = 2
    ftJpeg = 3
    ftRtf = 4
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

End Enum
End Namespace
