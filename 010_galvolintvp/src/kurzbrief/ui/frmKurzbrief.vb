' Runs a form for capturing short letters. The user picks a file number in AktenCtrl and an
' address from that file's participants in cmbAdr, then a letterhead, a short-letter text, text
' blocks, an extra text, a closing and a copy count. When IsStartprogTV is false, OK prints the
' single entry directly through DirektDruck. Otherwise entries build up in oKBListe, whose index
' always matches the row index of the briefe grid, and aktBrief marks the entry being edited (-1
' for a new one). The list is kept in a per-user temp file of tab-separated records, each ending
' in Chr(254); Timer1's one-shot tick reloads that file through Briefe_fuellen. The OK and Load
' buttons serialise entries with OutputForTV, joined by "@", into sSystem, and FormClosing empties
' sSystem unless a closing button cleared bAbbruch first.
Imports Selvolio.Central.Help
Imports galvolin.common.contracts
Imports galvolin.common.ramain
Imports galvolin.common.xptrace
Imports galvolin.stm
Imports galvolin.stm.ui
Imports galvolin.tvp.ui
Imports galvolin.ui

Namespace kurzbrief.ui
Public Class frmKurzbrief

#Region "Variable"

    ''' <summary>
    ''' Holds one captured short letter. It has two serialisations: OutputFileEntry and
    ''' InputFileEntry use a seven-field record for the temp file, and OutputForTV builds a
    ''' six-field record for the result string. iAdressnummer encodes three cases: 0 means no
    ''' address, -1 means sAdressSuchbegriff holds a free-text search term, and a positive value is
    ''' an address number.
    ''' </summary>
    Private Class KurzbriefData
        Friend sAktennummer As String = String.Empty
        Friend iAdressnummer As Integer = 0
        ''' <summary>
        ''' Holds the disambiguation number of a participant who occurs more than once under the
        ''' same number and code. It is parsed from a "(n)" suffix in the combo text and stored in
        ''' the file as "-n" after the address; 0 means no suffix.
        ''' </summary>
        Friend iIndex As Integer = 0
        Friend iBriefkopfnummer As Integer = 0
        ''' <summary>
        ''' Holds the copy count. It starts at 1 because OutputFileEntry writes it even for entries
        ''' that never passed through UebernimmDatenAusMaske.
        ''' </summary>
        Friend iAnzahl As Integer = 1
        Friend sKurzbrieftext As String = String.Empty
        Friend sTextbaustein As String = String.Empty
        Friend sZusatztext As String = String.Empty
        Friend sGrussformeltext As String = String.Empty
        Friend sAkteninfos As String = String.Empty
        Friend sKorrKuerzel As String = String.Empty
        Friend sAdressSuchbegriff As String = String.Empty

        ''' <summary>
        ''' Gives the address part used in grid column 1 and in both serialisations. For example,
        ''' iAdressnummer 4711 gives "4711", and -1 gives the stored search term. The value 0 gives
        ''' "0", so OutputFileEntry checks for 0 before calling this.
        ''' </summary>
        Friend Function GetNrOrName() As String
            If iAdressnummer = -1 Then
                Return sAdressSuchbegriff
            Else
                Return iAdressnummer.ToString
            End If
        End Function
        ''' <summary>
        ''' Builds the tab-separated record that goes into the result string. Field 0 is "*A", the
        ''' file number, the code, "*A", the lower-cased address, "#" and the letterhead number. The
        ''' other fields are the combo index, "*" plus the short text followed by the text blocks,
        ''' the extra text, "*" plus the closing, and the copy count.
        ''' </summary>
        Friend Function OutputForTV(ByVal iAnzahlAusdrucke As Integer, _
                                    ByVal iComboIndex As Integer) As String
            Dim sOutputArray(0 To 5) As String
            sOutputArray(0) = GetNrOrName.ToLower
            ' For example, sAktennummer "12/24", sKorrKuerzel "M1", address 4711 and letterhead 3
            ' give "*A12/24M1*A4711#3". A search term appears lower-cased because of the ToLower
            ' on the line before.
            sOutputArray(0) = "*A" & sAktennummer & sKorrKuerzel & "*A" & sOutputArray(0) & "#" & iBriefkopfnummer.ToString
            sOutputArray(1) = iComboIndex.ToString
            If sKurzbrieftext.Length > 0 Then
                sOutputArray(2) = "*" & sKurzbrieftext
            Else
                sOutputArray(2) = String.Empty
            End If
            If sTextbaustein.Length > 0 Then
                sOutputArray(2) &= sTextbaustein
            End If
            sOutputArray(3) = sZusatztext
            If String.IsNullOrEmpty(sGrussformeltext) Then
                sOutputArray(4) = String.Empty
            Else
                sOutputArray(4) = "*" & sGrussformeltext
            End If
            ' The argument -1 passes through unchanged; any other value is replaced by iAnzahl.
            ' Compose passes -1 when the paperless print checkbox is cleared and 0 otherwise. So
            ' with iAnzahl 2, the argument 0 writes "2" and the argument -1 writes "-1".
            If iAnzahlAusdrucke <> -1 Then
                iAnzahlAusdrucke = iAnzahl
            End If
            sOutputArray(5) = iAnzahlAusdrucke.ToString
            Return Join(sOutputArray, vbTab)
        End Function
        ''' <summary>
        ''' Builds the temp-file record that InputFileEntry reverses. Its fields are the file number
        ''' with code, address and index, then the letterhead, the copy count, the short text with
        ''' text blocks, the extra text, the constant "FALSE" and the closing. Example:
        ''' "12/24M1*A4711-2", tab, "3", tab, "1", and so on.
        ''' </summary>
        Friend Function OutputFileEntry() As String
            Dim sOutputArray(0 To 6) As String
            sOutputArray(0) = sAktennummer & sKorrKuerzel
            ' An address number of 0 (no address) leaves out the "*A" part entirely, so
            ' InputFileEntry finds no marker and leaves the address empty. A search term (-1) is
            ' written as its text.
            If iAdressnummer <> 0 Then
                sOutputArray(0) &= "*A" & GetNrOrName()
            End If
            ' An index is written only when positive, for example "-2". InputFileEntry reads
            ' everything after the first "-" of the address part back as the index.
            If iIndex > 0 Then
                sOutputArray(0) &= "-" & iIndex.ToString
            End If
            sOutputArray(1) = iBriefkopfnummer.ToString
            sOutputArray(2) = iAnzahl.ToString
            sOutputArray(3) = sKurzbrieftext
            If sTextbaustein.Length > 0 Then
                sOutputArray(3) &= sTextbaustein
            End If

            sOutputArray(4) = sZusatztext
            sOutputArray(5) = "FALSE"
            sOutputArray(6) = sGrussformeltext

            Return Join(sOutputArray, vbTab)
        End Function
        ''' <summary>
        ''' Parses one temp-file record. A record needs at least six tab-separated fields (UBound 5
        ''' or more); otherwise it returns False and FuelleListe drops it. The first field is split
        ''' into file number, code, address and index. The file record is read to rebuild
        ''' sAkteninfos, because the file does not store that text. oAktRt is used only when
        ''' parameter 20365 is off, which matches how FuelleListe creates it.
        ''' </summary>
        Friend Function InputFileEntry(ByVal sInput As String, ByRef oAktRt As clsAktenroutinen) As Boolean
            Dim sArr() As String
            sArr = Split(sInput, vbTab)
            If UBound(sArr) >= 5 Then
                Dim sAktenNaFull As String = sArr(0).Trim
                Dim sAktenNrTeil As String
                Dim sAdresse As String
                Dim sAktInfoText As String
                Dim iPos As Integer

                ' Traced example: "12/24M1*A4711-2" has the marker at position 7. This gives
                ' sAdresse "4711-2" and sAktenNaFull "12/24M1".
                iPos = sAktenNaFull.IndexOf("*A")
                If iPos > -1 Then
                    sAdresse = sAktenNaFull.Substring(iPos + 2)
                    sAktenNaFull = sAktenNaFull.Substring(0, iPos).Trim
                Else
                    sAdresse = String.Empty
                End If

                ' The text after the prefix that SepariereAktennummer returns becomes the code.
                ' With "12/24M1" and a prefix of "12/24", the code is "M1", and sAktenNaFull is
                ' cut back to "12/24" before it is stored.
                sAktenNrTeil = SepariereAktennummer(sAktenNaFull)
                sKorrKuerzel = sAktenNaFull.Substring(sAktenNrTeil.Length, _
                                                      sAktenNaFull.Length - sAktenNrTeil.Length)
                If sKorrKuerzel.Length > 0 Then
                    sAktenNaFull = sAktenNaFull.Substring(0, sAktenNrTeil.Length)
                End If

                Dim oAkte As clsAkte

                Try
                    ' Parameter 20365 selects a reader object that reads all data with its own
                    ' access handling. The other path uses the shared clsAktenroutinen that
                    ' FuelleListe passes in.
                    If Helper.AufParameterAktiv(20365, 0) Then
                        Dim oAktenLesen As New AktenLesenMitVertrauensstellung
                        oAktenLesen.AktenLesArt = clsAktenroutinen.raEnumlleseart.RaAlleDatenLesen
                        oAkte = oAktenLesen.GetAkte(sAktenNrTeil)
                    Else
                        oAkte = oAktRt.getakte_net(sAktenNrTeil, clsAktenroutinen.raEnumlleseart.RaAlleDatenLesen, False)
                    End If

                    If Not oAkte Is Nothing Then
                        With oAkte
                            ' Uses the same layout as GibAktenKurzInfo: clerk, the department
                            ' number padded to two digits (5 gives "05"), the file type, a space
                            ' and the short designation.
                            sAktInfoText = .sAktensachbearbeiter & Format(.lReferat, "00") & .sAktenArt & " " & .sAktenkurzbezeichnung
                        End With
                    Else
                        sAktInfoText = String.Empty
                    End If
                Catch ex As Exception
                    sAktInfoText = String.Empty
                End Try
                oAkte = Nothing 'Speicherfreigabe ASAP

                sAktennummer = sAktenNaFull

                ' The index follows the first "-" of the address part, so "4711-2" gives iIndex 2
                ' and address "4711". Val stops at the first non-digit, and a missing number gives
                ' 0.
                iPos = sAdresse.IndexOf("-")
                If iPos > -1 Then ' Index vorhanden?
                    iIndex = Val(sAdresse.Substring(iPos + 1))
                    sAdresse = sAdresse.Substring(0, iPos)
                Else
                    iIndex = 0
                End If

                ' A numeric address becomes the address number. Any other non-empty text is kept
                ' as a search term with the marker -1. An empty address leaves iAdressnummer at
                ' its default of 0.
                If sAdresse.Length > 0 Then ' Adressangabe eintragen
                    If IsNumeric(sAdresse) Then
                        iAdressnummer = CInt(sAdresse)
                    Else
                        iAdressnummer = -1
                        sAdressSuchbegriff = sAdresse
                    End If
                End If

                sAkteninfos = sAktInfoText
                ' Val returns 0 for non-numeric fields, so a damaged letterhead or count field
                ' loads as 0 instead of throwing.
                iBriefkopfnummer = Val(sArr(1))
                iAnzahl = Val(sArr(2))
                ' Field 3 is split at its first "*". For example, "textl1*tb1*tb2" gives the short
                ' text "textl1" and the text blocks "*tb1*tb2" with the leading "*" kept, so
                ' OutputFileEntry can join them again unchanged.
                iPos = sArr(3).IndexOf("*")
                If iPos > -1 Then
                    sKurzbrieftext = sArr(3).Substring(0, iPos)
                    sTextbaustein = sArr(3).Substring(iPos)
                Else
                    sKurzbrieftext = sArr(3)
                End If
                sZusatztext = sArr(4)
                ' OutputFileEntry writes seven fields (UBound 6), so the closing is taken from the
                ' last field. Records with six fields are read with the closing in field 5.
                If UBound(sArr) = 6 Then
                    ' sArr(5) bleibt ungenutzt!
                    sGrussformeltext = sArr(6)
                Else
                    sGrussformeltext = sArr(5)
                End If
                Return True
            Else
                Return False
            End If
        End Function
        ''' <summary>
        ''' Zerlegt den Eintrag <paramref name="sEintrag"/> in 
        ''' Adressnummer-, Beteiligtenkürzel-Anteil. 
        ''' </summary>
        Friend Sub TrenneUndUebernimmAdresseintrag(ByVal sEintrag As String)
            ' Expects the display format that zeige_AktDaten builds: a right-aligned number, a
            ' tab, a code, a tab, a space and a name. Traced example: "   4711\tM1(1)\t Name" is
            ' trimmed and its tabs become spaces, giving "4711 M1(1)  Name". This yields the
            ' number "4711", the code "M1" and iIndex 1.
            Dim iPos As Integer
            sEintrag = sEintrag.Trim
            ' A tab marks an entry chosen from the list. Text without a tab was typed directly and
            ' is handled in the Else branch.
            If sEintrag.Contains(vbTab) Then
                sEintrag = sEintrag.Replace(vbTab, Space(1))
                iPos = sEintrag.IndexOf(Space(1))
                Dim sKorrCount As String
                If iPos > -1 Then
                    sKorrCount = sEintrag.Substring(iPos + 1)
                    sEintrag = sEintrag.Substring(0, iPos)
                Else
                    sKorrCount = String.Empty
                End If
                ' Only the token after the first space is kept as the code, and a "(n)" in it
                ' becomes the index. Without "(n)", the index resets to 0.
                iPos = sKorrCount.IndexOf(Space(1))
                If iPos > -1 Then
                    sKorrCount = sKorrCount.Substring(0, iPos)
                    iPos = sKorrCount.IndexOf("(")
                    If iPos > -1 Then
                        iIndex = Val(sKorrCount.Substring(iPos + 1))
                        sKorrCount = sKorrCount.Substring(0, iPos)
                    Else
                        iIndex = 0
                    End If
                Else
                    ' When nothing follows the code, a code longer than one character is discarded
                    ' and only a single-character one is kept.
                    If Len(sKorrCount) > 1 Then
                        sKorrCount = String.Empty
                    End If
                    iIndex = 0
                End If
                ' Inside the tabbed format, a non-numeric first token means there is no address
                ' (0), not a search term.
                If IsNumeric(sEintrag) Then
                    iAdressnummer = CInt(sEintrag)
                Else
                    iAdressnummer = 0
                End If
                sKorrKuerzel = sKorrCount
            Else
                ' Typed text: digits become an address number, and anything else, including an
                ' empty string, is stored as a search term with the marker -1.
                If IsNumeric(sEintrag) Then
                    iAdressnummer = CInt(sEintrag)
                Else
                    iAdressnummer = -1
                    sAdressSuchbegriff = sEintrag
                End If
            End If
        End Sub
    End Class

    ''' <summary>
    ''' Index into oKBListe and the briefe rows of the entry loaded by briefe_Click; -1 means the
    ''' form holds a new entry. nextBrief replaces this entry instead of appending when it is at
    ''' least 0, and Compose skips the stored copy of it.
    ''' </summary>
    Private aktBrief As Integer
    ''' <summary>
    ''' Set on the first Shown event so that the form setup in that handler runs only once.
    ''' </summary>
    Private bAngezeigt As Boolean
    ''' <summary>
    ''' Ids of the buttons that Load adds only when IsStartprogTV is true. In the other modes they
    ''' stay Nothing (0), which optEnde_Click tests for.
    ''' </summary>
    Private cmdLaden As XPSAbschluss.btnIds = Nothing
    Private cmdNext As XPSAbschluss.btnIds = Nothing
    ''' <summary>
    ''' True from Load until a closing button handler runs. While it is True, FormClosing empties
    ''' sSystem and xpTexte's Leave handler checks the entered text-block names.
    ''' </summary>
    Private bAbbruch As Boolean
    ''' <summary>
    ''' Set by Erlaubnis when it is called with a message request while no address is entered.
    ''' cmbAdr_LostFocus shows the warning once and then clears the flag.
    ''' </summary>
    Private bMeldung As Boolean
    ''' <summary>
    ''' Filled in Load: mbELOstattEAkte from a marker string in setting 607, and mbPapierlosesBuero
    ''' from parameter 283. Together they decide which checkbox carries the e-file option and how
    ''' PruefeAufOK enables OK.
    ''' </summary>
    Private mbELOstattEAkte As Boolean
    Private mbPapierlosesBuero As Boolean
    ''' <summary>
    ''' Counts calls to briefe_Click. The first call only increments it and returns; Briefe_fuellen
    ''' makes that first call during loading, so the stored entry is not pushed into the form then.
    ''' </summary>
    Private iDrückenZahl As Integer = 0

#End Region

#Region "Eigenschaften"
    ''' <summary>
    ''' Created in New before anything else uses it. Every method checks RADebugFlag before calling
    ''' Monitor.
    ''' </summary>
    Private oXPTrace As XPTrace
    Private sAufrufer As String = String.Empty

    ''' <summary>
    ''' Set in Load to the pool path plus "ttkb-", the user number and ".tmp", for example
    ''' "ttkb-17.tmp". It falls back to the ".txt" name when no ".tmp" file exists.
    ''' </summary>
    Private sTTKBfile As String

    ''' <summary>
    ''' A toolbar button created in Load only when IsStartprogTV is true. The code that enables it
    ''' checks for Nothing first.
    ''' </summary>
    Private WithEvents Löschen As ToolStripButton = Nothing

    ''' <summary>
    ''' Holds the file number that AktenCtrl_Validating accepted last. It is Nothing before the
    ''' first validation and "" after a reset or error. The value "-" is set by briefe_Click so the
    ''' next validation reloads without moving the focus.
    ''' </summary>
    Private sAkteLast As String = Nothing

    ''' <summary>
    ''' Any close that does not pass through a closing button (bAbbruch still True) returns an empty
    ''' sSystem, which the caller sees as no result.
    ''' </summary>
    Private Sub frmXPKurzbriefe_FormClosing(sender As Object, _
                                            e As FormClosingEventArgs) _
                                            Handles Me.FormClosing
        If bAbbruch Then
            sSystem = String.Empty
        End If
    End Sub

    ''' <summary>
    ''' Enter and Escape click the closing bar's buttons at positions 7 and 6. The KeyPress handler
    ''' below repeats this for Escape.
    ''' </summary>
    Private Sub frmXPKurzbriefe_KeyDown(sender As Object, _
                                        e As KeyEventArgs) _
                                        Handles Me.KeyDown
        If e.KeyCode = Keys.Enter Then
            CType(XpsAbschluss1.Button(7), Button).PerformClick()
        ElseIf e.KeyCode = Keys.Escape Then
            CType(XpsAbschluss1.Button(6), Button).PerformClick()
        End If
    End Sub

    ''' <summary>
    ''' Enter is swallowed unless a button or the extra-text box has the focus. It is then forwarded
    ''' to RA_Keys, except inside a non-empty extra text, where Enter stays in the box. In the
    ''' control named "tbEingabe", Enter moves to the address combo instead.
    ''' </summary>
    Private Sub frmXPKurzbriefe_KeyPress(sender As Object, _
                                         e As KeyPressEventArgs) _
                                         Handles Me.KeyPress

        Select Case e.KeyChar
            Case Chr(Keys.Escape)
                CType(XpsAbschluss1.Button(6), Button).PerformClick()
            Case Chr(Keys.Enter)
                If Not TypeOf Me.ActiveControl Is XPButton Then
                    If Me.ActiveControl.Name <> txtUser.Name Then
                        e.Handled = True
                    End If
                End If
                If Me.ActiveControl.Name <> "tbEingabe" Then
                    Dim oRAKeys As New galvolin.common.ramain.RAclsRAKeys
                    If Me.ActiveControl.Name <> txtUser.Name Then
                        oRAKeys.RA_Keys(True, New KeyEventArgs(Keys.Enter))
                    Else
                        If Len(txtUser.Text) = 0 Then
                            oRAKeys.RA_Keys(True, New KeyEventArgs(Keys.Enter))
                        End If
                    End If
                Else
                    cmbAdr.Focus()
                End If
        End Select
    End Sub

#End Region

#Region "Eingaben"
    ''' <summary>
    ''' Liest Dateiinhalt und gibt ihn zurück.
    ''' </summary>
    ''' <param name="sAufrufer">Instanzname für Debugzwecke</param>
    ''' <returns>Dateiinhalt<br/>
    ''' String.Empty bei Exception
    ''' </returns>
    Private Function LiesKBdatei(ByVal sAufrufer As String) As String
        ' Returns Nothing when the file is missing, String.Empty when reading throws, and the
        ' whole content otherwise. Briefe_fuellen treats Nothing and String.Empty alike.
        ' FileShare.ReadWrite allows the read while another handle still has the file open.
        LiesKBdatei = Nothing
        Dim oFile As System.IO.FileStream = Nothing
        Dim oFileReader As System.IO.StreamReader = Nothing
        Try
            If oXPTrace.RADebugFlag(XPtraceSysDebug.SYSEVENTS) Then
                oXPTrace.Monitor("LiesKBdatei", sAufrufer)
            End If
            ' The existence check keeps a missing file quiet: it gives Nothing instead of an
            ' exception.
            If RARuntime.Instance.RAFileExist(sTTKBfile) Then
                If oXPTrace.RADebugFlag Then
                    oXPTrace.Monitor(sAufrufer, "Lese Datei:", sTTKBfile)
                End If
                oFile = New System.IO.FileStream(sTTKBfile, IO.FileMode.Open, _
                                                 IO.FileAccess.Read, IO.FileShare.ReadWrite)
                oFileReader = New System.IO.StreamReader(oFile, GetEncodingForKB)
                LiesKBdatei = oFileReader.ReadToEnd()
            Else
                If oXPTrace.RADebugFlag Then
                    oXPTrace.Monitor("LiesKBdatei", "Datei existiert nicht")
                End If
            End If
        Catch ex As Exception
            LiesKBdatei = String.Empty
            If oXPTrace.RADebugFlag(XPtraceSysDebug.SYSERROR) Then
                oXPTrace.Monitor("LiesKBdatei", ex.Message)
            End If
        Finally
            If (oFileReader IsNot Nothing) Then
                oFileReader.Close()
                oFileReader.Dispose()
            End If
            If (oFile IsNot Nothing) Then
                oFile.Close()
                oFile.Dispose()
            End If
        End Try
        ' Logs only the length, not the content, so the trace never contains letter texts.
        If LiesKBdatei Is Nothing Then
            If oXPTrace.RADebugFlag(XPtraceSysDebug.SYSRETURN) Then
                oXPTrace.Monitor("LiesKBdatei", "Gelesen: Nothing")
            End If
        Else
            If oXPTrace.RADebugFlag(XPtraceSysDebug.SYSRETURN) Then
                oXPTrace.Monitor("LiesKBdatei", "Gelesen: " & LiesKBdatei.Length.ToString & " Zeichen")
            End If
        End If
    End Function
    ''' <summary>
    ''' Both reading and writing use this one code page, so the file round-trips. Changing it on
    ''' only one side would garble characters in existing files.
    ''' </summary>
    Private Function GetEncodingForKB() As System.Text.Encoding
        Return System.Text.Encoding.GetEncoding(28591)
    End Function

    ''' <summary>
    ''' Writes sOutput and returns True only after Write succeeded; closing the writer in Finally
    ''' flushes it. With bAppend True, the file is deleted and then created again by
    ''' FileMode.Append. With bAppend False, FileMode.Open requires an existing file, so a missing
    ''' file returns False. FileShare.None blocks other access during the write.
    ''' </summary>
    Private Function SchreibKBdatei(ByVal sOutput As String, _
                                    ByVal bAppend As Boolean) As Boolean
        SchreibKBdatei = False
        Dim oFile As System.IO.FileStream = Nothing
        Dim oFileWriter As System.IO.StreamWriter = Nothing
        Try
            If oXPTrace.RADebugFlag(XPtraceSysDebug.SYSEVENTS) Then
                oXPTrace.Monitor("SchreibKBdatei", "append = " & bAppend.ToString)
            End If
            If bAppend Then
                LoescheKBdatei() ' Bei Append vorher löschen
                oFile = New System.IO.FileStream(sTTKBfile, IO.FileMode.Append, _
                                                 IO.FileAccess.Write, IO.FileShare.None)
            Else
                oFile = New System.IO.FileStream(sTTKBfile, IO.FileMode.Open, _
                                                 IO.FileAccess.Write, IO.FileShare.None)
            End If
            oFileWriter = New System.IO.StreamWriter(oFile, GetEncodingForKB)
            oFileWriter.Write(sOutput)
            SchreibKBdatei = True
        Catch ex As Exception
            If oXPTrace.RADebugFlag(XPtraceSysDebug.SYSERROR) Then
                oXPTrace.Monitor("SchreibKBdatei", "Write", ex.Message)
            End If
        Finally
            If (oFileWriter IsNot Nothing) Then
                oFileWriter.Close()
                oFileWriter.Dispose()
            End If
            If (oFile IsNot Nothing) Then
                oFile.Close()
                oFile.Dispose()
            End If
        End Try

        If oXPTrace.RADebugFlag(XPtraceSysDebug.SYSRETURN) Then
            oXPTrace.Monitor("SchreibKBdatei", "Result = " & SchreibKBdatei.ToString)
        End If
    End Function

    ''' <summary>
    ''' The list index always matches the row index of briefe. nextBrief, briefe_KeyDown,
    ''' Löschen_Click and Briefe_fuellen each change both together; it stays Nothing until the first
    ''' save or load.
    ''' </summary>
    Private oKBListe As List(Of KurzbriefData) = Nothing
    ''' <summary>
    ''' Set whenever the list is edited. SchreibKBdatenInDatei writes the file only while it is set
    ''' and then clears it.
    ''' </summary>
    Private mbListeChanged As Boolean = False

    ''' <summary>
    ''' Stores the copy count in the INI under Allgemein/AnzAusdr. A zero or non-numeric entry is
    ''' first turned into "1", for example "abc" gives Val 0 and is stored as 1.
    ''' </summary>
    Private Sub SetAnzahlAusdruckeToINI()
        If Val(anz.Text) = 0 Then
            anz.Text = "1"
        End If
        SetIniEntryFromFile("Allgemein", "AnzAusdr", _
                            CStr(Val(anz.Text)), TextIniPfad)
    End Sub
    ''' <summary>
    ''' Reads back the copy count stored by SetAnzahlAusdruckeToINI, defaulting to 1. A stored 0
    ''' also becomes 1, so the field never shows zero copies.
    ''' </summary>
    Private Sub GetAnzahlAusdruckeFromINI()
        Dim iAnzAusdr As Integer
        iAnzAusdr = RARuntime.Instance.RAGetProfileInteger("Allgemein", "AnzAusdr", 1, TextIniPfad)
        If iAnzAusdr = 0 Then iAnzAusdr = 1
        anz.Text = iAnzAusdr
    End Sub

    ''' <summary>
    ''' Builds a new KurzbriefData from the current controls; nothing in oKBListe is touched.
    ''' nextBrief and Compose both use it, so the form content is converted the same way for the
    ''' list and for the result string.
    ''' </summary>
    Private Function UebernimmDatenAusMaske() As KurzbriefData
        UebernimmDatenAusMaske = New KurzbriefData
        Dim sTemp As String
        With UebernimmDatenAusMaske
            ' The address is parsed first, from the combo text in the display format that
            ' zeige_AktDaten or cmbAdr_Validating produced.
            .TrenneUndUebernimmAdresseintrag(cmbAdr.Text)
            .sAktennummer = AktenCtrl.Aktennummer
            ' Where the letterhead is read depends on the mode: in IsStartprogWORD mode it is the
            ' number before the first tab of BKWord, otherwise TextTKName.BriefKopfNummer.
            If IsStartprogWORD() Then
                .iBriefkopfnummer = GibBkNrWW(BKWord.Text)
            Else
                .iBriefkopfnummer = TextTKName.BriefKopfNummer
            End If
            If Val(anz.Text) = 0 Then anz.Text = "1"
            .iAnzahl = CInt(Val(anz.Text))
            .sKurzbrieftext = GetKBText()
            sTemp = xpTexte.Text.Trim
            ' A "*" is put in front of the text blocks, so "tb1" becomes "*tb1" and "*tb1" stays
            ' as it is. Appending them to the short text then gives "textl1*tb1", which
            ' InputFileEntry splits at the first "*".
            If sTemp.Length > 0 And Not sTemp.StartsWith("*") Then
                sTemp = "*" & sTemp
            End If
            .sTextbaustein = sTemp

            .sZusatztext = Microsoft.VisualBasic.Trim(txtUser.Text)
            sTemp = cmbOrg1.Text
            If String.IsNullOrEmpty(sTemp) Then
                .sGrussformeltext = String.Empty
            Else
                ' Only the part after the last tab of the closing combo text is kept, for example
                ' "a\tb\tc" gives "c".
                .sGrussformeltext = Microsoft.VisualBasic.Mid(sTemp, InStrRev(sTemp, vbTab) + 1)
            End If
            ' The label doubles "&" for display, so this undoes that to store the real text.
            .sAkteninfos = Akte.Text.Replace("&&", "&")
        End With
    End Function
    ''' <summary>
    ''' Stores the form content in oKBListe and briefe, then clears the input fields for the next
    ''' entry. If an existing entry is loaded (aktBrief 0 or more), the user decides between
    ''' overwriting it and saving a new entry. In bNurSpeichernModus, a grid row with the same file
    ''' number triggers one more question, and declining it skips the save.
    ''' </summary>
    Private Sub nextBrief(ByVal bNurSpeichernModus As Boolean)
        Try
            If oXPTrace.RADebugFlag(XPtraceSysDebug.SYSEVENTS) Then
                oXPTrace.Monitor("nextBrief", "NurSpeichern = " & bNurSpeichernModus.ToString)
            End If

            ' Text typed without picking an item is validated first, so cmbAdr_Validating can add
            ' the typed address to the list before it is read.
            If cmbAdr.SelectedIndex = -1 Then
                CType(cmbAdr, ContainerControl).Validate()
            End If

            If oXPTrace.RADebugFlag Then
                oXPTrace.Monitor("nextBrief", "input Adr.:", cmbAdr.Text.Replace(vbTab, "<TAB>"))
            End If

            Dim lIndex As Integer
            Dim iRow As Integer
            Dim sAkteVorhanden As String
            Dim oKurzbrief As KurzbriefData

            oKurzbrief = UebernimmDatenAusMaske()

            ' Answering no to the overwrite question sets aktBrief to -1, so the entry is appended
            ' as a new one instead.
            If aktBrief >= 0 Then ' Ein alter Brief wurde bearbeitet
                If NewMsgQuestion("Soll der alte Kurzbrief überschrieben werden?", "kbübersch", Nothing) Then
                    ' The duplicate check compares the whole column-0 text (file number plus code)
                    ' with AktenCtrl.Aktennummer, so only an identical text counts.
                    If bNurSpeichernModus Then ' Nur bei Korrekturspeichern nachfragen
                        For iRow = 0 To briefe.RowCount - 1
                            sAkteVorhanden = briefe.Rows(iRow).Cells(0).Value.ToString
                            If sAkteVorhanden = AktenCtrl.Aktennummer Then

                                If NewMsgQuestion("Zu der Akte " & sAkteVorhanden & " wurde schon ein" & vbCr & "Kurzbrief erfasst. Soll der aktuelle" & vbCr & "Kurzbrief gespeichert werden?", "RamKB", Nothing) Then
                                Else
                                    GoTo Nachhause
                                End If
                                ' Only the first matching row is asked about. Declining jumps past
                                ' the save to Nachhause; agreeing continues with the save.
                                Exit For
                            End If
                        Next
                    End If ' Korrektur speichern
                Else
                    aktBrief = -1
                End If ' einen anderen Briefkopf speichern
            End If 'Ein alter Brief wurde bearbeitet
            If oKBListe Is Nothing Then
                oKBListe = New List(Of KurzbriefData)
            End If

            If oXPTrace.RADebugFlag Then
                oXPTrace.Monitor("nextBrief", "aktBrief = " & aktBrief.ToString)
            End If


            ' A new entry is appended to both the list and the grid, so lIndex is the same
            ' position in both.
            If aktBrief = -1 Then ' Neuer Brief wurde erstellt

                oKBListe.Add(oKurzbrief)
                mbListeChanged = True
                briefe.RowCount = briefe.RowCount + 1
                lIndex = briefe.RowCount - 1
            Else
                oKBListe(aktBrief) = oKurzbrief
                mbListeChanged = True
                lIndex = aktBrief
            End If
            Dim sAkte As String
            sAkte = Replace(Akte.Text, "&&", "&")
            With briefe
                ' Column 0 shows the number with its code, column 1 shows the address or search
                ' term, and column 2 shows the file info label.
                .Rows(lIndex).Cells(0).Value = Microsoft.VisualBasic.Trim(oKurzbrief.sAktennummer & oKurzbrief.sKorrKuerzel)
                BreiteAnpassenAkte()

                .Rows(lIndex).Cells(1).Value = oKurzbrief.GetNrOrName
                .Rows(lIndex).Cells(2).Value = sAkte
            End With
            BreitenAnpassenAlle()
            txtUser.Text = String.Empty
            ' After saving, the letterhead goes back to the default kbBriefKopf. The copy count
            ' goes back to 1 outside the list mode and to the INI value inside it, and the Load
            ' button stays disabled until a new address is validated.
            If IsStartprogWORD() Then
                SetIndexBkWW(kbBriefKopf)
            Else
                TextTKName.BriefKopfNummer = kbBriefKopf
            End If
            If Not IsStartprogTV() Then
                anz.Text = "1"
            Else
                GetAnzahlAusdruckeFromINI() 'letztes/globales Verwenden?
                CType(XpsAbschluss1.Button(cmdLaden), Button).Enabled = False
            End If
            SetLoeschenEnabledByCircumstance()

            briefe.CurrentCell = briefe.CurrentRow.Cells(0)
            FokusSetzen(AktenCtrl)
        Catch ex As Exception
            If oXPTrace.RADebugFlag(XPtraceSysDebug.SYSERROR) Then
                oXPTrace.Monitor("nextBrief", "Fehler", String.Empty, ex.Message, ex.StackTrace)
            End If
        End Try

