' Saves the state of the Word options dialog into several INI files, numbered program parameters
' and numbered data entries, and keeps a few dependent controls enabled or disabled as options
' change. SichereEinstellungen does the saving in three parts: a block that runs only when
' mbVerwalter is set, a block for mbGrund or mbVerwalter, and a part that always runs, handling
' the text directory, text-block, PDF-export and HTML letterhead settings. It calls
' AktualisiereDollar39 and SchreibeEinstellungenTKalk along the way and ends by calling
' RARuntime.Instance.RARefresh, which its trace message labels as a cache refresh. The flags
' mbVerwalter, mbGrund, mbHideAnschreiben and gbAusVB6pd8 choose which settings are written. The
' save also sets the globals gbOKausgefuehrt, gsBenutzerDiktatzeichen and glAuftraegeKomplett.
Imports galvolin.ui
Imports galvolin.common.ramain
Imports galvolin.common.contracts
Imports galvolin.common.out.Printer

Namespace ui
Partial Class frmWordOptions
    Inherits Form

#Region "SichereEinstellungen()"
    ''' <summary>
    ''' Any exception in the outer Try stops the remaining writes and shows a message, but entries
    ''' already written stay written. The exception is not rethrown, so the cursor reset after the
    ''' Try always runs.
    ''' </summary>
    Private Sub SichereEinstellungen()
        Dim iFlag As Integer
        Dim TextBack As String
        Dim sFormatDollar7 As String = Nothing
        ' The order of this array fixes the digit order of the FormatDollar7 string: the first
        ' combo gives the first digit, and so on.
        Dim cboFormatD7() As XPComfo = {Me.cmbDollar70, Me.cmbDollar71, Me.cmbDollar72, Me.cmbDollar73, Me.cmbDollar74}
        Dim oCombo As XPComfo

        ' Set before anything else, so it is already True even when a later step throws and the
        ' save is abandoned.
        gbOKausgefuehrt = True

        Me.Cursor = Cursors.WaitCursor
        Try
            If oXPTrace.RADebugFlag Then oXPTrace.Monitor("Sichere Einstellungen", "Start")

            Dim ComboFeldEintrag As clsBKsWW.ComboFeldEintrag

            ' SelectedIndex is -1 when nothing is chosen, and then the letterhead number is left
            ' as stored. The cast requires the combo to be bound to a List(Of ComboFeldEintrag),
            ' indexed in the same order as the combo.
            If Me.cbBriefkopfNummer.SelectedIndex >= 0 Then
                ComboFeldEintrag = CType(Me.cbBriefkopfNummer.DataSource, List(Of clsBKsWW.ComboFeldEintrag))(Me.cbBriefkopfNummer.SelectedIndex)
                SetIniEntryFromFile("Briefkopf", "Briefkopfnummer", GibBKNummer(ComboFeldEintrag.Anzeige), IniFile)
            End If

            ' Evaluated once and reused by both the administrator block and the
            ' mbGrund/mbVerwalter block.
            Dim bIsPD8 As Boolean = IsPD8()

            If mbVerwalter Then
                If oXPTrace.RADebugFlag Then oXPTrace.Monitor("Sichere Einstell(zentr)", "AktualParamWennNoetig - 194")

                ' Each call pairs a numbered parameter and a flag letter with a control state. The
                ' last argument differs from flag to flag and is passed through exactly as given.
                AktualisiereParameterWennNoetig(194, "a", CType(Me.chkBetreffAdrLangKurz, CheckBox).Checked, False)
                AktualisiereParameterWennNoetig(698, "H", CType(Me.chkVorlage, CheckBox).Checked, True)
                AktualisiereParameterWennNoetig(642, "L", CType(Me.XPchkERV, CheckBox).Checked, True)
                AktualisiereParameterWennNoetig(186, "C", CType(Me.chkBMandantenbetreff, CheckBox).Checked, True)

                If Me.chkJURAemailMitAkte.Visible Then
                    If oXPTrace.RADebugFlag Then oXPTrace.Monitor("Sichere Einstellungen", "Jura in Global.ini")
                    SetIniEntryFromFile("Jura", "BetreffMitAkte", BoolToString(Me.chkJURAemailMitAkte.Checked), IniFileGlobal)
                End If

                If Not bIsPD8 Then
                    AktualisiereParameterWennNoetig(189, "D", CType(Me.chkInSachen0, CheckBox).Checked, False)
                    ' Flag g of parameter 18 is only written while chkInSachen0 is checked.
                    ' Otherwise it keeps whatever value it had.
                    If CType(Me.chkInSachen0, CheckBox).Checked Then
                        AktualisiereParameterWennNoetig(18, "g", CType(Me.chkInSachen1, CheckBox).Checked, False)
                    End If

                    If oXPTrace.RADebugFlag Then oXPTrace.Monitor("Sichere Einstell(zentr)", "AktualParamWennNoetig - 280")
                    AktualisiereParameterWennNoetig(280, "K", CType(Me.chkLeerePlatzhalter, CheckBox).Checked, False)
                    ' Parameter 280 carries several letters (K, L, p, P, Q, M), each fed by a
                    ' different control, and letter case matters.
                    AktualisiereParameterWennNoetig(280, "L", CType(Me.chkLeereBetreffzeilen, CheckBox).Checked, False)

                    If oXPTrace.RADebugFlag Then oXPTrace.Monitor("Sichere Einstellungen", "in 32Druck.ini schreiben - zuHänden")
                    SetIniEntryFromFile("Allgemein", "ZuHänden", BoolToString(Me.chkZuHänden.Checked), sIniDruck)
                End If

                If Not mbHideAnschreiben Then
                    If oXPTrace.RADebugFlag Then oXPTrace.Monitor("Sichere Einstellungen", "in Global.ini schreiben - Anschreiben")
                    ' The three radio buttons are mapped to "0", "1" and "2". Any state that is
                    ' neither of the first two buttons falls through to "2".
                    If CType(Me.optZustell0, RadioButton).Checked Then
                        SetIniEntryFromFile("Anschreiben", "DEF", "0", CType(IniFileGlobal, String))
                    ElseIf CType(Me.optZustell1, RadioButton).Checked Then
                        SetIniEntryFromFile("Anschreiben", "DEF", "1", CType(IniFileGlobal, String))
                    Else
                        SetIniEntryFromFile("Anschreiben", "DEF", "2", CType(IniFileGlobal, String))
                    End If
                    AktualisiereParameterWennNoetig(601, "P", CType(Me.chkAnschreibAorO, CheckBox).Checked, True)
                End If

                AktualisiereParameterWennNoetig(606, "Q", CType(Me.chkGerichtsanrede, CheckBox).Checked, True)

                AktualisiereParameterWennNoetig(146, "AL", CType(Me.XPchkAktVerschl, CheckBox).Checked, True)
                AktualisiereParameterWennNoetig(100, "i", CType(Me.XPchkAktK, CheckBox).Checked, True)
                ' The Dollar7 settings are written only while XPchkAktVerschl is unchecked. The
                ' target file is BENUTZER\GLOBAL.INI under the pool path when DatenpoolAktiv is
                ' true, and under the data path otherwise.
                If Not CType(Me.XPchkAktVerschl, CheckBox).Checked Then
                    If DatenpoolAktiv() Then
                        TextBack = RARuntime.Instance.RAAddBackSlash(RARuntime.Instance.RAPlatz.sPoolPath)
                    Else
                        TextBack = RARuntime.Instance.RAAddBackSlash(RARuntime.Instance.RAPlatz.sDatPath)
                    End If

                    TextBack = TextBack & "BENUTZER\GLOBAL.INI"
                    SetIniEntryFromFile("WINWORD2000", "Dollar7benu", BoolToString(CType(Me.chkDollarSieben, CheckBox).Checked), CType(TextBack, String))

                    If CType(Me.chkDollarSieben, CheckBox).Checked Then
                        If oXPTrace.RADebugFlag Then oXPTrace.Monitor("Sichere Einstellungen", "chkDollarSieben")
                        ' Builds one digit per combo from its ItemData, and an ItemData of 5 is
                        ' stored as "0". For example, ItemData values 1, 5, 3, 5, 2 give "10302".
                        ' Val turns non-numeric data into 0, and sFormatDollar7 starts as Nothing,
                        ' which concatenates as empty.
                        For iFlag = 0 To cboFormatD7.Length - 1
                            oCombo = cboFormatD7(iFlag)
                            If CInt(Val(modExtensions.CboItem(oCombo, oCombo.SelectedIndex).ItemData)) = 5 Then
                                sFormatDollar7 = sFormatDollar7 & "0"
                            Else
                                sFormatDollar7 = sFormatDollar7 & CInt(Val(modExtensions.CboItem(oCombo, oCombo.SelectedIndex).ItemData)).ToString
                            End If
                        Next
                        SetIniEntryFromFile("WINWORD2000", "FormatDollar7", sFormatDollar7, CType(TextBack, String))
                    End If
                End If
                ' iFlag is reused here as the status 0/1/2 that AktualisiereDollar39 expects.
                If CType(Me.optRS0, RadioButton).Checked Then
                    iFlag = 0
                ElseIf CType(Me.optRS1, RadioButton).Checked Then
                    iFlag = 1
                Else
                    iFlag = 2
                End If
                AktualisiereDollar39(iFlag, Me.txtRechtsschutz.Text)


                If oXPTrace.RADebugFlag Then oXPTrace.Monitor("Sichere Einstellungen", "AktualisiereParamWennNoetig - 134")
                AktualisiereParameterWennNoetig(134, "k", CType(Me.optDollar101, RadioButton).Checked, True)
                AktualisiereParameterWennNoetig(134, "K", CType(Me.optDollar102, RadioButton).Checked, True)

                ' The three combinations of chkBeglRahm and chkBeglGrau are stored through flags p
                ' and P of parameter 280 by changing the last argument. With the frame unchecked,
                ' p gets False and P gets True. With the frame and grey checked, P gets False and
                ' p gets True. With only the frame checked, both get False.
                If Not CType(Me.chkBeglRahm, CheckBox).Checked Then
                    AktualisiereParameterWennNoetig(280, "p", True, False)
                    AktualisiereParameterWennNoetig(280, "P", True, True)
                ElseIf CType(chkBeglGrau, CheckBox).Checked Then
                    AktualisiereParameterWennNoetig(280, "P", True, False)
                    AktualisiereParameterWennNoetig(280, "p", True, True)
                Else
                    AktualisiereParameterWennNoetig(280, "p", True, False)
                    AktualisiereParameterWennNoetig(280, "P", True, False)
                End If

                If oXPTrace.RADebugFlag Then oXPTrace.Monitor("Sichere Einstellungen", "AktualisiereParamWennNoetig - 280")
                AktualisiereParameterWennNoetig(280, "Q", CType(Me.chkBeglAuto, CheckBox).Checked, True)
                ' Flag K of parameter 601 is only updated while automatic certification is on.
                ' Otherwise its previous value is kept.
                If CType(Me.chkBeglAuto, CheckBox).Checked Then
                    AktualisiereParameterWennNoetig(601, "K", CType(Me.optBeglAutoLinks, RadioButton).Checked, True)
                End If

                AktualisiereParameterWennNoetig(601, "I", CType(Me.chkAnlStrichDuplex, CheckBox).Checked, False)

                AktualisiereParameterWennNoetig(147, "D", CType(Me.chkDDNonlyLast, CheckBox).Checked, True)

                ' Komprimieren is written as true exactly when optPDF0 is selected.
                SetIniEntryFromFile("PDF_Word", "Komprimieren", BoolToString(CType(Me.optPDF0, RadioButton).Checked), sIniDruck)
            End If

            If mbGrund Or mbVerwalter Then
                If oXPTrace.RADebugFlag Then oXPTrace.Monitor("Sichere Einstell(lokal)", "Ini-Einträge speichern - Allgemein")

                ' RTF and DOCX are chosen explicitly; any other state is saved as DOC.
                If CType(Me.optDDrtf, RadioButton).Checked Then
                    SetIniEntryFromFile("Allgemein", "Druckdateiformat", "RTF", CType(IniFile, String))
                ElseIf CType(Me.optDDdocX, RadioButton).Checked Then
                    SetIniEntryFromFile("Allgemein", "Druckdateiformat", "DOCX", CType(IniFile, String))
                Else
                    SetIniEntryFromFile("Allgemein", "Druckdateiformat", "DOC", CType(IniFile, String))
                End If
                If CType(Me.optTextInsert0, RadioButton).Checked Then
                    SetIniEntryFromFile("Allgemein", "Textbausteinformat", "0", CType(IniFile, String))
                ElseIf CType(Me.optTextInsert1, RadioButton).Checked Then
                    SetIniEntryFromFile("Allgemein", "Textbausteinformat", "1", CType(IniFile, String))
                Else
                    SetIniEntryFromFile("Allgemein", "Textbausteinformat", "2", CType(IniFile, String))
                End If

                ' Only written while the checkbox is enabled. When it is disabled, the stored
                ' parameter stays untouched.
                If Me.chkDictanet2000.Enabled Then AktualisiereParameterWennNoetig(246, "H", CType(Me.chkDictanet2000, CheckBox).Checked, True)

                If Not CType(Me.chkAltGr, CheckBox).Checked Then
                    SetIniEntryFromFile("Keyboard", "AltGr", "OFF", IniFile)
                Else
                    SetIniEntryFromFile("Keyboard", "AltGr", "ON", IniFile)
                End If

                SetIniEntryFromFile("Anlage", "Pos", Me.txtAnlStrich.Text, IniFile)
                SetIniEntryFromFile("Allgemein", "Wiedervorlage", BoolToString(CType(Me.chkWVöffnen, CheckBox).Checked), IniFile)
                SetIniEntryFromFile("Allgemein", "TerminOderWV", BoolToString(CType(Me.optTermin, RadioButton).Checked), IniFile)

                If Not bIsPD8 Then
                    SetIniEntryFromFile("Allgemein", "StoppstelleAutomatisch", BoolToString(CType(Me.chkStoppstelleAutomatisch, CheckBox).Checked), IniFile)
                    SetIniEntryFromFile("Allgemein", "VertRubRum", BoolToString(CType(Me.chkRubrumVertreter, CheckBox).Checked), IniFileTV)
                    SetIniEntryFromFile("Allgemein", "Briefkofaustausch", BoolToString(CType(Me.chkBKAustausch, CheckBox).Checked), IniFile)
                    ' One checkbox serves two keys. Whether its caption contains "Protokoll" (a
                    ' case-sensitive match) decides which key receives the value.
                    If CType(Me.chkMeldung, CheckBox).Text.Contains("Protokoll") Then
                        SetIniEntryFromFile("Allgemein", "Startprotokoll", BoolToString(CType(Me.chkMeldung, CheckBox).Checked), IniFile)
                    Else
                        SetIniEntryFromFile("Allgemein", "SchnittstelleImmer", BoolToString(CType(Me.chkMeldung, CheckBox).Checked), IniFile)
                    End If
                End If

                ' Kept only in a global for the running session, trimmed of surrounding blanks,
                ' and not written to an INI file here.
                gsBenutzerDiktatzeichen = txtDiktatzeichen.Text.Trim()

                ' A checked chkNoMenues forces "2", whatever the state of
                ' chkLeaveMyKontextmenuInRuh. Only otherwise does that second checkbox decide the
                ' value.
                If CType(Me.chkNoMenues, CheckBox).Checked Then
                    SetIniEntryFromFile("Allgemein", "NoKontext", "2", IniFile)
                Else
                    SetIniEntryFromFile("Allgemein", "NoKontext", BoolToString(CType(Me.chkLeaveMyKontextmenuInRuh, CheckBox).Checked), IniFile)
                End If

                ' glAuftraegeKomplett becomes 2 with chkKopienAlt checked and 1 without it, and is
                ' then stored as text. When neither condition holds, both the global and the INI
                ' value keep their previous values.
                If gbAusVB6pd8 OrElse CType(Me.XpOptWordPrint, RadioButton).Checked Then
                    If CType(Me.chkKopienAlt, CheckBox).Checked Then
                        glAuftraegeKomplett = 2
                    Else
                        glAuftraegeKomplett = 1
                    End If
                    SetIniEntryFromFile("Abschrift", "Komplett", CType(glAuftraegeKomplett.ToString, String), IniFile)
                End If

                If CType(Me.chkBeglAuto, CheckBox).Checked Then
                    SetIniEntryFromFile("Abschrift", "AutoBglWbl", BoolToString(CType(Me.optBeglAutoWeiblich, RadioButton).Checked), IniFile)
                End If

                ' Writing an empty string clears the stored fax printer whenever optFaxT is not
                ' selected.
                If CType(Me.optFaxT, RadioButton).Checked Then
                    SetIniEntryFromFile("Abschrift", "cmbPrinterFax", CType(Me.cmbPrinterFaxN1.Text, String), IniFile)
                Else
                    SetIniEntryFromFile("Abschrift", "cmbPrinterFax", "", IniFile)
                End If

                If Me.chkFaxClipbrd.Enabled Then
                    SetIniEntryFromFile("Fax", "NrInClpbrd", BoolToString(CType(Me.chkFaxClipbrd, CheckBox).Checked), IniFile)
                End If

                If Me.chkAutoSpeich.Enabled Then SetIniEntryFromFile("Allgemein", "DDSpeichern", BoolToString(CType(Me.chkAutoSpeich, CheckBox).Checked), IniFile)

                ' Reset to "0" on every save, regardless of any control.
                SetIniEntryFromFile("PDF", "Druck", "0", IniFile)

                If Not mbHideAnschreiben Then
                    SetIniEntryFromFile("Anschreiben", "BK", GibBKNummer(Me.cbBKNrKB.Text), IniFile)
                    SetIniEntryFromFile("Anschreiben", "ZUST", GibDateiname(Me.XPComboZU.Text), IniFile)
                    SetIniEntryFromFile("Anschreiben", "KB", GibDateiname(Me.XPComboKB.Text), IniFile)
                    SetIniEntryFromFile("Anschreiben", "GFA", GibDateiname(Me.XPComboGFA.Text), IniFile)
                    SetIniEntryFromFile("Anschreiben", "GFM", GibDateiname(Me.XPComboGFM.Text), IniFile)
                    ' EmfBekD is taken from the third combo entry, and only when the combo holds
                    ' exactly three entries.
                    If ListCount(Me.XPComboEMFBEK) = 3 Then
                        SetIniEntryFromFile("Anschreiben", "EmfBekD", CboItem(Me.XPComboEMFBEK, 2).Text, IniFile)
                    End If
                    ' A selected entry beyond the first whose file is missing (RAFileExist returns
                    ' 0) triggers a hint and is reset to index 0 before the index is stored. For
                    ' example, index 2 with a missing file is saved as "0".
                    If Me.XPComboEMFBEK.SelectedIndex > 0 Then
                        If RARuntime.Instance.RAFileExist(Me.XPComboEMFBEK.Text) = 0 Then
                            NewHinweis("Ausgewähltes Empfangsbekenntnis" & vbCrLf & "nicht vorhanden!", "SelvolioDat.st.Hinweis", "")
                            Me.XPComboEMFBEK.SelectedIndex = 0
                        End If
                    End If
                    SetIniEntryFromFile("Anschreiben", "EmfBek", CStr(Me.XPComboEMFBEK.SelectedIndex), IniFile)
                End If

                ' The TKalk options are skipped entirely for PD8.
                If Not bIsPD8 Then
                    If oXPTrace.RADebugFlag Then oXPTrace.Monitor("Sichere Einstellungen", "SchreibeEinstellungenTKalk")
                    SchreibeEinstellungenTKalk()
                End If

                ' The E-Porto settings are saved only when the EPorto page is part of TabControl1.
                If Me.TabControl1.TabPages.Contains(EPorto) Then
                    If oXPTrace.RADebugFlag Then oXPTrace.Monitor("Sichere Einstell(E-Porto)", "Ini-Einträge speichern")
                    SetIniEntryFromFile("EPORTO", "Postauslagen", BoolToString(CType(Me.chkEPortoAuslagen, CheckBox).Checked), IniFile)
                    If CType(Me.chkEPortoAuslagen, CheckBox).Checked Then
                        SetIniEntryFromFile("EPORTO", "Kostenart", CStr(Me.XPcmbEPostAuslagen.SelectedIndex), IniFile)
                    End If

                    ' Without a selected value, ProdID keeps its previous entry.
                    If Not XpCmbEPortoStd.SelectedValue Is Nothing Then
                        SetIniEntryFromFile("EPorto", "ProdID", Me.XpCmbEPortoStd.SelectedValue.ToString, IniFile)
                    End If

                    SetIniEntryFromFile("EPORTO", "Aktiv", BoolToString(CType(Me.XpChkEPortoAktiv, CheckBox).Checked), IniFile)
                    ' User name and password pass through Base64Coded before being written.
                    SetIniEntryFromFile("EPORTO", "Benutzer", Base64Coded(Me.XpTxtEBenutzer.Text), IniFile)
                    SetIniEntryFromFile("EPORTO", "Kennwort", Base64Coded(Me.XpTxtEKennwort.Text), IniFile)
                End If

                SetIniEntryFromFile("Briefkopf", "DNAutor", BoolToString(CType(Me.chkDNAutor, CheckBox).Checked), IniFile)
                SetIniEntryFromFile("Keyboard", "Rauten", BoolToString(CType(Me.chkTextspeicherLöschen, CheckBox).Checked), IniFile)

                ' The print and barcode keys are skipped when gbAusVB6pd8 is set. Codec becomes
                ' Code128 whenever xpCode39 is not checked.
                If Not gbAusVB6pd8 Then
                    SetIniEntryFromFile("Druck", "PDFDruck", BoolToString(CType(Me.XpOptRAPrint, RadioButton).Checked), IniFile)
                    SetIniEntryFromFile("Druck", "PDFSeiteMaximal", BoolToString(CType(Me.XpChkPDFSeitenbereich, CheckBox).Checked), IniFile)

                    Dim Codec As String
                    If CType(Me.xpCode39, RadioButton).Checked Then
                        Codec = "Code39"
                    Else
                        Codec = "Code128"
                    End If

                    SetIniEntryFromFile("Barcode", "Codec", CType(Codec, String), CType(IniFile, String))
                End If

                SetIniEntryFromFile("WWDotNET", "DruckerCache", BoolToString(CType(Me.chkDruckerCache, CheckBox).Checked), IniFile)

                ' Schalter für neue Aktennummern-Übernahme setzen.
                SetIniEntryFromFile("Allgemein", "GetAktennummer", "1", IniFile)


                ' Written to IniFileTV, not to IniFile like its neighbours.
                SetIniEntryFromFile("Spezial", "AlwaysAskForGender", BoolToString(CType(Me.chkAlwaysAskPR, CheckBox).Checked), IniFileTV)

            End If

            ' The text directory is entered relative to the pool path. The full path is only used
            ' for the existence check and for creating the directory.
            TextBack = RARuntime.Instance.RAAddBackSlash(RARuntime.Instance.RAPlatz.sPoolPath) & CType(Me.txtTextverzeichnis.Text, String)
            If oXPTrace.RADebugFlag Then oXPTrace.Monitor("Sichere Einstellungen", "Verzeichnis anlegen " & TextBack)
            If Not System.IO.Directory.Exists(TextBack) Then

                ' On Yes the directory is created. If creation fails, only a message is shown and
                ' the typed name is still used afterwards. On No, TextBack becomes empty, which
                ' leads to the "TEXT\" default below.
                Dim iAntwort As MsgBoxResult = MsgBox("Textverzeichnis existiert nicht!" & vbCr & "Soll es angelegt werden?", CType(MsgBoxStyle.Question + MsgBoxStyle.YesNo, MsgBoxStyle), mksUeberschrift)
                If iAntwort = MsgBoxResult.Yes Then
                    Try
                        MkDir(TextBack)
                    Catch
                        MsgBox("Verzeichnis " & TextBack & vbCr & " konnte nicht angelegt werden!" & vbCr & "(" & Err.Description & ")", MsgBoxStyle.Critical, mksUeberschrift)
                    End Try

                    TextBack = CType(Me.txtTextverzeichnis.Text, String)
                Else
                    TextBack = String.Empty
                End If
            Else
                TextBack = CType(Me.txtTextverzeichnis.Text, String)
            End If

            ' Blank input is stored as "TEXT\", and anything else gets a trailing backslash. For
            ' example, "Briefe" becomes "Briefe\". Data entry 236 is rewritten only when its value
            ' actually changes.
            If String.IsNullOrWhiteSpace(TextBack) Then
                TextBack = "TEXT\"
            Else
                TextBack = RARuntime.Instance.RAAddBackSlash(Me.txtTextverzeichnis.Text)
            End If
            If RARuntime.Instance.RADat(236) <> TextBack Then
                RARuntime.Instance.RAWriteDatDollar(236, TextBack)
            End If

            ' The text-block option goes to the INI file unless gbAusVB6pd8 is set. In that case
            ' it goes to flag t of parameter 100, and only when parameter 5405 is active.
            If Not gbAusVB6pd8 Then
                SetIniEntryFromFile("Allgemein", "UndUndSternLoescheZeile", BoolToString(CType(Me.chkTxtBaustein, CheckBox).Checked), IniFile)
            ElseIf Helper.AufParameterAktiv(5405, 0) Then
                '-- sicherung über rapara schalter T
                AktualisiereParameterWennNoetig(100, "t", CType(Me.chkTxtBaustein, CheckBox).Checked, True)
            End If

            ' And does not short-circuit, so both conditions are always evaluated. radPDFExchange
            ' writes PDFExtended "0". Any other choice writes "1" and additionally stores whether
            ' radXPDF is selected.
            If Helper.AufParameterAktiv(13119, 0) And Not gbAusVB6pd8 Then
                ' pdf-export (PD7)
                If CType(Me.radPDFExchange, RadioButton).Checked Then
                    SetIniEntryFromFile("WWDotNET", "PDFExtended", "0", GlobalIniFile)
                Else
                    SetIniEntryFromFile("WWDotNET", "PDFExtended", "1", GlobalIniFile)
                    SetIniEntryFromFile("WWDotNET", "UseXPDF", BoolToString(CType(Me.radXPDF, RadioButton).Checked), GlobalIniFile)
                End If
            End If

            ' An empty combo text is saved as an empty value, which clears HTMLBriefkopf.
            If Not gbAusVB6pd8 Then
                Dim sHTMLbriefkopf As String
                If String.IsNullOrEmpty(cboEBriefkopf.Text) Then
                    sHTMLbriefkopf = String.Empty
                Else
                    sHTMLbriefkopf = cboEBriefkopf.Text
                End If
                SetIniEntryFromFile("Briefkopf", "HTMLBriefkopf", sHTMLbriefkopf, IniFile)
            End If

            If oXPTrace.RADebugFlag Then oXPTrace.Monitor("Sichere Einstellungen", "Refresh Cache")
            ' Called after all writes, so it picks up every value changed above.
            RARuntime.Instance.RARefresh()
            If oXPTrace.RADebugFlag Then oXPTrace.Monitor("Sichere Einstellungen", "Ende")

        Catch ex As Exception
            If oXPTrace.RADebugFlag(XPtraceSysDebug.XPDebugSonstige) Then oXPTrace.Monitor("SichereEinstellungen", "Fehler", ex.Message)
            ' Err.Description carries the text of the caught exception into the message.
            MsgBox("Fehler beim Speichern der Einstellungen." & vbCr & "(" & Err.Description & ")", MsgBoxStyle.Exclamation, mksUeberschrift)
        End Try
        ' Reached after normal completion and after a caught exception alike.
        Me.Cursor = Cursors.Default
    End Sub
#End Region


    ''' <summary>
    ''' Does nothing when data entry 242 contains "F". Otherwise it writes only if the checksum from
    ''' PruefsummeTKalkEinstellungen differs from lPruefsummeTkalk, so unchanged TKalk options cause
    ''' no writes. Flag M of parameter 280 is updated only for mbVerwalter.
    ''' </summary>
    Private Sub SchreibeEinstellungenTKalk()
        If oXPTrace.RADebugFlag Then oXPTrace.Monitor("Sichere Einstellungen", "SchreibeEinstellungenTKalk")
        If Not RARuntime.Instance.RADat(242).Contains("F") Then
            If PruefsummeTKalkEinstellungen() <> lPruefsummeTkalk Then
                SetIniEntryFromFile("TKalk", "LeerzeichenErsetzen", BoolToString(CType(Me.chkLeerzeichenErsetzen, CheckBox).Checked), IniFile)

                If mbVerwalter Then AktualisiereParameterWennNoetig(280, "M", CType(Me.chkLeerzeichenErsetzen, CheckBox).Checked, True)

                SetIniEntryFromFile("TKalk", "FehlerHinweis", BoolToString(CType(Me.chkFehlerHinweis, CheckBox).Checked), IniFile)
                SetIniEntryFromFile("TKalk", "FehlerDetailliert", BoolToString(CType(Me.chkFehlerDetailliert, CheckBox).Checked), IniFile)
            End If
        End If
    End Sub

