' Fills grammatical placeholder tags in a line of German text so that articles, pronouns, noun
' endings and verb forms agree with an active party and a passive party. Each party is given as an
' integer: 1 to 3 pick a table row, and larger values are treated as 3 with a flag that only the
' noun-ending pass reads. tartikel is the only public entry. It copies the line into the shared
' field Zeile, runs the replacement passes in a fixed order (each one rewrites Zeile in place),
' and returns Zeile through its ByRef argument. A slot that cannot be resolved becomes "??".
Option Strict Off
Option Explicit On

Friend Class clsParteirollenPh
    ''' <summary>
    ''' Working copy of the line that every replacement pass reads and overwrites, so the passes
    ''' must run one after another on the same instance.
    ''' </summary>
    Private Zeile As String
    ''' <summary>
    ''' Articles indexed by party row (1 to 3) and by the digit in the tag (1 to 4). The columns
    ''' hold the forms for nominative, genitive, dative and accusative. Row 0 and column 0 stay
    ''' Nothing, so an index of 0 finds an empty string and the caller writes "??".
    ''' </summary>
    Private artkey(3, 4) As String
    Private prnkey(3, 4) As String
    Private pprnkey(3, 4) As String
    ''' <summary>
    ''' Possessive pronouns: the first index is the party row, the middle index comes from the
    ''' second digit of the tag, and the last index comes from the first digit.
    ''' </summary>
    Private posprnkey(3, 4, 4) As String
    ''' <summary>
    ''' Noun-ending table filled by setze_const2: 6 rows of 21 columns. Column 0 is the word stem,
    ''' columns 2 and 4 are replacement vowels, and columns 5 to 20 are endings addressed as
    ''' 4*case+4+digit.
    ''' </summary>
    Private keyword(,) As String
    ''' <summary>
    ''' Per row: the stem length, then the character positions to overwrite with keyword column 2 or
    ''' column 4; 0 means no vowel change.
    ''' </summary>
    Private keylen(,) As Integer
    ''' <summary>
    ''' Row count returned by setze_const2. It is 0 if the table failed to load, and tartikel then
    ''' retries the initialisation.
    ''' </summary>
    Private lKeywords As Integer
    ''' <summary>
    ''' When set, Chr(31) characters are stripped and any leftover noun-ending tags become "??"
    ''' instead of a "PHalphaS" marker.
    ''' </summary>
    Private bSingleModus As Boolean = False

    Public Sub New()
        Initialisiere()
    End Sub

    'Array mit Beschreibungstexten und Endungen
    Private Sub Initialisiere()
        ' Rows 1, 2 and 3 here and in prnkey/pprnkey hold masculine singular, feminine singular
        ' and plural forms; the four columns follow the same case order.
        artkey(1, 1) = "der" : artkey(1, 2) = "des" : artkey(1, 3) = "dem" : artkey(1, 4) = "den"
        artkey(2, 1) = "die" : artkey(2, 2) = "der" : artkey(2, 3) = "der" : artkey(2, 4) = "die"
        artkey(3, 1) = "die" : artkey(3, 2) = "der" : artkey(3, 3) = "den" : artkey(3, 4) = "die"

        prnkey(1, 1) = "" : prnkey(1, 2) = "es" : prnkey(1, 3) = "em" : prnkey(1, 4) = "en"
        prnkey(2, 1) = "e" : prnkey(2, 2) = "er" : prnkey(2, 3) = "er" : prnkey(2, 4) = "e"
        prnkey(3, 1) = "e" : prnkey(3, 2) = "er" : prnkey(3, 3) = "en" : prnkey(3, 4) = "e"

        pprnkey(1, 1) = "er" : pprnkey(1, 2) = "seiner" : pprnkey(1, 3) = "ihm" : pprnkey(1, 4) = "ihn"
        pprnkey(2, 1) = "sie" : pprnkey(2, 2) = "ihrer" : pprnkey(2, 3) = "ihr" : pprnkey(2, 4) = "sie"
        pprnkey(3, 1) = "sie" : pprnkey(3, 2) = "ihrer" : pprnkey(3, 3) = "ihnen" : pprnkey(3, 4) = "sie"

        posprnkey(1, 1, 1) = "sein" : posprnkey(1, 1, 2) = "seines" : posprnkey(1, 1, 3) = "seinem" : posprnkey(1, 1, 4) = "seinen"
        posprnkey(1, 2, 1) = "seine" : posprnkey(1, 2, 2) = "seiner" : posprnkey(1, 2, 3) = "seiner" : posprnkey(1, 2, 4) = "seine"
        posprnkey(1, 3, 1) = "sein" : posprnkey(1, 3, 2) = "seines" : posprnkey(1, 3, 3) = "seinem" : posprnkey(1, 3, 4) = "sein"
        posprnkey(1, 4, 1) = "seine" : posprnkey(1, 4, 2) = "seiner" : posprnkey(1, 4, 3) = "seinen" : posprnkey(1, 4, 4) = "seine"
        posprnkey(2, 1, 1) = "ihr" : posprnkey(2, 1, 2) = "ihres" : posprnkey(2, 1, 3) = "ihrem" : posprnkey(2, 1, 4) = "ihren"
        posprnkey(2, 2, 1) = "ihre" : posprnkey(2, 2, 2) = "ihrer" : posprnkey(2, 2, 3) = "ihrer" : posprnkey(2, 2, 4) = "ihre"
        posprnkey(2, 3, 1) = "ihr" : posprnkey(2, 3, 2) = "ihres" : posprnkey(2, 3, 3) = "ihrem" : posprnkey(2, 3, 4) = "ihr"
        posprnkey(2, 4, 1) = "ihre" : posprnkey(2, 4, 2) = "ihrer" : posprnkey(2, 4, 3) = "ihren" : posprnkey(2, 4, 4) = "ihre"
        posprnkey(3, 1, 1) = "ihr" : posprnkey(3, 1, 2) = "ihres" : posprnkey(3, 1, 3) = "ihrem" : posprnkey(3, 1, 4) = "ihren"
        posprnkey(3, 2, 1) = "ihre" : posprnkey(3, 2, 2) = "ihrer" : posprnkey(3, 2, 3) = "ihrer" : posprnkey(3, 2, 4) = "ihre"
        posprnkey(3, 3, 1) = "ihr" : posprnkey(3, 3, 2) = "ihres" : posprnkey(3, 3, 3) = "ihrem" : posprnkey(3, 3, 4) = "ihr"
        posprnkey(3, 4, 1) = "ihre" : posprnkey(3, 4, 2) = "ihrer" : posprnkey(3, 4, 3) = "ihren" : posprnkey(3, 4, 4) = "ihre"


        ' Passes the fields themselves ByRef, so setze_const2 re-dimensions and fills keyword and
        ' keylen directly.
        lKeywords = setze_const2(keyword, keylen)
    End Sub

    ''' <summary>
    ''' lAktiv and lPassiv select the forms for tags ending in A&gt; and P&gt; respectively.
    ''' orgzeile is replaced with the result; a Nothing argument is treated as an empty line.
    ''' </summary>
    Public Sub tartikel(lAktiv As Integer, lPassiv As Integer, ByRef orgzeile As String, bSingleMode As Boolean)
        Dim iIndexA As Integer
        Dim iIndexP As Integer
        bSingleModus = bSingleMode
        If orgzeile Is Nothing Then
            orgzeile = String.Empty
        End If
        Try
            ' A failed table load left lKeywords at 0, so the tables are rebuilt before use.
            If lKeywords = 0 Then
                Initialisiere()
            End If
            Dim bMZfemaleA As Boolean
            Dim bMZfemaleP As Boolean
            iIndexA = lAktiv
            ' Values above 3 are clamped to row 3 and remembered as a flag. For example, lAktiv=4
            ' gives iIndexA=3 and bMZfemaleA=True, and sucheEndung then uses its last ending
            ' block. Zero passes through unchanged and later yields "??".
            bMZfemaleA = (iIndexA > 3)
            If bMZfemaleA Then iIndexA = 3
            iIndexP = lPassiv
            bMZfemaleP = (iIndexP > 3)
            If bMZfemaleP Then iIndexP = 3
            Zeile = orgzeile
            If bSingleModus = True Then
                Zeile = Replace(Zeile, Chr(31), String.Empty)
            End If
            ' The upper-case variants run first in each pair, and the two-letter pronoun tags
            ' (<@PP, <@PS) are consumed before suchePronomen scans for the shorter "<@P" prefix.
            sucheArtikel(True, iIndexA, iIndexP)
            sucheArtikel(False, iIndexA, iIndexP)
            suchePersonalPronomen(True, iIndexA, iIndexP)
            suchePersonalPronomen(False, iIndexA, iIndexP)
            suchePossessivPronomen(True, iIndexA, iIndexP)
            suchePossessivPronomen(False, iIndexA, iIndexP)
            suchePronomen(iIndexA, iIndexP)
            ' The noun-ending passes receive the unclamped values, because sucheEndung derives its
            ' own index from them together with the flags.
            sucheEndung(lAktiv, lPassiv, bMZfemaleA, bMZfemaleP)
            sucheEndungBeklagte(lAktiv, lPassiv)
            sucheVerb2(iIndexA, iIndexP)
            orgzeile = Zeile
        Catch
            GenerateError("Parteirolle-tArtikel")
        End Try
    End Sub

    Private Sub GenerateError(ByVal Verursacher As String)
        Call MsgBox("Fehler", MsgBoxStyle.OkOnly, Verursacher)
    End Sub

    Private Sub sucheArtikel(ByVal bGross As Boolean, ByVal iIndexA As Integer, ByVal iIndexP As Integer)
        Const ph_a = "<@a"
        Const A_ok = "<@A"
        Dim i As Integer
        Dim tmpRolle As Integer
        Dim temp As String
        Dim Suchzeichen As String
        Dim tempZeile As String
        tempZeile = vbNullString
        i = 0
        If bGross Then
            Suchzeichen = A_ok
        Else
            Suchzeichen = ph_a
        End If
        Do
            ' Matching is case-sensitive, so the lower-case and upper-case passes never see each
            ' other's tags.
            i = InStr(i + 1, Zeile, Suchzeichen)
            If i <= 0 Then Exit Do
            ' A match without "A>" or "P>" after the digit is left as text, and the search resumes
            ' one character further on.
            If Mid(Zeile, i + 4, 2) = "A>" Then
                tmpRolle = Val(Mid(Zeile, i + 3, 1))
                temp = artkey(iIndexA, tmpRolle)
                ' Row or column 0 holds Nothing, so Len gives 0 and the slot becomes "??".
                If Len(temp) = 0 Then temp = "??"
                If bGross Then Mid(temp, 1, 1) = UCase(Mid(temp, 1, 1))
                ' Text before the tag is moved to tempZeile and Zeile is cut after the tag, and
                ' the search restarts at 1. Already replaced text is never rescanned, so a
                ' replacement can't create a new tag.
                tempZeile = tempZeile & Left(Zeile, i - 1) & temp
                Zeile = Mid(Zeile, i + 6)
                i = 0
            ElseIf Mid(Zeile, i + 4, 2) = "P>" Then
                tmpRolle = Val(Mid(Zeile, i + 3, 1))
                temp = artkey(iIndexP, tmpRolle)
                If Len(temp) = 0 Then temp = "??"
                If bGross Then Mid(temp, 1, 1) = UCase(Mid(temp, 1, 1))
                tempZeile = tempZeile & Left(Zeile, i - 1) & temp
                Zeile = Mid(Zeile, i + 6)
                i = 0
            End If
        Loop
        tempZeile = tempZeile & Zeile
        Zeile = tempZeile
    End Sub

    Private Sub suchePersonalPronomen(ByVal bGross As Boolean, ByVal iIndexA As Integer, ByVal iIndexP As Integer)
        Const ph_pp = "<@pp"
        Const ph_PP_gross = "<@PP"
        Dim i As Integer
        Dim tmpRolle As Integer
        Dim temp As String
        Dim Suchzeichen As String
        Dim tempZeile As String
        tempZeile = vbNullString
        i = 0
        If bGross Then
            Suchzeichen = ph_PP_gross
        Else
            Suchzeichen = ph_pp
        End If
        Do
            i = InStr(i + 1, Zeile, Suchzeichen)
            If i <= 0 Then Exit Do
            If Mid(Zeile, i + 5, 2) = "A>" Then
                tmpRolle = Val(Mid(Zeile, i + 4, 1))
                temp = pprnkey(iIndexA, tmpRolle)
                If Len(temp) = 0 Then temp = "??"
                If bGross Then Mid(temp, 1, 1) = UCase(Mid(temp, 1, 1))
                tempZeile = tempZeile & Left(Zeile, i - 1) & temp
                Zeile = Mid(Zeile, i + 7)
                i = 0
            ElseIf Mid(Zeile, i + 5, 2) = "P>" Then
                tmpRolle = Val(Mid(Zeile, i + 4, 1))
                temp = pprnkey(iIndexP, tmpRolle)
                If Len(temp) = 0 Then temp = "??"
                If bGross Then Mid(temp, 1, 1) = UCase(Mid(temp, 1, 1))
                tempZeile = tempZeile & Left(Zeile, i - 1) & temp
                Zeile = Mid(Zeile, i + 7)
                i = 0
            End If
        Loop
        tempZeile = tempZeile & Zeile
        Zeile = tempZeile
    End Sub
    Private Sub suchePossessivPronomen(ByVal bGross As Boolean, ByVal iIndexA As Integer, ByVal iIndexP As Integer)
        Const ph_ps = "<@ps"
        Const ph_PS_gross = "<@PS"
        Dim i As Integer
        Dim tmpRolle As Integer
        Dim temp As String
        Dim Suchzeichen As String
        Dim tempZeile As String
        Dim GenusVon As Integer
        tempZeile = vbNullString
        i = 0
        If bGross Then
            Suchzeichen = ph_PS_gross
        Else
            Suchzeichen = ph_ps
        End If
        Do
            i = InStr(i + 1, Zeile, Suchzeichen)
            If i <= 0 Then Exit Do
            If Mid(Zeile, i + 6, 2) = "A>" Then
                GenusVon = Val(Mid(Zeile, i + 4, 1))
                tmpRolle = Val(Mid(Zeile, i + 5, 1))
                temp = posprnkey(iIndexA, tmpRolle, GenusVon)
                If Len(temp) = 0 Then temp = "??"
                If bGross Then Mid(temp, 1, 1) = UCase(Mid(temp, 1, 1))
                tempZeile = tempZeile & Left(Zeile, i - 1) & temp
                Zeile = Mid(Zeile, i + 8)
                i = 0
            ElseIf Mid(Zeile, i + 6, 2) = "P>" Then
                GenusVon = Val(Mid(Zeile, i + 4, 1))
                tmpRolle = Val(Mid(Zeile, i + 5, 1))
                temp = posprnkey(iIndexP, tmpRolle, GenusVon)
                If Len(temp) = 0 Then temp = "??"
                If bGross Then Mid(temp, 1, 1) = UCase(Mid(temp, 1, 1))
                tempZeile = tempZeile & Left(Zeile, i - 1) & temp
                Zeile = Mid(Zeile, i + 8)
                i = 0
            End If
        Loop
        tempZeile = tempZeile & Zeile
        Zeile = tempZeile
    End Sub

    Private Sub suchePronomen(ByVal iIndexA As Integer, ByVal iIndexP As Integer)
        Const Suchzeichen = "<@P"
        Dim i As Integer, tmpRolle As Integer
        Dim temp As String, tempZeile As String
        tempZeile = vbNullString
        i = 0
        Do
            i = InStr(i + 1, Zeile, Suchzeichen)
            If i <= 0 Then Exit Do
            If Mid(Zeile, i + 4, 2) = "A>" Then
                tmpRolle = Val(Mid(Zeile, i + 3, 1))
                If iIndexA = 0 Then
                    temp = "??"
                Else
                    temp = prnkey(iIndexA, tmpRolle)
                End If
                tempZeile = tempZeile & Left(Zeile, i - 1) & temp
                Zeile = Mid(Zeile, i + 6)
                i = 0
            ElseIf Mid(Zeile, i + 4, 2) = "P>" Then
                tmpRolle = Val(Mid(Zeile, i + 3, 1))
                If iIndexP = 0 Then
                    temp = "??"
                Else
                    temp = prnkey(iIndexP, tmpRolle)
                End If
                tempZeile = tempZeile & Left(Zeile, i - 1) & temp
                Zeile = Mid(Zeile, i + 6)
                i = 0
            End If
        Loop
        tempZeile = tempZeile & Zeile
        Zeile = tempZeile
    End Sub


    Private Sub sucheEndung(ByVal iAktiv As Integer, ByVal iPassiv As Integer, ByVal bMZfemaleA As Boolean, ByVal bMZfemaleP As Boolean)
        Dim temp As String
        Dim tmpWort As String
        Dim tmpEndung As String
        Dim tmpFall, i, GenusVon, temp_i As Integer
        For i = 0 To lKeywords - 1
            temp = vbNullString
            temp_i = 0
            Do
                tmpWort = keyword(i, 0)
                ' The search always starts from the beginning of Zeile, and the Do loop repeats
                ' until this stem no longer appears before a tag. Each replacement removes one
                ' tag, so the loop ends.
                temp_i = InStr(Zeile, tmpWort & "<@S")
                If temp_i > 0 Then
                    temp = Left(Zeile, temp_i - 1)
                    ' Skips the stem, using its length from keylen, so that Zeile starts at the
                    ' tag. The next two lines cut the 6-character tag off.
                    Zeile = Mid(Zeile, temp_i + keylen(i, 0))
                    Dim tmpMark As String
                    tmpMark = Left(Zeile, 6)
                    Zeile = Mid(Zeile, 7)
                    GenusVon = Val(Mid(tmpMark, 4, 1))
                    ' Anything that is not "A>" is treated as the passive party. Clamped values
                    ' (above 3) go to block 3, and otherwise the block is the role minus 1.
                    If Right(tmpMark, 2) = "A>" Then
                        If bMZfemaleA Then
                            tmpFall = 3
                        Else
                            tmpFall = iAktiv - 1
                        End If
                    Else
                        If bMZfemaleP Then
                            tmpFall = 3
                        Else
                            tmpFall = iPassiv - 1
                        End If
                    End If
                    ' Role 0 gives block -1: the stem is kept but the ending becomes "??".
                    If tmpFall = -1 Then
                        'Kein Plural
                        tmpEndung = "??"
                    Else
                        ' tmpWort is reloaded from the table on every match, so a vowel change
                        ' from one match never carries over to the next.
                        If tmpFall = 1 And keylen(i, 1) > 0 Then
                            Mid(tmpWort, keylen(i, 1), 1) = keyword(i, 2)
                        ElseIf tmpFall > 1 And keylen(i, 2) > 0 Then
                            Mid(tmpWort, keylen(i, 2), 1) = keyword(i, 4)
                        End If
                        ' Worked example for "Anwalt<@S2A>" with lAktiv=2: block 1, keylen(5,1)=4,
                        ' so character 4 becomes "ä". The column is 4*1+4+2=10, which holds "in",
                        ' giving "Anwältin". With lAktiv=1 the column is 6 ("s"), giving
                        ' "Anwalts".
                        tmpEndung = keyword(i, 4 * tmpFall + 4 + GenusVon)
                    End If
                    temp = temp & tmpWort & tmpEndung & Zeile
                    Zeile = temp
                End If
            Loop While temp_i <> 0
        Next
        'Mark 'a' Luecke ersetzen
        temp = String.Empty
        ' Tags whose stem is in no table row are still in Zeile. They become "??" or "PHalphaS"
        ' plus the digit and the A/P letter.
        temp_i = 0
        Do
            temp_i = InStr(temp_i + 1, Zeile, "<@S")
            If temp_i <= 0 Then Exit Do
            If Mid(Zeile, temp_i + 4, 2) = "A>" Or Mid(Zeile, temp_i + 4, 2) = "P>" Then
                temp = temp & Left(Zeile, temp_i - 1)
                If bSingleModus Then
                    temp = temp & "??"
                Else
                    temp = temp & "PHalphaS" & Mid(Zeile, temp_i + 3, 2)
                End If
                Zeile = Mid(Zeile, temp_i + 6)
                temp_i = 0
            End If
        Loop
        temp = temp & Zeile
        Zeile = temp
    End Sub

    Private Sub sucheEndungBeklagte(iAktiv As Integer, iPassiv As Integer)
        Dim temp As String = String.Empty
        Dim tag As String
        Dim spalte As Integer
        Dim start As Integer = -1
        While True
            ' On a non-matching "<@N" tag, start stays at the match, so the next IndexOf begins
            ' one character later. After a replacement it resets to -1 on the shortened Zeile.
            start = Zeile.IndexOf("<@N", start + 1)
            If start <= -1 Then
                Exit While
            Else
                tag = Zeile.Substring(start + 3, 2)
                If tag = "A>" Then
                    spalte = iAktiv
                ElseIf tag = "P>" Then
                    spalte = iPassiv
                Else
                    spalte = -1
                End If
                If spalte > -1 Then
                    Select Case spalte
                        Case 0
                            tag = "??"

                        Case 1
                            tag = "r"

                        Case Else
                            tag = String.Empty
                    End Select
                    temp &= Zeile.Substring(0, start) & tag
                    Zeile = Zeile.Substring(start + 5)
                    start = -1
                End If
            End If
        End While
        temp &= Zeile
        Zeile = temp
    End Sub


    'Geschlechtsabhängige 2. Verben Endungen
    Private Sub sucheVerb2(ByVal iIndexA As Integer, ByVal iIndexP As Integer)
        ' Tags are "<@v" + "a@" or "p@" + "left/right" + ">". GibFall picks the left part, the
        ' right part, or both joined by "??". For example, "<@va@X/Y>" gives X for roles 1 and 2,
        ' Y for role 3, and "X??Y" for role 0.
        Const ph_v2 = "<@v"
        Dim i As Integer, k As Integer
        Dim iSlash As Integer
        Dim iPart As Integer
        Dim insert As String
        i = 1
        'Suchschleife
        Do
            i = InStr(i, Zeile, ph_v2)
            'PH gefunden
            If i Then
                ' Any other pair of characters after "<@v" gives iPart 0, so the whole tag becomes
                ' "??".
                Select Case Mid(Zeile, i + 3, 2)
                    Case "a@"
                        iPart = GibFall(iIndexA)
                    Case "p@"
                        iPart = GibFall(iIndexP)
                    Case Else
                        iPart = 0
                End Select
                ' The first ">" after the tag's prefix closes the tag, so the option text can't
                ' contain ">".
                k = InStr(i + 5, Zeile, ">")
                'kein ">" -> Endlosschleife
                If k = 0 Then Exit Do
                If iPart Then
                    insert = Mid(Zeile, i + 5, k - i - 5)
                    ' Without a "/", the jump skips the selection and the tag is replaced by its
                    ' bare inner text.
                    iSlash = InStr(insert, "/")
                    'kein "/"-> falcher PH
                    If iSlash = 0 Then GoTo weiter
                    Select Case iPart
                        Case 1
                            insert = Left(insert, iSlash - 1)
                        Case 2
                            insert = Mid(insert, iSlash + 1)
                        Case -1
                            insert = Left(insert, iSlash - 1) & "??" & Mid(insert, iSlash + 1)
                    End Select
                Else
                    insert = "??"
                End If
