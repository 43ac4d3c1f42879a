' Runs the address full-text search: the public entry point hands the request either to an
' SQL-backed search or to a file-based search over address text blocks read into arrays. The
' file-based path normalises the one or two search terms and expands court abbreviations. It then
' converts each block's tagged records into searchable text and scans that text for the terms.
' Each hit is mapped back to an address number, and the matching address is added to the caller's
' table. When court addresses are requested, the same scan runs a second time over the
' court-address blocks.
#Region "Imports"

Imports System.Collections.Generic
Imports System.Linq
Imports ADODB
Imports SELVOLIO.EBrief.ACHelper
Imports galvolin.common.ramain
Imports galvolin.common.contracts

#End Region

Partial Public Class AdressenClass

#Region "Methods"


    ''' <summary>
    ''' 15659-Performanceverbesserung Volltextsuche
    ''' </summary>
    ''' <param name="Suchbegriff1">String | erster Suchbegriff oder erster Teil des Sucbhbegriffes</param>
    ''' <param name="Suchbegriff2">String | zweiter Suchbegriff oder zweiter Teil des Sucbhbegriffes</param>
    ''' <param name="bOder_Verknüpfung">Int32 | 0 = AND-Verknüpfung 1 = OR-Verknüpfung</param>
    ''' <param name="bGanzeswort">Boolean | True=ganzes Wort, False=enthält</param>
    ''' <param name="bGrossKlein">Boolean | True=Gross/Kleinschreibung</param>
    ''' <param name="bMitGO">Boolean | True=mit Gericht, False=ohne Gericht (kein Gericht  NormaleAdresse</param>
    ''' <param name="adressendata">STMdataset.AdressenTabDataTable | Adressdatenrows (nur Adressnr.)</param>
    ''' <returns>Boolean | True=erfolgreich</returns>
    Public Function AdressenVolltextsuche(ByVal Suchbegriff1 As String, ByVal Suchbegriff2 As String, _
                    ByVal bOder_Verknüpfung As Integer, ByVal bGanzeswort As Boolean, ByVal bGrossKlein As Boolean, _
                    ByVal bMitGO As Boolean, ByRef adressendata As STMdataset.AdressenTabDataTable, Optional ByVal showErrors As Boolean = True) As Boolean

        ' The Try covers both backends, so any exception from either one is handled according to
        ' showErrors.
        Try
            'Bei Aktivierung der NeueVolltextsuche ist das Flag RAbWelcherKonvertierungsStand(ra-fun-io_nvs_aktivieren  = 14)
            If RARuntime.Instance.RAbWelcherKonvertierungsStand(Konvertierungsstand.NeueVolltextsuche) = True Then
                ' When the conversion state for the new full-text search is active, the SQL
                ' implementation fills adressendata and its result is returned unchanged.
                Return MSSQLAddressAccess.AdressenVolltextsucheMSSQL(Suchbegriff1, Suchbegriff2, bOder_Verknüpfung, bGanzeswort, bGrossKlein, bMitGO, adressendata)
            Else
                ' Otherwise the file-based search below runs with exactly the same arguments, so
                ' callers see one contract for both backends.
                Return AdressenVolltextsucheFile(Suchbegriff1, Suchbegriff2, bOder_Verknüpfung, bGanzeswort, bGrossKlein, bMitGO, adressendata)
            End If
        Catch ex As Exception
            ' With showErrors True, the message and stack trace are shown in a system-modal box
            ' and False is returned. With False, the exception goes back to the caller instead.
            If showErrors Then
                ' ChrW(13) + ChrW(10) is CR LF, so the stack trace starts on its own line in the
                ' message box.
                Dim msg As String = ex.Message.ToString() + (ChrW(13) + ChrW(10)) + ex.StackTrace.ToString()
                MsgBox(msg, MsgBoxStyle.Exclamation Or MsgBoxStyle.SystemModal, "Adressenvolltextsuche SQL")
                Return False
            Else
                Throw ex
            End If

        End Try
    End Function

    ''' <summary>
    ''' Searches the address text arrays directly. With no terms it lists every address and returns
    ''' True, and it returns False if reading a block array fails. After a scan it returns True only
    ''' when adressendata holds rows; otherwise it falls off the end and returns the default False.
    ''' </summary>
    Private Function AdressenVolltextsucheFile(ByVal Suchbegriff1 As String, ByVal Suchbegriff2 As String, _
    ByVal bOder_Verknüpfung As Integer, ByVal bGanzeswort As Boolean, ByVal bGrossKlein As Boolean, _
    ByVal bMitGO As Boolean, ByRef adressendata As STMdataset.AdressenTabDataTable) As Boolean

        Dim counter As Integer, adressCount As Integer, durchgang As Integer
        Dim zaehlerDatensatz As Integer
        ' All positions here are 1-based InStr positions, and 0 means not found or no further hit.
        Dim bi_Anzahl As Integer, i_pos_start As Integer, i_pos_datenstart As Integer, i_pos_ende As Integer
        Dim i_suchpos1 As Integer, i_suchpos2 As Integer, startSuchPos As Integer
        Dim strSuchenach_until As String, strNachname As String, strVorname As String
        Dim a_strAdressdaten1() As String
        Dim aktAdresse As Adresse = New Adresse()
        Dim strAdressauswahl As String = String.Empty
        ' Both arrays hold 100 text blocks (indices 0 to 99). The second pass copies the court
        ' array slot by slot into arrAdressen, so both must keep the same bounds.
        Dim arrAdressen(99) As String, arrAdressenGO(99) As String
        Dim adrData As Adresse = New Adresse()
        Dim b_GO_enthalten As Boolean
        Dim b_TelefonSuche As Boolean = False

        ' Both terms must be non-Nothing because Length is read directly; an empty string means
        ' that term is absent.
        Dim b_Suchbegriff1_gefüllt As Boolean = Suchbegriff1.Length > 0
        Dim b_Suchbegriff2_gefüllt As Boolean = Suchbegriff2.Length > 0

        ' With no terms the search becomes a plain listing: every normal address, plus court
        ' addresses when bMitGO is set, is added, and no text block is read.
        If b_Suchbegriff1_gefüllt = False And b_Suchbegriff2_gefüllt = False And b_TelefonSuche = False Then
            ' IIf returns Object, hence the CType back to AdressTyp; the two flags are combined
            ' with Or.
            Dim list = GetAdressen(CType(IIf(bMitGO, AdressTyp.Normal Or AdressTyp.Gerichtsort, AdressTyp.Normal), AdressTyp))

            For Each adress In list
                STMDataSetHelper.AddAdresse(adress, adressendata, strAdressauswahl)
            Next

            Return True
        End If

        ' If exactly one term is filled, it is moved into Suchbegriff1, so the single-term search
        ' below only has to read the first term. For example ("", "Meier") becomes ("Meier", "").
        ' The filled flags keep their original values.
        If (b_Suchbegriff1_gefüllt = True And b_Suchbegriff2_gefüllt = False) Or _
        (b_Suchbegriff1_gefüllt = False And b_Suchbegriff2_gefüllt = True) Then
            If b_Suchbegriff1_gefüllt = False Then Suchbegriff1 = Suchbegriff2

            Suchbegriff2 = String.Empty
        End If

        Dim strTelNrDarfNurtextSeinF As String = String.Empty

        ' Read Adresses
        If Not LeseAdrAll(arrAdressen) Then
            ' If the address blocks cannot be read, the method stops with False before anything is
            ' added.
            Return False
        End If

        If bMitGO = True Then
            ' Court blocks are read only when they are requested, and a read failure also aborts
            ' with False.
            If Not LeseGOAdrAll(arrAdressenGO) Then
                Return False
            End If
        End If
        ' For a (99) array UBound is 99, so the loop visits all 100 slots, and the court pass
        ' reuses the same bound.
        adressCount = UBound(arrAdressen)

        '-Erkennung Gerichtsdataeneinträge, um Abkürzung nicht in  ag, lg, fa umzubenennen:

        If Suchbegriff1.Length > 2 Then
            ' A term counts as a court search when its trimmed first two characters are ag, lg or
            ' fa, all lower-case or all upper-case; mixed case such as "Ag" is not recognised. The
            ' Length > 2 check means a bare "ag" is not treated as a court search.
            If Suchbegriff1.Trim.Substring(0, 2) = "ag" Or Suchbegriff1.Trim.Substring(0, 2) = "lg" Or Suchbegriff1.Trim.Substring(0, 2) = "fa" Then b_GO_enthalten = True
            If Suchbegriff1.Trim.Substring(0, 2) = "AG" Or Suchbegriff1.Trim.Substring(0, 2) = "LG" Or Suchbegriff1.Trim.Substring(0, 2) = "FA" Then b_GO_enthalten = True
        End If

        If Suchbegriff2.Length > 2 Then
            If Suchbegriff2.Trim.Substring(0, 2) = "ag" Or Suchbegriff2.Trim.Substring(0, 2) = "lg" Or Suchbegriff2.Trim.Substring(0, 2) = "fa" Then b_GO_enthalten = True
            If Suchbegriff2.Trim.Substring(0, 2) = "AG" Or Suchbegriff2.Trim.Substring(0, 2) = "LG" Or Suchbegriff2.Trim.Substring(0, 2) = "FA" Then b_GO_enthalten = True
        End If

        If bGrossKlein = False Then
            ' In case-insensitive mode both terms are lower-cased here, and the search text is
            ' lower-cased further down, so the two sides compare consistently.
            Suchbegriff1 = LCase(Suchbegriff1)
            Suchbegriff2 = LCase(Suchbegriff2)

            ' Gerichte umbenennen (Sonderzeichen cahr 251,252,253 verwenden!)
            If b_GO_enthalten = True Then
                ' Replace changes every occurrence in the term, not only the leading one. For
                ' example "ag berlin" becomes "amtsgericht berlin".
                Suchbegriff1 = Replace(Suchbegriff1, "ag", "amtsgericht")
                Suchbegriff1 = Replace(Suchbegriff1, "lg", "landgericht")
                Suchbegriff1 = Replace(Suchbegriff1, "fa", "finanzamt")
                If Suchbegriff2.Trim.Length > 0 Then
                    Suchbegriff2 = LCase(Suchbegriff2)
                    Suchbegriff2 = Replace(Suchbegriff2, "ag", "amtsgericht")
                    Suchbegriff2 = Replace(Suchbegriff2, "lg", "landgericht")
                    Suchbegriff2 = Replace(Suchbegriff2, "fa", "finanzamt")
                End If
            End If

        Else
            ' Gerichte umbenennen (Sonderzeichen cahr 251,252,253 verwenden!)
            If b_GO_enthalten = True Then
                ' In case-sensitive mode only upper-case abbreviations are expanded, into
                ' capitalised words. For example "AG Köln" becomes "Amtsgericht Köln".
                Suchbegriff1 = Replace(Suchbegriff1, "AG", "Amtsgericht")
                Suchbegriff1 = Replace(Suchbegriff1, "LG", "Landgericht")
                Suchbegriff1 = Replace(Suchbegriff1, "FA", "Finanzamt")
                If Suchbegriff2.Trim.Length > 0 Then
                    Suchbegriff2 = Replace(Suchbegriff2, "AG", "Amtsgericht")
                    Suchbegriff2 = Replace(Suchbegriff2, "LG", "Landgericht")
                    Suchbegriff2 = Replace(Suchbegriff2, "FA", "Finanzamt")
                End If
            End If
        End If

        ' The court flag is recomputed from the expanded first term only. A term starting with one
        ' of these words, ignoring case, is a court search: "Amtsgericht Köln" gives True and
        ' "Meier" gives False.
        b_GO_enthalten = False

        If InStr(LCase(Suchbegriff1), LCase("Amtsgericht")) = 1 Then b_GO_enthalten = True
        If InStr(LCase(Suchbegriff1), LCase("Landgericht")) = 1 Then b_GO_enthalten = True
        If InStr(LCase(Suchbegriff1), LCase("Finanzamt")) = 1 Then b_GO_enthalten = True
        If InStr(LCase(Suchbegriff1), LCase("Gericht")) = 1 Then b_GO_enthalten = True
        If InStr(LCase(Suchbegriff1), LCase("Amt")) = 1 Then b_GO_enthalten = True

        ' chkdurchgang is False on the first pass and becomes True only when control jumps back to
        ' skip for the court pass.
        Dim chkdurchgang As Boolean

