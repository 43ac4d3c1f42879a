' Runs a full-text search over addresses and case files (Akten) and shows the hits in XpGrid1.
' XpButton1_Click reads the search boxes and option check boxes and calls Suchen to fill an
' address table. When file search is also chosen, it calls clsAktenroutinen.AktenVolltextsuche and
' merges both results into one VolltextTab table through the two umspeichern functions. Suchen
' either queries through AdressenClass.AdressenVolltextsuche or scans up to 100 text blocks loaded
' by LeseAdrAll and LeseGOAdrAll, mapping each text hit back to an address number. The clsAdressen
' field is created lazily by Suchen, and the gbAbbruch field ends the scan early. The toolbar and
' check box handlers only change layout and which inputs are enabled.
Imports galvolin.ui
Imports galvolin.common.contracts

Friend Class Volltextsuche
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Filled in the constructor with the form's screen, the assembly name and the application
    ''' object.
    ''' </summary>
    Dim rakeys As New common.ramain.RAclsRAKeys
    ''' <summary>
    ''' Abort flag read inside the scan loops of Suchen; when it is True the current pass stops and
    ''' adressendata is cleared.
    ''' </summary>
    Private gbAbbruch As Boolean
    ''' <summary>
    ''' Created on demand by Suchen when it is Nothing; the data-adapter path sets it back to
    ''' Nothing after a run, so the next search builds a fresh instance.
    ''' </summary>
    Private clsAdressen As AdressenClass

    Private Sub XpsAbschluss1_ButtonAbbruchClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles XpsAbschluss1.ButtonAbbruchClick
        ' Disposing closes the form; nothing is handed back to a caller.
        Me.Dispose()
    End Sub
    Private Sub XpsAbschluss1_ButtonDruckerClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles XpsAbschluss1.ButtonDruckerClick
        ' Prints the grid scaled to the page width and shows a preview first.
        With XpGrid1
            .PrintFitToPageWidth = True
            .PrintShowPreview = True
            .Print()
        End With
    End Sub

    Private Sub XpsAbschluss1_ButtonOKClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles XpsAbschluss1.ButtonOKClick
        ' Same effect as the cancel button: the form is disposed.
        Me.Dispose()
    End Sub

    'Ergebnismenge zum filtern an Computerroutinen übergeben
    Public Function Suchen(ByRef adressendata As STMdataset.AdressenTabDataTable, ByVal Suchbegriff As String, ByVal Suchbegriff2 As String, ByVal Suchoption As Integer, ByVal GanzesWort As Boolean, Optional ByRef GroßKlein As Boolean = False, Optional ByRef MitGOAdr As Boolean = False) As Boolean

        ' Fills adressendata with matching addresses and returns True on success; the rest of the
        ' body runs with these locals, several of which carry positions (1-based, as used by
        ' InStr) into the text block being scanned.
        Dim teil() As String
        Dim lret As Boolean
        Dim lngi As Int32
        Dim i As Int32
        Dim ndx1 As String
        Dim ndx2 As String
        Dim beginn1 As Int32
        Dim beginn2 As Int32
        Dim ndx1start As Int32
        Dim ndx2start As Int32
        Dim andreinfaden As Int32
        Dim loop_counter As Int32
        Dim teilnr As Int32
        Dim teil_linie As String
        Dim teil_linie_komplett As String
        ' One hundred slots, index 0 to 99, each filled with a text block of address records by
        ' LeseAdrAll; dtteile2 receives the court-location blocks the same way.
        Dim dtteile(99) As String
        Dim dtteile2(99) As String
        Dim blnsuchfeld1 As Boolean
        Dim blnsuchfeld2 As Boolean
        Dim blngerichte As Boolean
        Dim ADexclass As New Adresse
        Dim strrückgabestring As String = String.Empty
        ' One Adresse instance reused by every GetAdresse call during the scan and then passed to
        ' AddAdresse.
        Dim adex As New Adresse
        ' Gates every telephone-specific branch below together with strTelefondaten, which holds
        ' the number text to look for.
        Dim blnTelNr As Boolean = False
        Dim strTelefondaten As String
        Dim intSuche As Integer

        Suchen = False
        ' A term counts as given when its Length is above zero, so a term of only spaces still
        ' counts.
        blnsuchfeld1 = Suchbegriff.Length > 0
        blnsuchfeld2 = Suchbegriff2.Length > 0

        ' With neither term given, Suchen returns False and leaves adressendata untouched.
        If Not blnsuchfeld1 And Not blnsuchfeld2 And Not blnTelNr Then Exit Function

        ' When exactly one term is given it is moved into Suchbegriff and Suchbegriff2 is emptied.
        ' Example: ('', 'Meier') becomes ('Meier', ''). The two flags keep their values, but
        ' because the two-term branch needs both flags True, this case still reaches the
        ' single-term branch.
        If blnsuchfeld1 And Not blnsuchfeld2 Or Not blnsuchfeld1 And blnsuchfeld2 Then
            If Not blnsuchfeld1 Then
                Suchbegriff = Suchbegriff2
            End If
            Suchbegriff2 = String.Empty
        End If

        strTelefondaten = String.Empty

        If Me.clsAdressen Is Nothing Then Me.clsAdressen = New AdressenClass

        ' The wait cursor is reset at the end of XpButton1_Click, not in this function.
        Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

        ' Once the conversion state has reached Insert_dataadapters, the search runs as a query;
        ' otherwise the text-block scan in the Else branch is used.
        If common.ramain.RARuntime.Instance.RAbWelcherKonvertierungsStand(Konvertierungsstand.Insert_dataadapters) Then
            ' From here on a failing statement does not raise; execution continues with the next
            ' statement.
            On Error Resume Next
            Err.Clear()
            If Err.Number = 0 Then
                ' Suchoption = 1 is passed as a Boolean: True means Oder, False means Und. The
                ' query writes its rows straight into adressendata.
                If Me.clsAdressen.AdressenVolltextsuche(Suchbegriff, Suchbegriff2, Suchoption = 1, GanzesWort, GroßKlein, MitGOAdr, adressendata) Then
                    ' For a telephone search combined with Und, rows whose filtered Telefon,
                    ' Telefon2 and Mobilnummer all lack strTelefondaten are removed.
                    If Suchoption = 0 And blnTelNr Then
                        lngi = 0
                        ' The index advances only when a row is kept, because removing a row
                        ' shifts the later rows down. Example: with rows A, B, C and B removed, C
                        ' moves to index 1 and is checked next.
                        Do While lngi < adressendata.Rows.Count
                            Dim Tel1 As String = adressendata.Item(lngi).Telefon
                            Dim Tel2 As String = adressendata.Item(lngi).Telefon2
                            Dim Fax As String = adressendata.Item(lngi).Mobilnummer
                            ' Each number is passed through FilterText with ValidTelefonChars
                            ' before the InStr test, so the comparison runs on the filtered form.
                            Tel1 = modmain_adressen.FilterText(Tel1, Contracts.ValidTelefonChars, True, CompareMethod.Text)
                            Tel2 = modmain_adressen.FilterText(Tel2, Contracts.ValidTelefonChars, True, CompareMethod.Text)
                            Fax = modmain_adressen.FilterText(Fax, Contracts.ValidTelefonChars, True, CompareMethod.Text)
                            If (InStr(1, Tel1, strTelefondaten) > 0 Or InStr(1, Tel2, strTelefondaten) > 0 Or InStr(1, Fax, strTelefondaten) > 0) = False Then
                                adressendata.RemoveAdressenTabRow(adressendata.Item(lngi))
                            Else
                                lngi += 1
                            End If
                        Loop
                    End If
                End If
                'Nochmal durchlaufen, da in der sql-abfrage keine achsonst funktionsfähige Lösung gefunden wurde
                If Not (Suchoption = 0 Or Suchoption = 1 And Not blnTelNr) Then
                    ' And binds tighter than Or, so this second pass runs when Suchoption is
                    ' neither 0 nor 1, or when it is 1 and blnTelNr is set. It loads all addresses
                    ' with empty terms and adds those not yet in the result whose telephone text
                    ' contains strTelefondaten.
                    Dim adressendatavoll As New STMdataset.AdressenTabDataTable
                    ' The literal 1 converts to True, the Oder mode.
                    If Me.clsAdressen.AdressenVolltextsuche("", "", 1, GanzesWort, GroßKlein, MitGOAdr, adressendatavoll) Then
                        For lngi = 0 To adressendatavoll.Rows.Count - 1
                            ' The default view is filtered to the candidate's Adressnr, so a count
                            ' of zero means the address is not in the result yet; this keeps
                            ' duplicates out of adressendata.
                            Dim dv As DataView = adressendata.DefaultView
                            dv.RowFilter = "Adressnr=" & adressendatavoll.Item(lngi).Adressnr
                            If dv.Count = 0 Then
                                Dim adressendatazeile As STMdataset.AdressenTabRow = adressendatavoll.Item(lngi)
                                Dim Tel1 As String = adressendatazeile.Telefon
                                Dim Tel2 As String = adressendatazeile.Telefon
                                Dim Fax As String = adressendatazeile.Telefon
                                Tel1 = modmain_adressen.FilterText(Tel1, Contracts.ValidTelefonChars, True, CompareMethod.Text)
                                Tel2 = modmain_adressen.FilterText(Tel2, Contracts.ValidTelefonChars, True, CompareMethod.Text)
                                Fax = modmain_adressen.FilterText(Fax, Contracts.ValidTelefonChars, True, CompareMethod.Text)
                                If (InStr(1, Tel1, strTelefondaten) > 0 Or InStr(1, Tel2, strTelefondaten) > 0 Or InStr(1, Fax, strTelefondaten) > 0) = True Then
                                    Dim adressendatitelefon As STMdataset.AdressenTabRow = adressendata.NewAdressenTabRow()
                                    adressendatitelefon = adressendatazeile
                                    adressendata.AddAdressenTabRow(adressendatitelefon)
                                End If
                            End If
                        Next
                    End If
                End If
                ' On this path Suchen returns True even when no row was found, unlike the scan
                ' path, which needs at least one row.
                Suchen = True
                clsAdressen = Nothing
            Else
                ' Shows the error number, description and Erl in a system-modal box; Suchen stays
                ' False.
                MsgBox("Fehler: " & Err.Number & Chr(13) & Err.Description & Chr(13) & "Zeile: " & Erl(), vbInformation + vbSystemModal, "OpenTheRecordset")
            End If
        Else
            ' The status text is set and the control invalidated, so the phase being read can be
            ' shown while the form is busy.
            XpsAbschluss1.StatusText = "Lesen der Adressdaten"
            XpsAbschluss1.Invalidate()

            ' LeseAdrAll fills dtteile; a False result ends the search with Suchen False.
            If Not Me.clsAdressen.LeseAdrAll(dtteile) Then
                Suchen = False
            Else

                'GOAdressen:
                If MitGOAdr Then
                    ' The court-location blocks are read only when requested; a read failure
                    ' returns False at once, before any scanning.
                    XpsAbschluss1.StatusText = "Lesen der Gerichtsorteadressen"
                    XpsAbschluss1.Invalidate()

                    If Not Me.clsAdressen.LeseGOAdrAll(dtteile2) Then
                        Suchen = False
                        Exit Function
                    End If
                End If
                'Arraygröße feststellen
                loop_counter = UBound(dtteile)
                'Wenn das erste Wort in der Suche "Amtsgericht" ist...
                If Suchbegriff.Length > 2 Then
                    ' An abbreviation is recognised only when the term is longer than two
                    ' characters and its trimmed start is ag, lg or fa in all lower case or all
                    ' upper case; a mixed form such as Ag is not.
                    If Suchbegriff.Trim.Substring(0, 2) = "ag" Or Suchbegriff.Trim.Substring(0, 2) = "lg" Or Suchbegriff.Trim.Substring(0, 2) = "fa" Then
                        lret = True
                    End If
                    If Suchbegriff.Trim.Substring(0, 2) = "AG" Or Suchbegriff.Trim.Substring(0, 2) = "LG" Or Suchbegriff.Trim.Substring(0, 2) = "FA" Then
                        lret = True
                    End If
                End If
                If Suchbegriff2.Length > 2 Then
                    If Suchbegriff2.Trim.Substring(0, 2) = "ag" Or Suchbegriff2.Trim.Substring(0, 2) = "lg" Or Suchbegriff2.Trim.Substring(0, 2) = "fa" Then
                        lret = True
                    End If
                    If Suchbegriff2.Trim.Substring(0, 2) = "AG" Or Suchbegriff2.Trim.Substring(0, 2) = "LG" Or Suchbegriff2.Trim.Substring(0, 2) = "FA" Then
                        lret = True
                    End If
                End If
                ' Without case sensitivity both terms are lowercased before any expansion. When an
                ' abbreviation was recognised, Replace expands every occurrence of ag, lg and fa
                ' in the term, not only the leading one. Example: 'lg berlin' becomes 'landgericht
                ' berlin'.
                If Not GroßKlein Then
                    Suchbegriff = LCase(Suchbegriff)
                    Suchbegriff2 = LCase(Suchbegriff2)
                    If lret Then
                        Suchbegriff = Replace(Suchbegriff, "ag", "amtsgericht")
                        Suchbegriff = Replace(Suchbegriff, "lg", "landgericht")
                        Suchbegriff = Replace(Suchbegriff, "fa", "finanzamt")
                        If Suchbegriff2.Trim.Length > 0 Then
                            Suchbegriff2 = LCase(Suchbegriff2)
                            Suchbegriff2 = Replace(Suchbegriff2, "ag", "amtsgericht")
                            Suchbegriff2 = Replace(Suchbegriff2, "lg", "landgericht")
                            Suchbegriff2 = Replace(Suchbegriff2, "fa", "finanzamt")
                        End If
                    End If
                Else
                    ' With case sensitivity only the upper-case abbreviations AG, LG and FA are
                    ' expanded, and the terms keep their case.
                    If lret Then
                        Suchbegriff = Replace(Suchbegriff, "AG", "Amtsgericht")
                        Suchbegriff = Replace(Suchbegriff, "LG", "Landgericht")
                        Suchbegriff = Replace(Suchbegriff, "FA", "Finanzamt")
                        If Suchbegriff2.Trim.Length > 0 Then
                            Suchbegriff2 = Replace(Suchbegriff2, "AG", "Amtsgericht")
                            Suchbegriff2 = Replace(Suchbegriff2, "LG", "Landgericht")
                            Suchbegriff2 = Replace(Suchbegriff2, "FA", "Finanzamt")
                        End If
                    End If
                End If
                ' lret is reused here. It is now set when the expanded Suchbegriff starts with
                ' Amtsgericht, Landgericht, Finanzamt, Gericht or Amt, compared
                ' case-insensitively; Suchbegriff2 is not checked. The flag then decides whether
                ' the three-character markers in each block are expanded.
                lret = False
                If InStr(LCase(Suchbegriff), LCase("Amtsgericht")) = 1 Then lret = True
                If InStr(LCase(Suchbegriff), LCase("Landgericht")) = 1 Then lret = True
                If InStr(LCase(Suchbegriff), LCase("Finanzamt")) = 1 Then lret = True
                If InStr(LCase(Suchbegriff), LCase("Gericht")) = 1 Then lret = True
                If InStr(LCase(Suchbegriff), LCase("Amt")) = 1 Then lret = True
                ' The outer loop runs once over the address blocks and, when MitGOAdr is set, a
                ' second time over the court-location blocks. Because MitGOAdr is ByRef, the
                ' caller's argument is False afterwards.
                Do
                    'Suche nach einem Begriff oder nach 2 Begriffen
                    If Not blngerichte Then
                        XpsAbschluss1.StatusText = "Suchbegriff in Adresse suchen"
                        XpsAbschluss1.Invalidate()
                    Else
                        XpsAbschluss1.StatusText = "Suchbegriff in Gerichtsorteadressen suchen"
                        XpsAbschluss1.Invalidate()
                        'Adressen löschen, damit die Suche in Gerichtsore wirklich alles überprüft
                        For lngi = 0 To 99
                            dtteile(lngi) = String.Empty
                            dtteile(lngi) = dtteile2(lngi)
                        Next
                    End If

                    'Progreeßbar
                    With XpsAbschluss1
                        ' The bar range 0 to 99 matches the slot indexes, so the bar value can be
                        ' the slot index itself.
                        .ProgBar.Minimum = 0
                        .ProgBar.Maximum = 99
                        .ProgBar.Value = 0
                    End With
                    XpsAbschluss1.ProgBar.Visible = True

                    ' Used to transform each part of a <CN> section with the fixed key string.
                    Dim myumlaut As New cdy
                    'Schleife um die Feldvariable durchzulaufen. Das duchlaufen erfolgt anhand der ganzen Suchbestimmungen.
                    For lngi = 0 To loop_counter
                        If i Mod 32 = 0 Then
                            ' The bar value follows the slot index lngi.
                            XpsAbschluss1.ProgBar.Value = lngi
                            XpsAbschluss1.Invalidate()
                        End If
                        If gbAbbruch Then Exit For


                        ' Empty slots are skipped; only filled blocks are rewritten and searched.
                        If Len(dtteile(lngi)) > 0 Then
                            ' Rewrites each <CN> section of the block. The body after the tag is
                            ' split on line breaks into at most seven parts, with the seventh
                            ' holding the rest. The last part is handed to RASplitABC with </CN>
                            ' and trimmed with RARechtsEinsKuerzer. Every part then goes through
                            ' myumlaut.abc, and the joined text replaces the tag and body. The
                            ' loop ends when no <CN> is left.
                            Do
                                beginn1 = InStr(dtteile(lngi), "<CN>")
                                If beginn1 > 0 Then
                                    ndx1start = beginn1 + 4
                                    teil = Split(Mid(dtteile(lngi), ndx1start), vbNewLine, 7, vbBinaryCompare)
                                    For teilnr = 0 To UBound(teil)
                                        If teilnr = UBound(teil) Then
                                            common.ramain.RARuntime.Instance.RASplitABC(teil(teilnr), String.Empty, "</CN>")
                                            Do While teil(teilnr).Length > 1 AndAlso Mid(teil(teilnr), teil(teilnr).Length - 2, 2) = vbNewLine
                                                common.ramain.RARuntime.Instance.RARechtsEinsKuerzer(teil(teilnr))
                                                common.ramain.RARuntime.Instance.RARechtsEinsKuerzer(teil(teilnr))
                                            Loop
                                        End If
                                        teil(teilnr) = myumlaut.abc(teil(teilnr), "CN_KEY_PLACEHOLDER")
                                    Next
                                    teil_linie = Join(teil, vbNewLine)
                                    ' Sets where the kept text resumes. With a closing tag it
                                    ' resumes right after it; for example, </CN> at position 40
                                    ' gives 45. Without a tag it resumes at the line break before
                                    ' the next record marker, written as the slot index followed
                                    ' by an asterisk. Without either it resumes at the end of the
                                    ' block, and a line break is added to the rebuilt text.
                                    ndx2start = InStr(ndx1start, dtteile(lngi), "</CN>")
                                    If ndx2start > 0 Then
                                        ndx2start += 5
                                    Else
                                        ndx2start = InStr(ndx1start, dtteile(lngi), CStr(lngi) & "*" & vbNewLine)
                                        If ndx2start > 0 Then
                                            ndx2start = InStrRev(dtteile(lngi), vbNewLine, ndx2start)
                                        Else
                                            ndx2start = Len(dtteile(lngi)) + 1
                                            If Len(teil_linie) > 0 Then
                                                teil_linie = teil_linie & vbNewLine
                                            End If
                                        End If
                                    End If
                                    ' The block is spliced as: text before <CN>, then the rebuilt
                                    ' part, then the text from the resume position on.
                                    dtteile(lngi) = Mid(dtteile(lngi), 1, beginn1 - 1) & teil_linie & Mid(dtteile(lngi), ndx2start)
                                Else
                                    Exit Do
                                End If
                            Loop
                            ' Both search positions restart at the beginning of each block.
                            beginn1 = 1
                            beginn2 = 1
                            'Unterscheidung Groß- und Kleinschreibung
                            If GroßKlein Then
                                teil_linie = String.Empty
                                teil_linie_komplett = String.Empty
                                If lret Then
                                    dtteile(lngi) = Replace(dtteile(lngi), "A" & Chr(251) & " ", "Amtsgericht ")
                                    dtteile(lngi) = Replace(dtteile(lngi), "L" & Chr(252) & " ", "Landgericht ")
                                    dtteile(lngi) = Replace(dtteile(lngi), "F" & Chr(253) & " ", "Finanzamt ")
                                    dtteile(lngi) = Replace(dtteile(lngi), "a" & Chr(251) & " ", "amtsgericht ")
                                    dtteile(lngi) = Replace(dtteile(lngi), "l" & Chr(252) & " ", "landgericht ")
                                    dtteile(lngi) = Replace(dtteile(lngi), "f" & Chr(253) & " ", "finanzamt ")
                                End If
                                teil_linie = common.ramain.RARuntime.Instance.RAToAnsi(dtteile(lngi))
                            Else
                                teil_linie = String.Empty
                                teil_linie_komplett = String.Empty
                                If lret Then
                                    dtteile(lngi) = Replace(dtteile(lngi), "a" & Chr(251) & " ", "amtsgericht ")
                                    dtteile(lngi) = Replace(dtteile(lngi), "l" & Chr(252) & " ", "landgericht ")
                                    dtteile(lngi) = Replace(dtteile(lngi), "f" & Chr(253) & " ", "finanzamt ")
                                    dtteile(lngi) = Replace(dtteile(lngi), "A" & Chr(251) & " ", "Amtsgericht ")
                                    dtteile(lngi) = Replace(dtteile(lngi), "L" & Chr(252) & " ", "Landgericht ")
                                    dtteile(lngi) = Replace(dtteile(lngi), "F" & Chr(253) & " ", "Finanzamt ")
                                End If
                                teil_linie = common.ramain.RARuntime.Instance.RAToAnsi(dtteile(lngi))
                                teil_linie = LCase(teil_linie)
                            End If
                            ' Walks the matches in teil_linie. beginn1 and beginn2 hold the next
                            ' start position for each term, each hit is mapped to an address
                            ' number through AdressDLL_AdrNrSuchen, and a position advances past
                            ' its hit so the next InStr finds the next one.
                            Do
                                ' DoEvents lets the form repaint and handle input while the scan
                                ' runs.
                                If i Mod 20 = 0 Then System.Windows.Forms.Application.DoEvents()
                                If gbAbbruch Then Exit Do
                                ndx1 = String.Empty
                                If blnsuchfeld1 And blnsuchfeld2 Then

                                    Select Case Suchoption
                                        Case 0 ' Und, Hier wird noch eine Unterscheidung gemacht, welches Suchfeld in welchem Infaden gefunden wurde, es soll nämlich eine Telefonnummer und in einer anderen Adresse ein Begriff gefunden werden

                                            ' For Und, the first term's hit gives address number
                                            ' ndx1. The second term is then searched only from
                                            ' that address's record marker onward, and the address
                                            ' is added only when the second hit resolves to the
                                            ' same number.
                                            If GanzesWort Then
                                                If beginn1 > 0 Then beginn1 = modmain_adressen.InstrWord(beginn1, teil_linie, Suchbegriff)
                                            Else
                                                If beginn1 > 0 Then beginn1 = InStr(beginn1, teil_linie, Suchbegriff)
                                            End If
                                            If beginn1 > 0 Then
                                                andreinfaden = beginn1
                                                ndx1 = clsAdressen.AdressDLL_AdrNrSuchen(teil_linie, andreinfaden, String.Empty)
                                            End If
                                            ' Val returns 0 for an empty or non-numeric ndx1, so a
                                            ' missing first hit skips the second-term search.
                                            intSuche = Val(ndx1)

                                            If intSuche > 0 Then
                                                ' The line break placed before teil_linie lets a
                                                ' marker on the very first line match. The returned
                                                ' position equals the marker's position in
                                                ' teil_linie. Example: a marker '17*' at position 1
                                                ' of teil_linie is found at position 1 of the
                                                ' prefixed string, right after the added line break.
                                                beginn2 = InStr(vbNewLine & teil_linie, vbNewLine & ndx1 & "*" & vbNewLine)
                                                If beginn2 > 0 Then
                                                    If GanzesWort Then
                                                        beginn2 = modmain_adressen.InstrWord(beginn2, teil_linie, Suchbegriff2.Trim)
                                                    Else
                                                        beginn2 = InStr(beginn2, teil_linie, Suchbegriff2.Trim)
                                                    End If

                                                    If beginn2 > 0 Then
                                                        andreinfaden = beginn2
                                                        ndx2 = clsAdressen.AdressDLL_AdrNrSuchen(teil_linie, andreinfaden, lngi)

                                                        ' Numeric comparison: both hits must lie in the same
                                                        ' address record. Otherwise ndx1 is cleared and
                                                        ' nothing is added.
                                                        If Val(ndx2) = intSuche Then
                                                            If blnTelNr And Suchoption = 0 Then
                                                                If Len(ndx2) > 0 And Val(ndx2) > 0 Then
                                                                    clsAdressen.GetAdresse(ndx2, adex, String.Empty, dtteile(lngi), True, False)
                                                                    If AdressUtil.IsTelefonrInAdresse(adex, strTelefondaten) Then STMDataSetHelper.AddAdresse(adex, adressendata, strrückgabestring)
                                                                End If
                                                            Else
                                                                STMDataSetHelper.AdresseErmitteln(clsAdressen, ndx1, adressendata, strrückgabestring, dtteile(lngi))
                                                            End If
                                                        Else
                                                            ndx1 = String.Empty
                                                        End If
                                                    End If
                                                End If
                                            End If

                                            ' Wenn keine Ndx mehr zu finden ist wird diesesaus der Schleife geworfen
                                            If beginn1 = 0 Or beginn2 = 0 Then Exit Do
                                            beginn1 = beginn1 + 1
                                        Case 1 ' Oder
                                            ' For Oder, each term is searched on its own and each
                                            ' hit is handed to AdresseErmitteln; both positions
                                            ' advance by one past their hit.
                                            If GanzesWort Then
                                                If beginn1 > 0 Then beginn1 = modmain_adressen.InstrWord(beginn1, teil_linie, Suchbegriff)
                                            Else
                                                If beginn1 > 0 Then beginn1 = InStr(beginn1, teil_linie, Suchbegriff)
                                            End If
                                            If beginn1 > 0 Then
                                                andreinfaden = beginn1
                                                ndx1 = clsAdressen.AdressDLL_AdrNrSuchen(teil_linie, andreinfaden, lngi)
                                                beginn1 = beginn1 + 1
                                                STMDataSetHelper.AdresseErmitteln(clsAdressen, ndx1, adressendata, strrückgabestring, dtteile(lngi))
                                            End If
                                            If GanzesWort Then
                                                If beginn2 > 0 Then beginn2 = modmain_adressen.InstrWord(beginn2, teil_linie, Suchbegriff2)
                                            Else
                                                If beginn2 > 0 Then beginn2 = InStr(beginn2, teil_linie, Suchbegriff2)
                                            End If
                                            If beginn2 > 0 Then
                                                andreinfaden = beginn2
                                                ndx1 = clsAdressen.AdressDLL_AdrNrSuchen(teil_linie, andreinfaden, lngi)
                                                beginn2 = beginn2 + 1
                                                STMDataSetHelper.AdresseErmitteln(clsAdressen, ndx1, adressendata, strrückgabestring, dtteile(lngi))
                                            End If
                                            ' Without a telephone Oder search, the loop ends only
                                            ' when both terms are exhausted.
                                            If blnTelNr = False Or (blnTelNr = True And Suchoption <> 1) Then
                                                If beginn1 = 0 And beginn2 = 0 Then Exit Do
                                            End If
                                    End Select

                                Else
                                    ' Single-term search: each hit of Suchbegriff is resolved to
                                    ' an address number and added, and the position then moves one
                                    ' character past the hit.
                                    If GanzesWort Then
                                        If beginn1 > 0 Then beginn1 = modmain_adressen.InstrWord(beginn1, teil_linie, Suchbegriff)
                                    Else
                                        If beginn1 > 0 Then beginn1 = InStr(beginn1, teil_linie, Suchbegriff)
                                    End If
                                    If beginn1 > 0 Then
                                        andreinfaden = beginn1
                                        ndx1 = clsAdressen.AdressDLL_AdrNrSuchen(teil_linie, andreinfaden, lngi)
                                        beginn1 = beginn1 + 1
                                        If blnTelNr And Suchoption = 0 Then
                                            If Len(ndx1) > 0 And Val(ndx1) > 0 Then
                                                clsAdressen.GetAdresse(ndx1, adex, String.Empty, dtteile(lngi), True, False)
                                                If AdressUtil.IsTelefonrInAdresse(adex, strTelefondaten) Then STMDataSetHelper.AddAdresse(adex, adressendata, strrückgabestring)
                                            End If
                                        Else
                                            STMDataSetHelper.AdresseErmitteln(clsAdressen, ndx1, adressendata, strrückgabestring, dtteile(lngi))
                                        End If
                                    End If
                                    ' Without a telephone Oder search, the loop ends when the term
                                    ' has no further hit.
                                    If blnTelNr = False Or (blnTelNr = True And Suchoption <> 1) Then
                                        If beginn1 = 0 Then Exit Do
                                    End If
                                End If
                                ' Sollte auch eine Telefonnummer angegeben sein und es soll 'Oder' gesucht werden, dann soll die Teilsuche auch in die Unteren Abschnitte durchsucht werden
                                If (blnTelNr = True And Suchoption = 1) Or (blnTelNr = True And Not blnsuchfeld1 And Not blnsuchfeld2) Then
                                    Dim Telefondaten As String = modmain_adressen.FilterText(teil_linie, Contracts.ValidTelefonChars, True, CompareMethod.Text)
                                    beginn1 = InStr(1, Telefondaten, strTelefondaten)
                                    If beginn1 > 0 Then
                                        Dim blnFreigabe As Boolean = False
                                        andreinfaden = beginn1
                                        ndx1 = clsAdressen.AdressDLL_AdrNrSuchen(teil_linie, andreinfaden, lngi)
                                        If Len(ndx1) > 0 And Val(ndx1) > 0 Then
                                            clsAdressen.GetAdresse(ndx1, adex, String.Empty, dtteile(lngi), True, False)
                                            blnFreigabe = AdressUtil.IsTelefonrInAdresse(adex, strTelefondaten)
                                        End If
                                        If blnFreigabe Then Call STMDataSetHelper.AddAdresse(adex, adressendata, strrückgabestring)
                                        beginn1 = 0
                                    End If
                                    If beginn1 = 0 Then Exit Do
                                End If
                            Loop
                            If gbAbbruch Then
                                ' An abort discards all results gathered so far, including those
                                ' from earlier blocks.
                                adressendata.Clear()
                                Exit For
                            End If
                        End If
                        teil_linie_komplett = String.Empty
                        If gbAbbruch Then
                            adressendata.Clear()
                            System.Windows.Forms.Application.DoEvents()
                            Exit For
                        End If
                    Next
                    'Nochmal durchlauen, wenn Gerichtsorteadressen geprüft werden sollen
                    If MitGOAdr Then
                        ' Switches to the court-location pass; clearing MitGOAdr makes the
                        ' following pass the last one.
                        blngerichte = True
                        MitGOAdr = False
                    Else
                        Exit Do
                    End If
                Loop
                ' On the scan path, success requires at least one row in adressendata.
                If adressendata.Count > 0 Then Suchen = True
                XpsAbschluss1.ProgBar.Visible = False
            End If
        End If
    End Function

    ''' <summary>
    ''' Binds the grid to the merged address and file table. DataSource is set to Nothing first and
    ''' then to the new table, and the first three columns are sized and made read-only.
    ''' </summary>
    Private Sub initvolltextgrid(ByVal volltextdataset As STMdataset.VolltextTabDataTable)

        With XpGrid1
            .DataSource = Nothing
            .DataSource = volltextdataset

            With .Columns(0)
                .Width = 100
                .ReadOnly = True
            End With
            With .Columns(1)
                .Width = 200
                .ReadOnly = True
            End With
            With .Columns(2)
                .Width = 200
                .ReadOnly = True
            End With
        End With
    End Sub

    ''' <summary>
    ''' Binds the file results and sizes nine columns. Columns 3 and 8 are hidden. Column 5 is shown
    ''' only when XpCheckButton7 is checked, and column 6 widens from 190 to 305 when it is not,
    ''' taking over the freed space.
    ''' </summary>
    Private Sub initAktengrid(ByVal aktendataset As STMdataset.AktentabDataTable)
        With XpGrid1
            .DataSource = Nothing
            .DataSource = aktendataset
            With .Columns(0)
                .Width = 100
                .ReadOnly = True
            End With
            With .Columns(1)
                .Width = 75
                .ReadOnly = True
            End With
            With .Columns(2)
                .Width = 58
                .ReadOnly = True
            End With
            With .Columns(3)
                .Width = 75
                .ReadOnly = True
                .Visible = False
            End With
            With .Columns(4)
                .Width = 253
                .ReadOnly = True
            End With
            With .Columns(5)
                .Width = 105
                .ReadOnly = True
                .Visible = XpCheckButton7.Checked
            End With
            With .Columns(6)
                .Width = 190
                If XpCheckButton7.Checked = False Then .Width = 305
                .ReadOnly = True
            End With
            With .Columns(7)
                .Width = 100
                .ReadOnly = True
            End With
            With .Columns(8)
                .Width = 150
                .Visible = False
            End With
        End With
    End Sub
    ''' <summary>
    ''' Adress Rastermaße setzen
    ''' </summary>
    Private Sub initAdressgrid()
        With XpGrid1
            With .Columns(0)
                .Width = 75
                .ReadOnly = True
            End With
            With .Columns(1)
                .Width = 30
                .ReadOnly = True
            End With
            With .Columns(2)
                .Width = 30
                .ReadOnly = True
            End With
            With .Columns(3)
                .Width = 150
                .ReadOnly = True
            End With
            With .Columns(4)
                .Width = 150
                .ReadOnly = True
            End With
            With .Columns(5)
                .Width = 100
                .ReadOnly = True
            End With
            With .Columns(6)
                .Width = 150
                .ReadOnly = True
            End With
            With .Columns(7)
                .Width = 50
                .ReadOnly = True
            End With
            With .Columns(8)
                .Width = 120
                .ReadOnly = True
            End With
            With .Columns(9)
                .Width = 100
                .ReadOnly = True
            End With
            With .Columns(10)
                .Width = 100
                .ReadOnly = True
            End With
            With .Columns(11)
                .Width = 100
                .ReadOnly = True
            End With
        End With
    End Sub

    ''' <summary>
    ''' Runs the search the user asked for, binds the result grid and updates the frame caption with
    ''' the counts.
    ''' </summary>
    Public Sub XpButton1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles XpButton1.Click
        Dim adressendata As STMdataset.AdressenTabDataTable
        Dim adressendatavoll As STMdataset.VolltextTabDataTable
        Dim akteclass As clsAktenroutinen
        Dim akteset As STMdataset.AktentabDataTable


        ' Both boxes are checked after trimming, but Suchen and AktenVolltextsuche receive the
        ' untrimmed text.
        If XpTextBox1.Text.Trim().Length = 0 And XpTextBox2.Text.Trim().Length = 0 Then
            MsgBox("Bitte zuerst einen Suchbegriff angeben.", MsgBoxStyle.Information, Nothing)

            If XpTextBox1.Enabled Then XpTextBox1.Focus()
            Exit Sub
        End If
        XpFrame1.Text = String.Empty
        XpGrid1.Visible = False
        Dim SuchOptionen As Integer = 0
        ' SuchOptionen is 0 for Und and 1 for Oder, when XpRadioButton2 is checked.
        If XpRadioButton2.Checked Then SuchOptionen = 1
        XpsAbschluss1.StatusVisible = True
        XpsAbschluss1.StatusText = "Daten werden geladen"
        XpButton1.Enabled = False
        XpsAbschluss1.Invalidate()

        'Suchen nac Adressen
        adressendata = New STMdataset.AdressenTabDataTable
        If XpCheckButton2.Checked Then
            ' Arguments map XpCheckButton5 to GanzesWort, XpCheckButton4 to GroßKlein and
            ' XpCheckButton3 to MitGOAdr. The last two are ByRef, so values Suchen assigns to them
            ' are written back to the check boxes.
            If Suchen(adressendata, XpTextBox1.Text, XpTextBox2.Text, SuchOptionen, XpCheckButton5.Checked, XpCheckButton4.Checked, XpCheckButton3.Checked) Then
                'Wenn nur Adressen angewählt sind
                If XpCheckButton1.Checked = False And XpCheckButton6.Checked = False Then
                    XpFrame1.Text = adressendata.Count.ToString() & " Adressen gefunden"
                    XpGrid1.DataSource = adressendata
                    initAdressgrid()
                Else 'Es sind mehrere angewählt

                    ' Volltextsuche
                    adressendatavoll = New STMdataset.VolltextTabDataTable
                    ' The merged table gets the address rows first and the file rows after them,
                    ' so the grid lists addresses before files.
                    If umspeichernadresse_zu_volltextvolltext(adressendata, adressendatavoll) = False Then Exit Sub

                    'Suchen nach Akten
                    akteset = New STMdataset.AktentabDataTable
                    akteclass = New clsAktenroutinen
                    ' File search also takes XpCheckButton7 and the two extra text boxes, whose
                    ' input is limited to telephone characters.
                    If akteclass.AktenVolltextsuche(XpTextBox1.Text, XpTextBox2.Text, SuchOptionen, XpCheckButton5.Checked, XpCheckButton4.Checked, akteset, XpCheckButton7.Checked, XpTextBox4.Text, XpTextBox5.Text) = False Then Exit Sub
                    If umspeichernakte_zu_volltextvolltext(akteset, adressendatavoll) = False Then Exit Sub

                    XpFrame1.Text = adressendata.Count.ToString() & " Adressen und " & akteset.Count.ToString() & " Akten gefunden"
                    initvolltextgrid(adressendatavoll)
                End If
                XpGrid1.Visible = True
            End If
        Else
            ' File results alone are shown only when address search is off, XpCheckButton1 is
            ' checked and XpCheckButton6 is not; here the return value of AktenVolltextsuche does
            ' not stop the display.
            If XpCheckButton1.Checked And XpCheckButton6.Checked = False Then
                akteset = New STMdataset.AktentabDataTable
                akteclass = New clsAktenroutinen
                akteclass.AktenVolltextsuche(XpTextBox1.Text, XpTextBox2.Text, SuchOptionen, XpCheckButton5.Checked, XpCheckButton4.Checked, akteset, XpCheckButton7.Checked, XpTextBox4.Text, XpTextBox5.Text)
                XpFrame1.Text = akteset.Count.ToString & " Akten gefunden"
                initAktengrid(akteset)
                XpGrid1.Visible = True
            End If
        End If
        ' Restores the cursor that Suchen set to waiting, clears the status text and re-enables
        ' the search button.
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.[Default]
        XpsAbschluss1.StatusText = String.Empty
        XpButton1.Enabled = True
    End Sub

    Public Sub New()
        MyBase.New()
        ' InitializeComponent runs first, so the toolbar exists before tools are added to it.
        Me.InitializeComponent()
        With rakeys
            .RAScreen = Screen.FromControl(Me)
            .RAsAufrufer = My.Application.Info.AssemblyName
            .RAMainApp = My.Application
        End With

        ' The order of adding matters: Ausblenden becomes Tool(0) and Einblenden Tool(1), which
        ' the click handler uses by index.
        XpToolBar2.AddTool(XPToolBar.TBControlTyp.EXE, "Ausblenden", XPButton.BtnStdType.Ausblenden, Nothing, "Ausblenden", Nothing)
        XpToolBar2.AddTool(XPToolBar.TBControlTyp.EXE, "Einblenden", XPButton.BtnStdType.Einblenden, Nothing, "Einblenden", Nothing)

        ' Both tools start hidden, each with a fixed width of 100.
        XpToolBar2.Tool("Einblenden").Visible = False
        XpToolBar2.Tool("Ausblenden").Visible = False

        XpToolBar2.Tool("Ausblenden").Width = 100
        XpToolBar2.Tool("Einblenden").Width = 100

    End Sub

    Public Sub XpToolBar2_ButtonClick(ByVal sender As Object, ByVal e As XPToolBar.XPToolBarClickEventArgs) Handles XpToolBar2.ButtonClick
        ' Ausblenden hides the search panel and stretches the result frame from left 10 to the
        ' form width minus 40. Any other tool restores the panel and places the frame to its
        ' right. Example: with the form 800 wide and the panel 300, the frame is 460 wide.
        If e.sToolName = "Ausblenden" Then
            XpToolBar2.Tool(0).Visible = False
            fraSuche.Visible = False
            XpFrame1.Left = 10
            XpFrame1.Width = Me.Width - 40
        Else
            XpToolBar2.Tool(1).Visible = False
            XpToolBar2.Tool(0).Visible = True
            fraSuche.Visible = True
            XpFrame1.Left = fraSuche.Width + 15
            XpFrame1.Width = Me.Width - 40 - fraSuche.Width
        End If
        ' The grid stays 20 narrower than its frame in both layouts.
        XpGrid1.Width = XpFrame1.Width - 20
    End Sub

    Private Sub XpCheckButton1_CheckStateChanged1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles XpCheckButton1.CheckStateChanged

        ' The file-search inputs are enabled only while file search is checked. Unchecking also
        ' clears XpCheckButton7, which decides column 5's visibility in initAktengrid and is
        ' passed to AktenVolltextsuche.
        If (XpCheckButton1.Checked) Then
            Me.Label4.Enabled = True
            Me.Label5.Enabled = True
            Me.XpCheckButton7.Enabled = True
            Me.XpTextBox4.Enabled = True
            Me.XpTextBox5.Enabled = True
        Else
            Me.Label4.Enabled = False
            Me.Label5.Enabled = False
            Me.XpCheckButton7.Enabled = False
            Me.XpTextBox4.Enabled = False
            Me.XpTextBox5.Enabled = False
            Me.XpCheckButton7.Checked = False
        End If

    End Sub

    Private Sub XpCheckButton2_CheckStateChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles XpCheckButton2.CheckStateChanged
        ' The court-location option is usable only with address search and is cleared when address
        ' search is turned off.
        If (Me.XpCheckButton2.Checked = True) Then
            Me.XpCheckButton3.Enabled = True
        Else
            Me.XpCheckButton3.Enabled = False
            Me.XpCheckButton3.Checked = False
        End If
    End Sub
    'Akten und Adressen in Datagrid aufnehmen
    Private Function umspeichernadresse_zu_volltextvolltext(ByVal adressendata As STMdataset.AdressenTabDataTable, ByVal volltextdata As STMdataset.VolltextTabDataTable) As Boolean
        Dim i As Integer
        For i = 0 To adressendata.Rows.Count - 1
            Dim volltextzeile As STMdataset.VolltextTabRow = volltextdata.NewVolltextTabRow()
            volltextzeile.Fundstelle = "Adresse"
            With volltextzeile
                ._Akten__Adressnummer = adressendata.Item(i).Adressnr.ToString()
                ._Kurzbezeichnung_Name = (adressendata.Item(i).Vorname & " " & adressendata.Item(i).Nachname).Trim()
            End With
            volltextdata.AddVolltextTabRow(volltextzeile)
        Next
        umspeichernadresse_zu_volltextvolltext = True
    End Function
    'Akten und Adressen in Datagrid aufnehmen
    Private Function umspeichernakte_zu_volltextvolltext(ByVal aktendata As STMdataset.AktentabDataTable, ByVal volltextdata As STMdataset.VolltextTabDataTable) As Boolean
        Dim i As Integer
        For i = 0 To aktendata.Rows.Count - 1
            Dim volltextzeile As STMdataset.VolltextTabRow = volltextdata.NewVolltextTabRow()
            With volltextzeile
                .Fundstelle = aktendata.Item(i).Fundstelle
                ._Akten__Adressnummer = aktendata.Item(i).Aktennummer.ToString()
                ._Kurzbezeichnung_Name = aktendata.Item(i).Aktenkurzbezeichnung.Trim()
            End With
            volltextdata.AddVolltextTabRow(volltextzeile)
        Next
        umspeichernakte_zu_volltextvolltext = True
    End Function

    Private Sub Volltextsuche_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown

    End Sub

    ''' <summary>
    ''' Shared by both extra text boxes: only characters from ValidTelefonChars and backspace
    ''' (Chr(8)) pass. Any other key is replaced with the null character.
    ''' </summary>
    Private Sub XpTextBox4_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles XpTextBox4.KeyPress, XpTextBox5.KeyPress
        'Eingabe überprüfen
        Dim key As Char = e.KeyChar
        If InStr(Contracts.ValidTelefonChars & Chr(8), key) = 0 Then
            e.KeyChar = Nothing
        End If
    End Sub

End Class