' Reached both normally and through the jump that skips the save. Validating AktenCtrl here keeps
' the info label and address list in line with the file number field.
Nachhause:
        AktenCtrl.Validate()
        If oXPTrace.RADebugFlag(XPtraceSysDebug.SYSRETURN) Then
            oXPTrace.Monitor("nextBrief")
        End If
    End Sub


    ''' <summary>
    ''' A choice from the file control's own picker runs the same validation as leaving the field.
    ''' </summary>
    Private Sub AktenCtrl_AuswahlErfolgt() Handles AktenCtrl.AuswahlErfolgt
        If oXPTrace.RADebugFlag Then
            oXPTrace.Monitor("ACtrl_AuswahlErfolgt", "call AktenCtrl_Validating")
        End If
        AktenCtrl_Validating(AktenCtrl, New System.ComponentModel.CancelEventArgs)
    End Sub

    ''' <summary>
    ''' Any typing clears the info label. The old text is kept in Akte.Tag so AktenCtrl_Validating
    ''' can put it back if the number turns out unchanged. The tag "V" marks a missing-permission
    ''' state and is never overwritten here.
    ''' </summary>
    Private Sub AktenCtrl_TextChanged(sender As Object, e As EventArgs) _
        Handles AktenCtrl.TextChanged

        If oXPTrace.RADebugFlag Then
            oXPTrace.Monitor("ACtrl_TextChanged", "setze Akte.Text LEER!")
        End If
        If Akte.Text.Length > 0 Then
            If Akte.Tag Is Nothing OrElse Akte.Tag.ToString <> "V" Then
                Akte.Tag = Akte.Text
            End If
        End If
        Akte.Text = String.Empty
    End Sub

    ''' <summary>
    ''' Decides, by comparing with sAkteLast, whether the file number really changed. Only an
    ''' unchanged number sets bUnchanged, which skips everything else. A changed number reloads the
    ''' info label, checks document access when parameter 20365 is active, refills the address list
    ''' through zeige_AktDaten, updates the buttons, and moves the focus to the address.
    ''' </summary>
    Private Sub AktenCtrl_Validating(sender As Object, _
                                      e As System.ComponentModel.CancelEventArgs) _
                                      Handles AktenCtrl.Validating
        Dim bUnchanged As Boolean = False
        Dim bKorrKzRelated As Boolean = False
        Try
            If oXPTrace.RADebugFlag(XPtraceSysDebug.SYSEVENTS) Then
                oXPTrace.Monitor("ACtrl_Validating")
            End If
            If Not sAkteLast Is Nothing Then
                ' "-" comes from briefe_Click. It does not mark the number as unchanged, so the
                ' reload still runs, but it stops the focus jump at the end.
                If sAkteLast = "-" Then ' von manuellem Invoke1?
                    bKorrKzRelated = True
                ElseIf AktenCtrl.Akte Is Nothing Then
                    If oXPTrace.RADebugFlag Then
                        oXPTrace.Monitor("ACtrl_Validating", "vorher ohne Akte")
                    End If
                ElseIf sAkteLast.Length = 0 AndAlso AktenCtrl.Text.Length > 0 Then
                    If oXPTrace.RADebugFlag Then
                        oXPTrace.Monitor("ACtrl_Validating", "wird leergesetzt")
                    End If
                ElseIf sAkteLast.Length > 0 AndAlso AktenCtrl.Text.Length = 0 Then
                    If oXPTrace.RADebugFlag Then
                        oXPTrace.Monitor("ACtrl_Validating", "vorher leer")
                    End If
                ElseIf AktenCtrl.Aktennummer = sAkteLast Then
                    If oXPTrace.RADebugFlag Then
                        oXPTrace.Monitor("ACtrl_Validating", "nicht geändert (neogeprüft)")
                    End If
                    bUnchanged = True
                    If Akte.Text.Length = 0 AndAlso Not Akte.Tag Is Nothing AndAlso Akte.Tag.ToString <> "V" Then
                        If oXPTrace.RADebugFlag Then
                            oXPTrace.Monitor("ACtrl_Validating", "restore Bezeichnung")
                        End If
                        Akte.Text = Akte.Tag.ToString
                        Akte.Tag = Nothing
                    End If
                ElseIf AktenCtrl.Akte.sAktennummer = sAkteLast AndAlso sAkteLast.Length > 0 Then
                    If oXPTrace.RADebugFlag Then
                        oXPTrace.Monitor("ACtrl_Validating", "wie die zuletzt gelesene")
                    End If
                    bUnchanged = True
                End If
            End If
            ' Any case that did not set bUnchanged, including the first validation where sAkteLast
            ' is Nothing, reloads everything.
            If Not bUnchanged Then
                If oXPTrace.RADebugFlag Then
                    oXPTrace.Monitor("ACtrl_Validating", "Akte geändert")
                End If

                If Not AktenCtrl.Akte Is Nothing Then
                    ' The record is shown only when its number equals the field text. Otherwise
                    ' the control's error text replaces the info.
                    If AktenCtrl.Akte.sAktennummer = AktenCtrl.Text Then
                        ' If Akte lesbar ist and content is displayed
                        If AktenCtrl.Akte.sAktenkurzinfo.Length = 0 Then
                            If oXPTrace.RADebugFlag Then
                                oXPTrace.Monitor("ACtrl_Validating", "Akte gelesen, aber leer!")
                            End If
                            ShowWhenAkteIsMissing()
                        Else
                            If oXPTrace.RADebugFlag Then
                                oXPTrace.Monitor("ACtrl_Validating", "Akte gelesen, ok")
                            End If

                            ' When any document of the file cannot be read, the field, label and
                            ' sAkteLast are cleared and the tag "V" keeps the label empty. The
                            ' selection handler then runs this method again for the now empty
                            ' field before returning.
                            If Helper.AufParameterAktiv(20365, 0) Then
                                Dim oAktLesen = New AktenLesenMitVertrauensstellung
                                If oAktLesen.FehlendeBerechtigungDokument(AktenCtrl.Akte.sAktennummer) > 0 Then
                                    ' Keine Berechtigung auf irgendein Aktendokument -> nicht spendieren!
                                    If oXPTrace.RADebugFlag Then
                                        oXPTrace.Monitor("ACtrl_Validating", "Vertrauen fehlt")
                                    End If
                                    Akte.Text = String.Empty
                                    Akte.Tag = "V"
                                    AktenCtrl.Text = ""
                                    sAkteLast = String.Empty
                                    ZeigeRAMsgBox(oAktLesen.ErrorMessageText, True, "SELVOLIO Datenschnittstelle - Hinweis")
                                    AktenCtrl_AuswahlErfolgt()
                                    Return
                                Else
                                    Akte.Tag = Nothing
                                End If
                            End If
                            Akte.Text = GibAktenKurzInfo(AktenCtrl.Akte)
                        End If
                        ' Remember the accepted number so that the next validation can detect
                        ' "unchanged".
                        sAkteLast = AktenCtrl.Akte.sAktennummer

                    Else ' wenn Anzeige nicht zur Akte gehört!?!
                        '-> Aktenfehlertext zeigen
                        If oXPTrace.RADebugFlag Then
                            oXPTrace.Monitor("ACtrl_Validating", "Akte entspricht nicht der Anzeige:", AktenCtrl.Akte.sAktennummer & "|" & AktenCtrl.Text)
                        End If
                        Akte.Text = AktenCtrl.AktenFehlerText
                        sAkteLast = String.Empty
                    End If
                Else ' AktenCtrl.Akte Is Nothing
                    ' Akte gelöscht oder nicht lesbar
                    If oXPTrace.RADebugFlag Then
                        oXPTrace.Monitor("ACtrl_Validating", "Akte leer/inexistent")
                    End If
                    ShowWhenAkteIsMissing()
                    sAkteLast = String.Empty
                End If
                '
                ' Übernahme Akte in Maske
                If AktenCtrl.IsOk Then
                    RARuntime.Instance.RALetzte_Aktennummer_schreiben(AktenCtrl.Aktennummer)
                    zeige_AktDaten(String.Empty, _
                                   String.Empty)

                Else
                    LeereAdressComfo()
                End If
                ' Button Ok enablen/disablen je nach Eingabe
                Erlaubnis(False)

                ' Skipped when briefe_Click changed the file number, so the focus stays where that
                ' handler puts it.
                If cmbAdr.Enabled And Not bKorrKzRelated Then
                    cmbAdr.Focus()
                End If
            End If
        Catch ex As Exception
            If oXPTrace.RADebugFlag(XPtraceSysDebug.SYSERROR) Then
                oXPTrace.Monitor("ACtrl_Validating", "Fehler", ex.Message)
            End If
        End Try
        If oXPTrace.RADebugFlag(XPtraceSysDebug.SYSRETURN) Then
            oXPTrace.Monitor("ACtrl_Validating")
        End If
    End Sub
    ''' <summary>
    ''' Adds one participant to oDic under the key "number|code". The first occurrence of a key
    ''' looks up the address name. Later occurrences get "(1)", "(2)", and so on, with the same
    ''' display text; for example, with "4711|M1" and "4711|M1(1)" already present, the next one is
    ''' "4711|M1(2)". This keeps a participant who appears twice under the same number and code as a
    ''' separate list entry.
    ''' </summary>
    Private Sub AddValue(ByRef oAdrCls As AdressenClass, _
                         ByRef oDic As Dictionary(Of String, String), _
                         ByVal iAdressNr As Integer,
                         ByVal sKorrKuerz As String)
        Dim i As Integer = 0
        Dim oAdresse As Adresse
        Dim sKey As String = iAdressNr.ToString & "|" & sKorrKuerz
        Dim sAdressDisplayed As String
        If oDic.ContainsKey(sKey) Then
            sAdressDisplayed = oDic.Item(sKey)
            i += 1
            While oDic.ContainsKey(sKey & "(" & i.ToString & ")")
                i = i + 1
            End While
            oDic.Add(sKey & "(" & i.ToString & ")", sAdressDisplayed)
        Else
            Try
                If oXPTrace.RADebugFlag Then
                    oXPTrace.Monitor("AddValue", "GetAdresse")
                End If
                ' The display text is "(leer)" for an empty name, "(nicht angelegt)" when no
                ' address object comes back, and "(Fehler beim Einlesen)" when the lookup throws.
                ' So every key gets a text and the key is always added.
                oAdresse = New Adresse
                oAdrCls.GetAdresse(iAdressNr.ToString, oAdresse, "", "", True, False)
                If Not oAdresse Is Nothing Then
                    sAdressDisplayed = oAdresse.Nach_Vorname
                    If sAdressDisplayed.Length = 0 Then
                        sAdressDisplayed = "(leer)"
                    End If
                Else
                    sAdressDisplayed = "(nicht angelegt)"
                End If
            Catch ex As Exception
                sAdressDisplayed = "(Fehler beim Einlesen)"
                If oXPTrace.RADebugFlag(XPtraceSysDebug.SYSERROR) Then
                    oXPTrace.Monitor("AddValue", "GetAdresse", ex.Message)
                End If
            End Try
            oDic.Add(sKey, sAdressDisplayed)
        End If
    End Sub

    ''' <summary>
    ''' Fills cmbAdr with the participants of the file in AktenCtrl and selects the entry for sAdrNr
    ''' and sKorrCount. A file number without "/" only clears the list. If cmbAdr.Tag equals the
    ''' current number, the existing list is searched instead of rebuilt.
    ''' </summary>
    Private Sub zeige_AktDaten(ByVal sAdrNr As String, _
                               ByVal sKorrCount As String)

        Dim sAOneOfMany As String
        Try
            If oXPTrace.RADebugFlag(XPtraceSysDebug.SYSEVENTS) Then
                oXPTrace.Monitor("zeige_AktDaten", sAdrNr & "|" & sKorrCount)
            End If
            ' Pending UI messages are handled first, so earlier field changes are applied before
            ' the list is read or replaced.
            System.Windows.Forms.Application.DoEvents()
            Dim sAktnr As String
            Dim sBeteiligter As String
            Dim iPos As Integer
            Dim i As Integer
            Dim j As Integer
            Dim oAkte As clsAkte
            Dim oAdresse As Adresse = Nothing
            Dim clsAdrServices As AdressenClass = Nothing
            Dim oBeteiligter As clsAktenbeteiligter
            Dim sAdressDisplayed As String
            sAktnr = AktenCtrl.Aktennummer
            If oXPTrace.RADebugFlag Then
                oXPTrace.Monitor("zeige_AktDaten", sAktnr)
            End If

            iPos = InStr(sAktnr, "/")
            If iPos > 0 Then
                Dim iIndexAdrMitKK As Integer = -1
                Dim iIndexOnlyAdrr As Integer = -1
                sAOneOfMany = vbNullString
                Dim sAdrAdr As String = Nothing
                ' A non-numeric address (a search term) is moved to sAdrAdr. It is then matched as
                ' a whole entry or added as free text, never looked up as a number.
                If Not String.IsNullOrEmpty(sAdrNr) AndAlso Not IsNumeric(sAdrNr) Then
                    ' bei AdrNr.kk..... kann das folgende zum Absturz & andere Probleme
                    ' führen - dem vorbeugen:
                    sAdrAdr = sAdrNr
                    sAdrNr = String.Empty
                End If
                ' Tag holds the file number the current list was built for, and LeereAdressComfo
                ' sets it to "" to force a rebuild.
                If cmbAdr.Tag IsNot Nothing AndAlso sAktnr = cmbAdr.Tag.ToString Then
                    If oXPTrace.RADebugFlag Then
                        oXPTrace.Monitor("zeige_AktDaten", "Akte nicht geändert")
                    End If
                    ' With no number and no code requested, only an entry whose whole text equals
                    ' the search term is selected. When there is no search term, nothing matches
                    ' here.
                    If String.IsNullOrEmpty(sAdrNr) And String.IsNullOrEmpty(sKorrCount) Then
                        For i = 0 To ListCount(cmbAdr) - 1
                            If cmbAdr.Items(i).ToString = sAdrAdr Then
                                iIndexAdrMitKK = i
                                Exit For
                            End If
                        Next i
                    Else
                        ' Builds a search pattern such as "4711\tM1\t", which matches the entry "
                        ' 4711\tM1\t Name" exactly. An entry that matches only "4711\t" is
                        ' remembered as a fallback, and the last such entry wins.
                        sAOneOfMany = sAdrNr & vbTab & sKorrCount & vbTab
                        For i = 0 To ListCount(cmbAdr) - 1
                            sBeteiligter = cmbAdr.Items(i).ToString
                            If sBeteiligter.Contains(sAOneOfMany) Then ' Spender Adr.Nr und Korr.KK?
                                iIndexAdrMitKK = i
                                Exit For
                            ElseIf sBeteiligter.Contains(sAdrNr & vbTab) Then ' Spender Adr.Nr.
                                iIndexOnlyAdrr = i
                            End If
                        Next i
                    End If
                Else
                    If oXPTrace.RADebugFlag Then
                        oXPTrace.Monitor("zeige_AktDaten", "neue Akte")
                    End If
                    'Akte gelesen 
                    sBeteiligter = sAktnr
                    ' The number prefix is kept for cmbAdr.Tag; the code suffix of the file number
                    ' plays no part in building the list.
                    sAktnr = SepariereAktennummer(sAktnr)
                    sBeteiligter = sBeteiligter.Substring(sAktnr.Length, _
                                                          sBeteiligter.Length - sAktnr.Length)
                    ' aktuellen Inhalt löschen
                    LeereAdressComfo()
                    oAkte = AktenCtrl.Akte
                    If oXPTrace.RADebugFlag Then
                        oXPTrace.Monitor("zeige_AktDaten", "lies Beteiligte")
                    End If
                    Dim dicBeteiligte As New Dictionary(Of String, String)
                    clsAdrServices = New AdressenClass
                    For Each oBeteiligter In oAkte.colAktenbeteiligte
                        If Not oBeteiligter Is Nothing Then
                            With oBeteiligter
                                ' hier die aktuell vorhandenen Fixkürzel mitnehmen
                                Select Case oBeteiligter.lBeteiligtenArt
                                    Case RABeteiligtenArt.Mandant
                                        i = oBeteiligter.lRangfolge
                                        AddValue(clsAdrServices, dicBeteiligte, oBeteiligter.lAdressnummer, "M" & i)
                                    Case RABeteiligtenArt.Gegner, RABeteiligtenArt.Beteiligte1, RABeteiligtenArt.Beteiligter2, RABeteiligtenArt.Beteiligte_weitere
                                        AddValue(clsAdrServices, dicBeteiligte, oBeteiligter.lAdressnummer, Trim(oBeteiligter.sKennzeichen))
                                    Case RABeteiligtenArt.Gegner_Anwalt
                                        i = oBeteiligter.lRangfolge
                                        AddValue(clsAdrServices, dicBeteiligte, oBeteiligter.lAdressnummer, "g" & i)
                                    Case RABeteiligtenArt.Beteiligte1_Anwalt, RABeteiligtenArt.Beteiligte_RAW
                                        AddValue(clsAdrServices, dicBeteiligte, oBeteiligter.lAdressnummer, Trim(oBeteiligter.sKennzeichen))
                                    Case RABeteiligtenArt.ZweitAkte, RABeteiligtenArt.Drittakte, RABeteiligtenArt.Weitere_Akte
                                        AddValue(clsAdrServices, dicBeteiligte, oBeteiligter.lAdressnummer, Trim(oBeteiligter.sKennzeichen))
                                    Case RABeteiligtenArt.Gericht
                                        AddValue(clsAdrServices, dicBeteiligte, oBeteiligter.lAdressnummer, Trim(oBeteiligter.sKennzeichen))
                                    Case Else
                                        If oXPTrace.RADebugFlag Then
                                            oXPTrace.Monitor("zeige_AktDaten", "UNBEKANNTER BETEILIGTER", oBeteiligter.lBeteiligtenArt.ToString)
                                        End If
                                        AddValue(clsAdrServices, dicBeteiligte, oBeteiligter.lAdressnummer, Trim(oBeteiligter.sKennzeichen))
                                End Select
                            End With
                        End If
                    Next oBeteiligter
                    If oXPTrace.RADebugFlag Then
                        oXPTrace.Monitor("zeige_AktDaten", "fülle XPComfo")
                    End If
                    ' A dictionary, not the participant collection, drives the combo entries, so
                    ' duplicates already carry their "(n)" suffix.
                    For Each oKVP As KeyValuePair(Of String, String) In dicBeteiligte
                        sBeteiligter = oKVP.Key
                        j = sBeteiligter.IndexOf("|")
                        Dim sAdrA As String = sBeteiligter.Substring(0, j)
                        Dim sA As String = sBeteiligter.Substring(j + 1)
                        ' Display format: the number right-aligned to seven characters, a tab, the
                        ' code (possibly "M1(1)"), a tab, a space and the name. For example, 4711
                        ' shows as "   4711". TrenneUndUebernimmAdresseintrag later splits this
                        ' format back into number, code and index.
                        iPos = cmbAdr.Add(Microsoft.VisualBasic.Right(Space(7) & sAdrA, 7) & vbTab & sA & vbTab & " " & oKVP.Value)
                        ' An exact number and code match is taken directly. The first number-only
                        ' match is kept as the fallback.
                        If sAdrA = sAdrNr Then
                            If sA = sKorrCount Then
                                iIndexAdrMitKK = iPos
                            ElseIf iIndexOnlyAdrr = -1 Then
                                iIndexOnlyAdrr = iPos
                            End If
                        End If
                    Next
                    ' Record which file number this list belongs to, so the next call can reuse
                    ' the list instead of rebuilding it.
                    cmbAdr.Tag = sAktnr
                    Akte.Text = GibAktenKurzInfo(oAkte)
                    oAkte = Nothing
                End If

                iPos = -1

                ' Selection order: exact number and code, then number only. Failing both, the
                ' first entry is taken when nothing was requested, the search term is appended as
                ' free text, or an address number that is not among the participants is looked up
                ' and appended with an empty code.
                If (iIndexAdrMitKK <> -1) Then
                    iPos = iIndexAdrMitKK
                ElseIf (iIndexOnlyAdrr <> -1) Then
                    iPos = iIndexOnlyAdrr
                Else
                    If String.IsNullOrEmpty(sAdrNr) Then
                        If String.IsNullOrEmpty(sAdrAdr) Then
                            iPos = 0
                        Else
                            iPos = cmbAdr.Add(sAdrAdr)
                        End If
                    Else
                        If oXPTrace.RADebugFlag Then
                            oXPTrace.Monitor("zeige_AktDaten", "aktenfremde Adresse")
                        End If
                        ' The address service may not exist yet when the list was reused, so it is
                        ' created on demand.
                        If clsAdrServices Is Nothing Then clsAdrServices = New AdressenClass
                        clsAdrServices.GetAdresse(sAdrNr, oAdresse, "", "", True, False)
                        If Len(oAdresse.Nr) = 0 Then
                            sAdressDisplayed = "(nicht angelegt)"
                        Else
                            sAdressDisplayed = oAdresse.Nach_Vorname
                        End If
                        iPos = cmbAdr.Add(Microsoft.VisualBasic.Right(Space(7) & sAdrNr, 7) & vbTab & vbTab & sAdressDisplayed)
                    End If
                End If ' vorhandene Adresse suchen
                ' Skips the selection when the list is empty, because index 0 would not exist.
                If iPos <> -1 And ListCount(cmbAdr) > 0 Then
                    cmbAdr.SelectedIndex = iPos
                End If
            Else ' Fehler bei Aktennummer zusammenbauen
                LeereAdressComfo()
            End If
        Catch ex As Exception
            If oXPTrace.RADebugFlag(XPtraceSysDebug.SYSERROR) Then
                oXPTrace.Monitor("zeige_AktDaten", ex.Message)
            End If
            MsgBox(ex.Message, , "zeige_AktDaten")
        End Try
        If oXPTrace.RADebugFlag(XPtraceSysDebug.SYSRETURN) Then
            oXPTrace.Monitor("zeige_AktDaten")
        End If
    End Sub

    ''' <summary>
    ''' Shows the missing-number text unless the tag "V" marks the permission case, where the label
    ''' must stay empty. Any exception is ignored so validation can continue.
    ''' </summary>
    Private Sub ShowWhenAkteIsMissing()
        Try
            If Akte.Tag Is Nothing OrElse _
                Akte.Tag.ToString <> "V" Then
                Akte.Text = "Aktennummer fehlt"
            End If
        Catch ex As Exception
            ' do nothing
        End Try
    End Sub

    Private Sub anz_GotFocus(sender As Object, e As EventArgs) _
        Handles anz.GotFocus
        SelAll(anz)
    End Sub


    ''' <summary>
    ''' Loads the selected entry back into the form and makes it the edited entry (aktBrief). The
    ''' first call ever only counts and returns. If the file number differs, it is set with
    ''' sAkteLast "-" and validated, then letterhead, copies, texts and closing are restored.
    ''' Finally zeige_AktDaten selects the stored address and code.
    ''' </summary>
    Private Sub briefe_Click(sender As Object, e As EventArgs) _
        Handles briefe.Click
        If oXPTrace.RADebugFlag(XPtraceSysDebug.SYSEVENTS) Then
            oXPTrace.Monitor("briefe_Click")
        End If
        ' The first call only increments the counter. Briefe_fuellen makes that call while
        ' loading, so the list is shown but not loaded into the form.
        If iDrückenZahl < 1 Then
            iDrückenZahl += 1
            If oXPTrace.RADebugFlag(XPtraceSysDebug.SYSRETURN) Then
                oXPTrace.Monitor("briefe_Click", "und tschüss")
            End If
            Return
        Else
            If briefe.RowCount = 0 Then
                If oXPTrace.RADebugFlag(XPtraceSysDebug.SYSRETURN) Then
                    oXPTrace.Monitor("briefe_Click", "keine Tabelle")
                End If
                Return
            End If
            If briefe.CurrentRow Is Nothing Then
                If oXPTrace.RADebugFlag(XPtraceSysDebug.SYSRETURN) Then
                    oXPTrace.Monitor("briefe_Click", "no mark: ignore click")
                End If
                Return
            End If
            If oKBListe Is Nothing OrElse _
                oKBListe.Count = 0 Then
                If oXPTrace.RADebugFlag(XPtraceSysDebug.SYSRETURN) Then
                    oXPTrace.Monitor("briefe_Click", "Liste leer")
                End If
                Return
            End If
        End If
        Dim bKurzTxtAusAuswahl As Boolean
        Dim sAkteNr As String
        Dim sBestandTextBaustein As String
        Dim sBestandKurztext As String
        Dim oKurzbrief As KurzbriefData
        Dim iRowIndex As Integer
        ' Entries and rows share the same index, so the current row gives the list entry directly.
        iRowIndex = briefe.CurrentRow.Index
        If iRowIndex < oKBListe.Count Then
            If oXPTrace.RADebugFlag Then
                oXPTrace.Monitor("briefe_Click", "prüfe Daten")
            End If

            oKurzbrief = oKBListe(iRowIndex)
            sAkteNr = oKurzbrief.sAktennummer
            ' A different file number is set with sAkteLast "-". Validation then reloads the file
            ' and its participants without moving the focus away from the grid.
            If sAkteNr <> AktenCtrl.Aktennummer Then
                If oXPTrace.RADebugFlag Then
                    oXPTrace.Monitor("briefe_Click", "neue Akte")
                End If
                AktenCtrl.Aktennummer = sAkteNr
                sAkteLast = "-"
                AktenCtrl.Validate()
                RARuntime.Instance.RALetzte_Aktennummer_schreiben(sAkteNr)
            Else
                If oXPTrace.RADebugFlag Then
                    oXPTrace.Monitor("briefe_Click", "Akte bleibt")
                End If
            End If
            If IsStartprogWORD() Then
                SetIndexBkWW(oKurzbrief.iBriefkopfnummer)
            Else
                TextTKName.BriefKopfNummer = oKurzbrief.iBriefkopfnummer
            End If
            anz.Text = oKurzbrief.iAnzahl.ToString
            sBestandKurztext = oKurzbrief.sKurzbrieftext
            ' An empty short text selects the first combo item. Otherwise it is selected by its
            ' name after the last tab, and bKurzTxtAusAuswahl records whether that name was found.
            If sBestandKurztext.Length = 0 Then
                cmbOrg0.SelectedIndex = 0
                bKurzTxtAusAuswahl = True
            Else
                bKurzTxtAusAuswahl = (SetDisplayedComfoEntry(sBestandKurztext, cmbOrg0) <> -1)
            End If
            sBestandTextBaustein = oKurzbrief.sTextbaustein
            ' A short text not found in the combo is put in front of the text blocks as "*" plus
            ' the name, so it is not lost. For example, "textl7" with "*tb" shows "*textl7*tb" in
            ' xpTexte.
            If Not bKurzTxtAusAuswahl Then
                If sBestandKurztext.Length > 0 Then
                    sBestandKurztext = "*" & sBestandKurztext
                End If
                sBestandTextBaustein = sBestandKurztext & sBestandTextBaustein
            End If
            xpTexte.Text = sBestandTextBaustein
            txtUser.Text = oKurzbrief.sZusatztext
            ' The closing goes back to the first item when none is stored; a stored name that is
            ' not found leaves the selection as it was.
            sBestandKurztext = oKurzbrief.sGrussformeltext
            If sBestandKurztext.Length = 0 Then
                If cmbOrg1.Items.Count > 0 Then
                    cmbOrg1.SelectedIndex = 0
                End If
            Else
                SetDisplayedComfoEntry(sBestandKurztext, cmbOrg1)
            End If
            ' Called last, after AktenCtrl may have been revalidated, so the address list belongs
            ' to the entry's file.
            zeige_AktDaten(oKurzbrief.GetNrOrName, oKurzbrief.sKorrKuerzel)
        Else
            If oXPTrace.RADebugFlag(XPtraceSysDebug.SYSERROR) Then
                oXPTrace.Monitor("briefe_Click", "mehr Einträge als wie wo gibt")
            End If
        End If
        ' Set even when the row lay outside the list, so a later save overwrites that position.
        If Not briefe.CurrentRow Is Nothing Then
            aktBrief = briefe.CurrentRow.Index
        End If
        CType(XpsAbschluss1.Button(cmdLaden), Button).Enabled = True
        If oXPTrace.RADebugFlag(XPtraceSysDebug.SYSRETURN) Then
            oXPTrace.Monitor("briefe_Click")
        End If
    End Sub

    ''' <summary>
    ''' Enter behaves like a click on the row. Delete removes the current row from both list and
    ''' grid. Deleting the last entry deletes the file and clears mbListeChanged; any other deletion
    ''' marks the list for the next write.
    ''' </summary>
    Private Sub briefe_KeyDown(sender As Object, e As KeyEventArgs) _
        Handles briefe.KeyDown
        If e.Modifiers = Keys.None Then
            If e.KeyCode = Keys.Enter Then
                briefe_Click(sender, EventArgs.Empty)
            ElseIf e.KeyCode = Keys.Delete Then
                If oXPTrace.RADebugFlag Then
                    oXPTrace.Monitor("briefe_KeyDown", "Delete")
                End If
                ' A disabled toolbar delete button also blocks the Delete key, for example when
                ' the grid is empty.
                If Löschen IsNot Nothing AndAlso _
                   Löschen.Enabled = False Then
                    If oXPTrace.RADebugFlag Then
                        oXPTrace.Monitor("Delete", "Löschen nicht möglich")
                    End If
                    Return
                End If
                If briefe.CurrentRow Is Nothing Then
                    MsgBox("Keine Zeile zum Löschen ausgewählt!")
                    Return
                End If
                Dim lListJetzt As Integer = briefe.CurrentRow.Index
                If oXPTrace.RADebugFlag Then
                    oXPTrace.Monitor("Delete", "lösche Index " & lListJetzt.ToString)
                End If
                ' The list entry is removed before the grid row, using the same index, so the two
                ' stay aligned.
                oKBListe.RemoveAt(lListJetzt)

                ' With no entries left, the file is deleted at once instead of waiting for a
                ' write, because SchreibKBdatenInDatei writes nothing for an empty list.
                Dim bAlleGelöscht As Boolean = (oKBListe.Count = 0)
                If bAlleGelöscht Then
                    LoescheKBdatei()
                    briefe.Rows.Clear()
                    mbListeChanged = False
                Else
                    If oXPTrace.RADebugFlag Then
                        oXPTrace.Monitor("Delete", "Löschen + Speichern vormerken")
                    End If
                    mbListeChanged = True
                    briefe.Rows.Remove(briefe.CurrentRow)
                End If
                ' Inputs for a new entry are kept. If the deleted row was the one being edited,
                ' the form is cleared so it cannot be saved over a different position.
                If aktBrief = -1 Then
                    If oXPTrace.RADebugFlag Then
                        oXPTrace.Monitor("Delete", "Eingaben behalten")
                    End If
                Else
                    If oXPTrace.RADebugFlag Then
                        oXPTrace.Monitor("Delete", "Leersetzen Eingabemaske")
                    End If
                    aktBrief = -1
                    sAkteLast = String.Empty
                    AktenCtrl.Aktennummer = String.Empty
                    LeereAdressComfo()
                    txtUser.Text = String.Empty
                    Akte.Text = String.Empty
                    If IsStartprogWORD() Then
                        BKWord.Text = kbBriefKopf
                    Else
                        TextTKName.BriefKopfNummer = kbBriefKopf
                    End If
                    If Not IsStartprogTV() Then
                        anz.Text = "1"
                    Else
                        GetAnzahlAusdruckeFromINI() ' Letztes bzw. globales Verwenden
                    End If
                    If bAlleGelöscht Then
                        Erlaubnis(False) ' => OK!
                        FokusSetzen(AktenCtrl)
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Shows the warning requested by Erlaubnis once, when the address combo loses focus, then
    ''' clears the flag.
    ''' </summary>
    Private Sub cmbAdr_LostFocus(sender As Object, e As EventArgs) _
        Handles cmbAdr.LostFocus

        If bMeldung Then
            ZeigeRAMsgBox("Es wurden keine Akte bzw. Adresse für den Kurzbrief ausgewählt!", True, Me.Text)
            bMeldung = False
        End If

    End Sub

    ''' <summary>
    ''' Only enables OK; disabling is left to Erlaubnis and PruefeAufOK.
    ''' </summary>
    Private Sub cmbAdr_TextChanged(sender As Object, e As EventArgs) _
        Handles cmbAdr.TextChanged
        If Len(cmbAdr.Text) > 0 Then
            CType(XpsAbschluss1.Button(XPSAbschluss.btnIds.OK), Button).Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Checks only typed text (no item selected). A number from 1 to 9999999, which fits the
    ''' seven-character column, selects an existing entry with that number or is looked up and
    ''' appended; an unknown number is refused. Non-numeric text is appended as free text. Each Exit
    ''' Sub path skips the button update at the end.
    ''' </summary>
    Private Sub cmbAdr_Validating(sender As Object, e As System.ComponentModel.CancelEventArgs) _
        Handles cmbAdr.Validating

        Dim sAdrNrText As String
        Dim lAdrNr As Integer
        Dim lFind As Integer
        Dim i As Integer
        Dim oAdresse As Adresse = Nothing
        Try
            If cmbAdr.SelectedIndex = -1 Then
                sAdrNrText = cmbAdr.Text
                If IsNumeric(sAdrNrText) Then ' nur AdrNr eingegeben?

                    lFind = -1 ' nicht vorhanden

                    lAdrNr = CInt(Val(sAdrNrText))
                    ' Outside the allowed range, the text is cleared and the focus stays in the
                    ' combo (Cancel).
                    If lAdrNr < 1 Or lAdrNr > 9999999 Then
                        MsgBox("Adressnummer außerhalb des gültigen Bereichs.", vbExclamation)
                        cmbAdr.Text = String.Empty
                        e.Cancel = True
                        Exit Sub
                    Else
                        For i = 0 To ListCount(cmbAdr) - 1
                            ' The first seven characters hold the right-aligned number, so "
                            ' 4711" reads as 4711.
                            If lAdrNr = CInt(Val(Microsoft.VisualBasic.Left(cmbAdr.Items(i).ToString, 7))) Then
                                lFind = i
                                Exit For
                            End If
                        Next i
                    End If
                    ' A number already in the list is selected rather than added a second time.
                    If lFind > -1 And ListCount(cmbAdr) > 0 Then ' adr.NR gefunden!
                        cmbAdr.SelectedIndex = lFind
                    Else  ' Adressnummer eintragen
                        Dim oAdrServices As New AdressenClass
                        oAdrServices.GetAdresse(lAdrNr.ToString, oAdresse, "", "", True, False)
                        If Len(oAdresse.Nr) = 0 Then
                            MsgBox("Die Adresse " & sAdrNrText & " existiert nicht.", vbExclamation)
                            cmbAdr.Text = String.Empty
                            e.Cancel = True
                            Exit Sub
                        Else
                            If oXPTrace.RADebugFlag Then
                                oXPTrace.Monitor("cmbAdr_Validating", "Adresse anfügen1")
                            End If
                            cmbAdr.Add(Microsoft.VisualBasic.Right(Microsoft.VisualBasic.Space(7) & lAdrNr, 7) & vbTab & vbTab & oAdresse.Nach_Vorname)
                            cmbAdr.SelectedIndex = ListCount(cmbAdr) - 1
                        End If
                    End If
                Else ' not IsNumeric
                    ' Blank text is cleared and accepted without adding an entry.
                    If Len(Trim(sAdrNrText)) = 0 Then
                        cmbAdr.Text = String.Empty
                        Exit Sub
                    Else
                        If oXPTrace.RADebugFlag Then
                            oXPTrace.Monitor("cmbAdr_Validating", "Adresse anfügen2")
                        End If
                        cmbAdr.Add(sAdrNrText)
                        cmbAdr.SelectedIndex = ListCount(cmbAdr) - 1
                        Exit Sub
                    End If
                End If
            End If
            ' A validated address enables loading when IsStartprogTV is true. Erlaubnis(True) then
            ' enables the saving buttons; it returns early while the text is non-empty, so no
            ' warning is flagged.
            If IsStartprogTV() Then
                CType(XpsAbschluss1.Button(cmdLaden), Button).Enabled = True
            End If
            Erlaubnis(True)
        Catch ex As Exception
            MsgBox(ex.Message, vbExclamation, "cmbAdr_Validate - Fehler")
            If ListCount(cmbAdr) = -1 Then
                cmbAdr.Text = String.Empty
            End If
            e.Cancel = True
        End Try
    End Sub

    ''' <summary>
    ''' When focus leaves either text combo, the choice is stored in the INI. For the closing, the
    ''' part after the last tab is saved as KB/GrusTxt. For the short text, only the names "textl1"
    ''' to "textl99", in any case, are saved as KB/KurzTxt; other names show a message and clear the
    ''' combo.
    ''' </summary>
    Private Sub cmbOrg_Leave(sender As Object, e As EventArgs) _
        Handles cmbOrg0.Leave, cmbOrg1.Leave
        Dim sBestand As String
        Dim sTextbaustein As String
        ' The sender is compared by name, ignoring case, to tell the two combos apart.
        If CType(sender, XPComfo).Name.ToLower = cmbOrg1.Name.ToLower Then
            sBestand = cmbOrg1.Text
            If String.IsNullOrEmpty(sBestand) Then
                sTextbaustein = String.Empty
            Else
                sTextbaustein = Mid(sBestand, InStrRev(sBestand, vbTab) + 1)
            End If
            SetIniEntryFromFile("KB", "GrusTxt", sTextbaustein, TextIniPfad)
        Else
            sBestand = cmbOrg0.Text
            sTextbaustein = Mid(sBestand, InStrRev(sBestand, vbTab) + 1)
            If LCase(Microsoft.VisualBasic.Left(sTextbaustein, 5)) = "textl" Then
                Dim i As Integer = CInt(Val(Mid(sTextbaustein, 6)))
                ' Val returns 0 for a non-numeric tail, so "textlx" fails like "textl0".
                ' "textl100" fails the upper limit, and "textl12" is saved.
                If (i = 0) OrElse (i > 99) OrElse Not IsNumeric(Mid(sTextbaustein, 6)) Then
                    sBestand = "Ungültiger Kurzbrieftext: " & sTextbaustein & "." & vbCr & "Zulässig sind nur textl1 bis textl99."
                    ZeigeRAMsgBox(sBestand.Replace(vbCr, Space(1)), True, Me.Text)
                    cmbOrg0.Text = String.Empty
                Else
                    SetIniEntryFromFile("KB", "KurzTxt", sTextbaustein, TextIniPfad)
                End If
            Else
                ' Any non-empty text that does not start with "textl" is rejected; an empty combo
                ' is left alone.
                If Len(sBestand) > 0 Then
                    sBestand = "Ungültiger Kurzbrieftext: " & sTextbaustein & "." & vbCr & "Bitte überprüfen Sie Ihre Maske textl.msk."
                    ZeigeRAMsgBox(sBestand.Replace(vbCr, Space(1)), True, Me.Text)
                    cmbOrg0.Text = String.Empty
                End If
            End If
        End If
    End Sub

