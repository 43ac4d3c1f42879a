' Finds, numbers and fills placeholders written as <...> in RTF text lines, converts German
' umlauts between RTF hex escapes and characters, and gathers subject lines and representative
' chains for addresses and files. SearchPlatzhalterInRubrumWDMString records each placeholder in
' the shared PLArray and tags it in the text with a five-character index such as (001).
' ReplaceUnknownWDMPlaceholder later strips that tag again and replaces placeholders still left
' with ?? or with a line marker. ReadRubrumDatenMulti records the number, position and letter code
' of each <$n> placeholder, and ReplaceRubrumInZeile then swaps those spans for the Item texts the
' caller has filled in. iGetBetreffFromKorrespondenzKürzel writes up to three subject lines into
' the shared BetreffDataArray, which BehandleSternRubUndSternText post-processes.
Imports galvolin.common.ramain

Friend Module PLHalter
    ''' <summary>
    ''' Module-wide name/value table; setze_wdm_ein takes a parameter of the same name, which hides
    ''' this field inside that function, so the table used there is the one passed in.
    ''' </summary>
    Public wdm_variablen(,) As String
    ''' <summary>
    ''' Rebuilt on each call to SearchPlatzhalterInRubrumWDMString; index 0 stays an empty entry,
    ''' and entry n belongs to the placeholder tagged (00n) in the text.
    ''' </summary>
    Public PLArray() As PlatzhalterArrayType

    Public BetreffDataArray(3) As String


    ''' <summary>
    ''' One placeholder found by SearchPlatzhalterInRubrumWDMString: Original is the raw text
    ''' between the brackets, Name the text left after RTFersetzenUndGeschweifteZurueck,
    ''' GeschweifteKlammern that call's return value, Zusatzzeichen "$" or "&amp;" when Name starts
    ''' with one, and bKeineStoppstelle is True when the last &amp;&amp;+/&amp;&amp;- marker before
    ''' it was &amp;&amp;+.
    ''' </summary>
    Public Structure PlatzhalterArrayType
        Dim Name As String
        Dim Zusatzzeichen As String
        Dim Original As String
        Dim GeschweifteKlammern As String
        Dim bKeineStoppstelle As Boolean
    End Structure

    ''' <summary>
    ''' One &lt;$n&gt; placeholder: Platzhalter_Renamed is its number, beginRub and endRub the
    ''' 1-based positions of its &lt; and &gt;, Leerzeichen 1 for the "&lt; $" spelling, AB its
    ''' letter code, bZeileLoeschen True for a trailing #; Item is the text ReplaceRubrumInZeile
    ''' inserts.
    ''' </summary>
    Public Structure RubrumType
        Dim Platzhalter_Renamed As Integer
        Dim Item As String
        Dim beginRub As Integer
        Dim endRub As Integer
        Dim Leerzeichen As Integer
        Dim AB As String
        Dim bZeileLoeschen As Boolean
    End Structure

    Public Structure Bereich
        Dim lVon As Integer
        Dim lBis As Integer
    End Structure
    Public Structure AnsprechpartnerData
        Dim sAnredeName As String
        Dim sBriefanrede As String
        Dim sEMail As String
        Dim sFax As String
        Dim lIndex As Integer
    End Structure

    Public Function GetAllVertreterVonAdresse(ByVal xaE As XAdresse) As String
        Dim sValidVertreter As String = "@"
        Dim xaTemp As XAdresse

        xaTemp = xaE.Clone
        ' Example: Vertreter "A123,4" has Val 0 but starts with A, so the loop runs; the A is
        ' dropped, giving "123,4", and the part before the comma, 123, is added, making "@123@".
        While Val(xaTemp.Vertreter) > 0 OrElse Left$(xaTemp.Vertreter, 1) = "A"
            If Val(xaTemp.Vertreter) = 0 AndAlso Len(xaTemp.Vertreter) > 1 Then
                xaTemp.Vertreter = Mid$(xaTemp.Vertreter, 2)
            End If
            xaTemp.AdressID = xaTemp.Vertreter
            If InStr(xaTemp.AdressID, ",") > 0 Then
                xaTemp.AdressID = Left$(xaTemp.AdressID, InStr(xaTemp.AdressID, ",") - 1)
            End If
            ' Matching with @ on both sides keeps an ID such as 12 from matching inside @123@.
            If (InStr(sValidVertreter, "@" & xaTemp.AdressID & "@") > 0) Or xaTemp.AdressID = xaE.AdressID Then Exit While
            sValidVertreter &= xaTemp.AdressID & "@"
        End While
        Return sValidVertreter
    End Function

    ''' <summary>
    ''' Ignores its arguments and always returns 0, the value Nothing takes as Short.
    ''' </summary>
    <Obsolete("Nicht mehr verwendet")>
    Public Function hole_wdm_daten(ByVal AktenNummer As String, ByVal maskenname As String, ByRef tmpcount As Short) As Short
        Return Nothing
    End Function

    ''' <summary>
    ''' Turns the RTF hex escapes for äöüÄÖÜß back into characters in place; only lowercase hex
    ''' digits are matched, so an escape written as \'E4 stays as it is. The outer check skips all
    ''' seven replacements when the text holds no \' at all.
    ''' </summary>
    Friend Sub ReplaceRTFUmlaut(ByRef RubrumWDMString As String)

        If InStr(RubrumWDMString, "\'") > 0 Then ' es wurde ein RTF-Umlaut gefunden --> muss korrigiert werden
            If InStr(RubrumWDMString, "\'e4") > 0 Then RubrumWDMString = Replace(RubrumWDMString, "\'e4", "ä")
            If InStr(RubrumWDMString, "\'f6") > 0 Then RubrumWDMString = Replace(RubrumWDMString, "\'f6", "ö")
            If InStr(RubrumWDMString, "\'fc") > 0 Then RubrumWDMString = Replace(RubrumWDMString, "\'fc", "ü")
            If InStr(RubrumWDMString, "\'c4") > 0 Then RubrumWDMString = Replace(RubrumWDMString, "\'c4", "Ä")
            If InStr(RubrumWDMString, "\'d6") > 0 Then RubrumWDMString = Replace(RubrumWDMString, "\'d6", "Ö")
            If InStr(RubrumWDMString, "\'dc") > 0 Then RubrumWDMString = Replace(RubrumWDMString, "\'dc", "Ü")
            If InStr(RubrumWDMString, "\'df") > 0 Then RubrumWDMString = Replace(RubrumWDMString, "\'df", "ß")
        End If
    End Sub

    ''' <summary>
    ''' Inverse of ReplaceRTFUmlaut: code 196 is hex C4, so Chr(196) becomes \'c4, and likewise 214
    ''' to d6, 220 to dc, 228 to e4, 246 to f6, 252 to fc and 223 to df, which ReplaceRTFUmlaut maps
    ''' back.
    ''' </summary>
    Friend Function UmlautNachRTF(sText As String) As String
        UmlautNachRTF = sText.Replace(Chr(196), "\'c4").Replace(Chr(214), "\'d6").Replace(Chr(220), "\'dc").Replace(Chr(228), "\'e4").Replace(Chr(246), "\'f6").Replace(Chr(252), "\'fc").Replace(Chr(223), "\'df")
    End Function

    ''' <summary>
    ''' Walks the &lt;...&gt; spans left to right, removes the (nnn) tags
    ''' SearchPlatzhalterInRubrumWDMString inserted, and replaces placeholders that qualify as
    ''' unknown with ?? or, after an &lt;&amp;&amp;+&gt;, with the marker &lt;&amp;&amp;:&gt;;
    ''' xmodus 2 (copy) only strips tags. Marked lines that end up empty are then removed; on an
    ''' exception the string is returned as far as it was processed.
    ''' </summary>
    Public Function ReplaceUnknownWDMPlaceholder(ByVal RubrumString As String, ByVal xmodus As Short) As String
        Dim pos, spitz1, spitz2, spitz3 As Integer
        Dim tmpPlHolder As String
        Dim tmp4, neues As String
        Dim z_count As Integer
        Dim platz_end As Integer
        Dim bGeaendert As Boolean

        Try

            ' Replacement for an unknown placeholder outside an <&&+> section.
            Const kennzeichen As String = "??"

            z_count = 0
            spitz1 = 1
            neues = kennzeichen

            ' spitz1 holds the position of the last > handled and is the start of the next search;
            ' pos only counts passes and caps them at 1000.
            While InStr(spitz1, RubrumString, "<") > 0 And pos < 1000 ' bis 1000 Platzhalter pro Zeile darf man haben, sonst ist man selber schuld !!!
                pos += 1
                ' On the first pass spitz1 becomes 0 so that the searches from spitz1 + 1 start at
                ' the first character.
                If spitz1 = 1 Then
                    spitz1 = 0
                End If
                spitz2 = InStr(spitz1 + 1, RubrumString, "<")
                If spitz2 > 0 Then
                    spitz3 = InStr(spitz2 + 1, RubrumString, "<")
                End If
                spitz1 = InStr(spitz1 + 1, RubrumString, ">")
                ' An unmatched < or > returns at once, which also skips the marker clean-up after
                ' the loop.
                If spitz2 = 0 Or spitz1 = 0 Then
                    Return RubrumString
                End If
                ' Moves spitz2 to the last < before the >, so stray < signs are not taken as the
                ' start: in "a < b <X>" the span taken is <X>.
                While spitz3 > 0
                    If spitz3 < spitz1 Then
                        spitz2 = spitz3
                        spitz3 = InStr(spitz2 + 1, RubrumString, "<")
                    Else
                        spitz3 = 0
                    End If
                End While
                If spitz1 > spitz2 Then
                    platz_end = spitz1 - spitz2 + 1
                    z_count += 1
                    tmpPlHolder = Mid(RubrumString, spitz2, platz_end)
                    ' <&&:> markers from earlier passes are left for the clean-up below.
                    If tmpPlHolder <> "<&&:>" Then
                        ' <&&+> and <&&-> stay in the text but switch what later unknown
                        ' placeholders turn into.
                        If tmpPlHolder = "<&&+>" Then
                            neues = "<&&:>"
                        ElseIf tmpPlHolder = "<&&->" Then
                            neues = kennzeichen
                        ElseIf InStr(tmpPlHolder, "@") = 7 OrElse InStr(6, tmpPlHolder, "WVAUTO", CompareMethod.Text) > 0 Then
                            If InStr(tmpPlHolder, "(") > 0 Then
                                ' Keeps the < and drops the five characters "(nnn)" after it;
                                ' spitz1 moves back by the same five so it still points at the >.
                                RubrumString = Left(RubrumString, spitz2) & Mid(RubrumString, spitz2 + 6)
                                spitz1 = spitz1 - 5
                            End If
                        ElseIf tmpPlHolder.Length < 78 AndAlso tmpPlHolder.Length > 2 AndAlso Not tmpPlHolder.Contains("<@") AndAlso InStr(1, tmpPlHolder, "<WVAUTO", CompareMethod.Text) = 0 AndAlso Not tmpPlHolder.Contains("\par") AndAlso (InStr(Mid(tmpPlHolder, 2), "<") = 0) Then
                            If Not tmpPlHolder.Contains(vbCr) Or (tmpPlHolder.Contains(vbCr) AndAlso RubrumString.Contains("\par ")) Then ' normalerweise haben wir keinen Zeilenumbruch
                                If xmodus <> 2 Then ' für Kopiererei uninteressant
                                    If tmpPlHolder.Contains("{") OrElse tmpPlHolder.Contains("}") Then
                                        tmp4 = UeberzähligeGeschweifteKlammernAusgeben(tmpPlHolder)
                                        ' Replace swaps every occurrence of this exact span, not
                                        ' only the current one; the text
                                        ' UeberzähligeGeschweifteKlammernAusgeben returns is kept
                                        ' in front of the marker.
                                        RubrumString = Replace(RubrumString, tmpPlHolder, tmp4 & neues)
                                        ' Sets spitz1 to the end of the inserted text so the next
                                        ' > search starts after it; e.g. an 11-character span from
                                        ' 5 to 15 replaced by ?? gives 15 - 11 + 2 = 6.
                                        spitz1 = spitz1 - Len(tmpPlHolder) + Len(tmp4) + Len(neues)
                                    Else
                                        RubrumString = Replace(RubrumString, tmpPlHolder, neues)
                                        spitz1 = spitz1 - Len(tmpPlHolder) + Len(neues)
                                    End If
                                Else ' Kopiervorgang
                                    If tmpPlHolder.Contains("(") Then ' in () stehen die Autokopieranweisungen, die sind auch bei WDM1 immer ohne [ & ]
                                        RubrumString = Left(RubrumString, spitz2) & Mid(RubrumString, spitz2 + 6)
                                        spitz1 = spitz1 - 5
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            End While
            ' Runs only if an <&&+> section exists: the text is cut into lines, each ending with
            ' its "\par ", and lines that held a <&&:> marker are emptied when nothing but RTF
            ' line controls and spaces is left.
            If RubrumString.Contains("<&&+>") Then
                Dim str As String = RubrumString
                Dim tmp As String
                Dim isplit() As String
                Dim i, upb As Integer

                ' Normalises "\par" plus CRLF to "\par " and then puts a NUL after each "\par ",
                ' so Split keeps the \par at the end of each piece and Join with "" restores the
                ' text apart from that normalisation.
                str = Replace(str, "\par" & vbCrLf, "\par ")
                str = Replace(str, "\par ", "\par " & vbNullChar)
                isplit = Split(str, vbNullChar)
                upb = UBound(isplit)
                i = 0
                While i <= upb
                    If isplit(i).Contains("<&&:>") Then
                        isplit(i) = Replace(isplit(i), "<&&:>", "")
                        bGeaendert = True
                        tmp = isplit(i)

                        tmp4 = RTFersetzenUndGeschweifteZurueck(tmp)
                        ' The emptiness test uses tmp after RTFersetzenUndGeschweifteZurueck has
                        ' been called with it, while the deletion below works on the line itself.
                        If Len(Trim(tmp)) = 0 Then
                            isplit(i) = Replace(isplit(i), "\par ", "")
                            isplit(i) = Replace(isplit(i), "\tab ", "")
                            isplit(i) = Replace(isplit(i), "\line ", "")
                            isplit(i) = Replace(isplit(i), vbCrLf, "")
                            ' A line with only whitespace left is dropped together with its \par;
                            ' otherwise runs of spaces shrink to one and a space before } is
                            ' removed.
                            If Len(Trim(isplit(i))) = 0 Then
                                isplit(i) = ""
                            Else
                                While InStr(isplit(i), "  ") > 0
                                    isplit(i) = Replace(isplit(i), "  ", " ")
                                End While
                                isplit(i) = Replace(isplit(i), " }", "}")
                            End If
                        End If
                    End If
                    i = i + 1
                End While
                ' Only when a marker line was touched is the rejoined text, including the \par
                ' normalisation, written back.
                If bGeaendert Then
                    RubrumString = Join(isplit, "")
                End If

                ' The section markers themselves are removed last.
                RubrumString = Replace(RubrumString, "<&&+>", "")
                RubrumString = Replace(RubrumString, "<&&->", "")
            End If
            Return RubrumString
        Catch
            Return RubrumString
        End Try
    End Function

    ''' <summary>
    ''' Resets PLArray, records each &lt;...&gt; span that holds neither "\par " nor another &lt;,
    ''' inserts its index as "(nnn)" right after the &lt;, and returns the number of recorded
    ''' placeholders. &lt;&amp;&amp;+&gt; and &lt;&amp;&amp;-&gt; are not recorded; they are
    ''' rewritten in cleaned form and set bKeineStoppstelle for the placeholders that follow.
    ''' </summary>
    Public Function SearchPlatzhalterInRubrumWDMString(ByRef RubrumWDMString As String) As Integer
        Dim tmpPlaceHolder As String, tmpPlaceHolder2 As String
        Dim pos As Integer, endPos As Integer
        Dim ReplacementString As String
        Dim nextPlaceholderFolgt As Boolean

        ReDim PLArray(0)

        pos = 1
        While pos > 0
            pos = InStr(pos, RubrumWDMString, "<")
            If pos > 0 Then
                endPos = InStr(pos, RubrumWDMString, ">")
                If endPos > 0 Then
                    ' Text strictly between the brackets, e.g. "Name" for "<Name>".
                    tmpPlaceHolder = Mid(RubrumWDMString, pos + 1, endPos - pos - 1)
                    ' A span holding \par or another < is no placeholder; the scan moves on by one
                    ' character so an inner < gets its own try.
                    If InStr(tmpPlaceHolder, "\par ") = 0 AndAlso InStr(tmpPlaceHolder, "<") = 0 Then
                        tmpPlaceHolder2 = tmpPlaceHolder
                        ' tmpPlaceHolder2 is read after this call as the placeholder's name, and
                        ' the return value is kept in GeschweifteKlammern or put before a marker.
                        ReplacementString = RTFersetzenUndGeschweifteZurueck(tmpPlaceHolder2)
                        If tmpPlaceHolder2 = "&&+" OrElse tmpPlaceHolder2 = "&&-" Then
                            nextPlaceholderFolgt = (tmpPlaceHolder2 = "&&+")
                            ' The marker is rewritten as ReplacementString followed by <&&+> or
                            ' <&&->; pos is then set one past the new <, so the next search finds
                            ' the following <.
                            RubrumWDMString = Left(RubrumWDMString, pos - 1) & ReplacementString & "<" & tmpPlaceHolder2 & ">" & Mid(RubrumWDMString, endPos + 1)
                            pos = pos + 1 + Len(ReplacementString)
                        Else
                            ' Grows the array by one per placeholder, so entry numbers follow the
                            ' order in the text starting at 1.
                            ReDim Preserve PLArray(UBound(PLArray) + 1)
                            PLArray(UBound(PLArray)).Original = tmpPlaceHolder
                            ' hier werden aus den möglichen Steuerzeichen noch gewöhnliche "{" und "}" abgehandelt
                            PLArray(UBound(PLArray)).GeschweifteKlammern = ReplacementString
                            PLArray(UBound(PLArray)).Name = tmpPlaceHolder2
                            PLArray(UBound(PLArray)).Zusatzzeichen = ""
                            PLArray(UBound(PLArray)).bKeineStoppstelle = nextPlaceholderFolgt
                            'Zusatzzeichen & aufspalten
                            If InStr(PLArray(UBound(PLArray)).Name, "$") = 1 Then
                                PLArray(UBound(PLArray)).Zusatzzeichen = "$"
                            End If
                            If InStr(PLArray(UBound(PLArray)).Name, "&") = 1 Then
                                PLArray(UBound(PLArray)).Zusatzzeichen = "&"
                            End If
                            ' Left(…, pos) keeps the <, so "<Name>" becomes "<(001)Name>"; Format
                            ' with "000" gives exactly five tag characters for indexes 1 to 999,
                            ' the width ReplaceUnknownWDMPlaceholder removes. pos + 5 lands on the
                            ' ), so the next search starts after the tag.
                            RubrumWDMString = Left(RubrumWDMString, pos) & "(" & Format(UBound(PLArray), "000") & ")" & Mid(RubrumWDMString, pos + 1)
                            pos = pos + 5
                        End If
                    Else
                        pos = pos + 1
                    End If
                Else
                    ' A < with no > after it ends the scan.
                    pos = 0
                End If
            End If
        End While
        Return UBound(PLArray)

    End Function

    ''' <summary>
    ''' Fills the &lt;...&gt; placeholders of zeile from left to right: $n names with n from 1 to 60
    ''' take rubtext entries, other names are looked up in rows 1 to wdm_variablen(0, 0), column 0
    ''' holding the name and column 1 the value. Each hit goes through wert_setzen, which moves the
    ''' text before it plus the value into tmp3 and leaves only the rest in newzeile. Lines of two
    ''' characters or fewer after trimming come back unchanged.
    ''' </summary>
    Public Function setze_wdm_ein(
    ByVal Modus As Integer,
    ByVal standard As Boolean,
    ByVal zeile As String,
    ByRef wdm_variablen(,) As String,
    ByRef rubtext() As String) As String

        Dim tmp3 As String = ""
        Dim newzeile As String = zeile
        Dim wert As String
        If Len(Trim(newzeile)) > 2 Then
            Dim ie, patz, cvar, thekla, formatted, blank, spaces, xt As Integer
            Dim schreibklammeraufwert, klammerwert, tmp4 As String
            Dim pos1, pos2 As Integer

            ' Row 0, column 0 holds the number of table rows as text.
            Dim variablen_anz As Integer = wdm_variablen(0, 0)
            thekla = 0

            pos1 = InStr(newzeile, "<")
            While pos1 > 0
                pos2 = InStr(pos1, newzeile, ">")
                If pos2 = 0 Then
                    Exit While
                End If
                ' Width of the span including both brackets, e.g. 6 for "<NAME>"; "<>" ends the
                ' loop.
                thekla = pos2 - pos1 + 1
                If pos2 - pos1 = 1 Then
                    Exit While
                End If
                If thekla > 0 Then
                    patz = 0
                    ' Names are uppercased before matching, so "$13n" and "$13N" are treated
                    ' alike.
                    klammerwert = UCase$(Mid$(newzeile, pos1 + 1, thekla - 2))
                    If InStr(UCase$(klammerwert), "\PAR ") = 0 Then ' <Par> ist einzeilig
                        blank = 0
                        ' Any space inside the brackets makes wert_setzen put one blank before the
                        ' value.
                        If (InStr(klammerwert, " ") > 0) Then blank = 1
                        schreibklammeraufwert = Trim$(klammerwert)
                        If InStr(klammerwert, Chr(0)) > 0 Then
                            Exit While
                        End If
                        Mid(newzeile, pos1, thekla) = Space$(thekla) ' alte Klammer <xyz> überschreiben
                        ' Plain names get formatted 0 in standard mode and 1 (left-aligned to the
                        ' span width) otherwise; the & and $ prefixes below override this.
                        If standard Then
                            formatted = 0
                        Else
                            formatted = 1
                        End If
                        ' $ followed by a number selects a rubtext entry; Val reads the leading
                        ' digits, so "$13N" gives 13, and the fourth character N picks a variant.
                        If Left$(schreibklammeraufwert, 1) = "$" AndAlso Val(Mid$(schreibklammeraufwert, 2)) > 0 Then
                            wert = ""
                            ' Number of leading spaces inside the brackets, found as the offset of
                            ' the trimmed name in the untrimmed one.
                            spaces = InStr(klammerwert, schreibklammeraufwert) - 1
                            patz = CInt(Val(Mid$(schreibklammeraufwert, 2)))
                            If patz > 0 And patz < 61 Then
                                ' For 13, 23, 33 and 43: N takes rubtext(patz + 1), V takes
                                ' rubtext(patz) after RAChange with rubtext(patz + 1), X gives
                                ' "rubtext(patz + 1), " followed by that result, and anything else
                                ' rubtext(patz).
                                If patz = 13 Or patz = 23 Or patz = 33 Or patz = 43 Then ' Adressnummer
                                    If Mid$(schreibklammeraufwert, 4, 1) = "N" Then
                                        wert = rubtext(patz + 1)
                                    ElseIf Mid$(schreibklammeraufwert, 4, 1) = "V" Then
                                        wert = rubtext(patz)
                                        RARuntime.Instance.RAChange(wert, rubtext(patz + 1), "")
                                    ElseIf Mid$(schreibklammeraufwert, 4, 1) = "X" Then
                                        wert = rubtext(patz)
                                        RARuntime.Instance.RAChange(wert, rubtext(patz + 1), "")
                                        wert = rubtext(patz + 1) & ", " & wert
                                    Else
                                        wert = rubtext(patz)
                                    End If
                                    ' "*+" marks an empty value; wert_setzen turns it into an
                                    ' empty string instead of ??.
                                    If Len(wert) = 0 Then
                                        wert = "*+"
                                    End If
                                Else
                                    If patz = 17 Or patz = 27 Or patz = 37 Or patz = 47 Then ' Strasse
                                        wert = rubtext(patz)
                                        cvar = InStr(wert, Chr(255))
                                        If UCase(Mid$(schreibklammeraufwert, 4, 1)) = "T" Then
                                            If cvar > 0 Then
                                                wert = Left$(wert, cvar - 1)
                                            End If
                                        ElseIf UCase(Mid$(schreibklammeraufwert, 4, 1)) = "F" Then
                                            If cvar > 0 Then
                                                wert = Mid$(wert, cvar + 1)
                                            Else
                                                wert = ""
                                            End If
                                        End If
                                        If Len(wert) = 0 Then
                                            wert = "*+"
                                        End If
                                    Else
                                        wert = rubtext(patz)
                                        If Len(wert) = 0 Then
                                            wert = "*+"
                                        End If
                                    End If
                                    wert = "*+"
                                End If
                            End If
                            ' A number outside 1 to 60 leaves wert empty, which wert_setzen shows
                            ' as ??.
                            wert_setzen(wert, formatted, Modus, ie, thekla, patz, spaces, blank, newzeile, tmp3, pos2, pos1)
                        Else
                            ' Handles the first \' escape in the name; it is uppercase because the
                            ' name was uppercased, and the codes of the lowercase and uppercase
                            ' letter both map to the same lowercase umlaut; codes not listed stay
                            ' as they are.
                            If InStr(schreibklammeraufwert, "\'") > 0 Then
                                'it is a wdm1 control character
                                tmp4 = Mid(schreibklammeraufwert, InStr(schreibklammeraufwert, "\'"), InStr(Mid(schreibklammeraufwert, InStr(schreibklammeraufwert, "\'")), "\'") + 3)
                                Select Case tmp4
                                    Case "\'FC"
                                        tmp4 = "ü"
                                    Case "\'DC"
                                        tmp4 = "ü"
                                    Case "\'F6"
                                        tmp4 = "ö"
                                    Case "\'D6"
                                        tmp4 = "ö"
                                    Case "\'E4"
                                        tmp4 = "ä"
                                    Case "\'C4"
                                        tmp4 = "ä"
                                End Select
                                schreibklammeraufwert = Left(schreibklammeraufwert, InStr(schreibklammeraufwert, "\'") - 1) & tmp4 & Mid(schreibklammeraufwert, InStr(schreibklammeraufwert, "\'") + 4)
                            End If
                            ' The first matching row wins; a & prefix right-aligns the value
                            ' (formatted -1) and a $ prefix left-aligns it (formatted 1).
                            For xt = 1 To variablen_anz
                                Select Case schreibklammeraufwert
                                    Case wdm_variablen(xt, 0)
                                        wert = Trim$(wdm_variablen(xt, 1))
                                        wert_setzen(wert, formatted, Modus, ie, thekla, patz, spaces, blank, newzeile, tmp3, pos2, pos1)
                                        Exit For
                                    Case "&" & wdm_variablen(xt, 0)
                                        formatted = -1
                                        wert = Trim$(wdm_variablen(xt, 1))
                                        wert_setzen(wert, formatted, Modus, ie, thekla, patz, spaces, blank, newzeile, tmp3, pos2, pos1)
                                        Exit For
                                    Case "$" & wdm_variablen(xt, 0)
                                        formatted = 1
                                        wert = Trim$(wdm_variablen(xt, 1))
                                        wert_setzen(wert, formatted, Modus, ie, thekla, patz, spaces, blank, newzeile, tmp3, pos2, pos1)
                                        Exit For
                                End Select
                            Next
                            ' After a For that found nothing xt is variablen_anz + 1, so unknown
                            ' names become ?? through the empty value.
                            If xt > variablen_anz Then
                                xt = 0
                                wert = ""
                                wert_setzen(wert, formatted, Modus, ie, thekla, patz, spaces, blank, newzeile, tmp3, pos2, pos1)
                            End If
                        End If
                    Else
                        ' Spans holding \PAR are skipped by continuing the < search from the \PAR.
                        pos1 = InStr(pos1, UCase(newzeile), "\PAR ")
                    End If
                End If
                ' wert_setzen has set pos1 to 1 and cut newzeile after the span, so this finds the
                ' next < in the remaining text.
                pos1 = InStr(pos1, newzeile, "<")
            End While
        End If
        ' Text already filled, followed by the part after the last placeholder.
        newzeile = tmp3 & newzeile
        Return newzeile

    End Function

    ''' <summary>
    ''' Formats one value and moves it into the output: tmp3 gets the text of tmp before position
    ''' kla plus the value, tmp keeps only what follows position klz, and kla is reset to 1 for the
    ''' caller's next search. wl receives the value's length, kll is the span width and formatted
    ''' selects the padding.
    ''' </summary>
    Private Sub wert_setzen(
    ByRef Wert As String,
    ByRef formatted As Integer,
    ByRef Modus As Integer,
    ByRef wl As Integer, ByRef kll As Integer,
    ByRef rubnummer As Integer, ByRef spaces As Integer, ByRef blank As Integer,
    ByRef tmp As String, ByRef tmp3 As String, ByRef klz As Integer, ByRef kla As Integer)

        ' "*+" stands for an empty value that is inserted as nothing; a truly empty value becomes
        ' ??.
        If Wert <> "*+" Then
            wl = Len(Wert)
            If wl = 0 Then
                Wert = "??"
                If formatted <> 0 AndAlso kll > 3 Then
                    Wert &= Space(kll - 3)
                End If
            ElseIf Modus <> 5 OrElse (Modus = 5 AndAlso Len(Wert) < kll) Then
                If formatted = 1 Then
                    Wert = Left(Wert & Space(kll), kll)
                ElseIf formatted = -1 Then
                    Wert = Right(Space(kll) & Wert, kll)
                End If
            End If
            If rubnummer > 0 AndAlso spaces > 0 Then
                Wert = Space(spaces) & Wert
            End If
            ' Trim runs after the padding and the spaces prefix, so the value leaves without outer
            ' spaces except the one blank added next; a truncation done above remains.
            Wert = Trim(Wert)
            If blank = 1 Then
                Wert = " " & Wert
            End If
        Else
            Wert = ""
        End If
        tmp3 = tmp3 & Mid(tmp, 1, kla - 1) & Wert
        tmp = Mid(tmp, klz + 1)
        kla = 1
    End Sub

    ''' <summary>
    ''' Collects the numbers of all &lt;$n&gt; placeholders into RubrumArray(1 to z) and returns z;
    ''' only Platzhalter_Renamed is filled, not the positions. Each pass takes the first &lt;$ and
    ''' the first &gt; of the remaining text, then drops everything up to that &gt;, so a &gt;
    ''' before the &lt;$ only discards text.
    ''' </summary>
    Public Function ReadRubrumDaten0(ByVal RubrumString As String, ByRef RubrumArray() As RubrumType) As Integer
        Dim ReadRubrumData As String
        Dim beginRub, endRub As Integer
        Dim z As Integer = 0 ' Anzahl Rubrumplatzhalter

        While RubrumString <> ""
            beginRub = InStr(RubrumString, "<$")
            endRub = InStr(RubrumString, ">")

            If beginRub = 0 Or endRub = 0 Then Exit While

            If endRub > beginRub Then
                Dim leng2 As Integer = endRub - beginRub + 1
                z += 1
                ReadRubrumData = Mid$(RubrumString, beginRub, leng2)
                ReDim Preserve RubrumArray(z)
                ' leng2 counts both brackets, so for "<$13>" it is 5 and Mid from 3 for 2
                ' characters gives "13".
                RubrumArray(z).Platzhalter_Renamed = Val(Mid$(ReadRubrumData, 3, leng2 - 3))
            End If
            RubrumString = Right$(RubrumString, Len(RubrumString) - endRub)
        End While

        Return z

    End Function

    ''' <summary>
    ''' Records each &lt;$...&gt; or &lt; $...&gt; placeholder with number, positions, letter code
    ''' and # flag in RubrumArray(1 to z) and returns z. With lModerGoderVK -1 every placeholder
    ''' with a positive number is taken; otherwise the kind NeueBet.GibBeteilArt gives for the first
    ''' one is written to lModerGoderVK for the caller and later placeholders of another kind are
    ''' skipped. Errors show a message box and the count so far is returned.
    ''' </summary>
    Public Function ReadRubrumDatenMulti(ByVal RubrumString As String, ByRef RubrumArray() As RubrumType, ByRef lModerGoderVK As Integer) As Integer
        Dim beginRub, endRub As Integer
        Dim z As Integer = 0 ' counts the rubrum placeholders
        Dim Wert As Integer
        Dim EndeBeteilWert, BeginBeteilWert, WertLaenge As Integer ' berechnen das Ende des Platzhalters
        Dim AB As String
        Dim PatzLeerzeichen As Integer
        Dim bzeilenLoeschen As Boolean
        Dim beteilArt As String
        ' Fallback letter codes, tried in this order, not in the order they appear in AB.
        Dim aBElemente() As String = {"F", "T", "X", "N", "V", "B", "A", "E", "H", "C", "D", "U", "M", "G", "S", "R"}
        Dim j As Integer
        Dim NotClbut As Integer
        Try
            BeginBeteilWert = 1 ' to start the while loop
            If lModerGoderVK = -1 Then
                NotClbut = 10
            End If
            ' BeginBeteilWert serves as the cursor: it holds the position of the last > and the
            ' next placeholder is searched after it.
            While InStr(BeginBeteilWert, RubrumString, "<$") > 0 OrElse InStr(BeginBeteilWert, RubrumString, "< $") > 0
                If BeginBeteilWert = 1 Then BeginBeteilWert = 0
                beginRub = InStr(BeginBeteilWert + 1, RubrumString, "<$") ' kuerzerer, erster Platzhalter
                endRub = InStr(BeginBeteilWert + 1, RubrumString, "< $") ' laengerer, erst nach $ freies Leerzeichen
                ' Takes whichever of <$ and < $ comes first; PatzLeerzeichen 1 marks the longer
                ' form with a blank after the <.
                If endRub = 0 OrElse (beginRub < endRub AndAlso beginRub <> 0) Then
                    EndeBeteilWert = beginRub
                    PatzLeerzeichen = 0
                Else
                    EndeBeteilWert = endRub
                    PatzLeerzeichen = 1
                End If
                ' The > is searched from the cursor, not from the placeholder, so a stray > before
                ' the next < only advances the cursor.
                BeginBeteilWert = InStr(BeginBeteilWert + 1, RubrumString, ">")
                If EndeBeteilWert = 0 Or BeginBeteilWert = 0 Then Exit While

                If BeginBeteilWert > EndeBeteilWert Then
                    WertLaenge = BeginBeteilWert - EndeBeteilWert + 1

                    ' Content between $ and >: "<$13N>" gives "13N", and "< $13N>" the same
                    ' through the extra offset; a trailing # sets bzeilenLoeschen and is cut off
                    ' before Val.
                    AB = Mid$(RubrumString, EndeBeteilWert + 2 + PatzLeerzeichen, WertLaenge - 3 - PatzLeerzeichen)
                    bzeilenLoeschen = Right(AB, 1) = "#"
                    If bzeilenLoeschen Then AB = Left(AB, Len(AB) - 1)
                    Wert = Val(AB)
                    ' es wurden PLs wie $XX# entdeckt, diese müssen auch erkannt werden.

                    If Wert > 0 Then
                        'Hier wird die Beteiligungsart ausgelesen und über lModerGoderVK gefiltert
                        If lModerGoderVK <> -1 Then
                            ' Only the first accepted placeholder sets the kind; z stays 0 until
                            ' one is accepted, so a first result of 0 is overwritten by the next
                            ' one.
                            NotClbut = NeueBet.GibBeteilArt(Wert)
                            If z = 0 Then
                                lModerGoderVK = NotClbut
                            Else
                                If NotClbut <> lModerGoderVK Then
                                    NotClbut = 0
                                End If
                            End If
                        End If
                        If NotClbut <> 0 Then
                            z += 1
                            ReDim Preserve RubrumArray(z)
                            ' Val reads D like E as an exponent, so "10D1" has Val 100; the D test
                            ' routes such codes here whatever IsNumeric says.
                            If Not IsNumeric(AB) OrElse InStr(1, AB, "D", CompareMethod.Text) > 0 Then '  wir wollen keine Trennzeichen die als Zahl erkannt wurden
                                AB = AB.ToUpper
                                ' Codes under 11 get no suffix check; from 11 on the last two
                                ' characters are tested and kept only when the number's last digit
                                ' fits: A1-A3 need 1, V1-V2 need 2, B1-B3 need 4, D1-D2 need 0.
                                If Wert < 11 Then
                                    beteilArt = String.Empty
                                Else
                                    beteilArt = Right(AB, 2)
                                End If
                                If Len(beteilArt) = 2 Then
                                    Select Case beteilArt
                                        Case "A1", "A2", "A3" ' Anwälte
                                            If Wert Mod 10 = 1 Then
                                                RubrumArray(z).AB = beteilArt
                                            End If

                                        Case "D1", "D2" ' 4 unten
                                            ' Undoes the exponent reading: "10D1" has Val 100, and
                                            ' 100 Mod 100 = 0 gives 10; "20D2" has Val 2000 and
                                            ' becomes 20; "100D1" would give 1000 and is set to
                                            ' 100 directly.
                                            If Len(AB) = 5 AndAlso AB.Substring(0, 3) = "100" Then
                                                Wert = 100
                                            ElseIf Wert Mod 1000 = 0 Then
                                                Wert = Wert / 100
                                            ElseIf Wert Mod 100 = 0 Then
                                                Wert = Wert / 10
                                            End If

                                            If Wert Mod 10 = 0 Then
                                                RubrumArray(z).AB = beteilArt
                                            End If

                                        Case "V1", "V2" ' 2 oben
                                            If Wert Mod 10 = 2 Then
                                                RubrumArray(z).AB = beteilArt
                                            End If

                                        Case "B1", "B2", "B3" ' 4 oben
                                            If Wert Mod 10 = 4 Then
                                                RubrumArray(z).AB = beteilArt
                                            End If
                                    End Select
                                End If

                                ' Without a suffix code the first list letter found in AB is used;
                                ' e.g. "22A1" fails the A check (22 Mod 10 = 2) and gets "A".
                                ' Purely numeric codes keep AB empty.
                                If Len(RubrumArray(z).AB) = 0 Then
                                    'User Buchstaben, die NIE z.B. ein Prozeßbevollmächtiger sind
                                    For j = 0 To UBound(aBElemente)
                                        If AB.Contains(aBElemente(j)) Then
                                            RubrumArray(z).AB = aBElemente(j)
                                            Exit For
                                        End If
                                    Next
                                End If
                            End If
                            With RubrumArray(z)
                                ' The stored number is the corrected one for D codes; beginRub and
                                ' endRub are the < and > positions ReplaceRubrumInZeile relies on.
                                .Platzhalter_Renamed = Wert
                                .beginRub = EndeBeteilWert
                                .endRub = BeginBeteilWert
                                .Leerzeichen = PatzLeerzeichen
                                .bZeileLoeschen = bzeilenLoeschen
                            End With
                        End If
                    End If
                End If
            End While
        Catch ex As Exception
            MsgBox(ex.Message, , "ReadRubDataMulti")
        End Try

        Return z

    End Function

    ''' <summary>
    ''' Replaces each recorded span, from entry 1 upward, with its Item; positions must come from
    ''' ReadRubrumDatenMulti on the same string in ascending order, and PosJump carries the total
    ''' length change so later positions still hit.
    ''' </summary>
    Public Function ReplaceRubrumInZeile(ByVal RubrumString As String, ByRef RubrumArray() As RubrumType) As String
        Dim PosJump As Integer = 0
        Dim RubrumArrayCounter As Integer
        For RubrumArrayCounter = 1 To UBound(RubrumArray)

            ' Blank is the span width: "<$13>" at 5 to 9 is 5 wide, and an Item of 7 characters
            ' shifts later spans by 2.
            Dim Blank As Integer = RubrumArray(RubrumArrayCounter).endRub - RubrumArray(RubrumArrayCounter).beginRub + 1
            Dim FirstPart As String = Left(RubrumString, RubrumArray(RubrumArrayCounter).beginRub + PosJump - 1)
            Dim SecondPart As String = Right(RubrumString, Len(RubrumString) - RubrumArray(RubrumArrayCounter).endRub - PosJump)
            ' For the "< $" form a non-empty Item gets a leading blank, which is also stored back
            ' into the array entry; an empty or blank Item is inserted trimmed.
            If RubrumArray(RubrumArrayCounter).Leerzeichen = 1 Then
                If Trim(RubrumArray(RubrumArrayCounter).Item) <> "" Then
                    ' falls nach dem Trimmen noch was übrig ist (also kein Vertreter)
                    RubrumArray(RubrumArrayCounter).Item = " " & RubrumArray(RubrumArrayCounter).Item
                    RubrumString = FirstPart & RubrumArray(RubrumArrayCounter).Item & SecondPart
                Else ' beim Vertreter das Leerzeichen wegnehmen
                    RubrumString = FirstPart & Trim(RubrumArray(RubrumArrayCounter).Item) & SecondPart
                End If
            Else
                RubrumString = FirstPart & RubrumArray(RubrumArrayCounter).Item & SecondPart
            End If
            PosJump = PosJump + (Len(RubrumArray(RubrumArrayCounter).Item) - Blank)
        Next

        Return RubrumString
    End Function

    ''' <summary>
    ''' Writes the subject lines for a correspondence letter into BetreffDataArray(1 to 3); the
    ''' return value is always 0. It first looks for a participant with the given address number and
    ''' letter, otherwise falls back to the file's own lines for empty/M, R, G and g, where a
    ''' leading # switches to participant entry 1, 3 or 2. Any other letter leaves the array as it
    ''' was.
    ''' </summary>
    Public Function iGetBetreffFromKorrespondenzKürzel(ByRef cAkte As galvolin.stm.clsAkte, ByRef xAK As XAkte, ByVal KorrespondenzBuchstabe As String, ByVal vsAdressNr As String) As Integer
        On Error GoTo ErrorHandler

        Dim lAdressnummer As Integer
        Dim sAKtenID As String
        Dim cABet As galvolin.stm.clsAktenbeteiligter
        lAdressnummer = Val(vsAdressNr)

        sAKtenID = xAK.AktenID
        Dim AktenrountinenObj As galvolin.stm.clsAktenroutinen

        ' cAkte is ByRef, so a file loaded here is handed back to the caller.
        If cAkte Is Nothing Then
            AktenrountinenObj = New galvolin.stm.clsAktenroutinen
            cAkte = AktenrountinenObj.getakte_net(sAKtenID, galvolin.stm.clsAktenroutinen.raEnumlleseart.loadWithAbrevationOnly)
        End If

        ' Return Nothing gives 0 and leaves BetreffDataArray untouched.
        If String.IsNullOrEmpty(cAkte.sAktennummer) Then
            AktenrountinenObj = Nothing
            Return Nothing ' Don't waste more time here if the Akte isn't existing
        End If

        ' Lowercase g skips the address search and takes the Gegner lines below.
        If lAdressnummer > 0 AndAlso Not KorrespondenzBuchstabe = "g" Then
            For Each cABet In cAkte.colAktenbeteiligte
                If cABet.lAdressnummer = lAdressnummer Then
                    If KorrespondenzBuchstabe = Trim(cABet.sKennzeichen) Then
                        ' Leaving the loop here sends art 5 to the letter-based fallback.
                        If cABet.lBeteiligtenArt = 5 Then ' Verfahrensbevollmächtigter : die Betreffeintragungen in den Adressaten bleiben hier unberücksichtigt
                            Exit For
                        End If
                        BetreffDataArray(1) = cABet.sBetreffzeile1
                        BetreffDataArray(2) = cABet.sBetreffzeile2
                        BetreffDataArray(3) = cABet.sBetreffzeile3
                        Select Case cABet.lBeteiligtenArt
                            Case 3 '   ' bei Rechtsschutz
                                If cAkte.bNotarAkte = False AndAlso BetreffDataArray(2) = "" AndAlso BetreffDataArray(3) = "" Then
                                    If InStr(RARuntime.Instance.RADat(39), "*") = 0 Then
                                        BetreffDataArray(1) = RTrim("Rechtsschutz / Schadennummer " & BetreffDataArray(1))
                                    Else
                                        BetreffDataArray(1) = RTrim(Mid$(RARuntime.Instance.RAToAnsi(RARuntime.Instance.RADat(39)), InStr(RARuntime.Instance.RADat(39), "*") + 1) & " " & BetreffDataArray(1))
                                    End If
                                End If
                            Case 6
                                If Len(BetreffDataArray(2)) = 0 Then
                                    BetreffDataArray(2) = BetreffDataArray(1)
                                    BetreffDataArray(1) = vbNullString
                                End If
                        End Select
                        cABet = Nothing
                        Exit Function
                    End If
                End If
            Next
        End If
        ' Keine Zeile gefunden... Dann lieber den Zeilen-Inhalt des ersten Prozeßbevolllmächtigten nehmen
        ' Bei "g" kann es auch sein, daß es mehrere Goder gibt, dann soll der erste genommen werden
        Select Case KorrespondenzBuchstabe
            Case "", "M" ' Mandanten
                BetreffDataArray(1) = xAK.MandantenBetreff1
                If Left(BetreffDataArray(1), 1) = "#" Then
                    BetreffDataArray(1) = cAkte.colAktenbeteiligte(1).sBetreffzeile1
                    BetreffDataArray(2) = cAkte.colAktenbeteiligte(1).sBetreffzeile2
                    BetreffDataArray(3) = cAkte.colAktenbeteiligte(1).sBetreffzeile3
                Else
                    BetreffDataArray(1) = xAK.MandantenBetreff1
                    BetreffDataArray(2) = xAK.MandantenBetreff2
                    BetreffDataArray(3) = xAK.MandantenBetreff3
                End If

            Case "R" 'Rechtsschutzversicherung
                BetreffDataArray(1) = xAK.RechtsschutzBetreff1
                If Left(BetreffDataArray(1), 1) = "#" Then
                    BetreffDataArray(1) = cAkte.colAktenbeteiligte(3).sBetreffzeile1
                    BetreffDataArray(2) = cAkte.colAktenbeteiligte(3).sBetreffzeile2
                    BetreffDataArray(3) = cAkte.colAktenbeteiligte(3).sBetreffzeile3
                Else
                    BetreffDataArray(1) = xAK.RechtsschutzBetreff1
                    BetreffDataArray(2) = xAK.RechtsschutzBetreff2
                    BetreffDataArray(3) = xAK.RechtsschutzBetreff3
                End If

                If xAK.AktenArt = "N" OrElse BetreffDataArray(2) <> "" OrElse BetreffDataArray(3) <> "" Then
                    ' nothing to do here
                ElseIf InStr(RARuntime.Instance.RADat(39), "*") = 0 Then

                    BetreffDataArray(1) = RTrim("Rechtsschutz / Schadennummer " & BetreffDataArray(1))
                Else
                    BetreffDataArray(1) = RTrim(Mid$(RARuntime.Instance.RAToAnsi(RARuntime.Instance.RADat(39)), InStr(RARuntime.Instance.RADat(39), "*") + 1) & " " & BetreffDataArray(1))
                End If
            Case "G", "g" 'Gegner
                BetreffDataArray(1) = xAK.GegnerBetreff1
                If Left(BetreffDataArray(1), 1) = "#" Then
                    BetreffDataArray(1) = cAkte.colAktenbeteiligte(2).sBetreffzeile1
                    BetreffDataArray(2) = cAkte.colAktenbeteiligte(2).sBetreffzeile2
                    BetreffDataArray(3) = cAkte.colAktenbeteiligte(2).sBetreffzeile3
                Else
                    BetreffDataArray(1) = xAK.GegnerBetreff1
                    BetreffDataArray(2) = xAK.GegnerBetreff2
                    BetreffDataArray(3) = xAK.GegnerBetreff3
                End If
            Case Else
                Exit Function ' ist wohl ein Goder oder es wurde ein ungültiger Korrespondenzbuchstabe eingegeben
        End Select
        Exit Function
' Clears the caller's xAK, since it is ByRef, shows a message and returns 0.
ErrorHandler:
        Err.Clear()
        xAK = Nothing
        MsgBox("Beim Suchen der Betreffs zu einem Korrespondenzbuchstaben trat ein Fehler auf!", MsgBoxStyle.Critical, "32HALTER.NET - Fehler")
    End Function

    Public Sub BehandleSternRubUndSternText()
        If Not String.IsNullOrEmpty(BetreffDataArray(2)) AndAlso BetreffDataArray(2).StartsWith("*rub", StringComparison.OrdinalIgnoreCase) Then
            BetreffDataArray(2) = BetreffDataArray(1)
            BetreffDataArray(1) = ""
        End If
        For i = 1 To 3
            If Left(BetreffDataArray(i), 1) = "*" AndAlso Mid(BetreffDataArray(i), 2, 1) <> "*" Then
                BetreffDataArray(i) = ""
            End If
        Next
    End Sub

    ''' <summary>
    ''' Builds the representative text for xaD from the chain of GetAllVertreterVonAdresse: each ID
    ''' whose nummer is non-zero after AdressID is set adds a title (Beruf, else AdressZeile1, else
    ''' AnredeCode), the name and the address parts joined by ", ". Returns an empty string when
    ''' there is no representative.
    ''' </summary>
    Public Function VertreterStringRubRum(ByVal xaD As XAdresse, bZeilenweise As Boolean) As String
        Dim tmp, tmp2, tmpVertreterString As String
        Dim pos1 As Integer

        tmpVertreterString = String.Empty
        tmp = GetAllVertreterVonAdresse(xaD)
        If Len(tmp) > 0 AndAlso Not tmp = "@" Then

            Dim teile() As String
            ' One XAdresse is reused for all IDs and switched by setting AdressID.
            Dim xaTemp As New XAdresse

            ' Splitting "@12@34@" gives "", "12", "34", ""; the loop starts at 1 and the Val test
            ' drops the empty last part.
            teile = Split(tmp, "@")
            For pos1 = 1 To UBound(teile)
                If Val(teile(pos1)) > 0 Then
                    xaTemp.AdressID = teile(pos1)
                    If Val(xaTemp.nummer) Then
                        If Len(xaTemp.Beruf) > 0 Then
                            tmp2 = xaTemp.Beruf & " "
                        ElseIf Len(xaTemp.AdressZeile1) > 0 Then
                            tmp2 = xaTemp.AdressZeile1 & " "
                        ElseIf Len(xaTemp.AnredeCode) > 0 Then
                            tmp2 = xaTemp.AnredeCode & " "
                        Else
                            tmp2 = String.Empty
                        End If
                        ' Line mode separates entries with the RTF \line and gives the first no
                        ' separator; otherwise each entry, the first too, starts with ", vertr. d.
                        ' ", so the result begins with a comma.
                        If bZeilenweise Then
                            If tmpVertreterString.Length = 0 Then
                                tmp2 = "vertr. d. " & tmp2
                            Else
                                tmp2 = "\line vertr. d. " & tmp2
                            End If
                        Else
                            tmp2 = ", vertr. d. " & tmp2
                        End If
                        tmp2 &= xaTemp.VorNachName
                        If Len(xaTemp.AdressZusatz) > 0 Then tmp2 &= ", " & xaTemp.AdressZusatz
                        If Len(xaTemp.Straße) > 0 Then tmp2 &= ", " & xaTemp.Straße.Trim
                        If Len(xaTemp.Ort) > 0 Then tmp2 &= ", " & xaTemp.Ort

                        tmpVertreterString &= tmp2
                    End If
                End If
            Next
        End If
        Return tmpVertreterString
    End Function

End Module
