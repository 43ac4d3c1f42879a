''' <summary>IBAN check after ISO 13616 (country code, length of the country, structure, check digits mod 97).</summary>
Public Class clsIBANValidation
    Public Enum ReturnType
        IsValid
        UnknownCountryCode
        WrongLength
        WrongStructure
        WrongChecksum
    End Enum

    ''' <summary>
    ''' Each entry is two letters, two length digits and a space, five characters in all. A code
    ''' found at a multiple of 5 therefore starts an entry: DE sits at 75, and its length "22" is
    ''' read from 77.
    ''' </summary>
    Private Const LAENGEN As String =
        "AD24 AE23 AL28 AT20 AZ28 BA20 BE16 BG22 BH22 BR29 BY28 CH21 CR22 CY28 CZ24 DE22 DK18 DO28 EE20 EG29 ES24 " &
        "FI18 FO18 FR27 GB22 GE22 GI23 GL18 GR27 GT28 HR21 HU28 IE22 IL23 IQ23 IS26 IT27 JO30 KW30 KZ20 LB28 LC32 " &
        "LI21 LT20 LU20 LV21 MC27 MD24 ME22 MK19 MR27 MT31 MU30 NL18 NO15 PK24 PL28 PS29 PT25 QA29 RO24 RS22 SA24 " &
        "SC31 SE24 SI19 SK24 SM27 ST25 SV28 TL23 TN24 TR26 UA29 VA22 VG24 XK20"

    Public Shared Function CheckIBAN(iban As String) As ReturnType
        Dim s As String = If(iban, String.Empty).Replace(" ", String.Empty).ToUpperInvariant()
        If s.Length < 4 Then Return ReturnType.WrongLength
        Dim pos As Integer = LAENGEN.IndexOf(s.Substring(0, 2) & "", StringComparison.Ordinal)
        ' The country is checked before length and structure, so a bad code gives
        ' UnknownCountryCode whatever follows it.
        If Not Char.IsLetter(s(0)) OrElse Not Char.IsLetter(s(1)) OrElse pos < 0 OrElse pos Mod 5 <> 0 Then Return ReturnType.UnknownCountryCode
        If s.Length <> CInt(LAENGEN.Substring(pos + 2, 2)) Then Return ReturnType.WrongLength
        ' Only ASCII letters and digits pass, so umlauts or punctuation give WrongStructure.
        If Not Char.IsDigit(s(2)) OrElse Not Char.IsDigit(s(3)) OrElse Not s.All(Function(c) Char.IsLetterOrDigit(c) AndAlso c < ChrW(128)) Then Return ReturnType.WrongStructure
        Dim rest As Integer = 0
        ' The first four characters move to the end, so "DE89…" is checked as "…DE89".
        For Each c As Char In s.Substring(4) & s.Substring(0, 4)
            ' Letters map from A=10 to Z=35, and digits to 0–9.
            Dim wert As Integer = If(Char.IsDigit(c), AscW(c) - 48, AscW(c) - 55)
            ' A letter shifts the remainder by 100 and a digit by 10, which matches mod 97 of the
            ' whole digit string while rest stays below 97.
            rest = If(wert > 9, (rest * 100 + wert) Mod 97, (rest * 10 + wert) Mod 97)
        Next
        Return If(rest = 1, ReturnType.IsValid, ReturnType.WrongChecksum)
    End Function
End Class