#End Region

#Region "E-Akte"
    ''' <summary>
    ''' In paperless mode the e-file option is the closing bar's own checkbox. Otherwise it is the
    ''' separate chkEAkte box. These helpers route each access to the right control.
    ''' </summary>
    Private Sub EAkteSetVisible()
        If mbPapierlosesBuero Then
            XpsAbschluss1.CheckBoxEAkteVisible = True
        Else
            chkEAkte.Visible = True
        End If
    End Sub

    ''' <summary>
    ''' In paperless mode this switches the bar checkbox's visibility, because that is the property
    ''' the bar offers here.
    ''' </summary>
    Private Sub EAkteSetEnabled(ByVal bValue As Boolean)
        If mbPapierlosesBuero Then
            XpsAbschluss1.CheckBoxEAkteVisible = bValue
        Else
            chkEAkte.Enabled = bValue
        End If
    End Sub

    ''' <summary>
    ''' Reads the checkbox that EAkteSetValue writes, so the OK handler sees the same state.
    ''' </summary>
    Private Function EAkteGetChecked() As Boolean
        If mbPapierlosesBuero Then
            EAkteGetChecked = XpsAbschluss1.CheckBoxEAkteChecked
        Else
            EAkteGetChecked = chkEAkte.Checked
        End If
    End Function

    Private Sub EAkteSetValue(ByVal bValue As Boolean)
        If mbPapierlosesBuero Then
            XpsAbschluss1.CheckBoxEAkteChecked = bValue
        Else
            chkEAkte.Checked = bValue
        End If
    End Sub

    ''' <summary>
    ''' The path in setting 264 counts as configured when it contains ":" or starts with two
    ''' backslashes. For example, "D:\data" and "\\server\data" return True, while a bare name or an
    ''' empty value returns False.
    ''' </summary>
    Private Function UseEAkte() As Boolean
        Dim bResult As Boolean = False
        Dim sPfad As String = RARuntime.Instance.RADat(264)
        If Len(sPfad) <> 0 Then
            If InStr(sPfad, ":") <> 0 Then
                bResult = True
            ElseIf Microsoft.VisualBasic.Left(sPfad, 2) = "\\" Then
                bResult = True
            End If
        End If
        Return bResult
    End Function