skip:
        ' On the second pass each normal block is overwritten with the court block of the same
        ' index, so the unchanged loop body now searches the court addresses.
        If chkdurchgang = True Then
            For counter = 0 To 99 Step 1
                arrAdressen(counter) = String.Empty
                arrAdressen(counter) = arrAdressenGO(counter)
            Next
        End If

        ' oaneu converts every field of a tagged record through its abc method, always with the
        ' same fixed second argument.
        Dim oaneu As New cdy
        For counter = 0 To adressCount Step 1
            durchgang = zaehlerDatensatz Mod 32

            ' Empty slots are skipped entirely; control goes straight to the clean-up at
            ' weiternexts.
            If Len(arrAdressen(counter)) > 0 Then
                Do
                    ' Each turn rewrites the first remaining <CN> record in place, so searching
                    ' from the start finds the next record. The loop ends once no <CN> tag is
                    ' left.
                    i_pos_start = InStr(arrAdressen(counter), "<CN>")
                    If i_pos_start > 0 Then
                        'Umwandeln
                        i_pos_datenstart = i_pos_start + 4
                        ' The limit of 7 yields at most seven pieces. The last piece keeps
                        ' everything after the sixth CRLF, including the closing tag and any text
                        ' after it.
                        a_strAdressdaten1 = Split(Mid(arrAdressen(counter), i_pos_datenstart), vbCrLf, 7)
                        'Konvertieren
                        For bi_Anzahl = 0 To UBound(a_strAdressdaten1)
                            ' Only the last piece needs extra clean-up: RASplitABC is applied with
                            ' "</CN>", and then trailing line breaks are cut.
                            If bi_Anzahl = UBound(a_strAdressdaten1) Then
                                RARuntime.Instance.RASplitABC(a_strAdressdaten1(bi_Anzahl), String.Empty, "</CN>")

                                ' The loop calls RARechtsEinsKuerzer twice per turn for as long as
                                ' the tested two-character slice equals CRLF and more than one
                                ' character remains.
                                While a_strAdressdaten1(bi_Anzahl).Length > 1 _
                                         AndAlso Mid(a_strAdressdaten1(bi_Anzahl), a_strAdressdaten1(bi_Anzahl).Length - 2, 2) = vbCrLf
                                    RARuntime.Instance.RARechtsEinsKuerzer(a_strAdressdaten1(bi_Anzahl))
                                    RARuntime.Instance.RARechtsEinsKuerzer(a_strAdressdaten1(bi_Anzahl))
                                End While
                            End If
                            ' Every piece, including the cleaned last one, is passed through
                            ' oaneu.abc.
                            a_strAdressdaten1(bi_Anzahl) = oaneu.abc(a_strAdressdaten1(bi_Anzahl), "8@ght'*")
                        Next
                        ' The pieces are rejoined with CRLF so the converted record keeps its line
                        ' structure.
                        strSuchenach_until = Join(a_strAdressdaten1, vbCrLf)
                        'Kopieren
                        i_pos_ende = InStr(i_pos_datenstart, arrAdressen(counter), "</CN>")
                        ' The closing tag is searched from the data start, so no earlier tag can
                        ' match; adding 5 skips "</CN>" itself so the splice drops it. The splice
                        ' then replaces the text from the opening tag up to i_pos_ende with the
                        ' converted record.
                        If i_pos_ende > 0 Then
                            i_pos_ende += 5
                        Else
                            ' Without a closing tag, the record ends before the next "<index>*"
                            ' CRLF marker; slot 3, for example, looks for "3*" CRLF. InStrRev then
                            ' backs up to the CRLF before that marker, so the marker line survives
                            ' the splice.
                            i_pos_ende = InStr(i_pos_datenstart, arrAdressen(counter), CStr(counter) & "*" & vbCrLf)

                            If i_pos_ende > 0 Then
                                i_pos_ende = InStrRev(arrAdressen(counter), vbCrLf, i_pos_ende)

                            Else
                                ' If there is no marker either, the record runs to the end of the
                                ' block, and a CRLF is appended so the block still ends with a
                                ' line break.
                                i_pos_ende = Len(arrAdressen(counter)) + 1

                                If Len(strSuchenach_until) > 0 Then strSuchenach_until = strSuchenach_until & vbCrLf
                            End If
                        End If
                        'Einsetzen
                        arrAdressen(counter) = Mid(arrAdressen(counter), 1, i_pos_start - 1) & strSuchenach_until & Mid(arrAdressen(counter), i_pos_ende)
                    Else
                        ' No tags remain, so conversion of this block is finished.
                        Exit Do
                    End If
                Loop
                ' Both search positions restart at 1 for each block; once a position becomes 0,
                ' its term is exhausted for that block.
                i_suchpos1 = 1
                i_suchpos2 = 1

                ' For court searches, markers in the text made of a letter, Chr(251), Chr(252) or
                ' Chr(253) and a space are expanded into the same words as the terms. RAToAnsi
                ' then produces the text that is searched.
                If bGrossKlein = True Then
                    strSuchenach_until = String.Empty
                    If b_GO_enthalten = True Then
                        ' The block itself is rewritten, so the expanded words also appear in the
                        ' text later handed to AdresseErmitteln and GetAdresse.
                        arrAdressen(counter) = Replace(arrAdressen(counter), "A" & Chr(251) & " ", "Amtsgericht ")
                        arrAdressen(counter) = Replace(arrAdressen(counter), "L" & Chr(252) & " ", "Landgericht ")
                        arrAdressen(counter) = Replace(arrAdressen(counter), "F" & Chr(253) & " ", "Finanzamt ")
                        arrAdressen(counter) = Replace(arrAdressen(counter), "a" & Chr(251) & " ", "amtsgericht ")
                        arrAdressen(counter) = Replace(arrAdressen(counter), "l" & Chr(252) & " ", "landgericht ")
                        arrAdressen(counter) = Replace(arrAdressen(counter), "f" & Chr(253) & " ", "finanzamt ")
                    End If
                    strSuchenach_until = RARuntime.Instance.RAToAnsi(arrAdressen(counter))
                Else
                    strSuchenach_until = String.Empty
                    If b_GO_enthalten = True Then
                        arrAdressen(counter) = Replace(arrAdressen(counter), "a" & Chr(251) & " ", "amtsgericht ")
                        arrAdressen(counter) = Replace(arrAdressen(counter), "l" & Chr(252) & " ", "landgericht ")
                        arrAdressen(counter) = Replace(arrAdressen(counter), "f" & Chr(253) & " ", "finanzamt ")
                        arrAdressen(counter) = Replace(arrAdressen(counter), "A" & Chr(251) & " ", "Amtsgericht ")
                        arrAdressen(counter) = Replace(arrAdressen(counter), "L" & Chr(252) & " ", "Landgericht ")
                        arrAdressen(counter) = Replace(arrAdressen(counter), "F" & Chr(253) & " ", "Finanzamt ")
                    End If
                    strSuchenach_until = RARuntime.Instance.RAToAnsi(arrAdressen(counter))
                    ' Only the search copy is lower-cased; arrAdressen keeps its original case for
                    ' the address lookup.
                    strSuchenach_until = LCase(strSuchenach_until)
                End If