weiter:
                Zeile = Left(Zeile, i - 1) & insert & Mid(Zeile, k + 1)
                ' Moves i past the inserted text, so an inserted "??" or option text is not
                ' searched again. The loop ends when InStr returns 0.
                i = i + Len(insert)
            End If
        Loop While i
    End Sub

    ''' <summary>
    ''' Maps a clamped party index to a choice for sucheVerb2: 1 and 2 give 1 (left part), 3 gives 2
    ''' (right part), 0 gives -1 (both parts), and anything else gives 0 ("??").
    ''' </summary>
    Private Function GibFall(ByVal iRolle As Integer) As Integer

        Dim fallend As Integer
        fallend = 0
        Select Case iRolle
            Case 3
                fallend = 2
                'D-Form
            Case 0
                fallend = -1
                'Kein 3.Fall
            Case 1, 2
                fallend = 1
                'Normal
        End Select
        Return fallend
    End Function

    'Irreguläre Verben 2 und geschlechtsabhängige Endungen
    Private Function setze_const2(ByRef keyword As String(,), ByRef keylen As Integer(,)) As Integer
        ' Parses six comma-separated records into keyword and keylen. It returns 6 when all are
        ' valid, or the default 0 when a record has the wrong field count.
        Dim ANr, i As Integer
        Dim tmpWert As String()
        Dim tmpKeyword(5) As String
        Dim tmpKeylen(5) As String
        ' Each record must split into exactly 21 fields: stem, four vowel fields, then four blocks
        ' of four endings. A field of one space is a real value and an empty field means no
        ' ending.
        tmpKeyword(0) = "e, , , , ,,n,n,n,,n,n,,n,n,n,n,n,n,n,n"
        tmpKeylen(0) = "1,0,0"
        tmpKeyword(1) = "er, , , , ,,s,,,in,in,in,in,,,n,,innen,innen,innen,innen"
        tmpKeylen(1) = "2,0,0"
        tmpKeyword(2) = "g, , , , ,e,en,en,en,in,in,in,in,en,en,en,en,innen,innen,innen,innen"
        tmpKeylen(2) = "1,0,0"
        tmpKeyword(3) = "Mandant, , , , ,,en,en,en,in,in,in,in,en,en,en,en,innen,innen,innen,innen"
        tmpKeylen(3) = "7,0,0"
        tmpKeyword(4) = "Rechtsanwalt,a,ä,a,ä,,s,,,in,in,in,in,e,e,en,e,innen,innen,innen,innen"
        ' Stem length 12, and the vowel at position 10 ("a" in "Rechtsanwalt") is replaced for
        ' blocks 1 and above.
        tmpKeylen(4) = "12,10,10"
        tmpKeyword(5) = "Anwalt,a,ä,a,ä,,s,,,in,in,in,in,e,e,en,e,innen,innen,innen,innen"
        tmpKeylen(5) = "6,4,4"


        'Arrays dimensionieren
        ReDim keyword(5, 20)
        ReDim keylen(5, 2)

        For ANr = 0 To 5
            tmpWert = Split(tmpKeyword(ANr), ",")
            ' A malformed record shows a message and jumps to the end, skipping the line that sets
            ' the count to 6. Rows filled before the bad record keep their values.
            If UBound(tmpWert) <> 20 Then
                MsgBox("Falsche Datensatzlänge 'Word' = " & ANr, MsgBoxStyle.OkOnly, "setze_const2")
                GoTo weiter
            End If
            For i = 0 To 20
                keyword(ANr, i) = tmpWert(i)
            Next

            tmpWert = Split(tmpKeylen(ANr), ",")
            If UBound(tmpWert) <> 2 Then
                MsgBox("Falsche Datensatzlänge 'Len' = " & ANr, MsgBoxStyle.OkOnly, "setze_const2")
                GoTo weiter
            End If
            For i = 0 To 2
                keylen(ANr, i) = Val(tmpWert(i))
            Next
        Next

        'Gesamtanzahl der Irregulaeren Verben
        setze_const2 = 6

' Reached only through GoTo, in which case the function result was never set and is 0.
weiter:
    End Function
End Class