#End Region


#Region "Init"
    Public Event CenterForm(ByVal sender As Object, ByVal e As CenterFormEventArgs)

    ''' <summary>
    ''' Runs the form setup once, on the first Shown event. Later events only log and jump to the
    ''' final validation. Outside list mode, the copy field, grid and frame are hidden and the save
    ''' option is preselected. In list mode, the copy count and delete button are set and the e-file
    ''' checkbox is initialised.
    ''' </summary>
    Private Sub frmXPKurzbriefe_Activated(sender As Object, _
                                          e As EventArgs) _
                                          Handles MyBase.Shown
        Try
            ' A repeated first Shown is only logged; the setup is not run again.
            If bAngezeigt Then
                If oXPTrace.RADebugFlag(XPtraceSysDebug.SYSERROR) Then
                    oXPTrace.Monitor("frmKurzbrief_Shown", "mehrfach erstmalig angezeigt")
                End If
                GoTo goon
            Else
                If oXPTrace.RADebugFlag(XPtraceSysDebug.SYSEVENTS) Then
                    oXPTrace.Monitor("frmKurzbrief_Shown")
                End If
                bAngezeigt = True
                BringToFront()
                LeereAdressComfo()
                txtUser.Text = String.Empty
                ' Outside list mode only a single letter is handled, so the list controls are
                ' hidden and disabled. optEnde starts checked, which selects the save path on OK.
                If Not IsStartprogTV() Then
                    anz.Text = "1"
                    anz.Visible = False
                    anz.Enabled = False
                    Label6.Visible = False
                    briefe.Visible = False
                    briefe.Enabled = False
                    XpFrame1.Visible = False
                    XpFrame1.Enabled = False
                    optEnde.Text = Replace(optEnde.Text, "fe", "f")
                    optEnde.Checked = True
                Else
                    GetAnzahlAusdruckeFromINI()
                    SetLoeschenEnabledByCircumstance()

                    optEnde.Visible = False
                    optEnde.Checked = False

                    ' The hidden save option leaves its place free, so the e-file checkbox moves
                    ' there.
                    chkEAkte.Top = optEnde.Top
                    ' Load sets the two-character markers "dp" and "nb" when the e-file option is
                    ' unavailable, so the length test skips this setup in those cases.
                    If chkEAkte.Text.Length > 2 Then
                        ' The e-file box starts checked when the marker from setting 607 is set or
                        ' setting 601 lacks "H", and unchecked otherwise. It is enabled only when
                        ' an e-file path or that marker exists.
                        If UseEAkte() Or mbELOstattEAkte Then
                            If mbELOstattEAkte Or _
                                Not RARuntime.Instance.RADat(601).Contains("H") Then 'nicht hidden?
                                EAkteSetValue(True)
                            Else
                                EAkteSetValue(False)
                            End If
                            EAkteSetEnabled(True)
                        Else
                            EAkteSetValue(False)
                            EAkteSetEnabled(False)
                        End If
                        EAkteSetVisible()
                    End If
                    Erlaubnis()
                End If
                AppActivate(Me.Text)
                BringToFront()
                If AktenCtrl.Enabled Then AktenCtrl.Focus()
            End If
        Catch ex As Exception
            If oXPTrace.RADebugFlag(XPtraceSysDebug.SYSERROR) Then
                oXPTrace.Monitor("frmKurzbrief_Shown", "Fehler", String.Empty, ex.Message, ex.StackTrace)
            End If
        End Try
