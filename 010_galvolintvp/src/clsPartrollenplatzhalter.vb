Public Class clsPartrollenplatzhalter
    ''' <summary>
    ''' Definite articles indexed (role 1..3, case 1..4); the case columns run nominative, genitive,
    ''' dative, accusative, as the masculine row der/des/dem/den shows, and row and column 0 stay
    ''' Nothing, which the lookups turn into "??".
    ''' </summary>
    Private Shared artkey(3, 4) As String
    ''' <summary>
    ''' Endings per (role, case) appended by suchePronomen; masculine nominative is the empty
    ''' string, so that lookup adds no text rather than "??".
    ''' </summary>
    Private Shared prnkey(3, 4) As String
    ''' <summary>
    ''' Personal pronouns per (role, case), e.g. pprnkey(1, 3) = "ihm".
    ''' </summary>
    Private Shared pprnkey(3, 4) As String
    ''' <summary>
    ''' Possessive pronouns indexed (owner role, gender of the possessed noun with 1..4 as
    ''' masculine, feminine, neuter, plural, case).
    ''' </summary>
    Private Shared posprnkey(3, 4, 4) As String
    ''' <summary>
    ''' Working copy of the text; every pass reads and rewrites this one shared string, so the
    ''' passes run one after another on the same line.
    ''' </summary>
    Private Shared Zeile As String
    ''' <summary>
    ''' Cached ich/wir choice, 1 or 2; 0 means the profile has not been read yet.
    ''' </summary>
    Private Shared mlIchWirIndex As Integer
    ''' <summary>
    ''' Private ending table rebuilt by setze_const2 on every tartikel call: one keyword row of 21
    ''' fields per stem word, three length/position numbers per row in keylen, and the row count in
    ''' lKeywords (0 if building failed).
    ''' </summary>
    Private Shared keyword(,) As String, keylen(,) As Integer, lKeywords As Integer
    ''' <summary>
    ''' Public copy of the same ending table, filled by LeseEndungsDatei; the passes of this class
    ''' read the private copy.
    ''' </summary>
    Public Shared glKeywords As Integer
    Public Shared gsKeyword(,) As String, glKeylen(,) As Integer

    Private Shared bSingleModus As Boolean = False

    ''' <summary>
    ''' Every member is Shared, so callers use the class name directly.
    ''' </summary>
    Private Sub New()
        ' Klasse wird von Aussen nicht instanziiert
    End Sub

    Public Shared Function tartikel2(ByVal orgzeile As String) As String

        ' Row 1 (ich) and row 2 (wir) match GibEinstellungIchWir's result; columns 1..4 match the
        ' digit in the tag.
        Dim ichwir(2, 4) As String

        Try

            ichwir(1, 1) = "ich"
            ichwir(1, 2) = "mein"
            ichwir(1, 3) = "mir"
            ichwir(1, 4) = "mich"
            ichwir(2, 1) = "wir"
            ichwir(2, 2) = "unser"
            ichwir(2, 3) = "uns"
            ichwir(2, 4) = "uns"
            Zeile = orgzeile

            sucheIchWir(True, ichwir)
            sucheIchWir(False, ichwir)

            sucheVerb()

        Catch

        End Try

        ' The empty Catch swallows any exception, so the caller gets Zeile as far as the passes
        ' had rewritten it.
        Return Zeile
    End Function

    Private Shared Sub sucheVerb()

        Dim lStart As Integer
        Dim lEnd As Integer
        Dim lPos As Integer
        Dim iIchWir As Integer
        Dim zep As String

        lStart = 1
        Do
            lStart = InStr(lStart, Zeile, "<@ve@", CompareMethod.Binary)
            If lStart = 0 Then Exit Do

            iIchWir = GibEinstellungIchWir()
            ' Without a closing ">" the rest of the line is left as it is and the pass ends.
            lEnd = InStr(lStart + 5, Zeile, ">", CompareMethod.Binary)
            If lEnd = 0 Then Exit Do

            If iIchWir = 0 Then
                zep = "??"
            Else
                zep = Mid(Zeile, lStart + 5, lEnd - lStart - 5)
                lPos = InStr(zep, "/", CompareMethod.Binary)
                If lPos = 0 Then GoTo nextniner
                Select Case iIchWir
                    Case 1          ' ich
                        zep = Left(zep, lPos - 1)
                    Case 2          ' wir
                        zep = Mid(zep, lPos + 1)
                    Case -1         ' unsichtbar
                        zep = Left(zep, lPos - 1) & "??" & Mid(zep, lPos + 1)
                End Select
            End If

nextniner:
            ' The tag from "<" through ">" is swapped for zep; after the addition below lStart is
            ' at least 1, so only the Exit Do statements end the loop.
            Zeile = Left(Zeile, lStart - 1) & zep & Mid(Zeile, lEnd + 1)
            ' Continuing just past the inserted text keeps the replacement from being scanned
            ' again.
            lStart = lStart + Len(zep)
        Loop Until lStart = 0

    End Sub

    Private Shared Sub sucheIchWir(ByVal bGross As Boolean, ByVal ichwir(,) As String)

        Dim lStart As Integer
        Dim iIndexA As Integer
        Dim iIchWir As Integer
        Dim strAusgabe As String = String.Empty
        Dim Zep As String
        Dim peilen As String

        lStart = 0
        If bGross Then peilen = "<@E" Else peilen = "<@e"
        Do
            lStart = InStr(lStart + 1, Zeile, peilen, CompareMethod.Binary)
            If lStart = 0 Then Exit Do

            ' Only "<@E" plus one character plus ">" is replaced; other occurrences, and digits
            ' outside 1..4 (Val gives 0 for a non-digit), stay in place and the search goes on
            ' from lStart + 1.
            If Mid(Zeile, lStart + 4, 1) = ">" Then          '<@A>
                iIndexA = Val(Mid(Zeile, lStart + 3, 1))
                If iIndexA > 0 And iIndexA < 5 Then        '<@E#>
                    iIchWir = GibEinstellungIchWir()
                    Zep = ichwir(iIchWir, iIndexA)
                    ' The Mid$ statement changes only the local Zep; the ichwir entries stay lower
                    ' case.
                    If bGross Then Mid$(Zep, 1, 1) = UCase(Mid(Zep, 1, 1))
                    strAusgabe = String.Concat(strAusgabe, Left(Zeile, lStart - 1), Zep)
                    Zeile = Mid(Zeile, lStart + 5)
                    lStart = 0
                End If
            End If

        Loop

        ' The text after the last replaced tag, including any skipped tags, completes the line.
        strAusgabe = String.Concat(strAusgabe, Zeile)
        Zeile = strAusgabe

    End Sub

    ''' <summary>
    ''' On the first call, reads IchOderWir from section Autorentexte of BENUTZER\32WWDRCK.INI under
    ''' the data path (default "1") and caches it. Any value other than 1 or 2, including text that
    ''' Val turns into 0, falls back to 1, so the result is always 1 or 2, and later changes to the
    ''' file are not seen by this process.
    ''' </summary>
    Private Shared Function GibEinstellungIchWir() As Integer
        Dim iIchWir As Integer
        If mlIchWirIndex = 0 Then
            With galvolin.common.ramain.RARuntime.Instance
                iIchWir = Val(.RAGetProfile("Autorentexte", "IchOderWir", "1", .RAAddBackSlash(.RAPlatz.sDatPath) & "BENUTZER\32WWDRCK.INI"))
            End With
            If iIchWir < 1 Or iIchWir > 2 Then iIchWir = 1
            mlIchWirIndex = iIchWir
        End If
        Return mlIchWirIndex
    End Function

    ''' <summary>
    ''' Resolves all party-role tags in orgzeile in place; lAktiv and lPassiv pick the table rows,
    ''' and a value above 3 sets the matching bMZfemale flag and is lowered to 3. On an exception,
    ''' e.g. from a negative role that puts a table index out of bounds, orgzeile keeps its value
    ''' and modMain.GenerateError is called.
    ''' </summary>
    Public Shared Sub tartikel(ByVal lAktiv As Integer, ByVal lPassiv As Integer, ByRef orgzeile As String, bSingleMode As Boolean)
        Dim lPassivindex As Integer = 0

        Dim bMZfemaleA, bMZfemaleP As Boolean
        Dim iAIndex As Integer
        bSingleModus = bSingleMode

        ' Nothing becomes an empty string, so the passes always work on text.
        If orgzeile Is Nothing Then orgzeile = String.Empty

        Try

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


            ' If setze_const2 fails it returns 0, and sucheEndung's keyword loop then runs no
            ' times.
            lKeywords = setze_const2(keyword, keylen)
            ' Example: lAktiv = 4 sets bMZfemaleA and becomes 3, so articles and pronouns use the
            ' plural row while sucheEndung uses its fourth ending block.
            bMZfemaleA = lAktiv > 3
            If bMZfemaleA Then lAktiv = 3
            iAIndex = lAktiv
            bMZfemaleP = lPassiv > 3
            If bMZfemaleP Then lPassiv = 3
            lPassivindex = lPassiv

            Zeile = orgzeile

            ' Der Text wird mit den Werten von @Aktiv@ und @Passiv@ belegt ....
            If bSingleModus Then

                ' Escape-Zeichen entfernen
                Zeile = Replace(Zeile, Chr(31), "", 1, -1, CompareMethod.Binary)

            End If

            ' The two-letter "<@PP"/"<@PS" tags are resolved before suchePronomen scans for the
            ' bare "<@P" prefix.
            sucheArtikel(True, lAktiv, lPassiv) ' @A@
            sucheArtikel(False, lAktiv, lPassiv) ' @a@
            suchePersonalPronomen(True, lAktiv, lPassiv) '@PP@
            suchePersonalPronomen(False, lAktiv, lPassiv) '@pp@
            suchePossessivPronomen(True, lAktiv, lPassiv) '@PS@
            suchePossessivPronomen(False, lAktiv, lPassiv) '@ps@
            suchePronomen(lAktiv, lPassiv)  ' @p@ und @P@
            sucheEndung(iAIndex, lPassivindex, bMZfemaleA, bMZfemaleP)           ' @S...@
            sucheEndungBeklagte(iAIndex, lPassivindex)
            ' sucheVerb2 also matches "<@ve@" tags and turns them into "??", so text meant for
            ' tartikel2 has to go through tartikel2 before it reaches this call.
            sucheVerb2(lAktiv, lPassiv)          ' @v...@

            ' Reached only when every pass succeeded.
            orgzeile = Zeile

        Catch
            Call modMain.GenerateError("Parteirolle-tArtikel")
        End Try

    End Sub

    Private Shared Sub sucheArtikel(ByVal bGross As Boolean, ByVal iIndexA As Integer, ByVal iIndexP As Integer)

        '@A3@ --> den Kunden    => @A@ + @XXX@ + @3@
        '@P3@ --> den Gegner    => @P@ + @XXX@ + @3@
        '@a3@ --> den mutmaßlichen Täter => @a@ + @XXX@ + @3@
        '@p3@ --> den angeblichen Vater  => @p@ + @XXX@ + @3@

        Dim strAusgabe As String = String.Empty
        Dim lStart As Integer
        Dim iIndex As Integer
        Dim sartikel As String
        Dim peilen As String

        lStart = 0
        If bGross Then peilen = "<@A" Else peilen = "<@a"

        Do
            lStart = InStr(lStart + 1, Zeile, peilen, CompareMethod.Binary)
            If lStart <= 0 Then Exit Do

            'sollt' aber nur dann gemacht werden, wenn NICHT PA# oder PP# oder PS# auf die Position folgt 
            'oder es müsste analog zu posses...... geschehen
            If Mid(Zeile, lStart + 4, 2) = "A>" Then
                iIndex = Val(Mid(Zeile, lStart + 3, 1))
                sartikel = artkey(iIndexA, iIndex)

                If Len(sartikel) = 0 Then

                    sartikel = "??"

                End If

                If bGross Then Mid$(sartikel, 1, 1) = UCase(Mid(sartikel, 1, 1))

                strAusgabe = String.Concat(strAusgabe, Left(Zeile, lStart - 1), sartikel)    'dem Artikel vorangestellten Text übernehmen --
                ' Zeile is cut past the tag, so restarting at 0 scans only unprocessed text.
                Zeile = Mid(Zeile, lStart + 6)
                lStart = 0
            ElseIf Mid(Zeile, lStart + 4, 2) = "P>" Then
                iIndex = Val(Mid(Zeile, lStart + 3, 1))
                sartikel = artkey(iIndexP, iIndex)

                If Len(sartikel) = 0 Then

                    sartikel = "??"

                End If

                If bGross Then Mid$(sartikel, 1, 1) = UCase(Mid(sartikel, 1, 1))

                strAusgabe = String.Concat(strAusgabe, Left(Zeile, lStart - 1), sartikel)    ' dem Artikel vorangestellten Text übernehmen -- 
                Zeile = Mid(Zeile, lStart + 6)
                lStart = 0
            End If

        Loop

        strAusgabe = String.Concat(strAusgabe, Zeile)
        Zeile = strAusgabe

    End Sub

    Private Shared Sub suchePersonalPronomen(ByVal bGross As Boolean, ByVal iIndexA As Integer, ByVal iIndexP As Integer)

        '@PPA3@ --> der Kläger er   => @PP@ + @X@ + @3@
        '@PPP3@ --> der Kläger er   => @PP@ + @X@ + @3@
        '@pp3@ --> der Kläger er    => @pp@ + @X@ + @3@

        Dim strAusgabe As String = String.Empty
        Dim lStart As Integer
        Dim iIndex As Integer
        Dim sPPunkt As String
        Dim peilen As String

        lStart = 0
        If bGross Then peilen = "<@PP" Else peilen = "<@pp"
        Do
            lStart = InStr(lStart + 1, Zeile, peilen, CompareMethod.Binary)
            If lStart <= 0 Then Exit Do

            If Mid(Zeile, lStart + 5, 2) = "A>" Then
                iIndex = Val(Mid(Zeile, lStart + 4, 1))
                sPPunkt = pprnkey(iIndexA, iIndex)

                If Len(sPPunkt) = 0 Then

                    sPPunkt = "??"

                End If

                If bGross Then Mid$(sPPunkt, 1, 1) = UCase(Mid(sPPunkt, 1, 1))

                strAusgabe = String.Concat(strAusgabe, Left(Zeile, lStart - 1), sPPunkt)        ' dem Artikel vorangestellten Text übernehmen -- 
                Zeile = Mid(Zeile, lStart + 7)
                lStart = 0
            ElseIf Mid(Zeile, lStart + 5, 2) = "P>" Then
                iIndex = Val(Mid(Zeile, lStart + 4, 1))
                sPPunkt = pprnkey(iIndexP, iIndex)

                If Len(sPPunkt) = 0 Then

                    sPPunkt = "??"

                End If

                If bGross Then Mid$(sPPunkt, 1, 1) = UCase(Mid(sPPunkt, 1, 1))

                strAusgabe = String.Concat(strAusgabe, Left(Zeile, lStart - 1), sPPunkt)     ' dem Artikel vorangestellten Text übernehmen 
                Zeile = Mid(Zeile, lStart + 7)
                lStart = 0
            End If

        Loop

        strAusgabe = String.Concat(strAusgabe, Zeile)
        Zeile = strAusgabe

    End Sub

    Private Shared Sub suchePossessivPronomen(ByVal bGross As Boolean, ByVal iIndexA As Integer, ByVal iIndexP As Integer)

        '@PSA32@ --> der Kläger sein Auto   => @PS@ + @X@ + @32@
        '@ps32@ --> der test ihr Auto   => @pS@ + @X@ + @32@

        Dim strAusgabe As String = String.Empty
        Dim lStart As Integer
        Dim iIndex1, iIndex2 As Integer
        Dim sPPunkt As String
        Dim peilen As String

        lStart = 0
        If bGross Then peilen = "<@PS" Else peilen = "<@ps"
        Do
            lStart = InStr(lStart + 1, Zeile, peilen, CompareMethod.Binary)
            If lStart <= 0 Then Exit Do

            If Mid(Zeile, lStart + 6, 2) = "A>" Then
                iIndex1 = Val(Mid(Zeile, lStart + 4, 1))
                iIndex2 = Val(Mid(Zeile, lStart + 5, 1))
                sPPunkt = posprnkey(iIndexA, iIndex2, iIndex1)

                If Len(sPPunkt) = 0 Then

                    sPPunkt = "??"

                End If

                If bGross Then Mid$(sPPunkt, 1, 1) = UCase(Mid(sPPunkt, 1, 1))

                strAusgabe = String.Concat(strAusgabe, Left(Zeile, lStart - 1), sPPunkt)            ' dem Artikel vorangestellten Text übernehmen -- 
                Zeile = Mid(Zeile, lStart + 8)
                lStart = 0
            ElseIf Mid(Zeile, lStart + 6, 2) = "P>" Then
                iIndex1 = Val(Mid(Zeile, lStart + 4, 1))
                iIndex2 = Val(Mid(Zeile, lStart + 5, 1))
                sPPunkt = posprnkey(iIndexP, iIndex2, iIndex1)

                If Len(sPPunkt) = 0 Then

                    sPPunkt = "??"

                End If

                If bGross Then Mid$(sPPunkt, 1, 1) = UCase(Mid(sPPunkt, 1, 1))

                strAusgabe = String.Concat(strAusgabe, Left(Zeile, lStart - 1), sPPunkt)         ' dem Artikel vorangestellten Text übernehmen 
                Zeile = Mid(Zeile, lStart + 8)
                lStart = 0
            End If

        Loop

        strAusgabe = String.Concat(strAusgabe, Zeile)
        Zeile = strAusgabe

    End Sub

    Private Shared Sub suchePronomen(ByVal iIndexA As Integer, ByVal iIndexP As Integer)

        '@P1@   ich
        '@PA3@
        '@P341@
        '@ps143@
        '@P@


        Dim strAusgabe As String = String.Empty
        Dim lStart As Integer
        Dim iIndexPfad As Integer
        Dim sPronomen As String

        lStart = 0
        Do
            lStart = InStr(lStart + 1, Zeile, "<@P", CompareMethod.Binary)
            If lStart <= 0 Then Exit Do

            If Mid(Zeile, lStart + 4, 2) = "A>" Then
                iIndexPfad = Val(Mid(Zeile, lStart + 3, 1))
                If iIndexA = 0 Then

                    sPronomen = "??"

                Else

                    sPronomen = prnkey(iIndexA, iIndexPfad)

                End If

                strAusgabe = String.Concat(strAusgabe, Left(Zeile, lStart - 1), sPronomen)
                Zeile = Mid(Zeile, lStart + 6)
                lStart = 0

            ElseIf Mid(Zeile, lStart + 4, 2) = "P>" Then

                iIndexPfad = Val(Mid(Zeile, lStart + 3, 1))
                If iIndexP = 0 Then

                    sPronomen = "??"

                Else

                    sPronomen = prnkey(iIndexP, iIndexPfad)

                End If

                strAusgabe = String.Concat(strAusgabe, Left(Zeile, lStart - 1), sPronomen)
                Zeile = Mid(Zeile, lStart + 6)
                lStart = 0

            End If
        Loop

        strAusgabe = String.Concat(strAusgabe, Zeile)
        Zeile = strAusgabe

    End Sub

    Private Shared Sub sucheEndung(ByVal iAktiv As Integer, ByVal iPassiv As Integer, _
                                   ByVal bMZfemaleA As Boolean, ByVal bMZfemaleP As Boolean)

        Dim strAusgabe As String
        Dim sArtikel As String
        Dim sOrg As String
        Dim lStart As Integer
        Dim iIndexO As Integer

        Dim iPosition As Integer

        For iWort As Integer = 0 To lKeywords - 1
            strAusgabe = String.Empty
            lStart = 0
            Do
                sOrg = keyword(iWort, 0)
                ' The search always starts at the beginning because the tag just handled has been
                ' removed; binary comparison keeps the match case-sensitive, so "Anwalt" does not
                ' match inside "Rechtsanwalt".
                lStart = InStr(Zeile, sOrg & "<@S", CompareMethod.Binary)       'Schlüsselwort suchen
                If lStart > 0 Then
                    strAusgabe = Left(Zeile, lStart - 1)                     'vor Schlüsselwort übernehmen
                    ' keylen(iWort, 0) equals the word's length, so Zeile now starts exactly at
                    ' "<@S" and sTrenn takes the 6-character tag, such as "<@S2A>".
                    Zeile = Mid(Zeile, lStart + keylen(iWort, 0))

                    Dim sTrenn As String = Left(Zeile, 6)
                    Zeile = Mid(Zeile, 7)
                    iIndexO = Val(Mid(sTrenn, 4, 1))                            'aus Org-String die Geschlechtsindex holen

                    ' Any tag not ending in "A>" is treated as passive here.
                    If Right(sTrenn, 2) = "A>" Then                              'Endung nach der Parteirolle Aktiv
                        ' Roles 1..3 give iPosition 0..2, the flagged case gives 3, and role 0
                        ' gives -1.
                        If bMZfemaleA Then iPosition = 3 Else iPosition = iAktiv - 1

                    Else                                                        'Endung nach der Parteirolle Passiv

                        If bMZfemaleP Then iPosition = 3 Else iPosition = iPassiv - 1

                    End If

                    If iPosition = -1 Then
                        sArtikel = "??"
                    Else
                        ' keylen columns 1 and 2 hold the character position to change for
                        ' iPosition 1 and for 2 or 3, and keyword columns 2 and 4 hold the new
                        ' letter; a position of 0 means no change. sOrg is reloaded from the table
                        ' on each match, so a change never carries over to the next one.
                        If iPosition = 1 AndAlso keylen(iWort, 1) > 0 Then
                            Mid$(sOrg, keylen(iWort, 1), 1) = keyword(iWort, 2)
                        ElseIf iPosition > 1 AndAlso keylen(iWort, 2) > 0 Then
                            Mid$(sOrg, keylen(iWort, 2), 1) = keyword(iWort, 4)
                        End If
                        ' Endings start at column 5 in blocks of four: column 4*iPosition + 4 +
                        ' case. Example: "Anwalt<@S1A>" with lAktiv 2 gives iPosition 1; position
                        ' 4 becomes "ä" and column 9 adds "in", giving "Anwältin". With lAktiv 3
                        ' and case 3 it becomes "Anwälten".
                        sArtikel = keyword(iWort, (4 * iPosition + 4) + iIndexO)

                    End If

                    strAusgabe = String.Concat(strAusgabe, sOrg, sArtikel, Zeile)
                    Zeile = strAusgabe
                End If

            Loop Until lStart = 0

        Next iWort

        strAusgabe = String.Empty
        lStart = 0
        Do
            lStart = InStr(lStart + 1, Zeile, "<@S", CompareMethod.Binary)
            If lStart <= 0 Then Exit Do
            ' Other "<@S" text is skipped, and the search continues after it.
            If Mid(Zeile, lStart + 4, 2) = "A>" OrElse Mid(Zeile, lStart + 4, 2) = "P>" Then
                strAusgabe = String.Concat(strAusgabe, Left(Zeile, lStart - 1))

                ' Mid(Zeile, lStart + 3, 2) is the digit and the role letter, so "<@S2A>" becomes
                ' "PHalphaS2A".
                If bSingleModus Then strAusgabe = String.Concat(strAusgabe, "??") Else strAusgabe = strAusgabe & "PHalphaS" & Mid(Zeile, lStart + 3, 2)

                Zeile = Mid(Zeile, lStart + 6)
                lStart = 0
            End If

        Loop

        strAusgabe = String.Concat(strAusgabe, Zeile)
        Zeile = strAusgabe

    End Sub

    Private Shared Sub sucheEndungBeklagte(ByVal iAktiv As Integer, ByVal iPassiv As Integer)

        Dim iPosition As Integer
        Dim strAusgabe As String = String.Empty
        Dim Endung As String

        Dim iStart As Integer = -1
        Do
            iStart = Zeile.IndexOf("<@N", iStart + 1)
            If iStart <= -1 Then Exit Do

            ' A "<@N" within the last four characters leaves no room for Substring(iStart + 3, 2);
            ' the call then throws, and the exception reaches tartikel's Catch.
            Endung = Zeile.Substring(iStart + 3, 2)

            If Endung = "A>" Then

                iPosition = iAktiv

            ElseIf Endung = "P>" Then

                iPosition = iPassiv

            Else

                iPosition = -1
            End If

            If iPosition > -1 Then

                Select Case iPosition
                    Case 0 : Endung = "??"
                    Case 1 : Endung = "r"
                    Case Else : Endung = String.Empty
                End Select

                strAusgabe = String.Concat(strAusgabe, Zeile.Substring(0, iStart), Endung)
                Zeile = Zeile.Substring(iStart + 5)
                ' Resetting to -1 scans the shortened remainder from its start; unmatched "<@N"
                ' text is passed over by the iStart + 1 search.
                iStart = -1
            End If

        Loop

        strAusgabe &= Zeile
        Zeile = strAusgabe

    End Sub

    Private Shared Sub sucheVerb2(ByVal iIndexA As Integer, ByVal iIndexP As Integer)

        Dim lStart As Integer
        Dim lEnd As Integer
        Dim lPos As Integer
        Dim iFall As Integer
        Dim zeil_p As String

        lStart = 1

        Do
            lStart = InStr(lStart, Zeile, "<@v", CompareMethod.Binary)
            If lStart = 0 Then Exit Do

            ' Welches Geschlecht
            Select Case Mid(Zeile, lStart + 3, 2)
                Case "a@"
                    iFall = GibFall(iIndexA)
                Case "p@"
                    iFall = GibFall(iIndexP)
                Case Else
                    iFall = 0
            End Select

            lEnd = InStr(lStart + 5, Zeile, ">", CompareMethod.Binary)
            If lEnd = 0 Then Exit Do
            If iFall = 0 Then
                zeil_p = "??"
            Else
                zeil_p = Mid(Zeile, lStart + 5, lEnd - lStart - 5)
                lPos = InStr(zeil_p, "/", CompareMethod.Binary)
                ' Without a slash the content is inserted as it stands.
                If lPos = 0 Then GoTo zn_c_s
                Select Case iFall
                    Case 1 : zeil_p = Left(zeil_p, lPos - 1)
                    Case 2 : zeil_p = Mid(zeil_p, lPos + 1)
                    Case -1 : zeil_p = Left(zeil_p, lPos - 1) & "??" & Mid(zeil_p, lPos + 1)
                End Select
            End If

zn_c_s:
            Zeile = Left(Zeile, lStart - 1) & zeil_p & Mid(Zeile, lEnd + 1)
            ' Continuing after the inserted text keeps it from being rescanned; an empty result
            ' leaves lStart where the removed tag began.
            lStart = lStart + Len(zeil_p)
        Loop Until lStart = 0

    End Sub

    ''' <summary>
    ''' Maps a role to the choice used by sucheVerb2: 1 means the left alternative, 2 the right, -1
    ''' both, and 0, for any role outside 0..3, none.
    ''' </summary>
    Private Shared Function GibFall(ByVal iRolle As Integer) As Integer
        Dim ifall As Integer = 0
        Select Case iRolle
            Case 3                      ' Plural --> Dativ
                ifall = 2
            Case 0                      ' unbekannt --> üersetzung herausnehmen
                ifall = -1
            Case 1, 2
                ifall = 1
        End Select
        Return ifall
    End Function

    ''' <summary>
    ''' Builds the public table from the same built-in constants as tartikel's private table and
    ''' returns its row count: 6, or 0 when a row fails validation.
    ''' </summary>
    Public Shared Function LeseEndungsDatei() As Integer
        glKeywords = setze_const2(gsKeyword, glKeylen)
        Return glKeywords
    End Function

    ''' <summary>
    ''' Parses six built-in rows into keyword(5, 20) and keylen(5, 2) and returns 6; a row with the
    ''' wrong field count shows a message box and returns 0, leaving the arrays partly filled.
    ''' </summary>
    Private Shared Function setze_const2(ByRef keyword(,) As String, ByRef keylen(,) As Integer) As Integer

        Dim i As Integer
        Dim j As Integer
        Dim arr1(5) As String
        Dim arr2(5) As String
        Dim ar() As String

        ' Each arr1 row has 21 fields: 0 is the word, 1..4 are vowel letters, of which sucheEndung
        ' reads columns 2 and 4, and 5..20 are four blocks of four case endings for iPosition
        ' 0..3. Each arr2 row holds the word's length and the vowel positions for iPosition 1 and
        ' for 2..3, where 0 means none.
        arr1(0) = "e, , , , ,,n,n,n,,n,n,,n,n,n,n,n,n,n,n"
        arr2(0) = "1,0,0"
        arr1(1) = "er, , , , ,,s,,,in,in,in,in,,,n,,innen,innen,innen,innen"
        arr2(1) = "2,0,0"
        arr1(2) = "g, , , , ,e,en,en,en,in,in,in,in,en,en,en,en,innen,innen,innen,innen"
        arr2(2) = "1,0,0"
        arr1(3) = "Mandant, , , , ,,en,en,en,in,in,in,in,en,en,en,en,innen,innen,innen,innen"
        arr2(3) = "7,0,0"
        arr1(4) = "Rechtsanwalt,a,ä,a,ä,,s,,,in,in,in,in,e,e,en,e,innen,innen,innen,innen"
        arr2(4) = "12,10,10"
        arr1(5) = "Anwalt,a,ä,a,ä,,s,,,in,in,in,in,e,e,en,e,innen,innen,innen,innen"
        arr2(5) = "6,4,4"

        Dim ltemp As Integer

        ' ReDim discards earlier contents of the ByRef arrays, so each call starts from empty
        ' tables.
        ReDim keyword(5, 20)
        ReDim keylen(5, 2)

        ' Endungs-Keyword setzen
        For i = 0 To 5
            ar = Split(arr1(i), ",")
            If UBound(ar) <> 20 Then
                MsgBox("Falsche Datensatzlänge 'Word' = " & i, vbOKOnly, "setze_const2")
                GoTo end_c_k
            End If
            For j = 0 To 20
                keyword(i, j) = ar(j)
            Next j
            ar = Split(arr2(i), ",")
            If UBound(ar) <> 2 Then
                MsgBox("Falsche Datensatzlänge 'Len' = " & i, vbOKOnly, "setze_const2")
                GoTo end_c_k
            End If
            For j = 0 To 2
                keylen(i, j) = Val(ar(j))
            Next j
        Next i

        ' ltemp is set only after every row has passed, so a jump to end_c_k returns 0.
        ltemp = 6
end_c_k:
        Return ltemp
    End Function

End Class
