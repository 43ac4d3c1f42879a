' Fills the options dialog's controls from stored settings when it opens. InitForm reads the
' per-user 32TEXT.INI, the shared 32DRUCK.INI, the file named by clsIniPrepare (IniFile), a
' GLOBAL.INI and the flag strings returned by RARuntime.Instance.RADat, then checks, selects,
' hides, disables or moves controls to match. The flag gbAusVB6pd8, licence checks and user rights
' decide which tabs and groups stay visible, and a few branches write migrated values back to an
' INI file or to RADat. mbInLoad stays set while loading runs, and any exception in the main block
' is caught and shown in a message box.
Imports galvolin.common.contracts
Imports galvolin.common.ramain
Imports galvolin.ui

Namespace ui
Partial Class frmWordOptions
    Inherits System.Windows.Forms.Form
    ''' <summary>Index of a list box item that was not found (Win32 LB_ERR).</summary>
    Private Const LB_ERR As Integer = -1


    ''' <summary>
    ''' Must run on the UI thread, so a call from another thread re-enters itself through Invoke.
    ''' The main block is ordered: combos are filled before their stored selections are applied,
    ''' rights and licence rules (BeachteRechte, BeachteLizenz) run after the plain values are
    ''' loaded, and the letterhead click handlers run near the end so they see the final selections.
    ''' </summary>
    Private Sub InitForm()

        Dim i, ia, x, sprache As Integer
        Dim stmp As String = ""
        Dim sEmpfaenger As String
        Dim sIniPfad As String
        Dim sText As String
        Dim bDocX As Boolean = False
        Dim aFlds As clsIniPrepare = Nothing

        ' Letterhead lookup helper; it supplies the lists for cbBriefkopfNummer, cbBKNrKB and
        ' cboEBriefkopf and is disposed at 921 once the last list has been loaded.
        Dim bBK As clsBKsWW = New clsBKsWW(Me.Name)
        Dim oneXPComfo As galvolin.ui.XPComfo
        ' The five field-format combos; combo x is driven by character x+1 of the FormatDollar7
        ' string read at 502.
        Dim aDollar7enu() As galvolin.ui.XPComfo = _
            {cmbDollar70, cmbDollar71, cmbDollar72, cmbDollar73, cmbDollar74}


        '~~~~~~~ die Dollar-Menüs ~~~~~~~~~~~~~~~~~~~

        Dim d7e2Strs As New Dictionary(Of Integer, String)
        ' Order in which field numbers are added to each format combo; the last entry (5) is the
        ' fallback item chosen when a stored digit matches no field.
        Dim aFeldnummern() As Integer


        Dim oneTabPage As System.Windows.Forms.TabPage = Nothing
        Dim his As String
        ' Set to True only while the cover-letter block runs, and reset unconditionally at 142.
        Dim bKorr As Boolean


        ' Controls whether the NoKontext setting is read at 727.
        Dim bReset As Boolean = False

        ' After Invoke returns, the caller's thread carries on to the statements after End If
        ' (trace, TabControl1 visibility, aFlds check), so those run on both paths.
        If Me.InvokeRequired Then
            'CrossThreadCall --> Delegat verwenden
            If oXPTrace.RADebugFlag Then oXPTrace.Monitor("InitForm", "Synchronisation erforderlich")
            ' Invoke is synchronous, so the calling thread waits until the UI-thread run of
            ' InitForm has finished.
            Dim d As New OwnInvoke(AddressOf InitForm)
            Me.Invoke(d)
        Else

            ' Decides whether grpPrintMenu is shown; it is set to False at 543 before it is read.
            Dim bBKGeladen As Boolean

            If oXPTrace.RADebugFlag Then oXPTrace.Monitor("InitForm", "Init...")
            ' The wait cursor is restored at 969, which is after the Catch, so it resets even when
            ' loading fails.
            Me.Cursor = Cursors.WaitCursor

            ' Maps field number to the label shown in the Dollar7 format combos; keys 1 to 8 match
            ' the numbers in aFeldnummern.
            d7e2Strs.Add(1, "Aktennummer")
            d7e2Strs.Add(2, "Sachbearbeiter")
            d7e2Strs.Add(3, "Referat")
            d7e2Strs.Add(4, "Aktenkennzeichen")
            d7e2Strs.Add(5, "entfällt")
            d7e2Strs.Add(6, "Aktennummer ohne Jahrgang")
            d7e2Strs.Add(7, "Aktenjahrgang")
            d7e2Strs.Add(8, "Datenpoolbezeichnung")
            ' Key 1 already exists, so the indexer is used to replace its label; a second Add with
            ' the same key would throw.
            d7e2Strs(1) = "Aktennummer mit Jahrgang"

            ' Gives eight items per combo in this display order, e.g. item 0 is "Aktenjahrgang"
            ' (7) and item 7 is "entfällt" (5).
            aFeldnummern = New Integer() {7, 4, 1, 6, 8, 3, 2, 5}

            Try
                ' Held True until 968; the outer Catch does not rethrow, so the flag is always
                ' cleared.
                mbInLoad = True
                'DEFAULTs einlesen
                Parameter_einlesen(Not gbBenutzerDZvonAussen)
                ' Per-user settings file: pool path with a trailing backslash, then BENUTZER\<user
                ' number>\32TEXT.INI, e.g. user 12 gives ...\BENUTZER\12\32TEXT.INI.
                IniFileTV = RARuntime.Instance.RAAddBackSlash(RARuntime.Instance.RAPlatz.sPoolPath) & "BENUTZER\" & RARuntime.Instance.RABenutzer.lNummer & "\32TEXT.INI"
                ' Shared print settings file in the pool's BENUTZER folder, used for ZuHänden and
                ' PDF_Word below.
                sIniDruck = RARuntime.Instance.RAAddBackSlash(RARuntime.Instance.RAPlatz.sPoolPath) & "BENUTZER\32DRUCK.INI"


                ' aFlds supplies the INI paths and the cover-letter data; it is released at 149,
                ' so the Dispose at 977 only runs when an exception is thrown before that line.
                aFlds = New clsIniPrepare(Me.Name)

                ' IniFile is taken from aFlds before PrepareRAWORDini runs, and most later
                ' RAGetProfile calls read from it.
                IniFile = aFlds.sRAWORDiniPfad
                aFlds.PrepareRAWORDini()
                IniFileGlobal = aFlds.sWWDRCKiniPfad

                'Schalter debug od. live
                If gbAusVB6pd8 Then
                    mbHideAnschreiben = False
                Else
                    If RARuntime.Instance.RADat(644).Contains("EV") Then
                        mbHideAnschreiben = False
                    Else
                        If IsRM8() Then
                            mbHideAnschreiben = True
                        ElseIf IsNebenbenutzerOhneSchreibrecht() Then
                            mbHideAnschreiben = True
                        Else
                            mbHideAnschreiben = True
                        End If
                    End If
                End If

                If Not mbHideAnschreiben Then
                    ' The value put into i here is replaced at 106 before it is read.
                    i = aFlds.GetDatenZustellanschreiben()
                    ' The helper returns an index for the text in the given combo, and that index
                    ' becomes the selection.
                    XPComboKB.SelectedIndex = FuegeTextHinzuOderGibIhnWennErSchonDaIst(XPComboKB, aFlds.sTextKB)
                    XPComboZU.SelectedIndex = FuegeTextHinzuOderGibIhnWennErSchonDaIst(XPComboZU, aFlds.sTextZUST)
                    stmp = aFlds.sGFAnwalt
                    XPComboGFA.SelectedIndex = GibIndexVonText(stmp)
                    stmp = aFlds.sGFfuerMandant
                    XPComboGFM.SelectedIndex = GibIndexVonText(stmp)

                    ' Stored count 0, 1 or 2 picks one of the three delivery options; any other
                    ' value checks none of them here.
                    i = aFlds.lAnzahlDEF
                    Select Case i
                        Case 0
                            optZustell0.Checked = True
                        Case 1
                            optZustell1.Checked = True
                        Case 2
                            optZustell2.Checked = True
                    End Select
                    ' Stored cover-letter letterhead number; it keeps its initial 0 when the
                    ' cover-letter block is skipped, and 0 means "follow the main letterhead" at
                    ' 233.
                    sprache = aFlds.lBK

                    ' Item order is fixed: index 0 is "<ohne>", index 1 the standard EB1.RTF under
                    ' the data path, index 2 an optional custom path from EmfBekD.
                    XPComboEMFBEK.Add("<ohne>")
                    XPComboEMFBEK.Add(RARuntime.Instance.RAAddBackSlash(RARuntime.Instance.RAPlatz.sDatPath) & "STANDARD\EB1.RTF")

                    stmp = RARuntime.Instance.RAGetProfile("Anschreiben", "EmfBekD", "", IniFile)
                    ' Len returns a number, and any non-zero length counts as True, so only a
                    ' non-empty custom path adds a third item.
                    If Len(stmp) Then
                        XPComboEMFBEK.Add(stmp)
                    End If

                    XPComboEMFBEK.SelectedIndex = 0
                    ' EmfBek holds the index of the selected item, default "0" for "<ohne>"; Val
                    ' turns the text into that index.
                    stmp = RARuntime.Instance.RAGetProfile("Anschreiben", "EmfBek", "0", IniFile)
                    XPComboEMFBEK.SelectedIndex = Val(stmp)

                    bKorr = True
                Else
                    lblD45.Visible = False
                    optZustell0.Visible = False
                    optZustell1.Visible = False
                    optZustell2.Visible = False
                    chkAnschreibAorO.Visible = False
                End If

                ' Moves chkTextspeicherLöschen into GroupBox4 one row below XPchkERV, using the
                ' gap between chkDictanet2000 and chkAltGr as the row pitch.
                chkTextspeicherLöschen.Parent = GroupBox4
                chkTextspeicherLöschen.Top = XPchkERV.Top + (chkAltGr.Top - chkDictanet2000.Top)
                chkTextspeicherLöschen.Left = XPchkERV.Left
                chkTextspeicherLöschen.TabIndex = XPchkERV.TabIndex + 1
                bKorr = False

                'Druckdialog Anzeige immer
                chkAlwaysAskPR.Top = chkTextspeicherLöschen.Top + (chkAltGr.Top - chkDictanet2000.Top)
                chkAlwaysAskPR.TabIndex = chkTextspeicherLöschen.TabIndex + 1
                ' Read from the per-user 32TEXT.INI; only the value 1 checks the box, and a
                ' missing key gives "0".
                chkAlwaysAskPR.Checked = Val(RARuntime.Instance.RAGetProfile("Spezial", "AlwaysAskForGender", "0", IniFileTV)) = 1

                aFlds = Nothing

                ' Mobile-box installations get neither the administrator flag nor the basic right,
                ' whatever the user's stored rights are.
                If IsRMMobilBox() Then
                    mbVerwalter = False
                    mbGrund = False

                Else
                    mbVerwalter = RARuntime.Instance.RAIsRecht(Rechtvariable.eOPTRAEndbenutzer)
                    mbGrund = RARuntime.Instance.RAIsRecht(Rechtvariable.eOPTRAGrund)

                End If

                ' Relabels texts that name printing so they refer to drafts instead.
                If ELOstattEAkte() Then
                    Label6.Text = EntwurfStattDruck(Label6.Text)
                    chkDDNonlyLast.Text = "Entwurfsdateinummer nur auf letzte Abs&chrift"
                End If

                XpsAbschluss1.IsEinstellungenDialogAbschluss = True

                optTermin.Text = "T&ermine zur Akte"

                radStandardPrintProcessor.Visible = False
                ' The standard print-processor option is hidden, and chkDruckerCache moves into
                ' its horizontal position.
                chkDruckerCache.Left = radStandardPrintProcessor.Left

                radExtendedPrintProcessor.Visible = False


                Call LeseEinstellungenTKalk()

                lblBriefkopfPfad.Tag = "1000"
                lblBKPfadKB.Tag = "1000"

                ' ds is a copy of the loaded letterhead list and is bound to the main letterhead
                ' combo.
                Dim ds As New List(Of clsBKsWW.ComboFeldEintrag)(bBK.LoadBriefkopfNummer)
                ' An editable drop-down with suggest-append autocomplete lets the user type a
                ' letterhead number and pick from the matching list items.
                cbBriefkopfNummer.DropDownStyle = ComboBoxStyle.DropDown
                cbBriefkopfNummer.AutoCompleteMode = AutoCompleteMode.SuggestAppend
                cbBriefkopfNummer.AutoCompleteSource = AutoCompleteSource.ListItems

                cbBriefkopfNummer.DataSource = ds
                cbBriefkopfNummer.DisplayMember = "Anzeige"
                cbBriefkopfNummer.ValueMember = "BKNr"
                msStandardpfad = bBK.StandardPfad
                ' Falls back to <pool path in upper case>STANDARD when the helper returns no
                ' standard path.
                If String.IsNullOrEmpty(msStandardpfad) Then
                    msStandardpfad = RARuntime.Instance.RAAddBackSlash(RARuntime.Instance.RAPlatz.sPoolPath).ToUpper & "STANDARD"
                End If

                'Anschreiben Zugehörige Briefköpfe
                If Not mbHideAnschreiben Then
                    ' A separate list copy gives this combo its own binding position; two combos
                    ' bound to the same list object in one BindingContext would share their
                    ' current item.
                    cbBKNrKB.DataSource = New List(Of clsBKsWW.ComboFeldEintrag)(ds)
                    cbBKNrKB.DisplayMember = "Anzeige"
                    cbBKNrKB.ValueMember = "BKNr"
                Else
                    cbBKNrKB.Visible = False
                    lblD41.Visible = False
                    XPComboKB.Visible = False
                    lblD42.Visible = False
                    XPComboGFA.Visible = False
                    lblD43.Visible = False
                    Me.XPComboEMFBEK.Visible = False
                    lblD46.Visible = False
                    XPButOeff3.Visible = False
                    XPComboGFM.Visible = False
                    Label7.Visible = False
                    XPButOeffnen.Visible = False
                    XPComboZU.Visible = False
                    lblD44.Visible = False
                    XPButOeff2.Visible = False
                    lblBKPfadKB.Visible = False
                    GroupBox12.Visible = False

                End If


                '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~

                ia = Val(GetIniEntryGgfMobil("Briefkopf", "Briefkopfnummer", "", IniFile))
                ' A stored number of 0, or no stored number at all, selects the first letterhead.
                ' Otherwise the combo is matched by value; if no item has that value,
                ' SelectedIndex is LB_ERR and miSelIndexBK falls back to 0.
                If ia Then
                    cbBriefkopfNummer.SelectedValue = ia
                    miSelIndexBK = cbBriefkopfNummer.SelectedIndex
                    If miSelIndexBK = LB_ERR Then miSelIndexBK = 0
                    If Not mbHideAnschreiben Then
                        ' Tries the stored cover-letter letterhead first; if no item has that
                        ' number, sprache is reset to 0 so the main letterhead's index is copied
                        ' below.
                        If sprache Then
                            cbBKNrKB.SelectedValue = sprache
                            If cbBKNrKB.SelectedIndex = LB_ERR Then sprache = 0
                        End If
                        If sprache = 0 Then
                            cbBKNrKB.SelectedIndex = cbBriefkopfNummer.SelectedIndex
                            ' The click handler runs only when the copied index landed on an item;
                            ' it runs again at 765.
                            If cbBKNrKB.SelectedIndex <> LB_ERR Then Call cbBKNrKB_Click(Me, New System.EventArgs)
                        End If
                    End If
                Else
                    cbBriefkopfNummer.SelectedIndex = 0
                End If

                '~~~~~~~ Durcklauf-Format ~~~~~~~~~~~~~~~~~~~
                stmp = GetDruckdateiformat(IniFile, bDocX, gbWordDOCX)
                ' The returned format string picks the option; anything other than "RTF" or
                ' "DOCX", an empty result included, checks the DOC option. bDocX starts False and
                ' is checked after the call.
                Select Case stmp
                    Case "RTF"
                        optDDrtf.Checked = True
                    Case "DOCX"
                        optDDdocX.Checked = True
                    Case Else
                        optDDdoc.Checked = True
                End Select

                ' When bDocX is False and RADat(256) has no lowercase "r", all three format
                ' options are locked and frame XPFraA1 is hidden. The layout below closes the gap
                ' it leaves.
                If bDocX = False Then
                    If InStr(RARuntime.Instance.RADat(256), "r") = 0 Then
                        optDDrtf.Enabled = False
                        optDDdoc.Enabled = False
                        optDDdocX.Enabled = False
                        XPFraA1.Visible = False
                        ' Gap to close: e.g. XPFraA1.Top 10 and XPFraA2.Top 90 give i = 80, so
                        ' XPFraA2 moves to 10 and both group boxes move up 80 while GroupBox4
                        ' grows by 80, keeping its bottom edge in place.
                        i = XPFraA2.Top - XPFraA1.Top
                        XPFraA2.Top = XPFraA1.Top
                        GroupBox3.Top = GroupBox3.Top - i
                        GroupBox4.Top = GroupBox4.Top - i
                        GroupBox4.Height = GroupBox4.Height + i
                    End If
                End If
                '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~

                '~~~~~~~ TextBaUstein-Format ~~~~~~~~~~~~~~~~~~~
                sIniPfad = IniFile

                ' Val of a missing key's "" is 0, so no stored format selects optTextInsert0; 2
                ' selects option 2 and any other number option 1.
                i = Val(RARuntime.Instance.RAGetProfile("Allgemein", "Textbausteinformat", "", sIniPfad))

                Select Case i
                    Case 0
                        optTextInsert0.Checked = True
                    Case 2
                        optTextInsert2.Checked = True
                    Case Else
                        optTextInsert1.Checked = True
                End Select

                '~~~~~~~ TextBaUstein-Pfad ~~~~~~~~~~~~~~~~~~~

                sText = RARuntime.Instance.RADat(236)
                ' The text block directory is shown as stored in RADat(236), not read from an INI
                ' file.
                txtTextverzeichnis.Text = sText
                '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~


                chkBMandantenbetreff.Checked = InStr(RARuntime.Instance.RADat(186), "C") > 0


                '~~~~~~~ Anlagestrichposition ~~~~~~~~~~~~~~~~~~~

                sIniPfad = IniFile

                ' Default position 12; Format pads to two digits, so 5 is shown as "05".
                i = Val(RARuntime.Instance.RAGetProfile("Anlage", "Pos", "12", sIniPfad))
                txtAnlStrich.Text = Format(i, "00")
                PruefeAnlagestrichPos(0)

                '~~~~~~~ DiktaNet nach WINWORD starten ~~~~~~~~~~~~~~~~~~~
                chkDictanet2000.Text = "DictaNet Player mit MS Word starten"

                ' With the Essentials licence the DictaNet option is forced off and locked.
                If LizenzIsRAEssentials() Then
                    chkDictanet2000.Checked = False
                    chkDictanet2000.Enabled = False
                Else
                    ' Replace acts on every "y"; the text set at 301 has one, in "Player", which
                    ' becomes the Alt+Y access key.
                    chkDictanet2000.Text = Replace(chkDictanet2000.Text, "y", "&y")

                    chkDictanet2000.Checked = InStr(RARuntime.Instance.RADat(246), "H") > 0


                End If

                '~~~~~~~ Betreffzeile kurz  ~~~~~~~~~~~~~~~~~~~

                chkBetreffAdrLangKurz.Checked = InStr(RARuntime.Instance.RADat(194), "a") = 0

                ' The JURA e-mail option is shown only when the RADat(23) string starts with this
                ' fixed prefix; otherwise it keeps its designer visibility and state.
                If RARuntime.Instance.RADat(23).StartsWith("Fa. Beispiel") Then
                    chkJURAemailMitAkte.Visible = True

                    chkJURAemailMitAkte.Checked = Val(RARuntime.Instance.RAGetProfile("Jura", "BetreffMitAkte", "1", IniFileGlobal)) = 1
                End If

                ''''''''''''''''''''''''''''''''''''''''''''''
                ''
                '' Allgemein
                ''
                ''''''''''''''''''''''''''''''''''''''''''''''

                '~~~~~~~ WiedervorlageAutomatik ~~~~~~~~~~~~~~~~~~~

                sIniPfad = IniFile

                ' Only the value 1 checks the box; a missing key reads as "" and Val gives 0.
                chkWVöffnen.Checked = Val(RARuntime.Instance.RAGetProfile("Allgemein", "Wiedervorlage", "", sIniPfad)) = 1
                Dim iAutomatik = Val(RARuntime.Instance.RAGetProfile("Allgemein", "TerminOderWV", "", sIniPfad))
                ' 1 selects appointments, and every other value, a missing key included, selects
                ' resubmission (WV).
                If iAutomatik = 1 Then
                    optTermin.Checked = True
                Else
                    optWV.Checked = True
                End If

                'wenn ausgehend von 20.01 und keine Lizenz 2001
                If RARuntime.Instance.RAlLizenz2001 > 0 AndAlso Not RARuntime.Instance.RAb_ModulIstLizenziert(14) Then
                    mbLizenzTermineFehlt = True
                    optWV.Checked = True
                End If

                ' Both automation options can be used only while opening resubmissions is switched
                ' on.
                If Not chkWVöffnen.Checked Then
                    optTermin.Enabled = False
                    optWV.Enabled = False
                Else
                    optTermin.Enabled = Not mbLizenzTermineFehlt ' nur Gr / EV
                    optWV.Enabled = True
                End If


                ' "D" in RADat(189) unchecks chkInSachen0 and hides chkInSachen1;
                ' chkInSachen1.Checked is still loaded at 366 either way.
                If InStr(RARuntime.Instance.RADat(189), "D") Then
                    chkInSachen0.Checked = False
                    chkInSachen1.Visible = False
                Else
                    chkInSachen0.Checked = True
                    chkInSachen1.Visible = True
                End If
                '~~~~~~~ In Sachen:  ~~~~~~~~~~~~~~~~~~~

                chkInSachen1.Checked = InStr(RARuntime.Instance.RADat(18), "g") = 0

                ' Inverted flags: the placeholder boxes are checked when the letter is absent from
                ' RADat(280).
                chkLeerePlatzhalter.Checked = InStr(RARuntime.Instance.RADat(280), "K") = 0
                chkLeereBetreffzeilen.Checked = InStr(RARuntime.Instance.RADat(280), "L") = 0

                chkZuHänden.Visible = True
                chkZuHänden.Enabled = True

                ' 32DRUCK.INI defaults to "3" when the key is missing, which lands in Case Else.
                ' That branch copies the value from IniFile (default 1) into 32DRUCK.INI, so later
                ' loads take Case 1 or Case 0; e.g. IniFile value 0 writes "0" and leaves the box
                ' unchecked.
                Select Case Val(RARuntime.Instance.RAGetProfile("Allgemein", "ZuHänden", "3", sIniDruck))
                    Case 1
                        chkZuHänden.Checked = True
                    Case 0
                        chkZuHänden.Checked = False
                    Case Else
                        'umschalten auf statische Liste
                        ia = Val(RARuntime.Instance.RAGetProfile("Allgemein", "ZuHänden", "1", IniFile))
                        SetIniEntryFromFile("Allgemein", "ZuHänden", ia.ToString, sIniDruck)
                        chkZuHänden.Checked = ia > 0


                End Select


                chkStoppstelleAutomatisch.Checked = Val(RARuntime.Instance.RAGetProfile("Allgemein", "StoppstelleAutomatisch", "1", IniFile)) = 1

                ' rubrum vertreter
                chkRubrumVertreter.Checked = Val(RARuntime.Instance.RAGetProfile("Allgemein", "VertRubRum", "", IniFileTV)) = 1
                '~~~~~~~ Schnittstellenmeldungen immer anzeigen ~~~~~~~~~~~~~~~~~~~
                chkBKAustausch.Checked = Val(RARuntime.Instance.RAGetProfile("Allgemein", "Briefkofaustausch", "", IniFile)) = 1

                ' The same checkbox is loaded from SchnittstelleImmer and hidden when gbAusVB6pd8
                ' is set, and from Startprotokoll with a new caption otherwise.
                If gbAusVB6pd8 Then
                    chkMeldung.Checked = Val(RARuntime.Instance.RAGetProfile("Allgemein", "SchnittstelleImmer", "1", IniFile)) = 1
                    chkMeldung.Visible = False
                Else
                    chkMeldung.Text = "Erweiterte &Protokollierung (Tagesprotokoll)"
                    chkMeldung.Checked = Val(RARuntime.Instance.RAGetProfile("Allgemein", "Startprotokoll", "", IniFile)) = 1
                End If


                ' Always hidden and disabled, whatever is stored.
                chkNoMenues.Enabled = False
                chkNoMenues.Visible = False

                ' Always True at this point, so NoKontext is always read at 727.
                bReset = True ' ??? nur, wenn gleich Abschluss

                ' RADat(39) is split at its first "*". Without a "*", a value of length 1 to 18
                ' limits the text box to 19 minus that length, e.g. "ABCDE" gives 14, and option 1
                ' is checked.
                i = InStr(RARuntime.Instance.RADat(39), "*")
                If i = 0 Then
                    ia = Len(RARuntime.Instance.RADat(39))
                    If ia > 0 And ia < 19 Then
                        txtRechtsschutz.MaxLength = 19 - ia
                    End If
                    optRS1.Checked = True
                Else
                    ' With a "*" at position i > 1 the limit is 20 - i, e.g. "ABC*XYZ" gives 16; a
                    ' leading "*" leaves MaxLength unchanged.
                    If i <> 1 Then
                        txtRechtsschutz.MaxLength = 20 - i
                    End If

                    ' Text after the "*", right-trimmed and converted by RAToAnsi; non-empty text
                    ' checks option 2 and fills the box, empty text checks option 0.
                    stmp = RARuntime.Instance.RAToAnsi(RTrim(Mid$(RARuntime.Instance.RADat(39), i + 1)))
                    If Len(stmp) Then
                        optRS2.Checked = True
                        txtRechtsschutz.Text = stmp
                    Else
                        optRS0.Checked = True
                        txtRechtsschutz.Text = String.Empty
                    End If
                End If

                '~~~~~~~ Standardstoppstelle ~~~~~~~~~~~~~~~~~~~

                If InStr(RARuntime.Instance.RADat(134), "k") Then
                    optDollar101.Checked = True
                ElseIf InStr(RARuntime.Instance.RADat(134), "K") Then
                    optDollar102.Checked = True
                Else
                    optDollar100.Checked = True

                End If
                chkGerichtsanrede.Checked = InStr(RARuntime.Instance.RADat(606), "Q") > 0

                ''''''''''''''''''''''''''''''''''''''''
                ''''' Tastaturbelegung
                '''   
                stmp = RARuntime.Instance.RAGetProfile("Keyboard", "AltGr", "ON", IniFile)
                chkAltGr.Checked = InStr(stmp, "ON") > 0
                chkAltGr.Text = "Tastaturkürzel mit Alt&Gr für Infodesk nutzen"
                ''''''''''''''''''''''''''''''''''''''''

                XPchkERV.Checked = InStr(RARuntime.Instance.RADat(642), "L") > 0

                ' Licence level above 1 with module 88 locks the encryption option and removes
                ' every "AL" from RADat(146), persisting the change through RAWriteDatDollar.
                ' Without module 88, or at lower licence levels, "AL" checks encryption and an "i"
                ' in RADat(100) checks the second option.
                If RARuntime.Instance.RAlLizenz2001 > 1 Then
                    ''20.05 Lizenz E wenn Modul 88 (e-Postfach) aktiv
                    If RARuntime.Instance.RAb_ModulIstLizenziert(88) Then
                        XPchkAktVerschl.Enabled = False ' "mb ab V 2.0"  'immer lizenziert 
                        ' ist ein Jahrhundert in einer Nacht:
                        If InStr(RARuntime.Instance.RADat(146), "AL") Then
                            sText = Replace(RARuntime.Instance.RADat(146), "AL", "")
                            RARuntime.Instance.RAWriteDatDollar(146, sText)
                        End If
                    Else
                        ' 20.05 - Lizenz D 
                        If InStr(RARuntime.Instance.RADat(146), "AL") Then
                            XPchkAktVerschl.Checked = True
                            XPchkAktK.Checked = InStr(RARuntime.Instance.RADat(100), "i") > 0
                        End If
                    End If
                ElseIf InStr(RARuntime.Instance.RADat(146), "AL") Then
                    XPchkAktVerschl.Checked = True
                    XPchkAktK.Checked = InStr(RARuntime.Instance.RADat(100), "i") > 0
                End If

                ''''  bb120 : auch Lizenz F Module 2 nötig
                If XPchkAktVerschl.Enabled AndAlso XPchkAktVerschl.Checked AndAlso RARuntime.Instance.RAb_ModulIstLizenziert(2) Then
                Else
                    XPchkAktK.Enabled = False ' mb ab V 2.0
                    ' ist ein Jahrhundert in einer Nacht:
                    If InStr(RARuntime.Instance.RADat(100), "i") Then
                        sText = Replace(RARuntime.Instance.RADat(100), "i", "")
                        RARuntime.Instance.RAWriteDatDollar(100, sText)
                    End If
                End If

                'Global.ini 
                If DatenpoolAktiv() Then
                    stmp = RARuntime.Instance.RAAddBackSlash(RARuntime.Instance.RAPlatz.sPoolPath)
                Else
                    stmp = RARuntime.Instance.RAAddBackSlash(RARuntime.Instance.RAPlatz.sDatPath)
                End If

                stmp &= "BENUTZER\GLOBAL.INI"

                ' With encryption checked, the Dollar7 option is forced off and locked instead of
                ' read.
                If XPchkAktVerschl.Checked = False Then
                    chkDollarSieben.Checked = Val(RARuntime.Instance.RAGetProfile("WINWORD2000", "Dollar7benu", "", stmp)) = 1
                Else
                    chkDollarSieben.Enabled = False
                    chkDollarSieben.Checked = False
                End If

                ' The stmp argument is still the GLOBAL.INI path when the call is evaluated; the
                ' result then replaces it with the format string, default "1230".
                stmp = RARuntime.Instance.RAGetProfile("WINWORD2000", "FormatDollar7", "1230", stmp)
                For x = 0 To aDollar7enu.Length - 1
                    oneXPComfo = aDollar7enu(x)
                    ' Each combo gets all eight labels in aFeldnummern order, with ItemData
                    ' holding the field number so a digit can be matched by value.
                    For i = 0 To aFeldnummern.Length - 1
                        oneXPComfo.Add(d7e2Strs(aFeldnummern(i)))
                        CboItem(oneXPComfo, i).ItemData = aFeldnummern(i)
                    Next i
                    ' Digit x+1 selects the item with that field number. With "1230", combo 0 gets
                    ' field 1, combo 1 field 2 and combo 2 field 3. Combo 3's digit 0 and combo
                    ' 4's missing fifth character both give 0, which matches no field, so those
                    ' combos fall back at 510 to the last item, field 5.
                    oneXPComfo.SelectedIndex = GetListIndexFromItemData(oneXPComfo, Val(Mid$(stmp, x + 1, 1)))
                    If oneXPComfo.SelectedIndex = LB_ERR Then oneXPComfo.SelectedIndex = ListCount(oneXPComfo) - 1
                Next x
                '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~


                Call Dollar7anzeige(chkDollarSieben.Checked)

                ' SchlüsselConfirmation
                If oXPTrace.RADebugFlag Then oXPTrace.Monitor("InitForm", "Lese_Einstellung...")
                Call Lese_Einstellung()
                '~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~~


                '''''''''''''''''''''''''''
                ''
                '' WWOPT 2016 Beglaubigungsschema [haken raus]
                ''

                chkBeglRahm.Checked = InStr(RARuntime.Instance.RADat(280), "P") = 0
                chkBeglGrau.Checked = InStr(RARuntime.Instance.RADat(280), "p") > 0
                chkBeglGrau.Enabled = True


                ' Without "Q" the automatic certification is off and its four sub-options are
                ' disabled; they are still checked below so they hold a state when re-enabled.
                If InStr(RARuntime.Instance.RADat(280), "Q") Then
                    chkBeglAuto.Checked = True
                Else
                    chkBeglAuto.Checked = False
                    optBeglAutoLinks.Enabled = False
                    optBeglAutoRechts.Enabled = False
                    optBeglAutoWeiblich.Enabled = False
                    optBeglAutoMann.Enabled = False
                End If

                ' With the value False set here, grpPrintMenu stays hidden and GroupBox12 moves up
                ' to its position.
                bBKGeladen = False
                grpPrintMenu.Visible = bBKGeladen
                If bBKGeladen Then
                    GroupBox12.Top = 221
                Else
                    GroupBox12.Top = grpPrintMenu.Top
                End If

                chkDruckdialogEx.Checked = InStr(RARuntime.Instance.RADat(644), "EV") > 0
                ' XPchkERV is hidden, and the two checkboxes below move up one row. chkAlwaysAskPR
                ' must move first, because it takes chkTextspeicherLöschen's top before that one
                ' moves into XPchkERV's spot.
                If chkDruckdialogEx.Checked And Not gbAusVB6pd8 Then
                    XPchkERV.Visible = False
                    If Not bBKGeladen Then
                        chkAlwaysAskPR.Top = chkTextspeicherLöschen.Top
                        chkTextspeicherLöschen.Top = XPchkERV.Top
                    End If
                End If

                If InStr(RARuntime.Instance.RADat(601), "K") > 0 Then
                    optBeglAutoLinks.Checked = True
                Else
                    optBeglAutoRechts.Checked = True
                End If
                ' A stored 0, or a missing key, selects male; any other number selects female.
                Select Case Val(RARuntime.Instance.RAGetProfile("Abschrift", "AutoBglWbl", "", IniFile))
                    Case 0
                        optBeglAutoMann.Checked = True
                    Case Else
                        optBeglAutoWeiblich.Checked = True

                End Select

                Dim sPrint As String

                sPrint = RARuntime.Instance.RAGetProfile("Abschrift", "cmbPrinterFax", "", IniFile)

                ' The stored fax printer is shown only if the combo finds an item for it;
                ' otherwise the text is cleared.
                If Me.cmbPrinterFaxN1.FindString(sPrint) >= 0 Then
                    Me.cmbPrinterFaxN1.Text = sPrint
                Else
                    Me.cmbPrinterFaxN1.Text = String.Empty
                End If

                ' "FAX" in RADat(256) selects the first fax mode. Otherwise the second mode is
                ' chosen only when a fax printer is stored and found in the combo, and every other
                ' case falls back to the first mode.
                If InStr(RARuntime.Instance.RADat(256), "FAX") > 0 Then
                    optFaxK.Checked = True
                Else
                    'Für die Zukunft: Die Option FAXT nur noch einschalten, um abwärtskompatibel zu sein. 
                    'Eine Änderung jetzt sofort würde die bereits gewohnte Arbeit des Users nachhaltig stören
                    stmp = RARuntime.Instance.RAGetProfile("Abschrift", "cmbPrinterFax", "", IniFile)
                    If Len(stmp) Then
                        If Me.cmbPrinterFaxN1.FindString(stmp) >= 0 Then
                            Me.cmbPrinterFaxN1.Text = stmp
                            optFaxT.Checked = True
                        Else
                            optFaxK.Checked = True
                        End If
                    Else
                        optFaxK.Checked = True

                    End If

                End If

                chkFaxClipbrd.Enabled = True
                ' Any non-zero value checks these two boxes, unlike the "= 1" tests elsewhere.
                chkFaxClipbrd.Checked = Val(RARuntime.Instance.RAGetProfile("Fax", "NrInClpbrd", "", IniFile)) <> 0

                chkAutoSpeich.Enabled = True   ' = VB5.4 Def.Einst  bb16
                chkAutoSpeich.Checked = Val(RARuntime.Instance.RAGetProfile("Allgemein", "DDSpeichern", "", IniFile)) <> 0

                optPDF0.Text = "Mittlere Qualität"
                optPDF1.Text = "Hohe Qualität"


                Dim sInfotext As String = Nothing
                ' Concatenating onto Nothing gives the same result as an empty string, so the
                ' tooltip starts with a line break and uses Cr between lines.
                sInfotext = sInfotext & ControlChars.Cr & "Mittlere Qualität:"
                sInfotext = sInfotext & ControlChars.Cr & "- Geringere Druckqualität, kleinere Datei"
                sInfotext = sInfotext & ControlChars.Cr
                sInfotext = sInfotext & ControlChars.Cr & "Hohe Qualität:"
                sInfotext = sInfotext & ControlChars.Cr & "- Bessere Druckqualität, größere Datei"
                sInfotext = sInfotext & ControlChars.Cr
                sInfotext = sInfotext & ControlChars.Cr & "PDF/A (ISO 19005-1 kompatibel):"
                sInfotext = sInfotext & ControlChars.Cr & "- Diese ISO-Norm definiert ein Standardformat (PDF/A-) für die Langzeitarchivierung"
                sInfotext = sInfotext & ControlChars.Cr & "  und garantiert eine langfristige Lesbarkeit der Dokumente unabhängig davon,"
                sInfotext = sInfotext & ControlChars.Cr & "  mit welcher Anwendungssoftware und auf welchem Betriebssystem sie ursprünglich"
                sInfotext = sInfotext & ControlChars.Cr & "  erstellt wurden."
                sInfotext = sInfotext & ControlChars.Cr
                sInfotext = sInfotext & ControlChars.Cr & "Texte werden als Bitmap gespeichert, wenn Schriftarten nicht in das PDF eingebettet werden können:"
                sInfotext = sInfotext & ControlChars.Cr & "- Falls die Schriftart nicht direkt ins Dokument eingebunden werden kann,"
                sInfotext = sInfotext & ControlChars.Cr & "  erfolgt die Umwandlung des Textes in eine Grafik."

                ToolTip2.ToolTipTitle = "PDF Erstellung über das Microsoft PDF-Add-In:"
                ' AutoPopDelay is in milliseconds, so the long PDF explanation stays up for 20
                ' seconds.
                ToolTip2.AutoPopDelay = 20000
                ToolTip2.SetToolTip(picInfo, sInfotext)

                Panel3.Visible = True

                ' The PDF_Word value in 32DRUCK.INI wins; only when it is empty is the older PDF
                ' setting read from IniFile, default "0".
                stmp = RARuntime.Instance.RAGetProfile("PDF_Word", "Komprimieren", "", sIniDruck)
                If String.IsNullOrEmpty(stmp) Then
                    stmp = RARuntime.Instance.RAGetProfile("PDF", "Komprimieren", "0", IniFile)
                End If
                ' Non-zero compression selects medium quality and zero selects high, so "1" checks
                ' optPDF0 and "0" checks optPDF1.
                optPDF0.Checked = Not Val(stmp) = 0
                optPDF1.Checked = Not optPDF0.Checked

                ' Druck = 2 only produces a trace entry; no control changes.
                If Val(RARuntime.Instance.RAGetProfile("PDF", "Druck", "0", IniFile)) = 2 Then
                    If oXPTrace.RADebugFlag Then oXPTrace.Monitor("frmWordOptions", "GE X-Change Drucker unwirksam!")
                End If


                ' RADat(601) drives both boxes with opposite senses: "I" absent checks duplex,
                ' while "P" present checks chkAnschreibAorO.
                chkAnlStrichDuplex.Checked = InStr(RARuntime.Instance.RADat(601), "I") = 0
                chkDDNonlyLast.Checked = InStr(RARuntime.Instance.RADat(147), "D") > 0
                chkAnschreibAorO.Checked = InStr(RARuntime.Instance.RADat(601), "P") > 0

                ' The StampIt tab is removed in every mode; the e-postage tab is removed only when
                ' gbAusVB6pd8 is set.
                oneTabPage = Me.TabControl1.TabPages("StampIt")
                Me.TabControl1.TabPages.Remove(oneTabPage)

                If gbAusVB6pd8 Then
                    TabControl1.TabPages.Remove(EPorto)

                Else
                    Dim iBreite As Integer = 400
                    lblEPorto3.Width = iBreite
                    lblEPorto4.Width = iBreite
                    XpCmbEPortoStd.Width = iBreite

                    iBreite = 210
                    XPcmbEPostAuslagen.Width = iBreite
                    XpTxtEBenutzer.Width = iBreite
                    XpTxtEKennwort.Width = iBreite
                    btnEPortTestLogin.Width = iBreite
                    btnEPortTestLogin.Left = XpTxtEKennwort.Left
                    btnEPortTestLogin.Height = XPcmbEPostAuslagen.Height + 2

                    ''''''''''''''''''''''''''
                    chkEPortoAuslagen.Checked = Val(RARuntime.Instance.RAGetProfile("EPORTO", "Postauslagen", "1", IniFile)) = 1

                    ' The stored Kostenart is the index into these three entries, default 0 for
                    ' plain postal expenses.
                    XPcmbEPostAuslagen.Add("PO  Postauslagen")
                    XPcmbEPostAuslagen.Add("QA  Postauslagen § 152 II 1a KostO")
                    XPcmbEPostAuslagen.Add("QB  Postauslagen § 152 II 1b KostO")
                    XPcmbEPostAuslagen.SelectedIndex = Val(RARuntime.Instance.RAGetProfile("EPORTO", "Kostenart", "0", IniFile))

                    If Not chkEPortoAuslagen.Checked Then XPcmbEPostAuslagen.Enabled = False

                    ' An inner Try keeps an e-postage failure from stopping the rest of InitForm;
                    ' the error is shown and loading goes on at 721.
                    Try
                        If oXPTrace.RADebugFlag Then oXPTrace.Monitor("InitForm", "init clsEPorto")

                        Dim sUser As String = Nothing
                        Dim sKennwort As String = Nothing
                        Call EPortoLiesBenutzer(sUser, sKennwort)

                        ' No stored user leaves e-postage switched off with empty credentials and
                        ' labels, and no e-postage object is created.
                        If String.IsNullOrEmpty(sUser) Then

                            XpChkEPortoAktiv.Checked = False
                            XpTxtEBenutzer.Clear()
                            XpTxtEKennwort.Clear()
                            XpCmbEPortoStd.Enabled = False
                            lblEPorto0.Clear()
                            lblEPorto2.Clear()
                            lblEPorto3.Clear()
                            lblEPorto4.Clear()
                            lblEPorto5.Clear()
                            lblEPorto6.Clear()

                        Else
                            ' moEPorto is assigned before EPortoLiesProduktDaten is called.
                            moEPorto = New E_Porto.Internetmarke
                            XpTxtEBenutzer.Text = sUser
                            XpTxtEKennwort.Text = sKennwort
                            Call EPortoLiesProduktDaten()


                            XpChkEPortoAktiv.Checked = Val(RARuntime.Instance.RAGetProfile("EPorto", "Aktiv", "0", IniFile)) = 1
                            If oXPTrace.RADebugFlag Then oXPTrace.Monitor("InitForm", "clsEPorto fertig")
                        End If

                    Catch ex As Exception
                        If oXPTrace.RADebugFlag(XPtraceSysDebug.dMONITOR) Then oXPTrace.Monitor("InitForm", "EPorto", ex.Message)
                        MsgBox("Fehler beim Laden der E-Porto Einstellungen." & vbCr & ex.Message, MsgBoxStyle.Exclamation, mksUeberschrift)
                    End Try

                End If


                chkDNAutor.Checked = Val(RARuntime.Instance.RAGetProfile("Briefkopf", "DNAutor", "0", IniFile)) = 1

                ' The global is read from the INI file only while it is 0, and the default is 1. A
                ' stored 2 checks chkKopienAlt, while a stored 0 keeps the global at 0, so the
                ' file is read again the next time.
                If glAuftraegeKomplett = 0 Then glAuftraegeKomplett = Val(RARuntime.Instance.RAGetProfile("Abschrift", "Komplett", "1", IniFile))
                chkKopienAlt.Checked = Not glAuftraegeKomplett = 1


                If bReset Then
                    chkLeaveMyKontextmenuInRuh.Checked = Val(RARuntime.Instance.RAGetProfile("Allgemein", "NoKontext", "", IniFile)) = 1
                End If

                ' Restores the tab the user last had open, from the global
                ' glEinstellungenRegister.
                TabControl1.SelectedIndex = glEinstellungenRegister

                his = GetNewHelpFile()

                ' A help file that does not exist is replaced by Nothing, and Len(Nothing) is 0,
                ' so the fixed hd-wnprn.chm in the help path is used instead.
                If RARuntime.Instance.RAFileExist(his) Then
                    RaHelpProvider1.HelpNamespace = his

                Else
                    his = Nothing

                End If

                If Len(his) = 0 Then
                    RaHelpProvider1.HelpNamespace = RARuntime.Instance.RAAddBackSlash(RARuntime.Instance.RAPlatz.sHelpPath) & "hd-wnprn.chm"

                End If

                RaHelpProvider1.SetHelpNavigator(Me, HelpNavigator.TopicId)
                RaHelpProvider1.SetShowHelp(Me, True)

                ' Called directly so the tab-dependent setup runs for the restored tab; setting
                ' SelectedIndex to its current value raises no event.
                Call TabControl_SelectedIndexChanged(Me, New EventArgs)

                Call BeachteRechte(False)
                If optDDdocX.Enabled Then
                    If Not gbWordDOCX Then
                        ' Or on the window handle and the Boolean acts bitwise, so the DOCX option
                        ' stays enabled only when glWordHandle is 0 and DOCX is already selected.
                        If glWordHandle Or optDDdocX.Checked = False Then
                            optDDdocX.Enabled = False
                        End If
                    End If
                End If
                Call BeachteLizenz()

                Call tipTools(False)
                ' Both handlers run after the rights and licence rules so their work uses the
                ' final letterhead selections; the cover-letter handler may already have run at
                ' 235.
                Call cbBriefkopfNummer_Click(Me, New EventArgs)
                Call cbBKNrKB_Click(Me, New EventArgs)

                '20.06 Rauten: auf Wunsch bb230
                chkTextspeicherLöschen.Checked = Val(RARuntime.Instance.RAGetProfile("Keyboard", "Rauten", "1", IniFile)) = 1

                If gbAusVB6pd8 Then
                    XpPrintProcessor.Visible = False
                Else
                    XpOptRAPrint.Checked = Val(RARuntime.Instance.RAGetProfile("Druck", "PDFDruck", "", IniFile)) = 1
                    XpOptWordPrint.Checked = Not XpOptRAPrint.Checked

                    XpChkPDFSeitenbereich.Checked = Val(RARuntime.Instance.RAGetProfile("Druck", "PDFSeiteMaximal", "", IniFile)) = 1
                End If

                If gbAusVB6pd8 Then
                    chkVorlage.Visible = False
                    picVorlageInfo.Visible = False
                    ' When gbAusVB6pd8 is set, the text block option is shown only if
                    ' AufParameterAktiv(5405, 0) is true and is then read from "t" in RADat(100).
                    ' In the other mode it comes from UndUndSternLoescheZeile in IniFile.
                    If AufParameterAktiv(5405, 0) Then  'gr 80 
                        chkTxtBaustein.Checked = InStr(RARuntime.Instance.RADat(100), "t") > 0
                    Else
                        chkTxtBaustein.Visible = False

                    End If

                Else

                    'Textbausteine "Und und Strichzellen entfernen"
                    chkTxtBaustein.Checked = Val(RARuntime.Instance.RAGetProfile("Allgemein", "UndUndSternLoescheZeile", "0", IniFile)) = 1

                    '20.06
                    chkVorlage.Checked = InStr(RARuntime.Instance.RADat(698), "H") > 0

                    ' The info icon sits 7 pixels to the right of chkVorlage, and its tooltip
                    ' stays up for 15 seconds.
                    picVorlageInfo.Left = chkVorlage.Left + chkVorlage.Width + 7
                    sInfotext = Nothing
                    sInfotext = ControlChars.Cr & "Beim Aufruf von Textbausteinen mit *Bausteinname"
                    sInfotext = sInfotext & ControlChars.Cr & "in der 2. Zeile eines leeren Dokumentes bleiben mit"
                    sInfotext = sInfotext & ControlChars.Cr & "Aktivierung der Einstellung Formatvorlagen sowie"
                    sInfotext = sInfotext & ControlChars.Cr & "Kopf- und Fußzeilen erhalten."

                    ToolTip3.ToolTipTitle = chkVorlage.Text & ":"

                    ToolTip3.AutoPopDelay = 15000
                    ToolTip3.SetToolTip(picVorlageInfo, sInfotext)

                End If

                ' Lines up the five format combos from the first one's Left, each 96 wide at a
                ' 102-pixel step (6-pixel gaps); e.g. a start of 20 gives 20, 122, 224, 326 and
                ' 428.
                x = -1
                For Each oneXPComfo In aDollar7enu
                    If x < 0 Then x = oneXPComfo.Left
                    oneXPComfo.Left = x
                    oneXPComfo.Width = 96
                    x = x + 102
                Next

                If gbAusVB6pd8 Then
                    XpChkPDFSeitenbereich.Visible = False
                    XpOptRAPrint.Visible = False   '13.07
                Else
                    XpChkPDFSeitenbereich.Visible = True
                    XpOptRAPrint.Visible = True   '13.07
                End If

                xpCode39.Visible = False
                xpCode128.Enabled = False
                xpCode128.Checked = True
                GrpBarcode.Visible = True

                sIniPfad = IniFile

                stmp = RARuntime.Instance.RAGetProfile("Barcode", "Codec", "Code128", sIniPfad)

                ' A stored "ean13" is treated as Code 128.
                If EQ(stmp, "ean13") Then stmp = "code128"

                ' Only "code39", in any case, shows the barcode group with Code 39 selected, and
                ' Code 128 can then be chosen only with the basic right. Every other value hides
                ' the group and keeps Code 128.
                Select Case stmp.ToLower
                    Case "code39"
                        xpCode39.Visible = True
                        xpCode128.Enabled = mbGrund
                        xpCode128.Checked = False
                        xpCode39.Checked = True


                    Case Else
                        xpCode128.Checked = True
                        xpCode39.Checked = False
                        GrpBarcode.Visible = False

                End Select
                'bb091 Printprocessor 06.08 MF1

                Dim bAkId As Boolean = False
                If gbAusVB6pd8 Then
                    GrpPrintProcessor.Visible = False
                Else

                    ' Either the "MF" flag in RADat(283) or parameter 13119 sets bAkId, which
                    ' keeps the advanced tab and loads the PDF engine choice; neither applies when
                    ' gbAusVB6pd8 is set.
                    If InStr(RARuntime.Instance.RADat(283), "MF") > 0 Then
                        GrpPrintProcessor.Visible = True
                        bAkId = True  ' ggf. kann weg?
                    Else
                        GrpPrintProcessor.Visible = False
                    End If
                End If

                If AufParameterAktiv(13119, 0) Then
                    '8.4 unabhängig vom PrintProcessor 
                    'Nicht für G20
                    If Not gbAusVB6pd8 Then
                        GrpPDFAusgabe.Visible = True
                        bAkId = True ' AkId!
                    End If
                Else
                    GrpPDFAusgabe.Visible = False
                End If

                If bAkId Then
                    radPDFExchange.Checked = False
                    radXPDF.Checked = False
                    radGhostlib.Checked = False

                    ' Priority order: PDFExtended = 1 selects the first engine; otherwise UseXPDF
                    ' (default "1") selects XPDF; otherwise Ghostlib. E.g. PDFExtended missing and
                    ' UseXPDF "0" gives Ghostlib.
                    radPDFExchange.Checked = Val(RARuntime.Instance.RAGetProfile("WWDotNET", "PDFExtended", "0", GlobalIniFile)) = 1
                    If radPDFExchange.Checked = False Then
                        radXPDF.Checked = Val(RARuntime.Instance.RAGetProfile("WWDotNET", "UseXPDF", "1", GlobalIniFile)) = 1
                        If radXPDF.Checked = False Then
                            radGhostlib.Checked = True
                        End If
                    End If
                    TabControl1.TabPages("TabPage7").Text = "Erweitert"
                Else
                    oneTabPage = Me.TabControl1.TabPages("TabPage7")
                    TabControl1.TabPages.Remove(oneTabPage)
                End If
                'cb23.12 E-Brief
                If gbAusVB6pd8 Then
                    'Nicht für G20
                    Label20.Visible = False
                    cboEBriefkopf.Visible = False
                    PictureBox2.Visible = False
                Else

                    Label20.Text = "Briefköpfe E-Brief"

                    Me.cboEBriefkopf.DataSource = bBK.LoadBriefkopfNummerHTML
                    Me.cboEBriefkopf.DisplayMember = "Anzeige"
                    Me.cboEBriefkopf.ValueMember = "BKNr"
                    ' A stored e-letter letterhead is put into the combo text. With none stored,
                    ' the first list item is selected, or the combo is cleared and disabled when
                    ' the list is empty.
                    sEmpfaenger = GetIniEntryGgfMobil("Briefkopf", "HTMLBriefkopf", String.Empty, IniFile)
                    If String.IsNullOrEmpty(sEmpfaenger) Then
                        ' DataSource is typed Object, so Count is resolved at run time.
                        If Me.cboEBriefkopf.DataSource.count > 0 Then
                            Me.cboEBriefkopf.SelectedIndex = 0
                        Else
                            Me.cboEBriefkopf.SelectedIndex = LB_ERR
                            Me.cboEBriefkopf.Text = String.Empty
                            Me.cboEBriefkopf.Enabled = False
                        End If
                    Else
                        Me.cboEBriefkopf.Text = sEmpfaenger
                    End If
                End If
                ' bBK is last used at 905.
                bBK.Dispose()

                '20.03 Druckerwarteschleife: immer! auf Wunsch bb105
                chkDruckerCache.Checked = Val(RARuntime.Instance.RAGetProfile("WWDotNET", "DruckerCache", "1", IniFile)) = 1

                Me.Icon = GetActualIconWord(False)

                ' The OK button is hidden for mobile-box installations.
                If IsRMMobilBox() Then
                    XpToolBar1.Button(BtnIds.idOK).Visible = False

                End If

                Me.BackColor = Color.White
                TabControl1.Appearance = TabAppearance.Normal
                TabControl1.Alignment = TabAlignment.Top
                ' With OwnerDrawFixed the tab headers are painted through the control's DrawItem
                ' event, not by the system.
                TabControl1.DrawMode = TabDrawMode.OwnerDrawFixed

                ' Me.Controls holds only direct children, so the tab pages and the e-postage
                ' labels nested in them are set to white one by one below.
                For Each oCtl As Control In Me.Controls
                    oCtl.BackColor = Color.White
                Next

                TabPage1.BackColor = Color.White
                TabPage2.BackColor = Color.White
                TabPage3.BackColor = Color.White
                TabPage4.BackColor = Color.White
                TabPage5.BackColor = Color.White
                TabPage6.BackColor = Color.White
                TabPage7.BackColor = Color.White
                EPorto.BackColor = Color.White

                lblEPorto0.BackColor = Color.White
                lblEPorto2.BackColor = Color.White
                lblEPorto3.BackColor = Color.White
                lblEPorto4.BackColor = Color.White
                lblEPorto5.BackColor = Color.White
                lblEPorto6.BackColor = Color.White


                XPcmdAnlage.FlatStyle = FlatStyle.Flat
                btnLegend.FlatStyle = FlatStyle.Flat


            Catch ex As Exception
                ' Controls set before the failing step keep their loaded values, and the rest stay
                ' as designed; mbInLoad and the cursor are still reset after the Catch.
                If oXPTrace.RADebugFlag(XPtraceSysDebug.dMONITOR) Then oXPTrace.Monitor("InitForm", "Fehler", ex.Message)
                MsgBox("Fehler beim Laden der Einstellungen." & vbCr & ex.Message, MsgBoxStyle.Exclamation, mksUeberschrift)
            End Try

            mbInLoad = False
            Me.Cursor = Cursors.Default
        End If


        If oXPTrace.RADebugFlag Then oXPTrace.Monitor("InitForm", "InitForm beendet")

        ' Runs on both the invoking and the UI-thread path, so the tab control is shown after
        ' every InitForm call.
        If TabControl1.Visible = False Then TabControl1.Visible = True

        ' aFlds is still set here only if an exception occurred between 74 and 149; on the
        ' invoking thread it is always Nothing.
        If Not aFlds Is Nothing Then
            aFlds.Dispose()
        End If

    End Sub


End Class
End Namespace