' Reached on every Shown, including repeats, so the file number is always validated and the focus
' ends in the file field when possible.
goon:
        AktenCtrl.Validate()
        If AktenCtrl.CanFocus AndAlso AktenCtrl.Enabled Then
            AktenCtrl.Focus()
        End If
        If oXPTrace.RADebugFlag(XPtraceSysDebug.SYSRETURN) Then
            oXPTrace.Monitor("frmKurzbrief_Shown")
        End If
    End Sub
    ''' <summary>
    ''' Deleting is allowed only when the grid has rows and IsRMMobilBox is false. A button that was
    ''' never created is only logged.
    ''' </summary>
    Private Sub SetLoeschenEnabledByCircumstance()
        If Löschen IsNot Nothing Then
            Löschen.Enabled = (briefe.RowCount > 0) AndAlso Not IsRMMobilBox()
        Else
            If oXPTrace.RADebugFlag Then
                oXPTrace.Monitor("SetLoeschenEnabled", "TSB is NOTHING")
            End If
        End If
    End Sub


    ''' <summary>
    ''' Prepares state that the first Shown and Timer1's first tick rely on. It reads the e-file
    ''' settings, builds the temp-file path, sets bAbbruch, adds the list-mode buttons and delete
    ''' tool, sets the checkbox markers and selects the help topic. Any exception shows a message
    ''' and the form still opens.
    ''' </summary>
    Private Sub frmXPKurzbriefe_Load(sender As Object, _
                                     e As EventArgs) _
                                     Handles MyBase.Load
        ' lade, bedarfsweise initialisiere Texte und Textbausteine 
        ' sowie Briefköpfe.
        Try
            If oXPTrace.RADebugFlag(XPtraceSysDebug.SYSEVENTS) Then
                oXPTrace.Monitor("frmKurzbrief_Load")
            End If
            Akte.UseMnemonic = False
            ' A marker string in setting 607 switches the e-file option to an alternative store
            ' and renames the checkbox.
            mbELOstattEAkte = (RARuntime.Instance.RADat(607).Contains("ELO"))
            If mbELOstattEAkte Then
                chkEAkte.Text = "&Speichern in ELO"
            End If
            mbPapierlosesBuero = Helper.AufParameterAktiv(283, 0)
            Dim oRARun = RARuntime.Instance
            ' Pool path, "ttkb-", the user number and ".tmp". Without an existing ".tmp" file the
            ' ".txt" name is used, so each user keeps a separate list.
            sTTKBfile = oRARun.RAAddBackSlash(oRARun.RAPlatz.sPoolPath) & "ttkb-" & oRARun.RABenutzer.lNummer.ToString & ".tmp"
            If oRARun.RAFileExist(sTTKBfile) = 0 Then
                sTTKBfile = sTTKBfile.Replace(".tmp", ".txt")
            End If
            oRARun = Nothing
            WriteHwndForm(Me.Handle, "HWnd")
            ' Set True here so that any close before a closing button runs leaves sSystem empty.
            bAbbruch = True
            ' Interval 1 is both the delay and the marker that Timer1_Tick checks, so the deferred
            ' setup runs once, after the form is created.
            Timer1.Interval = 1
            Timer1.Start()

            If Helper.KeineEAkteImDatenpool(False) Then
                Akte.Left = AktenCtrl.Left + AktenCtrl.Width + 5
            End If

            Cursor = Cursors.Default

            ' Only list mode gets the Load, Next and follow-up buttons. Their ids are kept in
            ' cmdLaden and cmdNext for the enable logic.
            If IsStartprogTV() Then
                Dim iId As Integer
                Dim iBtnType As XPButton.BtnStdType
                If StartProg = "32TV" Or (StartProg = "Extern" And Not RARuntime.Instance.RADat(173).Contains("B")) Then
                    'neues Icon anzeigen und belegen
                    iBtnType = XPButton.BtnStdType.EntwurfLaden
                Else
                    iBtnType = XPButton.BtnStdType.EntwurfLaden
                End If
                iId = XpsAbschluss1.Add(iBtnType, True, False, Nothing, "Kurzbrief laden", AddressOf Me.cmdLadenButton_Click)
                cmdLaden = CType(iId, XPSAbschluss.btnIds)

                iId = XpsAbschluss1.Add(XPButton.BtnStdType.PfeilGruen_rechts, True, False, Nothing, "Speichern und nächsten Kurzbrief erfassen", AddressOf Me.cmdNextButton_Click)
                cmdNext = CType(iId, XPSAbschluss.btnIds)

                iId = XpsAbschluss1.Add(XPButton.BtnStdType.WVEinlesen, True, True, "&WV", "Wiedervorlage eintragen", AddressOf Me.cmdWVButton_Click)

                ' Löschen keeps the created control so SetLoeschenEnabledByCircumstance and
                ' DisableLoeschen can switch it; the style depends on the caller and on parameter
                ' 60079.
                If StartProg = "Extern" Then
                    Löschen = CType(XpToolBar1.AddToolCtrl(XPToolBar.TBControlTyp.tbtButton, XPButton.BtnStdType.Papierkorb, AddressOf Löschen_Click), ToolStripButton)
                    XpToolBar1.AddTool(XPToolBar.TBControlTyp.tbtButton, "Löschen", XPButton.BtnStdType.Papierkorb, AddressOf Löschen_Click)

                ElseIf AufParameterAktiv(60079, 0) Then

                    Löschen = CType(XpToolBar1.AddToolCtrl(XPToolBar.TBControlTyp.tbtButton, "&Löschen", XPButton.BtnStdType.Papierkorb, My.Resources.papierkorb32x32_Image, AddressOf Löschen_Click), ToolStripButton)
                Else
                    Löschen = CType(XpToolBar1.AddToolCtrl(XPToolBar.TBControlTyp.tbtButton, "&Löschen", AddressOf Löschen_Click), ToolStripButton)
                End If
            End If

            ' The hidden checkbox gets a short marker text: "dp" or "nb" for no e-file, and "plb"
            ' for paperless mode. The Shown handler reads its length to decide whether to set up
            ' the e-file option.
            If KeineEAkteImDatenpool(False) Then
                chkEAkte.Visible = False
                chkEAkte.Text = "dp"
            ElseIf IsNebenbenutzerOhneSchreibrecht() Then
                chkEAkte.Visible = False
                chkEAkte.Text = "nb"
            ElseIf mbPapierlosesBuero And Not mbELOstattEAkte Then
                XpsAbschluss1.CheckBoxEAkteVisible = True
                XpsAbschluss1.CheckBoxDruckenVisible = True
                XpsAbschluss1.CheckBoxDruckenChecked = True
                XpsAbschluss1.ButtonOKType = XPSAbschluss.BtnStdOKType.DruckerGruen
                chkEAkte.Visible = False
                chkEAkte.Text = "plb"
            End If

            Dim sHelpPath As String = RARuntime.Instance.RAAddBackSlash(RARuntime.Instance.RAPlatz.sHelpPath)
            If StartProg = "32TV" Then
                If oXPTrace.RADebugFlag(XPtraceSysDebug.SYSERROR) Then
                    oXPTrace.Monitor("frmKurzbrief_Load", "Modus 32TV not supported")
                End If
            ElseIf Not IsStartprogTV() Then
                ' Outside list mode, the file number comes from KBAkte and its participants are
                ' listed at once.
                AktenCtrl.Aktennummer = KBAkte
                RaHelpProvider1.SetHelpKeyword(Me, "440")
                RaHelpProvider1.HelpNamespace = sHelpPath & "e-akte.chm"
                zeige_AktDaten(String.Empty, _
                               String.Empty)
            ElseIf StartProg = "2000" Then
                Me.Icon = GetActualIconWord(False)
                RaHelpProvider1.SetHelpKeyword(Me, "511")
                RaHelpProvider1.HelpNamespace = sHelpPath & "hd-wnprn.chm"
            End If
            RaHelpProvider1.SetHelpNavigator(Me, HelpNavigator.TopicId)
            RaHelpProvider1.SetShowHelp(Me, True)
            ' Parameter 60079 drops the frame caption and sizes the text-block button to the
            ' height of the text field.
            If Helper.AufParameterAktiv(60079, 0) Then
                XpFrame0.Text = ""
                xpBtnTexte.Size = New Size(xpTexte.Height + 4, xpTexte.Height - 10)
                xpBtnTexte.Location = New Point(xpBtnTexte.Location.X - 5, xpBtnTexte.Location.Y)
            End If
        Catch ex As Exception
            If oXPTrace.RADebugFlag(XPtraceSysDebug.SYSERROR) Then
                oXPTrace.Monitor("frmKurzbrief_Load", "Fehler", String.Empty, ex.Message, ex.StackTrace)
            End If
            MsgBox("Fehler beim Laden der Kurzbriefmaske:" & vbCr & _
                   Err.Description & " (" & Trim(Str(Err.Number)) & ")")
        End Try
        If oXPTrace.RADebugFlag(XPtraceSysDebug.SYSRETURN) Then
            oXPTrace.Monitor("frmKurzbrief_Load")
        End If
    End Sub