#Region "AktualisiereDollar39"
    ''' <summary>
    ''' Data entry 39 holds a text that may be followed by "*" and an additional text. Status 0
    ''' keeps the "*" with an empty suffix, status 1 removes the "*" and its suffix, and status 2
    ''' sets the suffix to vsZusatztext. The entry is read through RAToAnsi and written back through
    ''' RAToOem, and only when it changes.
    ''' </summary>
    Private Function AktualisiereDollar39(vlZusatzStatus As Long, ByVal vsZusatztext As String) As Boolean
        Dim lPos As Integer
        Dim sTemp As String
        Dim sZusatzText As String

        Try
            If oXPTrace.RADebugFlag Then oXPTrace.Monitor("Sichere Einstell", "AktualisiereDollar39")
            vsZusatztext = RTrim(vsZusatztext)
            ' A blank text with status 2 is treated as status 0. For example, "ABC*Foo" with
            ' status 2 and a blank text becomes "ABC*".
            If Len(vsZusatztext) = 0 And vlZusatzStatus = 2 Then
                vlZusatzStatus = 0
            End If

            sTemp = RARuntime.Instance.RAToAnsi(RARuntime.Instance.RADat(39))
            ' InStr is 1-based and returns 0 when there is no "*".
            lPos = InStr(sTemp, "*")
            If lPos = 0 Then
                'kein Zusatzbezeichner vorhanden

                Select Case vlZusatzStatus
                    Case 0
                        sTemp = sTemp & "*"

                    Case 1
                        ' Without a "*", status 1 already matches the stored form, so nothing is
                        ' written.
                        Exit Function

                    Case 2
                        sTemp = sTemp & "*" & vsZusatztext
                End Select
            Else
                ' Mid$ starts right after the "*", so sZusatzText is the current suffix without
                ' its trailing blanks.
                sZusatzText = RTrim(Mid$(sTemp, lPos + 1))

                Select Case vlZusatzStatus
                    Case 0
                        ' A "*" with an empty suffix is already correct for status 0. Otherwise
                        ' everything after the "*" is cut off.
                        If Len(sZusatzText) = 0 Then Exit Function
                        sTemp = Strings.Left(sTemp, lPos)

                    Case 1
                        ' Left with lPos - 1 drops the "*" along with its suffix.
                        sTemp = Strings.Left(sTemp, lPos - 1)

                    Case 2
                        ' No write when the suffix is unchanged. Otherwise, for example, "ABC*Foo"
                        ' with "Bar" becomes "ABC*" & "Bar" = "ABC*Bar".
                        If sZusatzText = vsZusatztext Then Exit Function

                        sTemp = Strings.Left(sTemp, lPos) & vsZusatztext
                End Select
            End If

            sTemp = RARuntime.Instance.RAToOem(sTemp)
            Call RARuntime.Instance.RAWriteDatDollar(39, sTemp)
        Catch ex As Exception

            If oXPTrace.RADebugFlag(XPtraceSysDebug.XPDebugSonstige) Then oXPTrace.Monitor("AktualisiereDollar39", "Fehler", ex.Message)
            ' Failures are traced and passed to GenerateError with this function's name and are
            ' not rethrown.
            Call GenerateError("AktualisiereDollar39")
        End Try
    End Function
