' Cost kinds as powers of two; dtNothing is 0, and dtDefault and keatKostenerfassung alias
' dtZeithonorar (2) and dtAlle (1).
Namespace Kosten
Public Enum eKostenArt
    dtAlle = 1
    dtZeithonorar = 2
    dtPorto = 4
    dtAuslage = 8
    dtTelefon = 16
    dtReise = 32
    dtKopie = 64
    dtEDatei = 128
    dtHebegebuehr = 256
    dtOnline = 512
    dtAkto = 1024
    dtHonorarauslagen = 2048
    dtNothing = 0
    dtDefault = dtZeithonorar
    keatKostenerfassung = dtAlle
End Enum
End Namespace