#End Region

#Region "Hauptverarbeitung"

    ''' <summary>
    ''' Next follows the save option's enabled state and is always disabled when IsRMMobilBox is
    ''' true; cmdNext of Nothing means the button does not exist. When saving is selected and no
    ''' Next button exists, paperless mode hides its e-file and print checkboxes, because nothing is
    ''' printed.
    ''' </summary>
    Private Sub optEnde_Click(sender As Object, e As EventArgs) _
        Handles optEnde.Click
        If cmdNext <> Nothing Then
            If IsRMMobilBox() Then
                CType(XpsAbschluss1.Button(cmdNext), Button).Enabled = False
            Else
                CType(XpsAbschluss1.Button(cmdNext), Button).Enabled = optEnde.Enabled
            End If
        End If
        ' Both branches set the plain OK button type when not in paperless mode; only the
        ' paperless checkboxes differ.
        If IsKurzbriefeSpeichern() AndAlso cmdNext = Nothing Then
            If mbPapierlosesBuero Then
                XpsAbschluss1.CheckBoxEAkteVisible = False
                XpsAbschluss1.CheckBoxDruckenVisible = False
            Else
                XpsAbschluss1.ButtonOKType = XPSAbschluss.BtnStdOKType.Okay
            End If
        Else
            If mbPapierlosesBuero Then
                XpsAbschluss1.CheckBoxEAkteVisible = True
                XpsAbschluss1.CheckBoxDruckenVisible = True
            Else
                XpsAbschluss1.ButtonOKType = XPSAbschluss.BtnStdOKType.Okay
            End If
        End If
    End Sub

    ''' <summary>
    ''' True selects the save path in the OK handler; False selects printing through Compose.
    ''' </summary>
    Private Function IsKurzbriefeSpeichern() As Boolean
        Return optEnde.Checked
    End Function

    ''' <summary>
    ''' Returns True when the file was deleted or did not exist, and False only when the delete
    ''' throws. SchreibKBdatenInDatei writes only after a True result.
    ''' </summary>
    Private Function LoescheKBdatei() As Boolean
        LoescheKBdatei = True
        Try
            If oXPTrace.RADebugFlag(XPtraceSysDebug.SYSEVENTS) Then
                oXPTrace.Monitor("LoescheKBdatei")
            End If
            ' The existence check turns a missing file into a quiet success.
            If RARuntime.Instance.RAFileExist(sTTKBfile) Then
                System.IO.File.Delete(sTTKBfile)

            Else
                If oXPTrace.RADebugFlag Then
                    oXPTrace.Monitor("LoescheKBdatei", "Datei nicht da")
                End If
            End If
        Catch ex As Exception
            LoescheKBdatei = False
            If oXPTrace.RADebugFlag(XPtraceSysDebug.SYSERROR) Then
                oXPTrace.Monitor("LoescheKBdatei", "Delete", ex.Message)
            End If
        End Try
        If oXPTrace.RADebugFlag(XPtraceSysDebug.SYSRETURN) Then
            oXPTrace.Monitor("LoescheKBdatei", LoescheKBdatei.ToString)
        End If
    End Function

    ''' <summary>
    ''' Writes oKBListe to the temp file only when mbListeChanged is set, then clears the flag. An
    ''' empty list writes nothing. Each record is OutputFileEntry followed by Chr(254); for two
    ''' entries the text is rec1, Chr(254), rec2, Chr(254).
    ''' </summary>
    Private Function SchreibKBdatenInDatei() As Boolean
        If mbListeChanged Then
            ' Every record ends with the terminator, so splitting leaves an empty last part, which
            ' FuelleListe skips.
            Dim EndeKennung As String = Chr(254)
            If oKBListe.Count > 0 Then
                If LoescheKBdatei() Then
                    Dim sOutput As String = String.Empty
                    For Each oKurzbrief As KurzbriefData In oKBListe
                        sOutput &= oKurzbrief.OutputFileEntry & EndeKennung
                    Next
                    ' Writes a fresh file; the append flag deletes and re-creates it.
                    SchreibKBdatei(sOutput, True)
                End If
            Else
                If oXPTrace.RADebugFlag Then
                    oXPTrace.Monitor("SchreibKBdatenInDatei", "Liste leer")
                End If
            End If
            ' Cleared even when the list is empty, so the empty state is not processed again.
            mbListeChanged = False
        Else
            If oXPTrace.RADebugFlag Then
                oXPTrace.Monitor("SchreibKBdatenInDatei", "keine Änderungen")
            End If
        End If
    End Function

    ''' <summary>
    ''' Finds the first item whose text after the last tab equals sSearch, ignoring case, and
    ''' returns its index or -1. With bOnlyGetValue set, the selection is left alone, which lets
    ''' Compose read the index without changing the form.
    ''' </summary>
    Private Function SetDisplayedComfoEntry(ByVal sSearch As String, _
                                            ByRef oComfo As XPComfo, _
                                            Optional ByVal bOnlyGetValue As Boolean = False) As Integer
        SetDisplayedComfoEntry = -1
        Dim sEintrag As String
        ' Both sides are lower-cased, so "TEXTL1" matches an item ending in "\ttextl1".
        sSearch = sSearch.ToLower
        For invI As Integer = 0 To oComfo.Items.Count - 1
            sEintrag = oComfo.Items(invI).ToString.ToLower
            If sSearch = Mid(sEintrag, InStrRev(sEintrag, vbTab) + 1) Then
                If Not bOnlyGetValue Then
                    oComfo.SelectedIndex = invI
                End If
                SetDisplayedComfoEntry = invI
                Exit For
            End If
        Next
    End Function

    ''' <summary>
    ''' Finishes the setup after the form exists. The letterhead control is set up for the start
    ''' program, the short text and closing are preselected from the caller's defaults, and in list
    ''' mode the stored entries are loaded. Any other interval is only logged.
    ''' </summary>
    Private Sub Timer1_Tick(sender As Object, e As EventArgs) _
        Handles Timer1.Tick
        Dim sDaten As String
        ' The interval doubles as the state, so only the first tick runs the setup.
        Select Case Timer1.Interval
            Case 1
                ' Stopped at once, so the tick cannot repeat while DoEvents processes messages
                ' below.
                Timer1.Stop()
                If oXPTrace.RADebugFlag(XPtraceSysDebug.SYSEVENTS) Then
                    oXPTrace.Monitor("Timer1_Tick", "1")
                End If
                briefe.Rows.Clear()
                System.Windows.Forms.Application.DoEvents()
                DisableLoeschen()
                ' A default letterhead of 0 becomes 1, so the letterhead controls always have a
                ' number to select.
                If kbBriefKopf = 0 Then
                    kbBriefKopf = 1
                End If
                ' "32TV" and the single-letter modes use TextTKName. The remaining list modes use
                ' BKWord filled by LoadBriefKopfNr, which falls back to the default number alone
                ' when loading fails.
                If StartProg = "32TV" Then
                    TextTKName.AnzeigeModus = BKList.ENUM_ANZEIGEMODUS.ENUM_ANZEIGEMODUS_BRIEFKÖPFE
                    TextTKName.Prg = 1
                    TextTKName.BeiAnzeigeBriefkoepfe = BKList.ENUM_BKMODUS.ENUM_BKMODUS_1
                    TextTKName.BriefKopfNummer = kbBriefKopf
                    If cmbOrg0.Text = String.Empty Then
                        cmbOrg0.SelectedIndex = 0
                    End If
                ElseIf Not IsStartprogTV() Then
                    TextTKName.AnzeigeModus = BKList.ENUM_ANZEIGEMODUS.ENUM_ANZEIGEMODUS_BRIEFKÖPFE
                    TextTKName.Prg = 0
                    TextTKName.BeiAnzeigeBriefkoepfe = BKList.ENUM_BKMODUS.ENUM_BKMODUS_1
                    TextTKName.BriefKopfNummer = kbBriefKopf
                Else
                    TextTKName.Visible = False
                    TextTKName.Enabled = False
                    BKWord.Visible = True
                    BKWord.Enabled = True
                    If Not LoadBriefKopfNr(BKWord) Then
                        If kbBriefKopf > 0 Then
                            BKWord.Add(CStr(kbBriefKopf))
                        End If
                    End If
                    SetIndexBkWW(kbBriefKopf)
                End If
                ' The short text is preselected by name: the caller's text, or "textl" plus its
                ' number, for example "textl3". This happens only when the combo is still empty.
                If Len(xKurzText) > 0 Then
                    sDaten = LCase(xKurzText)
                Else
                    sDaten = "textl" & xKurzTxtNr
                End If
                If cmbOrg0.Text.Length = 0 Then
                    SetDisplayedComfoEntry(sDaten, cmbOrg0)
                End If
                ' The closing combo is preselected only when it is empty and has items.
                If cmbOrg1.Text.Length = 0 Then
                    If cmbOrg1.Items.Count > 0 Then
                        If Len(xGrusText) > 0 Then
                            sDaten = LCase(xGrusText)
                        Else
                            sDaten = "texts" & xGrusTxtNr
                        End If
                        ' The first item is selected before the search, so an unknown name leaves
                        ' item 0 instead of an empty closing.
                        cmbOrg1.SelectedIndex = 0
                        SetDisplayedComfoEntry(sDaten, cmbOrg1)
                    End If
                End If
                ' Start with a new entry, so the first save appends.
                aktBrief = -1

                ' Only list mode has a stored list to show.
                If IsStartprogTV() Then
                    Briefe_fuellen()
                End If
                If oXPTrace.RADebugFlag(XPtraceSysDebug.SYSRETURN) Then
                    oXPTrace.Monitor("Timer1_Tick", "1")
                End If
            Case 50
                If oXPTrace.RADebugFlag(XPtraceSysDebug.SYSERROR) Then
                    oXPTrace.Monitor("Timer1_Tick", "Interval 50 ungültig!")
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Replaces oKBListe with the records parsed from the file content and returns their number.
    ''' Content without Chr(254) yields an empty list. Records that InputFileEntry rejects are
    ''' skipped and only logged.
    ''' </summary>
    Private Function FuelleListe(ByVal sDateiinhalt As String) As Integer
        If oXPTrace.RADebugFlag(XPtraceSysDebug.SYSEVENTS) Then
            oXPTrace.Monitor("FuelleListe", sDateiinhalt.Length.ToString)
        End If
        Dim sArr() As String
        Dim oAktRt As clsAktenroutinen
        Dim oKurzbrief As KurzbriefData

        ' A new list is created even for bad data, so callers never see stale entries.
        oKBListe = New List(Of KurzbriefData)
        If sDateiinhalt.Contains(Chr(254)) Then
            sArr = Split(sDateiinhalt, Chr(254))
            ' One clsAktenroutinen with record locking turned off serves every record. It is
            ' created only when parameter 20365 is off, matching the reader choice in
            ' InputFileEntry.
            If Not Helper.AufParameterAktiv(20365, 0) Then
                oAktRt = New clsAktenroutinen
                oAktRt.AktenDLL_KeinenDatensatzLock = True
            Else
                oAktRt = Nothing
            End If
            ' Stops before the last part, which is the empty text after the final terminator.
            For i As Integer = 0 To UBound(sArr) - 1
                oKurzbrief = New KurzbriefData()
                If oKurzbrief.InputFileEntry(sArr(i), oAktRt) Then
                    oKBListe.Add(oKurzbrief)
                Else
                    If oXPTrace.RADebugFlag(XPtraceSysDebug.SYSERROR) Then
                        oXPTrace.Monitor("FuelleListe", "ungültiger Datensatz")
                    End If
                End If
            Next i
            oAktRt = Nothing
        Else
            If oXPTrace.RADebugFlag(XPtraceSysDebug.SYSERROR) Then
                oXPTrace.Monitor("FuelleListe", "bad data")
            End If
        End If
        If oXPTrace.RADebugFlag(XPtraceSysDebug.SYSRETURN) Then
            oXPTrace.Monitor("FuelleListe", oKBListe.Count.ToString)
        End If
        Return oKBListe.Count
    End Function

    Private Sub DisableLoeschen()
        If Löschen IsNot Nothing Then
            Löschen.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds oKBListe and the grid from the temp file. It then selects row 0 and calls
    ''' briefe_Click, which only counts on its first call, and clears the selection. aktBrief is
    ''' reset so the next save creates a new entry.
    ''' </summary>
    Private Sub Briefe_fuellen()
        If oXPTrace.RADebugFlag(XPtraceSysDebug.SYSEVENTS) Then
            oXPTrace.Monitor("Briefe_fuellen")
        End If
        Dim sDateiinhalt As String = LiesKBdatei("Briefe_fuellen") ' Lies vorhandene Einträge
        Dim iZeilenZahl As Integer
        ' An empty or missing file leaves the grid as it was and skips parsing.
        If Not String.IsNullOrEmpty(sDateiinhalt) Then

            briefe.Rows.Clear()
            DisableLoeschen()
            iZeilenZahl = FuelleListe(sDateiinhalt)
            If iZeilenZahl > 0 Then
                Dim sEntry As String
                LeereAdressComfo()

                For Each oKurzbrief As KurzbriefData In oKBListe
                    With oKurzbrief
                        ' Column 0 shows number, code and any index, for example "12/24M1(2)".
                        sEntry = .sAktennummer & .sKorrKuerzel
                        If .iIndex > 0 Then
                            sEntry &= "(" & .iIndex.ToString & ")"
                        End If
                        briefe.RowCount = briefe.RowCount + 1
                        With briefe.Rows(briefe.RowCount - 1)

                            .Cells(0).Value = sEntry
                            BreiteAnpassenAkte()

                            .Cells(1).Value = oKurzbrief.GetNrOrName
                            .Cells(2).Value = oKurzbrief.sAkteninfos
                        End With ' neue briefe-Zeile
                    End With ' oKurzbrief
                Next
                BreitenAnpassenAlle()
            End If

        End If
        ' Re-enables deleting only if rows were added.
        SetLoeschenEnabledByCircumstance()
        If iZeilenZahl > 0 Then
            briefe.CurrentCell = briefe.Rows(0).Cells(0)
        End If
        If briefe.CurrentRow IsNot Nothing Then
            briefe.CurrentRow.Selected = True
        End If
        ' This call is the one that briefe_Click's counter absorbs when it is the first call.
        briefe_Click(briefe, EventArgs.Empty)
        briefe.ClearSelection()

        ' Loading leaves no entry marked as edited, so the next save appends.
        aktBrief = -1

        If oXPTrace.RADebugFlag(XPtraceSysDebug.SYSRETURN) Then
            oXPTrace.Monitor("Briefe_fuellen")
        End If
    End Sub


    ''' <summary>
    ''' Creates the trace object before anything can log. On a 144-DPI screen with parameter 60023
    ''' active, the form is scaled by 1.35: the frame fonts grow by 3.25 points, the toolbar font
    ''' shrinks by one point, and several widths and positions are set to fixed values.
    ''' </summary>
    Public Sub New(Optional ByVal sAufrufInstanz As String = Nothing)
        ' Dieser Aufruf ist erforderlich.
        InitializeComponent()
        ' Fügen Sie alle Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
        If sAufrufInstanz IsNot Nothing Then
            sAufrufer = sAufrufInstanz
        End If
        ' Created before any other step here, because every method checks its debug flags.
        oXPTrace = New XPTrace(Me.Name, XPtraceAssemblyDebug.RaiKurzBrief)
        If oXPTrace.RADebugFlag(XPtraceSysDebug.SYSEVENTS) Then
            oXPTrace.Monitor("New", sAufrufer)
        End If

        BackColor = Color.White
        XpFrame0.BackColor = Color.Transparent
        XpFrame1.Style = XPFameStyle.Rechteckig

        If IsRMMobilBox() Then
            XpToolBar1.Button(galvolin.ui.BtnIds.btnAendern).Visible = False
        End If

        xpBtnTexte.FlatStyle = FlatStyle.System

        Dim dpi As Single
        dpi = Me.CreateGraphics().DpiX
        ' Both conditions must hold; other DPI values keep the designer layout.
        If dpi = 144 And Helper.AufParameterAktiv(60023, 0) Then

            Dim oSizeF As New SizeF(1.35, 1.35)
            Me.Scale(oSizeF)

            Dim oCtrls() As Control = New Control() {XpFrame0, XpFrame1}
            For Each oCtrl As Control In oCtrls
                oCtrl.Font = New Font(oCtrl.Font.Name, oCtrl.Font.Size + 3.25F, oCtrl.Font.Style)
            Next

            Dim oCtrlsSmaller() As Control = New Control() {XpToolBar1}
            For Each oCtrl As Control In oCtrlsSmaller
                oCtrl.Font = New Font(oCtrl.Font.Name, oCtrl.Font.Size - 1, oCtrl.Font.Style)
            Next

            briefe.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
            briefe.AutoSizeRowsMode = DataGridViewAutoSizeRowsMode.AllCells

            xpBtnTexte.Style = XPButton.BtnStyle.Toolbar

            xpBtnTexte.Location = New Point(xpTexte.Width + 15, xpBtnTexte.Location.Y)
            XpFrame1.Width = XpFrame0.Width

            XpFrame0.Location = New Point(XpFrame0.Location.X + 7, XpFrame0.Location.Y)
            XpFrame1.Location = New Point(XpFrame1.Location.X + 7, XpFrame1.Location.Y)

            cmbOrg0.Width = 344
            cmbOrg1.Width = 344
            xpTexte.Width = 297
            txtUser.Width = txtUser.Width + 15
            chkEAkte.Location = New Point(chkEAkte.Location.X - 7, chkEAkte.Location.Y)

        End If

    End Sub

    ''' <summary>
    ''' On Enter in an empty extra-text box, the focus moves on with a Tab and the key is swallowed.
    ''' A non-empty text keeps its Enter.
    ''' </summary>
    Private Sub txtUser_KeyPress(sender As Object, e As KeyPressEventArgs)
        If e.KeyChar = Chr(Keys.Enter) Then
            If Len(txtUser.Text) = 0 Then
                API_SendKeysTab()
                e.Handled = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' True for every start program except "AB", "GT" and "WV", including "32TV" and "Extern". This
    ''' is the list mode with grid, temp file and Load and Next buttons.
    ''' </summary>
    Private Function IsStartprogTV() As Boolean
        Return (StartProg <> "AB" And _
                StartProg <> "GT" And _
                StartProg <> "WV")
    End Function
    ''' <summary>
    ''' False for "32TV", "WV", "AB" and "GT", so it is true exactly when IsStartprogTV is true and
    ''' StartProg is not "32TV". It chooses BKWord over TextTKName for the letterhead.
    ''' </summary>
    Private Function IsStartprogWORD() As Boolean
        Select Case StartProg
            Case "32TV", "WV", "AB", "GT"
                Return False
            Case Else
                Return True
        End Select
    End Function
    ''' <summary>
    ''' Appends result records to sResult. When printing outside list mode, it prints the form
    ''' content directly and appends nothing. When printing in list mode, it adds every stored entry
    ''' except the edited one. The current form content is then appended when it is new, replaces
    ''' the skipped entry, or when not printing, provided a file number and address exist. Each
    ''' record ends with "@".
    ''' </summary>
    Private Sub Compose(ByVal bDrucken As Boolean, ByRef sResult As String)
        If oXPTrace.RADebugFlag(XPtraceSysDebug.SYSEVENTS) Then
            oXPTrace.Monitor("Compose", "drucken = " & bDrucken.ToString)
        End If
        Dim sGrssTxt As String
        Dim iIndex As Integer = -1
        Dim iCol As Integer
        Dim bSkipCurrent As Boolean
        Dim oKurzbrief As KurzbriefData
        Dim oErweiterteDruckoptionen As New ErweiterteDruckOptionen

        Try

            ' Printing outside list mode hands the single letter straight to DirektDruck and jumps
            ' to the end.
            If bDrucken Then
                If oXPTrace.RADebugFlag Then
                    oXPTrace.Monitor("Compose", "StartProg = " & StartProg)
                End If
                If Not IsStartprogTV() Then
                    sGrssTxt = cmbOrg1.Text
                    If Len(sGrssTxt) > 0 Then
                        ' Here the closing keeps everything after the first tab, for example
                        ' "a\tb\tc" gives "b\tc", while other places keep only the part after the
                        ' last tab.
                        sGrssTxt = Mid$(sGrssTxt, InStr(sGrssTxt, vbTab) + 1)
                    Else
                        sGrssTxt = String.Empty
                    End If
                    DirektDruck(cmbAdr.Text.Trim, AktenCtrl.Text, TextTKName.BriefKopfNummer, GetKBText, xpTexte.Text, txtUser.Text.Trim, sGrssTxt, oErweiterteDruckoptionen, Me)
                    GoTo Ende
                Else
                    If oKBListe IsNot Nothing Then
                        iCol = 0
                        ' A cleared print checkbox in paperless mode makes OutputForTV write -1 as
                        ' the copy count; 0 lets each entry use its own count.
                        If mbPapierlosesBuero AndAlso Not XpsAbschluss1.CheckBoxDruckenChecked Then
                            iCol = -1
                        End If
                        For iLop As Integer = 0 To oKBListe.Count - 1
                            ' The entry being edited is skipped here, because the form's possibly
                            ' changed content is appended in its place below.
                            If iLop <> aktBrief Then

                                If oXPTrace.RADebugFlag Then
                                    oXPTrace.Monitor("Compose", "ergänze KB #" & (iLop + 1).ToString)
                                End If
                                With oKBListe(iLop)

                                    ' Only the index of the short text in cmbOrg0 is looked up;
                                    ' the combo selection is left alone.
                                    iIndex = SetDisplayedComfoEntry(.sKurzbrieftext, cmbOrg0, True)

                                    sResult &= .OutputForTV(iCol, iIndex) & "@"

                                End With ' oKurzbrief
                            Else
                                bSkipCurrent = True
                                If oXPTrace.RADebugFlag Then
                                    oXPTrace.Monitor("Compose", "skip KB #" & (iLop + 1).ToString)
                                End If
                            End If
                        Next
                    Else ' Liste leer
                        If oXPTrace.RADebugFlag Then
                            oXPTrace.Monitor("Compose", "Liste leer")
                        End If
                    End If
                End If
            End If
            ' The form content is appended when it is a new entry, when its stored copy was
            ' skipped, or when Compose was called without printing.
            If (aktBrief = -1) Or bSkipCurrent Or Not bDrucken Then
                ' Nothing is appended when both file number and field text are empty, or when the
                ' address is blank.
                If Not ((Len(AktenCtrl.Aktennummer) = 0 AndAlso Len(AktenCtrl.Text) = 0) OrElse Len(Microsoft.VisualBasic.Trim(cmbAdr.Text)) = 0) Then ' nix da
                    oKurzbrief = UebernimmDatenAusMaske()
                    If mbPapierlosesBuero AndAlso Not XpsAbschluss1.CheckBoxDruckenChecked Then
                        iCol = -1
                    End If

                    iIndex = cmbOrg0.SelectedIndex
                    sResult &= oKurzbrief.OutputForTV(iCol, iIndex) & "@"
                Else
                    If oXPTrace.RADebugFlag Then
                        oXPTrace.Monitor("Compose", "Funktionsabbruch", _
                                         "AktenCtrl.Aktennummer: " & _
                                         AktenCtrl.Aktennummer & ", " & _
                                         AktenCtrl.Text)
                    End If
                    GoTo Ende
                End If
            Else ' Nix speichern
                If oXPTrace.RADebugFlag Then
                    oXPTrace.Monitor("Compose", "Eingaben werden ignoriert!")
                End If
            End If


            If oKBListe IsNot Nothing Then
                FillCollectionKTV(oKBListe.Count, sResult)
            Else
                FillCollectionKTV(-1, sResult)
            End If
        Catch ex As Exception
            MsgBox("Fehler " & _
                   Err.Number.ToString & ": " & _
                   ex.Message, _
                   MsgBoxStyle.Critical, _
                   "Kurzbrief laden")
            If oXPTrace.RADebugFlag(XPtraceSysDebug.SYSERROR) Then
                oXPTrace.Monitor("Compose", "Fehler", ex.Message)
            End If
        End Try