NochmalSuchen:
                ' Each turn looks for the next hit in the current block. The loop ends through
                ' Exit Do or GoTo weiternexts once the relevant positions reach 0.
                Do
                    strNachname = String.Empty

                    If b_Suchbegriff1_gefüllt = True And b_Suchbegriff2_gefüllt = True Then
                        ' ##### and- oder or-verknüpfung #####
                        Select Case bOder_Verknüpfung
                            ' AND: find term 1, work out its address number, then search term 2
                            ' only from the start of that address's record. The match is accepted
                            ' only if term 2's hit resolves to the same address number.
                            Case 0
                                ' ##############################
                                ' ##### AND-Verknüpfung ########
                                ' ##############################
                                If bGanzeswort = True Then
                                    If i_suchpos1 > 0 Then
                                        ' In whole-word mode InstrWord is called with the same
                                        ' start, text and term order as InStr.
                                        i_suchpos1 = modmain_adressen.InstrWord(i_suchpos1, strSuchenach_until, Suchbegriff1)
                                    End If

                                ElseIf i_suchpos1 > 0 Then
                                    i_suchpos1 = InStr(i_suchpos1, strSuchenach_until, Suchbegriff1)

                                End If

                                If i_suchpos1 > 0 Then
                                    '1. wurde gefunden. Jetzt noch 2. suchen
                                    startSuchPos = i_suchpos1
                                    ' AdressDLL_AdrNrSuchen turns the hit position into an
                                    ' address-number string; here it receives String.Empty as its
                                    ' third argument, while the other calls pass the block index.
                                    strNachname = AdressDLL_AdrNrSuchen(strSuchenach_until, startSuchPos, String.Empty)
                                End If

                                ' Val gives 0 for an empty or non-numeric string, so a missing
                                ' first-term hit or an unresolved number skips the term-2 search.
                                Dim lngReturnBiAdr As Integer = CInt(Val(strNachname))
                                If lngReturnBiAdr > 0 Then
                                    ' This finds the record's marker line, e.g. CRLF "12*" CRLF
                                    ' for address 12. The CRLF prefix lets a marker on the very
                                    ' first line match, and the shift makes the result equal the
                                    ' marker's position in the unprefixed text. For example, "xx"
                                    ' CRLF "12*" CRLF gives 5.
                                    i_suchpos2 = InStr(vbCrLf & strSuchenach_until, vbCrLf & strNachname & "*" & vbCrLf)

                                    If i_suchpos2 > 0 Then
                                        If bGanzeswort = True Then
                                            i_suchpos2 = modmain_adressen.InstrWord(i_suchpos2, strSuchenach_until, Suchbegriff2.Trim)
                                        Else
                                            i_suchpos2 = InStr(i_suchpos2, strSuchenach_until, Suchbegriff2.Trim)
                                        End If

                                        If i_suchpos2 > 0 Then
                                            startSuchPos = i_suchpos2
                                            strVorname = AdressDLL_AdrNrSuchen(strSuchenach_until, startSuchPos, CStr(counter))
                                            ' If both hits resolve to the same number, the address
                                            ' is passed on together with the block text. A
                                            ' different number clears strNachname, and nothing is
                                            ' added for this hit.
                                            If Val(strVorname) = lngReturnBiAdr Then
                                                If b_TelefonSuche And bOder_Verknüpfung = 0 Then
                                                    'Wenn so: nötig weil keine Adressnummer vorhanden, Adresse aus dem Text raussuchen
                                                    If Len(strVorname) > 0 And Val(strVorname) > 0 Then
                                                        ' GetAdresse fills adrData for that number from the
                                                        ' block text, and the address is added only when
                                                        ' IsTelefonrInAdresse confirms the number.
                                                        GetAdresse(strVorname, adrData, "", arrAdressen(counter), True, False)
                                                        If AdressUtil.IsTelefonrInAdresse(adrData, strTelNrDarfNurtextSeinF) Then
                                                            STMDataSetHelper.AddAdresse(adrData, adressendata, strAdressauswahl)
                                                        End If
                                                    End If
                                                Else
                                                    ' Wenn so: Betrifft normale Schreibweise (ohne Gericht, s. Kommentar) / RefIntegrität für Addressennummern
                                                    STMDataSetHelper.AdresseErmitteln(Me, strNachname, adressendata, strAdressauswahl, arrAdressen(counter))
                                                End If
                                            Else
                                                strNachname = String.Empty
                                            End If
                                        End If

                                    End If
                                End If
                                ' The block is left once term 1 has no further hit or term 2 had
                                ' no hit. Otherwise the scan continues after the current term-1
                                ' hit.
                                If i_suchpos1 = 0 Or i_suchpos2 = 0 Then
                                    GoTo weiternexts
                                End If

                                ' Advancing by one makes the next search start after this hit;
                                ' without it the same hit would be found forever.
                                i_suchpos1 += 1
                            ' OR: the two terms advance independently. Each hit resolves its own
                            ' address number and is handed to AdresseErmitteln, so an address
                            ' matched by both terms, or matched several times, is passed on more
                            ' than once.
                            Case 1
                                ' ##############################
                                ' ##### OR-Verknüpfung #########
                                ' ##############################

                                If bGanzeswort = True Then
                                    If i_suchpos1 > 0 Then
                                        i_suchpos1 = modmain_adressen.InstrWord(i_suchpos1, strSuchenach_until, Suchbegriff1)
                                    End If
                                ElseIf i_suchpos1 > 0 Then
                                    i_suchpos1 = InStr(i_suchpos1, strSuchenach_until, Suchbegriff1)
                                End If
                                If i_suchpos1 > 0 Then
                                    startSuchPos = i_suchpos1
                                    strNachname = AdressDLL_AdrNrSuchen(strSuchenach_until, startSuchPos, CStr(counter))
                                    i_suchpos1 += 1
                                    STMDataSetHelper.AdresseErmitteln(Me, strNachname, adressendata, strAdressauswahl, arrAdressen(counter))
                                End If

                                If bGanzeswort = True Then
                                    ' A position that has reached 0 stays 0, because each search
                                    ' runs only while its position is above 0.
                                    If i_suchpos2 > 0 Then i_suchpos2 = modmain_adressen.InstrWord(i_suchpos2, strSuchenach_until, Suchbegriff2)
                                ElseIf i_suchpos2 > 0 Then
                                    i_suchpos2 = InStr(i_suchpos2, strSuchenach_until, Suchbegriff2)
                                End If

                                If i_suchpos2 > 0 Then
                                    startSuchPos = i_suchpos2
                                    strNachname = AdressDLL_AdrNrSuchen(strSuchenach_until, startSuchPos, CStr(counter))
                                    i_suchpos2 += 1
                                    STMDataSetHelper.AdresseErmitteln(Me, strNachname, adressendata, strAdressauswahl, arrAdressen(counter))
                                End If

                                If Not b_TelefonSuche Or (b_TelefonSuche And Not bOder_Verknüpfung = 1) Then
                                    ' The block ends only when both terms are exhausted.
                                    If i_suchpos1 = 0 And i_suchpos2 = 0 Then GoTo weiternexts
                                End If
                        End Select
                        ' This jumps past the single-term code to the end of the loop body, so the
                        ' next turn continues the two-term search.
                        GoTo weiter
                    End If

                    '###### nur ein feld wurde gefüllt
                    If bGanzeswort = True Then
                        ' Single term: the scan walks through every hit of Suchbegriff1 in the
                        ' block.
                        If i_suchpos1 > 0 Then
                            i_suchpos1 = modmain_adressen.InstrWord(i_suchpos1, strSuchenach_until, Suchbegriff1)
                        End If

                    ElseIf i_suchpos1 > 0 Then
                        i_suchpos1 = InStr(i_suchpos1, strSuchenach_until, Suchbegriff1)

                    End If
                    If i_suchpos1 > 0 Then
                        startSuchPos = i_suchpos1
                        ' Each hit is resolved to an address number, which is then passed on with
                        ' the whole block text.
                        strNachname = AdressDLL_AdrNrSuchen(strSuchenach_until, startSuchPos, CStr(counter))
                        i_suchpos1 += 1

                        If b_TelefonSuche And bOder_Verknüpfung = 0 Then
                            'Wenn so: nötig weil keine Adressnummer vorhanden, Adresse aus dem Text raussuchen
                            If Len(strNachname) > 0 And Val(strNachname) > 0 Then
                                GetAdresse(strNachname, adrData, "", arrAdressen(counter), True, False)
                                If AdressUtil.IsTelefonrInAdresse(adrData, strTelNrDarfNurtextSeinF) Then
                                    STMDataSetHelper.AddAdresse(adrData, adressendata, strAdressauswahl)
                                End If
                            End If
                        Else
                            ' Wenn so: Betrifft normale Schreibweise (ohne Gericht, s. Kommentar) / RefIntegrität für Addressennummern
                            STMDataSetHelper.AdresseErmitteln(Me, strNachname, adressendata, strAdressauswahl, arrAdressen(counter))
                        End If
                    End If

                    If Not b_TelefonSuche Or (b_TelefonSuche And Not bOder_Verknüpfung = 1) Then
                        ' With no further hit, the scan of this block ends.
                        If i_suchpos1 = 0 Then Exit Do
                    End If
