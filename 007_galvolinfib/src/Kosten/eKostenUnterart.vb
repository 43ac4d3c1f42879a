' Subtype values restart in each group, so 1 means dtsPorto, dtsKopienErstf, dtsReiseSonst or
' dtsOnlineJuris. A value is only meaningful together with its cost kind.
Namespace Kosten
Public Enum eKostenUnterart
    dtsDefault = 0

    ' Porto
    dtsPorto = 1
    dtsPortoTypA = 2
    dtsPortoTypB = 4

    ' Kopien
    dtsKopienErstf = 1
    dtsKopienNErstf = 2
    dtsKopienTypA = 4
    dtsKopienTypB = 8
    dtsKopienTypC = 16
    dtsKopienTypD = 32
    dtsKopienGNotKG = 64
    dtsKopienGNotKG_Bu = 128
    dtsKopienGNotKG_A3 = 256
    dtsEingangsGNotKG_A2 = 512
    dtsEingangsGNotKG_A3 = 1024

    ' Reise
    dtsReiseSonst = 1
    dtsReiseKm = 2

    ' Online
    dtsOnlineJuris = 1
    dtsOnlineHandelsregister = 2
    dtsOnlineCEG = 4
    dtsOnlineCreditreform = 8
    dtsOnlineAnschriften = 16
    dtsOnlineUmzugsDB = 32
    dtsOnlineEMA = 64
    dtsOnlineSchufa = 128
End Enum
End Namespace
