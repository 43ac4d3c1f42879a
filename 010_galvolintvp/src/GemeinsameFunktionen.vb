''' <summary>
''' Shared helpers for counting a substring, rounding to one decimal and finding unbalanced curly
''' braces in a line. UeberzähligeGeschweifteKlammernAusgeben strips matched brace pairs through
''' repeated TrenneGeschweiftRaus calls, then counts the opening braces left with AnzahlZeichen.
''' AufEineStelleGerundet is the rounding the fee functions in Gebuehren_alt rely on.
''' </summary>
Module GemeinsameFunktionen

    ''' -------------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Anzahl eines Zeichens in einer Zeichenkette
    ''' </summary>
    ''' -------------------------------------------------------------------------------------------------
    Public Function AnzahlZeichen(ByVal vsString As String, ByVal vsZeichen As String) As Integer
        ' Ermittelt die Anzahl eines Zeichens in einer Zeichenkette
        Dim lAnzahl As Integer, lPos As Integer, lStart As Integer

        lAnzahl = 0
        lStart = 1
        Do
            lPos = InStr(lStart, vsString, vsZeichen)
            If lPos > 0 Then
                lAnzahl = lAnzahl + 1
                ' Searching again one position past each hit counts overlapping matches, so "aa"
                ' is found twice in "aaa".
                lStart = lPos + 1
            End If
        Loop While lPos
        Return lAnzahl
    End Function

    Public Function AufEineStelleGerundet(ByVal vdZahl As Double) As Double

        ' Raises the tenth once the remainder above it reaches 0.005: 12.304 gives 12.3, 12.305
        ' gives 12.4, and 3.95 gives 4.0. Int floors, so a negative value is handled from the next
        ' lower integer.
        AufEineStelleGerundet = Int(vdZahl) + Int(((vdZahl - Int(vdZahl) + 0.095) * 10)) / 10

    End Function

    ''' -------------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Geschweifte Klammernaufteilung
    ''' </summary>
    ''' -------------------------------------------------------------------------------------------------
    Public Function UeberzähligeGeschweifteKlammernAusgeben(ByVal vsZeile As String) As String
        'WORKAROUND, da sonst Trennbox nicht funktioniert
        'Geschweifte Klammernaufteilung
        Dim lAnzahl As Integer
        Dim lAnzSchliessend As Integer
        Dim lAnzOeffnend As Integer
        Dim sZeile As String

        sZeile = vsZeile
        Do
            ' Adds the previous call's result before making the next call, so each 1 (an unmatched
            ' closing brace) is counted and the final -1 never is.
            lAnzSchliessend = lAnzSchliessend + lAnzahl
            lAnzahl = TrenneGeschweiftRaus(sZeile)
        Loop While lAnzahl <> -1
        ' Only opening braces without a later partner remain. Example "a}b{c{d}e": the first call
        ' drops "a}" and returns 1. The second removes "{d}", leaving "b{ce" and returning 0. The
        ' third returns -1, so the result is "}{".
        lAnzOeffnend = AnzahlZeichen(sZeile, "{")
        Return StrDup(lAnzSchliessend, "}") & StrDup(lAnzOeffnend, "{")
    End Function

    Private Function TrenneGeschweiftRaus(ByRef vsZeile As String) As Integer
        ' INPUT: vsZeile
        ' OUTPUT: vsZeile, synchronisierte Klammer ausgedünnt oder -1 wenn keine } vorhanden
        ' RETURN: 0 wenn sync
        '         1 wenn nicht sync
        '        -1 wenn keine Klammer vorhanden
        Dim sSchliessendePosition As Integer
        Dim sOeffnendePosition As Integer
        Dim sAnfang As String
        Dim sEnde As String

        sSchliessendePosition = InStr(vsZeile, "}")
        If sSchliessendePosition > 0 Then
            sAnfang = Mid(vsZeile, sSchliessendePosition + 1)
            sEnde = Left(vsZeile, sSchliessendePosition - 1)
            sOeffnendePosition = InStrRev(sEnde, "{")
            If sOeffnendePosition > 0 Then
                ' Cuts out the nearest { before the first } together with everything between them,
                ' so nested pairs are removed from the inside out.
                vsZeile = Left(sEnde, sOeffnendePosition - 1) & sAnfang
                TrenneGeschweiftRaus = 0
            Else
                ' No { precedes this }: the text up to it is dropped and the } is reported as
                ' unmatched.
                vsZeile = sAnfang
                TrenneGeschweiftRaus = 1
            End If
        Else
            TrenneGeschweiftRaus = -1
        End If
    End Function

End Module