Ende:
        If oXPTrace.RADebugFlag(XPtraceSysDebug.SYSRETURN) Then
            oXPTrace.Monitor("Compose")
        End If
    End Sub

    Private Sub FillCollectionKTV(ByVal lPosition As Integer, ByVal sValue As String)
    End Sub

    ''' <summary>
    ''' Returns the number before the first tab of a BKWord entry, for example "12\tName" gives 12.
    ''' Text without a tab is read whole with Val.
    ''' </summary>
    Private Function GibBkNrWW(ByVal vsEintrag As String) As Integer
        Dim iPos As Integer
        iPos = InStr(vsEintrag, vbTab)
        If iPos <> 0 Then
            GibBkNrWW = CInt(Val(Microsoft.VisualBasic.Left(vsEintrag, iPos - 1)))
        Else
            GibBkNrWW = CInt(Val(vsEintrag))
        End If
    End Function
    ''' <summary>
    ''' Selects the BKWord item whose ItemData, set by LoadBriefKopfNr, equals iBKNr. Without a
    ''' match the selection stays unchanged.
    ''' </summary>
    Private Sub SetIndexBkWW(ByVal iBKNr As Integer)
        For i = 0 To ListCount(BKWord) - 1
            If CInt(CType(BKWord.Items(i), XPComfoItem).ItemData) = iBKNr Then
                BKWord.SelectedIndex = i
                Exit For
            End If
        Next i
    End Sub
#End Region

#Region "Controls"

    ''' <summary>
    ''' Fills Box with the letterheads from clsBKsWW and returns True when at least one was loaded.
    ''' The number is read from the first three characters into ItemData, and double tabs are
    ''' collapsed for display. For example, "012\t\tName" gets ItemData 12 and shows "012\tName".
    ''' Errors show a message and return False.
    ''' </summary>
    Private Function LoadBriefKopfNr(ByRef Box As XPComfo) As Boolean
        Dim bErfolg As Boolean = False
        Try
            Using oBkWW As New clsBKsWW("frmKurzbrief")
                Dim iZahl As Integer = oBkWW.LeseEin(True)
                ' The count is used as a condition, so zero letterheads returns False and the
                ' caller adds the default number instead.
                If iZahl Then
                    Dim sText As String
                    Dim iNr As Integer
                    Dim iIndex As Integer
                    For i As Integer = 1 To iZahl
                        sText = oBkWW.colBKsWW(oBkWW.colBKsWW.Keys(i - 1))
                        ' The first three characters hold the letterhead number that SetIndexBkWW
                        ' later looks for in ItemData.
                        iNr = CInt(Val(Microsoft.VisualBasic.Left$(sText, 3)))
                        sText = Replace(sText, vbTab & vbTab, vbTab)

                        iIndex = Box.Add(sText)
                        CType(Box.Items(iIndex), XPComfoItem).ItemData = iNr
                    Next i
                    bErfolg = True
                End If
            End Using
        Catch ex As Exception
            If oXPTrace.RADebugFlag(XPtraceSysDebug.SYSERROR) Then
                oXPTrace.Monitor("LoadBriefkopfNr", String.Empty, ex.Message, ex.StackTrace)
            End If
            ZeigeRAMsgBox("Fehler beim Laden der Briefköpfe: " & ex.Message, True, Me.Text)
        End Try
        Return bErfolg
    End Function

    ''' <summary>
    ''' Empties the address combo, including its typed text.
    ''' </summary>
    Private Sub LeereAdressComfo()
        If oXPTrace.RADebugFlag Then
            oXPTrace.Monitor("Leere AdressComfo")
        End If
        cmbAdr.Items.Clear()
        cmbAdr.ResetText()
        ' An empty tag never equals a file number, so the next zeige_AktDaten call rebuilds the
        ' list.
        cmbAdr.Tag = String.Empty
    End Sub

    ''' <summary>
    ''' Column 0 is resized to its content after each new value.
    ''' </summary>
    Private Sub BreiteAnpassenAkte()
        briefe.AutoResizeColumn(0, DataGridViewAutoSizeColumnMode.AllCells)
    End Sub

    ''' <summary>
    ''' Columns are sized to their content, and column 2 gets the rest of a fixed width of 532
    ''' pixels. For example, with widths of 100 and 150 it gets 282; if nothing is left, it keeps
    ''' its size.
    ''' </summary>
    Private Sub BreitenAnpassenAlle()
        briefe.AutoResizeColumns()
        Dim iRestBreite As Integer = 532 - briefe.Columns(0).Width - briefe.Columns(1).Width
        If iRestBreite > 0 Then
            briefe.Columns(2).Width = iRestBreite
        End If
    End Sub

#End Region

#Region "Eigenschaften2"

    ''' <summary>
    ''' Liest den Eintrag der Kurzbrief-Combobox aus und gibt den Text des 
    ''' Kurzbriefes zurück. 
    ''' </summary>
    ''' <returns>String oder leer</returns>
    Private Function GetKBText() As String
        ' Text after the last tab of the short-text combo, or the whole text when there is no tab.
        Dim sBest As String = cmbOrg0.Text
        Return Mid(sBest, InStrRev(sBest, vbTab) + 1)
    End Function

    ''' <summary>
    ''' Builds the file info label: clerk, two-digit department number (5 gives "05"), file type, a
    ''' space and the short designation. A missing file gives String.Empty.
    ''' </summary>
    Private Function GibAktenKurzInfo(ByRef oAkte As clsAkte) As String
        Dim sInfo As String = String.Empty
        If oAkte IsNot Nothing Then
            With oAkte
                sInfo = .sAktensachbearbeiter & Format(.lReferat, "00") & .sAktenArt & " " & .sAktenkurzbezeichnung
            End With
        End If
        Return sInfo
    End Function

#End Region