#End Region

    ''' <summary>
    ''' Focus is skipped while mbInLoad is set. The text box only matters for status 2, since
    ''' AktualisiereDollar39 ignores the text for statuses 0 and 1.
    ''' </summary>
    Private Sub optRS2_Click(sender As Object, e As EventArgs) Handles optRS2.Click
        Me.txtRechtsschutz.Enabled = True
        If Not mbInLoad Then Me.txtRechtsschutz.Focus()
    End Sub

    Private Sub optRS1_Click(sender As Object, e As EventArgs) Handles optRS1.Click
        Me.txtRechtsschutz.Enabled = False
    End Sub

    Private Sub optRS0_Click(sender As Object, e As EventArgs) Handles optRS0.Click
        Me.txtRechtsschutz.Enabled = False
    End Sub


    ''' <summary>
    ''' Reuses the click handler for a change of selection, then sends a Home keystroke to whichever
    ''' control has focus.
    ''' </summary>
    Private Sub cbBriefkopfNummer_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cbBriefkopfNummer.SelectedIndexChanged
        cbBriefkopfNummer_Click(sender, e)
        SendKeys.Send("{Home}")
    End Sub

    Private Sub cbBKNrKB_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cbBKNrKB.SelectedIndexChanged
        cbBKNrKB_Click(sender, e)
    End Sub

    ''' <summary>
    ''' Appends every printer from Printer.GetAvailablePrinters to the fax printer combo without
    ''' clearing its existing items.
    ''' </summary>
    Private Sub LoadPrinterDriver()
        If oXPTrace.RADebugFlag(XPtraceSysDebug.XPDebug2) Then oXPTrace.Monitor("Einstell öffnen", "LoadPrinterDriver")

        Dim lstPrinterInstalled As List(Of String) = Printer.GetAvailablePrinters()

        For Each Drucker As String In lstPrinterInstalled
            Me.cmbPrinterFaxN1.Items.Add(Drucker)
        Next
        If oXPTrace.RADebugFlag(XPtraceSysDebug.XPDebug3) Then oXPTrace.Monitor("Einstell öffnen", "LoadPrinterDriver")
    End Sub

    ''' <summary>
    ''' Choosing RA print unchecks chkKopienAlt, which matches SichereEinstellungen writing
    ''' Abschrift/Komplett only for Word printing or gbAusVB6pd8. Both dependent controls stay
    ''' disabled without mbGrund.
    ''' </summary>
    Private Sub XpOptRAPrint_CheckedChanged(sender As Object, e As EventArgs) Handles XpOptRAPrint.CheckedChanged
        If CType(Me.XpOptRAPrint, RadioButton).Checked Then
            CType(Me.chkKopienAlt, CheckBox).Checked = False
        End If
        Me.chkKopienAlt.Enabled = mbGrund And Not CType(Me.XpOptRAPrint, RadioButton).Checked
        Me.XpChkPDFSeitenbereich.Enabled = mbGrund And CType(Me.XpOptRAPrint, RadioButton).Checked
    End Sub

    ''' <summary>
    ''' The cost-type combo is enabled only when mbGrund is set and postage expenses are checked.
    ''' SichereEinstellungen stores its index only while that checkbox is checked.
    ''' </summary>
    Private Sub chkEPortoAuslagen_CheckedChanged(sender As Object, e As EventArgs) Handles chkEPortoAuslagen.CheckedChanged
        Me.XPcmbEPostAuslagen.Enabled = mbGrund And CType(Me.chkEPortoAuslagen, CheckBox).Checked
    End Sub
End Class
End Namespace
