' Builds and saves short letters (Kurzbriefe) for a file. zeige_AktDaten fills the address combo
' cmbAdr with the parties of the file entered in AktenCtrl. Erlaubnis enables or disables the
' follow-up buttons depending on whether an address is present. nextBrief turns the form state
' into one tab-separated record ending in Chr(&HFE) and stores it in the file named by ttKB_name.
' The grid briefe lists the saved letters in record order, so aktBrief serves both as a grid row
' index and as a record index in that file.
Imports galvolin.common.contracts.RechteCheckInterface
Imports System.IO
Imports System.Text
Imports galvolin.ui
Imports galvolin.tvp.common.contracts
Imports galvolin.common
Imports galvolin.common.utils
Imports galvolin.common.reporting.interfaces.OutputFacade
Imports galvolin.central.user.[interface].components
Imports RTFTextbox = galvolin.ui.XPRtf
Imports galvolin.stm.interfaces
Imports galvolin.common.contracts
Imports galvolin.common.ramain
Imports galvolin.stm


Namespace kurzbrief.ui
    Partial Public Class frmKurzbriefMandant
        Inherits System.Windows.Forms.Form

        'Erlaubnis auf OK Button:
        'Setzt die Prüfung auf OK, Weiterer Brief und Laden sowie das Enabled für möglich
        Private Sub Erlaubnis(vonWo As Integer)
            'Erlaubniss auf OK Button
            bMeldung = False
            ' Button availability depends only on whether cmbAdr holds any text; vonWo = 2 forces
            ' the allowed branch even with an empty combo. In both branches mbOKwaereMoeglich is
            ' set before PruefeAufOK runs.
            If Len(cmbAdr.Text) > 0 Or vonWo = 2 Then  'Ungleich leerem String, sprich in cmbAdr steht irgendein Wert und kann zurückgegeben werden
                ' For the start modes WV, AB and GT the next-letter and load buttons are left
                ' alone and only optEnde is switched instead.
                If StartProg <> "WV" And StartProg <> "AB" And StartProg <> "GT" Then
                    'Weiterer Brief und laden erlauben
                    XpsAbschluss1.Button(cmdNext).Enabled = Not Helper.IsRMMobilBox()
                    XpsAbschluss1.Button(cmdLaden).Enabled = True
                Else
                    optEnde.Enabled = True
                End If
                mbOKwaereMoeglich = True
                PruefeAufOK()
                ' Leaving here means bMeldung stays False in this branch, whatever vonWo is.
                Exit Sub
            Else
                optEnde.Enabled = False
                If StartProg <> "WV" And StartProg <> "AB" And StartProg <> "GT" Then
                    'Weiterer Brief und laden verbieten
                    XpsAbschluss1.Button(cmdNext).Enabled = False
                    XpsAbschluss1.Button(cmdLaden).Enabled = False
                Else
                    ' When parameter 283 is inactive, the OK button type is reset to Okay for the
                    ' WV, AB and GT modes.
                    If Not Helper.AufParameterAktiv(283, 0) Then
                        If StartProg = "WV" Then
                            XpsAbschluss1.ButtonOKType = XPSAbschluss.BtnStdOKType.Okay
                        Else
                            XpsAbschluss1.ButtonOKType = XPSAbschluss.BtnStdOKType.Okay
                        End If
                    End If
                End If
                mbOKwaereMoeglich = False
            End If

            PruefeAufOK()
            ' bMeldung ends True only when no address was present and the caller passed vonWo = 1.
            If (vonWo = 1) Then bMeldung = True
        End Sub

        ''' <summary>
        ''' Saves the current letter. It parses address number and correspondence letter from
        ''' cmbAdr, assembles the record, and either appends it or replaces the record at index
        ''' aktBrief. It then mirrors the record into briefe and resets the input fields for the
        ''' next letter. File errors are caught and ignored, and other errors are only traced;
        ''' execution then continues at NextBriefExit, which re-enables OK.
        ''' </summary>
        Private Sub nextBrief(viFlg As Integer)
            Dim sAdrNrTmp As String = Nothing 'Adressnummer
            Dim sKorrTmp As String = Nothing
            Dim sKorrNameTmp As String = Nothing
            Dim i, j As Integer
            Dim cBuf As String = String.Empty
            Dim sTextTMP As String = String.Empty
            Dim sAend As String
            Dim sFinalAktennummer As String
            Dim fs As FileStream = Nothing
            Dim strm As StreamWriter = Nothing
            Dim strmR As StreamReader = Nothing

            Try

                ' Tabs become spaces so that combo entries laid out as number, tab, letter, tab,
                ' name can be split on spaces. For example, "123 A Meier" gives AdrNr "123" and
                ' sAdrNrTmp "A Meier", which is cut to "A" below.
                AdrNr = Trim(cmbAdr.Text)                'cmbAdr.text in AdrNr speichern
                sAdrNrTmp = String.Empty
                AdrNr = Replace(AdrNr, vbTab, " ")
                j = InStr(AdrNr, " ")
                If j > 0 Then
                    sAdrNrTmp = Mid(AdrNr, j + 1)    'alles ab dem ersten Leerzeichen in sAdrNrTmp speichern
                    AdrNr = Microsoft.VisualBasic.Left(AdrNr, j - 1)       'erstes Leerzeichen löschen
                End If
                ' With a second separator, only the token between the first and second separator
                ' is kept. A number in parentheses is appended to AdrNr: "123 B(2) Name" yields
                ' AdrNr "123-2" and letter "B". An entry built like the one in zeige_AktDaten
                ' ("123", two tabs, name) yields an empty token, because the second space directly
                ' follows the first.
                j = InStr(sAdrNrTmp, " ")
                If j > 0 Then
                    sAdrNrTmp = Microsoft.VisualBasic.Left(sAdrNrTmp, j - 1) 'alle weiteren Leerzeichen löschen
                    j = InStr(sAdrNrTmp, "(")
                    sKorrTmp = sAdrNrTmp
                    If j > 0 Then
                        AdrNr = AdrNr + "-" + CStr(Val(Mid(sAdrNrTmp, j + 1)))
                        sAdrNrTmp = Microsoft.VisualBasic.Left(sAdrNrTmp, j - 1)
                    End If
                Else
                    ' Without a second separator, the remainder counts as a letter only if it is
                    ' at most one character long: "123 A" keeps "A", while "123 Meier" keeps
                    ' nothing.
                    If (Len(sAdrNrTmp) > 1) Then sAdrNrTmp = String.Empty
                    sKorrTmp = sAdrNrTmp
                End If
                sFinalAktennummer = Trim(AktenCtrl.Aktennummer)                'In sFinalAktennummer die Aktennummer mit evtl sichtbaren Korrespondenzzeichen
                ' These tests pass when the last character of the file number is not a digit (Val
                ' gives 0 but it is not "0"), and also when the number is empty. If a
                ' correspondence letter was parsed, that trailing character is then dropped from
                ' AktenCtrl.Aktennummer.
                If Val(Microsoft.VisualBasic.Right(sFinalAktennummer, 1)) = 0 Then
                    If Microsoft.VisualBasic.Right(sFinalAktennummer, 1) <> "0" Then
                        If Len(sAdrNrTmp) > 0 Then
                            RARuntime.Instance.RARechtsEinsKuerzer(sFinalAktennummer)
                            AktenCtrl.Aktennummer = Microsoft.VisualBasic.Left(AktenCtrl.Aktennummer, Len(AktenCtrl.Aktennummer) - 1)
                        End If
                    End If
                End If
                ' sAend holds the possibly shortened file number; it is what the grid shows, and
                ' it is restored into AktenCtrl if that field is emptied before an overwrite.
                sAend = AktenCtrl.Aktennummer
                ' Record layout with tab separators: file number plus letter plus "*A" plus
                ' address number; letterhead number; copy count; letter texts; user text; an empty
                ' field; TRUE or FALSE for the cheque form; organigram entry; then Chr(&HFE).
                ' Example first field: "4711/23A*A123".
                sFinalAktennummer = sFinalAktennummer + sAdrNrTmp + "*A" + Trim(AdrNr) + vbTab
                cmbAdr.Text = cmbAdr.Text
                ' The letterhead number comes from TextTKName in these modes and from GibBkNrWW on
                ' BKWord otherwise.
                Select Case StartProg
                    Case "32TV", "WV", "AB", "GT"
                        sFinalAktennummer = sFinalAktennummer & TextTKName.BriefKopfNummer & vbTab
                    Case Else
                        sFinalAktennummer = sFinalAktennummer & GibBkNrWW(BKWord.Text) & vbTab
                End Select
                ' Val writes a non-numeric copy count as 0.
                sFinalAktennummer = sFinalAktennummer & Val(anz.Text) & vbTab
                'die Texte:
                sFinalAktennummer = sFinalAktennummer + GetKBText()
                ' Extra text from xpTexte follows the GetKBText result with exactly one leading
                ' "*", whether or not the user typed it.
                If Len(xpTexte.Text) > 0 Then
                    If Microsoft.VisualBasic.Left(xpTexte.Text, 1) = "*" Then
                        sFinalAktennummer = sFinalAktennummer + xpTexte.Text
                    Else
                        sFinalAktennummer = sFinalAktennummer + "*" + xpTexte.Text
                    End If
                End If
                sFinalAktennummer = sFinalAktennummer + vbTab
                'Der User:
                sFinalAktennummer = sFinalAktennummer + CType(txtUser, RTFTextbox).Text & vbTab

                'Der letzte Eintrag ist der Organigramm-Eintrag:
                cBuf = cmbOrg1.Text

                If ChkScheckFormular.Checked Then
                    sFinalAktennummer = sFinalAktennummer & vbTab & "TRUE" & vbTab
                Else
                    sFinalAktennummer = sFinalAktennummer & vbTab & "FALSE" & vbTab
                End If

                ' Only the part of the organigram entry after its last tab is stored; with no tab,
                ' InStrRev returns 0 and the whole text is used.
                sFinalAktennummer = sFinalAktennummer + Mid(cBuf, InStrRev(cBuf, vbTab) + 1) & Chr(&HFE)

                ' aktBrief >= 0 means an existing row is being edited; declining the overwrite
                ' sets it to -1, so the letter is appended as a new record instead.
                If (aktBrief >= 0) Then
                    '--- Alten Kurzbrief ueberschreiben, akt. Briefnummer beibehalten ---
                    cBuf = AdrNr
                    If Helper.NewMsgQuestion("Soll der alte Kurzbrief überschrieben werden?", "kbübersch", Nothing) Then

                        ' An emptied file number is refilled from sAend plus the correspondence
                        ' letter so the duplicate search below has something to compare.
                        If Len(AktenCtrl.Aktennummer) = 0 Then
                            AktenCtrl.Aktennummer = sAend + sAdrNrTmp
                        End If
                        AdrNr = cBuf
                        ' On the first grid row showing the same file number the user decides;
                        ' "yes" continues saving, "no" jumps to NextBriefExit and skips writing,
                        ' grid update and field reset.
                        For i = 0 To briefe.RowCount - 1 'Durchsucht das Grid nach den in AktenCtrl.Aktennummer eingetragenen Akten
                            sTextTMP = briefe.Rows(i).Cells(0).Value.ToString()
                            If sTextTMP = AktenCtrl.Aktennummer Then
                                If Helper.NewMsgQuestion("Zu der Akte " + sTextTMP + " wurde schon ein" + vbLf +
                                                   "Kurzbrief erfasst. Soll der aktuelle" + vbLf +
                                                   "Kurzbrief gespeichert werden?", "RamKB", Nothing) Then
                                    Exit For
                                Else
                                    GoTo NextBriefExit
                                End If
                            End If
                        Next
                    Else
                        aktBrief = -1
                    End If
                End If

                ' Appending is also used when the letter file does not exist yet, even if aktBrief
                ' still points to a row.
                If aktBrief = -1 OrElse RARuntime.Instance.RAFileExist(ttKB_name) = RAFILE_EXIST.RA_FILE_NOT_EXIST Then
                    'Nicht neu auf Feld schreiben sondern in Datei schreiben
                    Try
                        ' Code page 28591 (ISO-8859-1) is used for every read and write of this
                        ' file, so Chr(&HFE) stays a one-byte terminator. A failed write still
                        ' adds the grid row below.
                        fs = New FileStream(ttKB_name, FileMode.Append, FileAccess.Write, FileShare.None)
                        strm = New StreamWriter(fs, System.Text.Encoding.GetEncoding(28591))
                        strm.Write(sFinalAktennummer)
                        'Inhalt von sFinalAktennummer wird in Datei ttKB_name geschrieben
                    Catch x As System.Exception
                    Finally
                        If strm IsNot Nothing Then
                            strm.Close()
                            strm.Dispose()
                        End If
                        If fs IsNot Nothing Then
                            fs.Close()
                            fs.Dispose()
                        End If
                    End Try
                    'Text bis Akte wird in sAdrNrTmp eingetragen
                    sAdrNrTmp = Replace(Akte.Text, "&&", "&")
                    ' With iGridLeer 0 the current last row is reused; it is set to 1 after each
                    ' save, so later letters add a row.
                    briefe.RowCount = briefe.RowCount + iGridLeer
                    'Eintrag in Grid
                    briefe.Rows(briefe.RowCount - 1).Cells(0).Value = Trim(sAend & sKorrTmp) 'Akte
                    BreiteAnpassenAkte()
                    briefe.Rows(briefe.RowCount - 1).Cells(1).Value = Trim(sKorrNameTmp)
                    ' Column 2 gets the file's short info from Akte, with "&&" collapsed to a
                    ' single "&".
                    briefe.Rows(briefe.RowCount - 1).Cells(2).Value = sAdrNrTmp  'Text vor Akte
                    briefe.CurrentCell = briefe.Rows(briefe.RowCount - 1).Cells(0)
                    If StartProg = "32TV" Then
                        If ChkScheckFormular.Checked = True Then
                            briefe.Text = "Mit Scheckformular" 'Mit Scheckformular
                        Else
                            briefe.Text = ""
                        End If
                    End If
                Else
                    Try
                        ' Overwrite path: the whole file is read, the record at index aktBrief is
                        ' replaced in memory, and the file is rewritten with Truncate.
                        fs = New FileStream(ttKB_name, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
                        strmR = New StreamReader(fs, System.Text.Encoding.GetEncoding(28591))
                        'Der Text der Datei ttKB_name wird in sTextTMP gelesen
                        sTextTMP = strmR.ReadToEnd()
                    Catch x As System.Exception
                    Finally
                        If strmR IsNot Nothing Then
                            strmR.Close()
                            strmR.Dispose()
                        End If
                        If fs IsNot Nothing Then
                            fs.Close()
                            fs.Dispose()
                        End If
                    End Try
                    ' i ends on the position of the aktBrief-th terminator (0 for the first
                    ' record), just before the record to replace. Example: "R0þR1þR2þ" with
                    ' aktBrief = 1 gives i = 3 and j = 6, and the result is "R0þ" + new record +
                    ' "R2þ". If no terminator follows i, the text is written back unchanged.
                    i = 0
                    For j = 0 To aktBrief - 1
                        If InStr(i + 1, sTextTMP, Chr(&HFE)) > 0 Then
                            i = InStr(i + 1, sTextTMP, Chr(&HFE))
                        End If
                    Next

                    If i < Len(sTextTMP) Then
                        j = InStr(i + 1, sTextTMP, Chr(&HFE))
                        If j > 0 Then
                            sTextTMP = Microsoft.VisualBasic.Left(sTextTMP, i) + sFinalAktennummer + Mid(sTextTMP, j + 1)
                        End If
                    End If

                    Try
                        ' FileMode.Truncate requires an existing file, which was checked before
                        ' entering this branch.
                        fs = New FileStream(ttKB_name, FileMode.Truncate, FileAccess.Write, FileShare.None)
                        strm = New StreamWriter(fs, System.Text.Encoding.GetEncoding(28591))

                        strm.Write(sTextTMP)
                    Catch x As System.Exception
                    Finally
                        If strm IsNot Nothing Then
                            strm.Close()
                            strm.Dispose()
                        End If
                        If fs IsNot Nothing Then
                            fs.Close()
                            fs.Dispose()
                        End If
                    End Try
                    sTextTMP = Replace(Akte.Text, "&&", "&")
                    With briefe
                        ' The row at aktBrief is updated in place instead of adding a new one.
                        briefe.Rows(aktBrief).Cells(0).Value = Trim(sAend & sKorrTmp)
                        BreiteAnpassenAkte()
                        briefe.Rows(aktBrief).Cells(1).Value = Trim(sKorrNameTmp)
                        briefe.Rows(aktBrief).Cells(2).Value = sTextTMP
                    End With
                End If
                ' The reset below runs after both the append and the overwrite path.
                iGridLeer = 1
                CType(txtUser, RTFTextbox).Text = String.Empty
                ' The letterhead goes back to kbBriefKopf, so the next letter starts with the same
                ' head.
                Select Case StartProg
                    Case "32TV", "WV", "AB", "GT"
                        TextTKName.BriefKopfNummer = kbBriefKopf 'Kopf des vorherigen Kurzbriefvertrages wieder aufzeigen
                    Case Else
                        SetIndexBkWW(kbBriefKopf)
                End Select
                ' The copy count is 1 for WV, AB and GT. Otherwise it is "AnzAusdr" from section
                ' "Allgemein" of TextIniPfad (default 1), and a stored 0 is raised to 1.
                If StartProg = "WV" Or StartProg = "AB" Or StartProg = "GT" Then
                    anz.Text = "1"
                Else
                    anz.Text = CStr(RARuntime.Instance.RAGetProfileInteger("Allgemein", "AnzAusdr", 1, TextIniPfad))
                    If anz.Text = "0" Then
                        anz.Text = "1"
                    End If
                    XpsAbschluss1.Button(cmdLaden).Enabled = False
                End If
                SetLoeschenEnabledByCircumstance()

                briefe.CurrentCell = briefe.CurrentRow.Cells(0)

                FokusSetzen(AktenCtrl)

            Catch sPrerr As Exception
                ' Errors are traced only when the debug flag is set; execution then falls through
                ' to NextBriefExit.
                If oXPTrace.RADebugFlag(XPtraceSysDebug.RADebuggErrors) Then
                    oXPTrace.Monitor("nextBrief", "Fehler", "", sPrerr.Message, sPrerr.StackTrace)
                End If
            End Try

NextBriefExit:

            ' Reached after normal completion, after a caught error and from the duplicate prompt;
            ' in every case AktenCtrl is validated and OK is re-enabled.
            AktenCtrl.Validate()
            XpsAbschluss1.Button(XPSAbschluss.btnIds.idOK).Enabled = True

        End Sub

        ''' <summary>
        ''' Refills cmbAdr from the file vsAkte (or the AktenCtrl number) and selects the entry for
        ''' sAdrNr. The order is: clients with their lawyers and representatives, opponents with
        ''' theirs, then courts, Sachbearbeiter2 and Sachbearbeiter1. If sAdrNr is not among them,
        ''' it is added at the end.
        ''' </summary>
        Private Sub zeige_AktDaten(sAdrNr As String, sKorrCount As String, Optional vsAkte As String = Nothing)
            Dim cKorrBst As String
            Dim lKorrCount As Integer
            Dim i As Integer
            Dim m As Integer
            Dim lAdrnummer As Integer
            Dim tmpTxt As String = String.Empty
            Dim mlAdrNr As Integer, lRangKorr As Integer, lRangfd As Integer
            Dim maktBet As RABeteiligtenArt
            Dim sAkte As String
            Dim loAkte As stm.clsAkte = Nothing 'für die Aktenklasse
            Dim oAdresse As Adresse = Nothing
            ' Pending UI messages are processed before the combo is cleared and refilled.
            Application.DoEvents()

            Call LeereAdressComfo()

            sKorrBstben = String.Empty
            If vsAkte IsNot Nothing Then
                sAkte = vsAkte
            Else
                sAkte = AktenCtrl.Aktennummer
            End If
            ' Everything below requires a "/" in the file number; without one the combo is only
            ' cleared and nothing is selected.
            lKorrCount = InStr(sAkte, "/")
            If lKorrCount > 0 Then

                ' The correspondence letter is the text starting two characters after "/":
                ' "4711/23A" has "/" at position 5, giving Mid from 8, "A". A "-" at that place
                ' with at least two more characters moves the start two further.
                If Len(sAkte) > lKorrCount + 2 Then
                    cKorrBst = Mid(sAkte, lKorrCount + 3, 1)
                    If Len(sAkte) > (lKorrCount + 3) AndAlso Mid(sAkte, lKorrCount + 3, 1) = "-" AndAlso Len(sAkte) > (lKorrCount + 4) Then
                        lKorrCount = lKorrCount + 2
                    End If
                    cKorrBst = Mid(sAkte, lKorrCount + 3)
                Else
                    cKorrBst = String.Empty
                End If
                'Aktennummer
                sAkte = Helper.SepariereAktennummer(sAkte)

                'Akte lesen
                If Helper.AufParameterAktiv(20365, 0) Then
                    ' Parameter 20365 chooses the reader: AktenLesenMitVertrauensstellung with
                    ' messages and file data only, or clsAktenroutinen reading all data without a
                    ' record lock.
                    Dim aktenLesenMitVertrauensstellung As New AktenLesenMitVertrauensstellung
                    aktenLesenMitVertrauensstellung.MitMeldung = True

                    aktenLesenMitVertrauensstellung.NurAktendatenLesen = True

                    loAkte = aktenLesenMitVertrauensstellung.GetAkte(sAkte)
                Else

                    Dim AktroutinenMitDLL As New clsAktenroutinen()
                    AktroutinenMitDLL.AktenDLL_KeinenDatensatzLock = True

                    loAkte = AktroutinenMitDLL.getakte_net(sAkte, clsAktenroutinen.raEnumlleseart.RaAlleDatenLesen, True)

                End If

                ' If the file cannot be read, only the sAdrNr handling below fills the combo.
                If Not IsNothing(loAkte) Then

                    'Erstmal die Mandanten:

                    'Mandanten -> Die Mandanten werden allein nach der Rangfolge eingetragen, nur Beteiligtenart 1 
                    'mit Rangfolge. Dabei werden die Prozessbevollmächtigten der Partei wegen ihrer Rangfolge ebenfalls
                    'erfasst (Beteiligtenart 3, Unterschlüssel wie bei Par. Kennz.). Da die Bevollmächtigten über die 
                    'Rangfolge erfasst werden, müssen bei unterschiedlichem Bevollmächtigten pro Mandant auch Rangfolgen
                    'zugewiesen werden. Das heisst, daß auf den Mandanten mit größeren Rangfolgen auch nur seine 
                    'Bevollmächtigten erfasst werden. D.h. wenn Mandant 3 zwei Bevollm. hat und Mandant 5, hat der fünfte 
                    'seine Bevollmächtigten mit 6 und 7.

                    For i = 0 To loAkte.colAktenbeteiligte.Count - 1 'Alle Mandanten und auch die Mandantenvertreter in cmbAdr eintragen
                        ' Each client with an address is added as "M" plus its stored rank. It is
                        ' directly followed by the RechtsanwaltMandant,
                        ' RechtsanwaltMandantKarteikarte3 and Mandantenvertreter entries whose
                        ' lUnterbeteiligte equals that rank, in that order. Each inner pass scans
                        ' the whole collection.
                        With loAkte.colAktenbeteiligte.Item(i)
                            'Daten einsetzen
                            If .lBeteiligtenArt = RABeteiligtenArt.Mandant Then 'Also ein Mandant
                                If .lAdressnummer > 0 Then
                                    lRangfd = .lRangfolge
                                    Call fill_cmbAdr(.lAdressnummer, "M" & lRangfd, cKorrBst, sAdrNr, mlAdrNr, True, sKorrCount)
                                    For m = 0 To loAkte.colAktenbeteiligte.Count - 1
                                        With loAkte.colAktenbeteiligte.Item(m)
                                            If .lBeteiligtenArt = RABeteiligtenArt.RechtsanwaltMandant And .lUnterbeteiligte = lRangfd Then
                                                Call fill_cmbAdr(.lAdressnummer, Trim(.sKennzeichen), cKorrBst, sAdrNr, mlAdrNr, True, sKorrCount)
                                            End If
                                        End With
                                    Next

                                    For m = 0 To loAkte.colAktenbeteiligte.Count - 1
                                        With loAkte.colAktenbeteiligte.Item(m)
                                            If .lBeteiligtenArt = RABeteiligtenArt.RechtsanwaltMandantKarteikarte3 And .lUnterbeteiligte = lRangfd Then
                                                Call fill_cmbAdr(.lAdressnummer, Trim(.sKennzeichen), cKorrBst, sAdrNr, mlAdrNr, True, sKorrCount)
                                            End If
                                        End With
                                    Next

                                    For m = 0 To loAkte.colAktenbeteiligte.Count - 1
                                        With loAkte.colAktenbeteiligte.Item(m)
                                            If .lBeteiligtenArt = RABeteiligtenArt.Mandantenvertreter And .lUnterbeteiligte = lRangfd Then
                                                Call fill_cmbAdr(.lAdressnummer, Trim(.sKennzeichen), cKorrBst, sAdrNr, mlAdrNr, True, sKorrCount)
                                            End If
                                        End With
                                    Next
                                End If
                            End If

                        End With
                    Next i

                    'Rangfolge der Gegner/Versicherer
                    'Gegner/Versicherer
                    '23.11.00: Gegner jetzt so einsortiert, wie sie es in der Karteikarte 3 sind
                    lRangKorr = 0
                    For i = 0 To loAkte.colAktenbeteiligte.Count - 1 'Alle Gegner und auch die Gegnervertreter in cmbAdr eintragen
                        With loAkte.colAktenbeteiligte.Item(i)
                            ' Opponents with an address get a running number in collection order
                            ' ("g1", "g2", ...), and their representatives are matched against
                            ' this number, not a stored rank. Example: opponents at indices 2 and
                            ' 5 become g1 and g2, so a RechtsanwaltGegner with lUnterbeteiligte 2
                            ' lands under index 5.
                            If .lBeteiligtenArt = RABeteiligtenArt.Gegner Then
                                If .lAdressnummer > 0 Then
                                    lRangKorr = lRangKorr + 1

                                    Call fill_cmbAdr(.lAdressnummer, "g" & lRangKorr, cKorrBst, sAdrNr, mlAdrNr, True, sKorrCount)

                                    For m = 0 To loAkte.colAktenbeteiligte.Count - 1
                                        With loAkte.colAktenbeteiligte.Item(m)
                                            If .lBeteiligtenArt = RABeteiligtenArt.RechtsanwaltGegner And .lUnterbeteiligte = lRangKorr Then
                                                Call fill_cmbAdr(.lAdressnummer, Trim(.sKennzeichen), cKorrBst, sAdrNr, mlAdrNr, True, sKorrCount)
                                            End If
                                        End With
                                    Next

                                    For m = 0 To loAkte.colAktenbeteiligte.Count - 1
                                        With loAkte.colAktenbeteiligte.Item(m)
                                            If .lBeteiligtenArt = RABeteiligtenArt.Gegnervertreter And .lUnterbeteiligte = lRangKorr Then
                                                Call fill_cmbAdr(.lAdressnummer, Trim(.sKennzeichen), cKorrBst, sAdrNr, mlAdrNr, True, sKorrCount)
                                            End If
                                        End With
                                    Next
                                End If
                            End If

                        End With
                    Next i

                    ' CountBeteiligte and LiefereBeteiligten are used 1-based here; entries with
                    ' address number 0 are skipped.
                    With loAkte.colAktenbeteiligte
                        'gerichte
                        maktBet = RABeteiligtenArt.Gericht
                        For i = 1 To .CountBeteiligte(maktBet)
                            lAdrnummer = .LiefereBeteiligten(maktBet, i).lAdressnummer
                            If lAdrnummer > 0 Then Call fill_cmbAdr(lAdrnummer, Trim(.LiefereBeteiligten(maktBet, i).sKennzeichen), cKorrBst, sAdrNr, mlAdrNr, True, sKorrCount)
                        Next i
                        'Sachbearbeiter2
                        maktBet = RABeteiligtenArt.Sachbearbeiter2
                        For i = 1 To .CountBeteiligte(maktBet)
                            lAdrnummer = .LiefereBeteiligten(maktBet, i).lAdressnummer
                            If lAdrnummer > 0 Then Call fill_cmbAdr(lAdrnummer, Trim(.LiefereBeteiligten(maktBet, i).sKennzeichen), cKorrBst, sAdrNr, mlAdrNr, True, sKorrCount)
                        Next i
                        'Sachbearbeiter1
                        maktBet = RABeteiligtenArt.Sachbearbeiter1
                        For i = 1 To .CountBeteiligte(maktBet)
                            lAdrnummer = .LiefereBeteiligten(maktBet, i).lAdressnummer
                            If lAdrnummer > 0 Then Call fill_cmbAdr(lAdrnummer, Trim(.LiefereBeteiligten(maktBet, i).sKennzeichen), cKorrBst, sAdrNr, mlAdrNr, True, sKorrCount)
                        Next i

                    End With

                    ' Akte shows the short info, which nextBrief later copies into grid column 2.
                    Akte.Text = loAkte.sAktenkurzinfo

                End If

                ' mlAdrNr is the 1-based list position to select, handed to every fill_cmbAdr
                ' call. While it is 0, the handling depends on sAdrNr: non-numeric text is added
                ' as is, an empty or zero value selects the first entry, and a number is looked up
                ' and added.
                If mlAdrNr = 0 Then
                    If Not IsNumeric(sAdrNr) And Len(sAdrNr) > 0 Then
                        cmbAdr.Add(sAdrNr)
                        mlAdrNr = cmbAdr.ListCount
                    ElseIf Val(sAdrNr) = 0 Then
                        mlAdrNr = 1
                    Else
                        Dim adrClass As New galvolin.stm.AdressenClass
                        Call adrClass.GetAdresse(sAdrNr, oAdresse, "", "", True, False)
                        ' An unknown address number is still listed, marked "(nicht angelegt)".
                        If Len(oAdresse.Nr) = 0 Then
                            tmpTxt = "(nicht angelegt)"
                        Else
                            tmpTxt = Trim(oAdresse.Vor)
                            ' Len works as a Boolean: any non-zero first-name length gives "Name,
                            ' Vorname".
                            If Len(tmpTxt) Then
                                tmpTxt = Trim(oAdresse.Nam) & ", " & tmpTxt
                            Else
                                tmpTxt = Trim(oAdresse.Nam)
                            End If
                        End If
                        ' Example: sAdrNr "123" becomes four spaces, "123", two tabs and the name;
                        ' nextBrief reads this back as address 123 with no correspondence letter.
                        cmbAdr.Add(Microsoft.VisualBasic.Right(Space(7) & sAdrNr, 7) & vbTab & vbTab & tmpTxt)
                        mlAdrNr = cmbAdr.ListCount
                    End If
                End If
                If mlAdrNr > 0 Then
                    ' The 1-based mlAdrNr is converted to the zero-based SelectedIndex.
                    cmbAdr.SelectedIndex = mlAdrNr - 1
                    cmbAdr.Enabled = True
                Else
                    If cmbAdr.ListCount > 0 Then
                        cmbAdr.SelectedIndex = cmbAdr.ListCount - 1
                        cmbAdr.Enabled = True
                    End If
                End If
            End If
        End Sub
    End Class
End Namespace