#Region "Textverarbeitung"

    ''' <summary>
    ''' When the main menu is running, the follow-up entry is started by sending Ctrl+Alt+V through
    ''' RA_Keys to the "32word" target. Otherwise a message about the main menu is shown.
    ''' </summary>
    Private Sub cmdWVButton_Click(sender As System.Object, e As EventArgs)
        If HauptmenueGestartet() Then
            If oXPTrace.RADebugFlag Then
                oXPTrace.Monitor("Starte WV als AltGrV")
            End If
            Dim oRAKeys As RAclsRAKeys
            oRAKeys = New RAclsRAKeys
            oRAKeys.RA_Keys(False, New KeyEventArgs(Keys.Control + Keys.Alt + Keys.V), "32word")
        Else
            ZeigeMeldungHauptmenue("Starte Wiedervorlagen")
        End If
    End Sub

    ''' <summary>
    ''' Saves without the duplicate-file question. Resetting aktBrief afterwards makes the next save
    ''' append even when the user chose to overwrite.
    ''' </summary>
    Private Sub cmdNextButton_Click(sender As System.Object, e As EventArgs)
        nextBrief(False)
        aktBrief = -1
    End Sub

    ''' <summary>
    ''' Closes the form with the result "1" followed by the current form record from Compose(False).
    ''' The stored list is written to the temp file first, and the copy count to the INI.
    ''' </summary>
    Private Sub cmdLadenButton_Click(sender As Object, e As EventArgs)
        If oXPTrace.RADebugFlag Then
            oXPTrace.Monitor("LadenBtn_Click", "Kurzbrief(e) laden")
        End If
        If StartProg = "Extern" Then
            MsgBox("ToDo: implement caller extern")
            sSystem = String.Empty
            bAbbruch = False
            Me.DialogResult = Windows.Forms.DialogResult.Abort
            Me.Close()
            Exit Sub
        End If
        Me.Cursor = Cursors.WaitCursor
        ' The list is written before closing, so the entries survive for the next opening.
        SchreibKBdatenInDatei()
        SetAnzahlAusdruckeToINI()
        sSystem = "1"
        If oXPTrace.RADebugFlag Then
            oXPTrace.Monitor("LadenBtn_Click", "Kurzbrief(e) erstellen")
        End If
        ' Without printing, Compose appends only the current form content, if file number and
        ' address are present.
        Compose(False, sSystem)
        ' Cleared before Close so FormClosing keeps the built sSystem.
        bAbbruch = False
        Me.Cursor = Cursors.Default
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
        Exit Sub
    End Sub

    ''' <summary>
    ''' Any click on a closing-bar button re-evaluates OK, for example after one of its checkboxes
    ''' is toggled.
    ''' </summary>
    Private Sub XpsAbschluss1_ButtonClick(sender As Object, _
                                          e As EventArgs) _
                                          Handles XpsAbschluss1.ButtonClick
        ' Button-Status aktualisieren
        Try
            Dim B As String = CType(sender, XPButton).Text.Replace("&", String.Empty)
            If oXPTrace.RADebugFlag Then
                oXPTrace.Monitor("XpsAbschl1_BtnClick", B)
            End If
            PruefeAufOK()
        Catch ex As Exception
            If oXPTrace.RADebugFlag(XPtraceSysDebug.SYSERROR) Then
                oXPTrace.Monitor("XpsAbschl1_BtnClick", ex.Message)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' The list is saved even on cancel, so captured entries are not lost. The empty sSystem tells
    ''' the caller that nothing is to be produced.
    ''' </summary>
    Private Sub XpsAbschluss1_ButtonAbbruchClick(sender As Object, e As EventArgs) _
        Handles XpsAbschluss1.ButtonAbbruchClick

        If oXPTrace.RADebugFlag Then
            oXPTrace.Monitor("Abschl1_BtnAbbrClick", "Abbruch gewählt")
        End If
        ' mbListeChanged decides whether anything is written.
        SchreibKBdatenInDatei()
        sSystem = String.Empty
        bAbbruch = False
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
        Exit Sub

    End Sub

    ''' <summary>
    ''' The save path stores the form content in the list (nextBrief(True)) and returns "" or "-1"
    ''' for "WV". The print path returns "2", with "E" or "N" in front in list mode depending on the
    ''' e-file checkbox, followed by Compose's "@"-terminated records. For example, a checked e-file
    ''' box gives "E2" plus the records.
    ''' </summary>
    Private Sub XpsAbschluss1_ButtonOKClick(sender As Object, e As EventArgs) _
        Handles XpsAbschluss1.ButtonOKClick

        Dim sResult As String = String.Empty
        If oXPTrace.RADebugFlag(XPtraceSysDebug.SYSEVENTS) Then
            oXPTrace.Monitor("XpsAbschl1_OKClick", "OK gewählt")
        End If
        If StartProg = "Extern" Then
            MsgBox("ToDo: implement caller extern")
            sSystem = String.Empty
            bAbbruch = False
            Me.DialogResult = Windows.Forms.DialogResult.OK
            Me.Close()
            Exit Sub
        End If
        ' A disabled OK button means no result is built and the form stays open.
        Me.Cursor = Cursors.WaitCursor
        ' OK erlaubt?
        If Not CType(XpsAbschluss1.Button(XPSAbschluss.btnIds.OK), Button).Enabled Then ' OK!
            If oXPTrace.RADebugFlag(XPtraceSysDebug.SYSRETURN) Then
                oXPTrace.Monitor("XpsAbschl1_OKClick", "Abbruch (disabled)")
            End If
        Else
            ' Verarbeitung Kurzbrief(e)

            Try

                ' The list file is written before either path, so stored entries are kept whatever
                ' Compose produces.
                SchreibKBdatenInDatei()
                If Not IsStartprogTV() Then
                    SetIniEntryFromFile("KB", "BK", TextTKName.BriefKopfNummer.ToString, TextIniPfad)
                Else
                    SetAnzahlAusdruckeToINI()
                End If
                ' The save option (always checked outside list mode and hidden inside it) selects
                ' storing over printing.
                If IsKurzbriefeSpeichern() Then
                    If Not IsStartprogTV() Then ' GT, AB, ZA
                        ' Prüfe auch Leerdaten
                        If Len(AktenCtrl.Aktennummer) > 0 Then
                            nextBrief(True)
                        End If
                        SetIniEntryFromFile("KB", "BK", TextTKName.BriefKopfNummer.ToString, TextIniPfad)
                        aktBrief = -1
                    Else ' WV
                        ' In list mode a save also needs an address; outside it, a file number is
                        ' enough.
                        If Len(AktenCtrl.Aktennummer) > 0 AndAlso Len(cmbAdr.Text) > 0 Then
                            nextBrief(True)
                        End If
                        aktBrief = -1
                        ' "WV" callers get "-1" to mark the save-only result.
                        If StartProg = "WV" Then sResult = "-1"
                    End If
                Else
                    ' "2" is the print result. In list mode the e-file checkbox adds "E" or "N" in
                    ' front before the records are appended.
                    sResult = "2"
                    If IsStartprogTV() Then
                        If EAkteGetChecked() Then
                            sResult = "E" & sResult
                        Else
                            sResult = "N" & sResult
                        End If
                    End If
                    Compose(True, sResult)
                End If
            Catch ex As Exception
                If oXPTrace.RADebugFlag(XPtraceSysDebug.SYSERROR) Then
                    oXPTrace.Monitor("XpsAbschl1_OKClick", "Fehler", ex.Message)
                End If
            End Try
            If oXPTrace.RADebugFlag(XPtraceSysDebug.SYSRETURN) Then
                oXPTrace.Monitor("XpsAbschl1_OKClick", "len(sSystem) = " & sResult.Length.ToString)
            End If
            ' Errors above are only logged, so the form still closes with whatever sResult holds.
            sSystem = sResult
            bAbbruch = False
            Me.Cursor = Cursors.Default
            Me.DialogResult = Windows.Forms.DialogResult.OK
            Me.Close()
            Exit Sub
        End If
    End Sub
    ''' <summary>
    ''' Opens the text-block manager and appends the chosen blocks to xpTexte. It waits for the
    ''' process to end, then reads "RATBResult_" plus the user number plus ".txt" from the temp path
    ''' and takes the text after "Datei=" on each matching line. The blocks are appended as "*a*b",
    ''' and the result file is deleted afterwards.
    ''' </summary>
    Private Sub xpBtnTexte_Click(sender As Object, e As EventArgs) _
        Handles xpBtnTexte.Click
        Dim sResultFile As String
        Dim sTBnames As List(Of String) = Nothing
        Dim oPsi As New ProcessStartInfo
        ' "/TBVW" is passed as the start argument; the program file is looked up in the
        ' application's base directory.
        oPsi.Arguments = "/TBVW"
        oPsi.FileName = AppDomain.CurrentDomain.BaseDirectory & "\7.Textbausteinverwaltung.exe"
        Dim oProc As New Process()
        oProc.StartInfo = oPsi

        Try
            If oProc.Start() Then
                ' The form is blocked until the external program ends, so the result file is
                ' complete before it is read.
                oProc.WaitForExit()
                sResultFile = RARuntime.Instance.RAAddBackSlash(RARuntime.Instance.RATempPath) & _
                              "RATBResult_" & RARuntime.Instance.RABenutzer.lNummer.ToString & ".txt"
                If RARuntime.Instance.RAFileExist(sResultFile) Then
                    Using [oR] As New IO.StreamReader(sResultFile)
                        Dim s As String
                        s = [oR].ReadLine
                        sTBnames = New List(Of String)
                        Do While s IsNot Nothing
                            ' Only lines containing "Datei=" count; the marker is removed and the
                            ' rest is taken as the block name.
                            If s.IndexOf("Datei=") >= 0 Then
                                sTBnames.Add(s.Replace("Datei=", ""))
                            End If
                            s = [oR].ReadLine
                        Loop
                        If sTBnames.Count > 0 Then
                            ' Each name gets its own "*", so "a" and "b" give "*a*b", the format
                            ' that UebernimmDatenAusMaske and the Leave check expect.
                            xpTexte.Text &= "*" & String.Join("*", sTBnames.ToArray)
                        End If
                    End Using
                    ' Deleted so an old result cannot be read on the next call.
                    IO.File.Delete(sResultFile)
                Else
                    If oXPTrace.RADebugFlag Then
                        oXPTrace.Monitor("xpBtnTexte_Click", "TBS: no result file")
                    End If
                End If
            Else
                If oXPTrace.RADebugFlag(XPtraceSysDebug.SYSERROR) Then
                    oXPTrace.Monitor("xpBtnTexte_Click", "TBS: process.Start failed")
                End If
            End If
        Catch ex As Exception
            If oXPTrace.RADebugFlag(XPtraceSysDebug.SYSERROR) Then
                oXPTrace.Monitor("xpBtnTexte_Click", "TBS", ex.Message)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' While the form is still open (bAbbruch True), every "*"-separated name in the text-block
    ''' field must resolve through MakeRAPath. For example, "*tb1*tb2" checks "tb1" and then "tb2".
    ''' The first name that does not resolve shows a message and stops the check.
    ''' </summary>
    Private Sub xpTexte_LostFocus(sender As Object, e As EventArgs) _
        Handles xpTexte.Leave
        If bAbbruch Then
            Dim sTTB As String
            sTTB = xpTexte.Text
            If Len(sTTB) > 0 Then
                ' A field holding only spaces is cleared without checking.
                If sTTB.Trim.Length = 0 Then
                    xpTexte.Text = String.Empty
                    Exit Sub
                Else
                    Dim sTxtTxt As String
                    ' Each pass drops one leading "*" and takes the text up to the next "*", so
                    ' "**" or a trailing "*" yields empty names, which are skipped.
                    While Len(sTTB) > 0
                        If Microsoft.VisualBasic.Left(sTTB, 1) = "*" Then
                            sTTB = Mid(sTTB, 2)
                        End If
                        If InStr(sTTB, "*") > 0 Then
                            sTxtTxt = Microsoft.VisualBasic.Left(sTTB, InStr(sTTB, "*") - 1)
                            sTTB = Mid(sTTB, InStr(sTTB, "*"))
                        Else
                            sTxtTxt = sTTB
                            sTTB = String.Empty
                        End If
                        If Len(sTxtTxt) > 0 Then ' nix leeres!
                            ' The path lookup follows IsStartprogWORD, so a name is checked
                            ' against the letterhead system in use.
                            If MakeRAPath(sTxtTxt, IsStartprogWORD()) Is Nothing Then
                                ZeigeRAMsgBox("Datei " & sTxtTxt & " nicht gefunden. Bitte Eingabe prüfen.", True, Me.Text)
                                Exit Sub
                            End If
                        End If
                    End While
                End If
            End If
        End If
    End Sub

#End Region

#Region "XpToolBarClicks"
    ''' <summary>
    ''' Sends F1 so the help provider opens the topic that Load assigned.
    ''' </summary>
    Private Sub XpToolBar1_ButtonHilfeClick(sender As Object,
                                            e As EventArgs) Handles XpToolBar1.ButtonHilfeClick
        SendKeys.Send("{F1}")
    End Sub

    ''' <summary>
    ''' Passes Ctrl+Alt+F1 through RA_Keys to the "32word" target, only when the main menu is
    ''' running.
    ''' </summary>
    Private Sub XpToolBar1_ButtonInfoClick(sender As Object,
                                           e As EventArgs) Handles XpToolBar1.ButtonInfoClick
        If HauptmenueGestartet() Then
            Dim oRAKeys As RAclsRAKeys
            oRAKeys = New RAclsRAKeys
            oRAKeys.RA_Keys(False, New KeyEventArgs(Keys.Alt + Keys.Control + Keys.F1), "32word")
        End If
    End Sub


    ''' <summary>
    ''' Enter is handed to the same RA_Keys handling that the form's KeyPress uses, and marked
    ''' handled so the combo does not treat the key itself.
    ''' </summary>
    Private Sub Combo_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles cmbOrg0.KeyDown, cmbOrg1.KeyDown,
                                                                                       cmbAdr.KeyDown, BKWord.KeyDown
        'Ganz klar: bei RMMobilBox-Verwendung ist *nie gewünscht, dass irgendeine Combo sich beim
        'Passieren per Enterkey aufklappt.
        If e.KeyCode = Keys.Enter Then
            Dim oTastenhandling As New RAclsRAKeys
            oTastenhandling.RA_Keys(True, e)
            e.Handled = True
        End If
    End Sub

#End Region

#Region "nicht genutzt"
    Private Sub BKWord_TextChanged(sender As Object, e As EventArgs) _
        Handles BKWord.TextChanged

    End Sub

#End Region

#Region "Löschen"
    ''' <summary>
    ''' After confirmation, clears the whole list, the grid and the temp file, then resets the form
    ''' like a fresh start. Because the file is already deleted, mbListeChanged is cleared so
    ''' nothing is written again. Load and delete are disabled until new entries exist.
    ''' </summary>
    Private Sub Löschen_Click(sender As Object, e As EventArgs)

        If briefe.RowCount = 0 Then
            Exit Sub
        End If

        If oXPTrace.RADebugFlag(XPtraceSysDebug.SYSEVENTS) Then
            oXPTrace.Monitor("Löschen_Click")
        End If

        ' Without confirmation nothing changes; only the trace exit is logged.
        If NewMsgQuestion("Sollen alle Kurzbriefe gelöscht werden?", "kblösch", Nothing) Then

            If oXPTrace.RADebugFlag Then
                oXPTrace.Monitor("Löschen_Click", "Auswahl alles löschen")
            End If

            If oKBListe IsNot Nothing Then
                oKBListe.Clear()
            End If

            briefe.Rows.Clear()
            LoescheKBdatei()
            mbListeChanged = False

            ' The cleared sAkteLast and label make the validation treat the empty field as a
            ' change and reset the address list.
            AktenCtrl.Aktennummer = String.Empty
            txtUser.Text = String.Empty
            sAkteLast = String.Empty
            Akte.Text = String.Empty
            AktenCtrl.Validate()
            If IsStartprogWORD() Then
                BKWord.Text = kbBriefKopf
            Else
                TextTKName.BriefKopfNummer = kbBriefKopf
            End If
            If Not IsStartprogTV() Then
                anz.Text = "1"
            Else
                GetAnzahlAusdruckeFromINI()
            End If
            ' Loading requires entries or an address again, so the button is disabled until
            ' Erlaubnis or cmbAdr_Validating enables it.
            CType(XpsAbschluss1.Button(cmdLaden), Button).Enabled = False

            DisableLoeschen()
            aktBrief = -1
            Erlaubnis()

            FokusSetzen(AktenCtrl)
        End If

        If oXPTrace.RADebugFlag(XPtraceSysDebug.SYSRETURN) Then
            oXPTrace.Monitor("Löschen_Click")
        End If
    End Sub

#End Region

#Region "Erlaubnis"

    ''' <summary>
    ''' Set by Erlaubnis: True once an address is entered. PruefeAufOK needs it before anything
    ''' else.
    ''' </summary>
    Private mbOKwaereMoeglich As Boolean = False
    ''' <summary>
    ''' OK is enabled only when an address is entered. In paperless mode without the alternative
    ''' store, the print path also needs the e-file or the print checkbox checked, while the save
    ''' path needs nothing more.
    ''' </summary>
    Private Sub PruefeAufOK()
        Dim bButtonOK As Boolean = False
        If mbOKwaereMoeglich Then
            If mbPapierlosesBuero And Not mbELOstattEAkte Then
                If Not IsKurzbriefeSpeichern Then
                    'von Speichern umstellen?
                    If XpsAbschluss1.CheckBoxEAkteChecked Then
                        bButtonOK = True
                    ElseIf XpsAbschluss1.CheckBoxDruckenChecked Then
                        bButtonOK = True
                    End If
                Else
                    bButtonOK = True
                End If
            Else
                bButtonOK = True
            End If
        End If
        XpsAbschluss1.ButtonOKEnabled = bButtonOK
    End Sub

    ''' <summary>
    ''' Switches the saving buttons according to whether cmbAdr holds text, and sets
    ''' mbOKwaereMoeglich for PruefeAufOK. With an address present it enables Next (unless
    ''' IsRMMobilBox is true) and Load in list mode, or the save option otherwise. Without an
    ''' address these are disabled, and bGgfMitMeldung decides whether cmbAdr_LostFocus warns.
    ''' </summary>
    Private Sub Erlaubnis(Optional ByVal bGgfMitMeldung As Boolean = False)

        bMeldung = False

        ' Only the combo text counts; the file number is not checked here.
        If Microsoft.VisualBasic.Len(cmbAdr.Text) > 0 Then
            If IsStartprogTV() Then
                CType(XpsAbschluss1.Button(cmdNext), Button).Enabled = Not IsRMMobilBox()
                CType(XpsAbschluss1.Button(cmdLaden), Button).Enabled = True
            Else
                optEnde.Enabled = True
            End If
            mbOKwaereMoeglich = True
            PruefeAufOK()
            ' Returns before bMeldung is set, so a warning is only ever flagged while the address
            ' is empty.
            Exit Sub
        Else
            optEnde.Enabled = False
            If IsStartprogTV() Then
                CType(XpsAbschluss1.Button(cmdNext), Button).Enabled = False
                CType(XpsAbschluss1.Button(cmdLaden), Button).Enabled = False
            Else
                If Not mbPapierlosesBuero Then
                    If StartProg = "WV" Then
                        XpsAbschluss1.ButtonOKType = XPSAbschluss.BtnStdOKType.Okay
                    Else
                        XpsAbschluss1.ButtonOKType = XPSAbschluss.BtnStdOKType.Okay
                    End If
                End If
            End If
            ' No address, so OK cannot be enabled by PruefeAufOK below.
            mbOKwaereMoeglich = False
        End If
        PruefeAufOK()
        ' Set last, after PruefeAufOK, so the warning appears the next time the address combo
        ' loses focus.
        bMeldung = bGgfMitMeldung
    End Sub

#End Region

End Class
End Namespace