weiter:
                    If (b_TelefonSuche And bOder_Verknüpfung = 1) Or _
                    (b_TelefonSuche And Not b_Suchbegriff1_gefüllt And Not b_Suchbegriff2_gefüllt) Then
                        ' For telephone matching, the search text is filtered down to
                        ' ValidTelefonChars before the number is looked for.
                        Dim strTelForVergleich As String = modmain_adressen.FilterText(strSuchenach_until, Contracts.ValidTelefonChars, True, CompareMethod.Text)

                        i_suchpos1 = InStr(1, strTelForVergleich, strTelNrDarfNurtextSeinF)
                        If i_suchpos1 > 0 Then
                            Dim telIsInAdresse As Boolean = False
                            startSuchPos = i_suchpos1
                            strNachname = AdressDLL_AdrNrSuchen(strSuchenach_until, startSuchPos, CStr(counter))
                            If Len(strNachname) > 0 And Val(strNachname) > 0 Then
                                GetAdresse(strNachname, adrData, "", arrAdressen(counter), True, False)
                                telIsInAdresse = AdressUtil.IsTelefonrInAdresse(adrData, strTelNrDarfNurtextSeinF)

                            End If
                            If telIsInAdresse Then
                                STMDataSetHelper.AddAdresse(adrData, adressendata, strAdressauswahl)
                            End If
                            ' Setting the position to 0 ends the loop after the first telephone
                            ' hit in a block.
                            i_suchpos1 = 0
                        End If
                        If i_suchpos1 = 0 Then Exit Do
                    End If
                Loop
            End If

' Control arrives here from the normal end of the loop and from the GoTo exits. The search text is
' cleared before the next block is scanned.
weiternexts:
            strSuchenach_until = String.Empty
        Next
        ' After the normal blocks, a court request triggers a second pass through skip. bMitGO is
        ' cleared so this jump happens only once.
        If bMitGO = True Then
            chkdurchgang = True
            bMitGO = False
            GoTo skip
        End If

        ' Count includes every row in adressendata, including rows the caller supplied beforehand,
        ' since the table is never cleared here.
        If adressendata.Count > 0 Then Return True
    End Function

#End Region

End Class
