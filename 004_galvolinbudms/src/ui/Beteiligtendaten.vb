Namespace ui

    ''' <summary>Which details of a participant clsAktenBeteiligte shows beside the name (flags).</summary>
    <Flags>
    Public Enum Beteiligtendaten As Integer
        BDAdressNr = &H1
        BDKuerzel = &H2
        BDStatus = &H4
        BDEMail = &H8
        BDBetreff = &H10
        Alle = BDAdressNr Or BDKuerzel Or BDStatus Or BDEMail Or BDBetreff
    End Enum

End Namespace

Namespace ui

    ''' <summary>The Yes/No flags clsAktenBeteiligte passes as Boolean arguments.</summary>
    Friend Module YesNo
        Friend Const YES As Boolean = True
        Friend Const NO As Boolean = False
    End Module

End Namespace
