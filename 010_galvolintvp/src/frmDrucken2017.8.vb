' Handles the attachment settings of a print dialog form and sets the form up for display. Each
' attachment handler first asks ChangePossible, then writes the control's state into
' oDruckschemen.SchemaAktiv through SetValue, and calls AbleSchemaSpeichernButton only when
' SetValue returns True. InitFormular runs the setup in a fixed order: it builds
' MoeglicheSpeichereien, decides which save paths stay, and lets BlendeAusSpeicherZusaetze
' collapse hidden rows. It then fills printers, imprint combos, schemes and save values, reads the
' attachment string, and finally puts the active scheme's name into cmbDruckschema. The pixel
' amount the save panel shrank is handed back to the caller.
Imports TXTextControl.DocumentServer
Imports galvolin.bu.dms.ui
Imports galvolin.ui
Imports galvolin.common.contracts
Imports galvolin.common.finder
Imports galvolin.bu.dms.Data
Imports galvolin.bu.dms
Imports galvolin.central.global.definitions
Imports galvolin.tvp.printword
Imports galvolin.tvp.saveword
Imports galvolin.common.excepts
Imports galvolin.common.xptrace
Imports galvolin.tvp.MSWord
Imports System.Web

Partial Public Class frmDrucken2017
    Inherits System.Windows.Forms.Form


    ' Handler subs
    Private Sub chkAnlagestempelBemerkung_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkAnlagestempelBemerkung.CheckedChanged

        ' Aktuelles Schema aktualisieren
        If chkAnlagestempelBemerkung.Checked Then
            ' A remark printed as a stamp forces the attachments to PDF, so the PDF box is checked
            ' and locked. This runs before ChangePossible, so it happens even when the schema
            ' value is not changed.
            chkAnlagenalsPDF.Checked = True
            chkAnlagenalsPDF.Enabled = False

        Else
            ' Unchecking only unlocks the PDF box; it stays checked until the user clears it.
            chkAnlagenalsPDF.Enabled = True
        End If
        If Me.ChangePossible("chkAnlsmplBem_CheckChngd") Then
            If oXPTrace.RADebugFlag Then
                oXPTrace.Monitor("chkAnlsmplBem_CheckChngd", "SetValue", chkAnlagestempelBemerkung.Checked.ToString)
            End If
            ' The save-scheme button is refreshed only when SetValue returns True.
            If Me.oDruckschemen.SchemaAktiv.SetValue(DSchemawerte.Anlagen_BemerkungAlsStempel, chkAnlagestempelBemerkung.Checked) Then
                If oXPTrace.RADebugFlag Then oXPTrace.Monitor("chkAnlsmplBem_CheckChngd", "SetValue", "Result True")
                AbleSchemaSpeichernButton()
            End If
        End If
    End Sub

    Private Sub Anlage_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkAnlageGesammelt.CheckedChanged
        ' Auf Vetraeglichkeit pruefen (Anlage als Original und Abschrift gleichzeitig)
        If Me.ChangePossible("Anlage_CheckedChanged") = False Then Exit Sub

        Dim objAnlage As galvolin.ui.XPCheckButton = CType(sender, galvolin.ui.XPCheckButton)
        Dim sName As String = objAnlage.Name
        ' The schema key is fixed to Anlagen_gesammelt; only the sender's check state is taken
        ' from the control.
        Dim swert As DSchemawerte = DSchemawerte.Anlagen_gesammelt

        ' Aktuelles Schema setzen
        If oXPTrace.RADebugFlag Then
            oXPTrace.Monitor("Anlage_CheckedChanged", "SetValue", swert.ToString)
        End If
        If Me.oDruckschemen.SchemaAktiv.SetValue(swert, objAnlage.Checked) Then
            If oXPTrace.RADebugFlag Then
                oXPTrace.Monitor("Anlage_CheckedChanged", "SetValue", "Result True")
            End If
            AbleSchemaSpeichernButton()
        End If
    End Sub

    Private Sub radAnlageOriginal_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles radAnlageOriginal.CheckedChanged
        ' Auf Vetraeglichkeit pruefen (Anlage als Original und Abschrift gleichzeitig)
        If Me.ChangePossible("radAnlage_CheckedChanged") = False Then Exit Sub

        Dim objButtonOrig As galvolin.ui.XPRadioButton = CType(sender, galvolin.ui.XPRadioButton)
        ' Aktuelles Schema setzen
        If oXPTrace.RADebugFlag Then
            oXPTrace.Monitor("radAnlage_CheckedChanged", "SetValue", DSchemawerte.Anlagen_wieOriginal.ToString)
        End If
        If Me.oDruckschemen.SchemaAktiv.SetValue(DSchemawerte.Anlagen_wieOriginal, objButtonOrig.Checked) Then
            If oXPTrace.RADebugFlag Then
                oXPTrace.Monitor("radAnlage_CheckedChanged", "SetValue", "Result True")
            End If
            ' Anlagen_wieAbschrift is written as the inverse of Anlagen_wieOriginal, so after a
            ' successful first call the two keys hold opposite values. The result of this second
            ' SetValue is ignored; the button refresh depends only on the first call.
            oDruckschemen.SchemaAktiv.SetValue(DSchemawerte.Anlagen_wieAbschrift, Not objButtonOrig.Checked)
            AbleSchemaSpeichernButton()
        End If
    End Sub

    Private Function WandleAnlagenStringInListe(ByVal sAnlagedateienString As String) As List(Of EGVPDocumentsItem)
        MsgBox("Zur Zeit eigentlich nicht erforderlich.", MsgBoxStyle.OkOnly, "WandleAnlagenStringInListe")
        Return Nothing
    End Function

    Private Function WandleAnlagenlisteInString(ByVal lstAnlagen As List(Of EGVPDocumentsItem)) As String
        MsgBox("Zur Zeit eigentlich nicht erforderlich.", MsgBoxStyle.OkOnly, "WandleAnlagenlisteInString")
        Return Nothing
    End Function

    ''' <summary>
    ''' Builds listAnlagen from a packed string: entries are separated by "@", and each entry is
    ''' split by "|" into file path and remark. For example "C:\a.pdf|Vertrag@C:\b.pdf" gives two
    ''' entries. The first is added if the file exists; the second has only one field and is traced
    ''' as faulty. Fields after the remark are ignored.
    ''' </summary>
    Private Sub AnlagedateienEintragen(ByVal sAktenNr As String, ByVal sAnlagedateienString As String)
        Try
            Dim sAnlagenStrings() As String
            Dim sAnlage() As String
            Dim lstAnlagen As New List(Of EGVPDocumentsItem)
            Dim oAnlagenNeu As EGVPDocumentsItem


            ' Split with limit -1 returns every piece, so a trailing "@" yields an empty entry
            ' that lands in the faulty branch.
            sAnlagenStrings = Split(sAnlagedateienString, "@", -1, CompareMethod.Binary)
            For Each AnlagenString As String In sAnlagenStrings
                sAnlage = Split(AnlagenString, "|", -1, CompareMethod.Binary)
                If sAnlage.Length >= 2 Then
                    ' Only files that exist at this moment are kept; missing ones are dropped with
                    ' nothing but a trace.
                    If System.IO.File.Exists(sAnlage(0)) Then
                        oAnlagenNeu = New EGVPDocumentsItem
                        oAnlagenNeu.FilePath = sAnlage(0)
                        oAnlagenNeu.Bemerkung = sAnlage(1)
                        lstAnlagen.Add(oAnlagenNeu)
                    Else
                        If oXPTrace.RADebugFlag(XPtraceSysDebug.XPEvent) Then oXPTrace.Monitor("AnlagedateienEintragen", "Datei nicht gefunden: " & sAnlage(0))
                    End If
                Else
                    If oXPTrace.RADebugFlag(XPtraceSysDebug.XPEvent) Then oXPTrace.Monitor("AnlagedateienEinfügen", "Anlagenstring fehlerhaft")
                End If
            Next
            ' The list is swapped in only after the whole string is parsed, so an exception during
            ' parsing leaves the previous list and label untouched.
            Me.listAnlagen = lstAnlagen
            ' The label counts the accepted files, not the entries in the string.
            Me.lblAnlagen.Text = "Anlagen (" & Me.listAnlagen.Count.ToString & ")"

        Catch exc As Exception
            ' Errors are swallowed; the trace message is written only when the event debug flag is
            ' on.
            If oXPTrace.RADebugFlag(Global.galvolin.common.contracts.XPtraceSysDebug.XPEvent) Then
                oXPTrace.Monitor("frmDrucken2017", "AnlagedateienEintragen", exc.Message)
                ' 1017
                Exit Sub
            End If

        End Try
    End Sub

    Private Sub AnlagedateienEintragen()
        ' When the string is Nothing, the current list and label are kept as they are.
        If Not Me.AnlagedateienString Is Nothing Then
            AnlagedateienEintragen(Me.msAktennummer, Me.AnlagedateienString)
        End If
    End Sub

    Private Sub CenterDialog(ByVal sender As Object, ByVal e As clsWordGEs.CenterDialogEventArgs)
        ' Forwards the Word helper's centering request as this form's own OnCenterDialog event,
        ' wrapping the dialog form in CenterFormEventArgs.
        RaiseEvent OnCenterDialog(sender, New CenterFormEventArgs(e.Form))
    End Sub

    Private Function HatErDasVerwalterRecht(ByVal sAufrufer As String) As Boolean
        ' Without print schemes, the caller's name is shown and the function leaves without
        ' setting a return value, so it yields False.
        If Me.oDruckschemen Is Nothing Then
            MsgBox("oDruckschemen nicht instanziert.", MsgBoxStyle.OkOnly, "Caller:" & sAufrufer)
            Exit Function
        End If

        Return Me.oDruckschemen.VerwalterRecht
    End Function

    Private Sub LeseDruckschemata()
        If Not Me.oDruckschemen Is Nothing Then
            Me.oDruckschemen.FuelleListe(Me.cmbDruckschema)
            ' A freshly loaded list has no pending changes, so the save button starts disabled.
            btnDruckschemaSpeichern.Enabled = False
        Else
            ' Without a scheme object the scheme combo cannot be used.
            Me.cmbDruckschema.Enabled = False
        End If
    End Sub

    Private Sub InitCombos()
        Dim iIndex As Integer
        ' Items.Add returns the index of the new item; keeping the index of mksOhneAufdruck makes
        ' "no imprint" the preselected choice.
        iIndex = cmbAufdruckLAbschrift.Items.Add(mksOhneAufdruck)
        cmbAufdruckLAbschrift.Items.Add("Letzte Abschrift")
        cmbAufdruckLAbschrift.Items.Add("Abschrift")
        cmbAufdruckLAbschrift.Items.Add("Mandant hat Abschrift")
        cmbAufdruckLAbschrift.Items.Add("Mandant hat Abschrift per E-Mail")
        cmbAufdruckLAbschrift.Items.Add("Kopie")
        cmbAufdruckLAbschrift.Items.Add("Entwurf")
        cmbAufdruckLAbschrift.Items.Add("1. Ausfertigung")
        cmbAufdruckLAbschrift.SelectedIndex = iIndex

        ' The copy combo offers a shorter list in a different order, so the indexes of the two
        ' combos do not correspond.
        iIndex = cmbAufdruckAbschrift.Items.Add(mksOhneAufdruck)
        cmbAufdruckAbschrift.Items.Add("Kopie")
        cmbAufdruckAbschrift.Items.Add("Entwurf")
        cmbAufdruckAbschrift.Items.Add("1. Ausfertigung")
        cmbAufdruckAbschrift.Items.Add("Mandant hat Abschrift")
        cmbAufdruckAbschrift.SelectedIndex = iIndex
    End Sub

    Private Sub InitDrucker()
        ' -1 means there is no default printer; index 0 then selects the first listed printer.
        Dim indexDrucker As Integer = Me.oDruckerInfo.DefaultPrinterIndex
        If indexDrucker = -1 Then indexDrucker = 0

        ' Each combo gets the result of its own call. If one list object were bound to all three,
        ' WinForms would share one position among them, so choosing a printer in one combo would
        ' move the others. The same index is applied to all three, which relies on each call
        ' listing the printers in the same order.
        cmbDruckerOriginal.DataSource = Me.oDruckerInfo.GetAvailablePrintersEx
        cmbDruckerOriginal.SelectedIndex = indexDrucker

        cmbDruckerAbschrift.DataSource = Me.oDruckerInfo.GetAvailablePrintersEx
        cmbDruckerAbschrift.SelectedIndex = indexDrucker

        cmbDruckerLAbschrift.DataSource = Me.oDruckerInfo.GetAvailablePrintersEx
        cmbDruckerLAbschrift.SelectedIndex = indexDrucker
    End Sub

    ''' <summary>
    ''' Collapses the rows of the save panel whose feature is off and returns the total pixels
    ''' removed. inHoehe is the row pitch, taken as the distance between the Bemerkung and
    ''' Absender/Empfänger combos. iVorgaben counts the rows hidden above the current one, and each
    ''' visible row below moves up by that many rows. Because each Top is shifted from its current
    ''' value, the method must run once per form, after MoeglicheSpeichereien exists.
    ''' </summary>
    Private Function BlendeAusSpeicherZusaetze() As Integer
        Dim iVorgaben As Integer = 0
        Dim inHoehe As Integer = cboBemerkung.Top - cboAbsenderEmpfaenger.Top
        ' Vertical offset from a combo's top to its label's top; the Unterordner label uses 3
        ' instead.
        Dim inZuMalNeunPlusEins As Integer = 5

        ' bOhneDK is True when InitControlsDK returns False. The first DK row sits above Betreff,
        ' so the Betreff and Bemerkung rows then move up one row.
        Dim bOhneDK As Boolean = Not MoeglicheSpeichereien.InitControlsDK(Me.lblSaveDK, Me.CtrlDKSVonAn1, Me.lblSaveWeg, Me.CmbDKSWeg1)
        If bOhneDK Then
            iVorgaben = 1
            Me.lblSaveBet.Top -= inHoehe
            Me.cboAbsenderEmpfaenger.Top -= inHoehe
            Me.lblSaveBemerk.Top -= inHoehe
            Me.cboBemerkung.Top -= inHoehe
        End If

        If Not MoeglicheSpeichereien.ModusAktiv(Verwaltung_SpeicherOptionenUndModi.AktiveModi.Schlagwort) Then
            Me.lblSaveSW.Visible = False
            Me.cboSchlagwort.Enabled = False
            Me.cboSchlagwort.Visible = False
            Me.cboSchlagwort.Text = String.Empty
            iVorgaben += 1
        Else
            ' Here iVorgaben can only be 0 or 1, and 1 means the DK row above was removed.
            If iVorgaben = 1 Then
                Me.lblSaveSW.Top -= inHoehe
                Me.cboSchlagwort.Top -= inHoehe
            End If
            Me.lblSaveSW.Top = Me.cboSchlagwort.Top + inZuMalNeunPlusEins
        End If
        If Not MoeglicheSpeichereien.ModusAktiv(Verwaltung_SpeicherOptionenUndModi.AktiveModi.Rubrik) Then
            Me.lblSaveRubrik.Visible = False
            Me.cboRubrik.Enabled = False
            Me.cboRubrik.Visible = False
            Me.cboRubrik.Text = String.Empty
            iVorgaben += 1
        Else
            ' Rubrik moves up by every row hidden so far, for example 2 rows when the DK row and
            ' Schlagwort are both gone.
            If iVorgaben > 0 Then
                Me.cboRubrik.Top -= inHoehe * iVorgaben
            End If
            Me.lblSaveRubrik.Top = Me.cboRubrik.Top + inZuMalNeunPlusEins
        End If
        ' Without DK, the second DK row (the Weg combo) is counted as well, so bOhneDK adds two
        ' rows in all.
        If bOhneDK Then
            iVorgaben += 1
        Else
            If iVorgaben > 0 Then Me.CmbDKSWeg1.Top -= inHoehe * iVorgaben
            Me.lblSaveWeg.Top = Me.CmbDKSWeg1.Top + inZuMalNeunPlusEins
        End If
        If Not MoeglicheSpeichereien.ModusAktiv(Verwaltung_SpeicherOptionenUndModi.AktiveModi.Unterordner) Then
            Me.lblSaveSubf.Visible = False
            Me.cboUnterordner.Enabled = False
            Me.cboUnterordner.Visible = False
            iVorgaben += 1
        Else
            If iVorgaben > 0 Then
                Me.cboUnterordner.Top -= inHoehe * iVorgaben
            End If
            Me.lblSaveSubf.Top = Me.cboUnterordner.Top + 3
        End If
        ' Worked example: no DK, Schlagwort shown, Rubrik hidden and Unterordner shown gives
        ' iVorgaben 1, then 2, then 3, and Unterordner moves up 3 rows. With a pitch of 27, the
        ' status, Postkorb and message rows move up 81 pixels, the panel loses 81 pixels, and 81
        ' is returned.
        If iVorgaben > 0 Then
            inHoehe = inHoehe * iVorgaben

            Me.cmbDokStatus.Top -= inHoehe
            Me.cboPostkorb.Top -= inHoehe
            Me.chkRASaveWeb2.Top -= inHoehe
            Me.chkSofortnachricht.Top -= inHoehe
            Me.pbSofortnachricht.Top -= inHoehe
            ' Dieser Modus reduziert den Dialog vertikal.
            Me.panSaveAll.Height -= inHoehe
        Else
            inHoehe = 0
        End If
        ' The status label and the forced-Postkorb checkbox are realigned in every case, even when
        ' nothing was hidden.
        Me.lblSaveStat.Top = Me.cmbDokStatus.Top + inZuMalNeunPlusEins
        ' Für den Zwangspostkorb braucht man eine weitere Anpassung
        Me.chkRASavePK2.Top = Me.cboPostkorb.Top

        Return inHoehe
    End Function

    ''' <summary>
    ''' Prepares every control of the dialog and returns the vertical shift from
    ''' BlendeAusSpeicherZusaetze. Order matters here. MoeglicheSpeichereien must exist before the
    ''' save path choice and before BlendeAusSpeicherZusaetze runs. The scheme name is put into
    ''' cmbDruckschema only after LeseDruckschemata has filled it and bInit has been cleared.
    ''' </summary>
    Private Function InitFormular() As Integer
        Dim inbehaltenerVerschiebeIntervall As Integer = 0

        Me.XpToolBar1.Button(galvolin.ui.BtnIds.idOK).BackColor = Color.White
        Me.ToolStripEinstellungen.BackColor = Color.White
        Me.ToolStripEinstellungen.DropDown.BackColor = Color.White
        Me.ToolStripDropDownButton1.BackColor = Color.White
        Me.ToolStripDropDownButton1.DropDown.BackColor = Color.White
        Me.WordSchnittstelleToolStripMenuItem.BackColor = Color.White
        Me.ZeichnungenUndTextfelderBeimOriginalAusblendenToolStripMenuItem.BackColor = Color.White
        Me.ZeichnungenUndTextfelderBeiAbschriftAusblendenToolStripMenuItem.BackColor = Color.White
        Me.DruckschemaLöschenToolStripMenuItem.BackColor = Color.White
        Me.DruckschemaUmbenennenToolStripMenuItem.BackColor = Color.White
        Me.btnDruckschemaNeu.FlatStyle = FlatStyle.Flat
        Me.btnDruckschemaSpeichern.FlatStyle = FlatStyle.Flat
        Me.cboAbsenderEmpfaenger.BackColor = Color.White
        Me.cboBemerkung.BackColor = Color.White
        Me.cboUnterordner.BackColor = Color.White
        Me.cboRubrik.BackColor = Color.White

        Dim xTitel As String = "SELVOLIO Drucken-Dialog"
        ' The tooltip names Strg + # when bAltGrFkt is set, and AltGr + # otherwise.
        If bAltGrFkt Then
            ToolTip3.SetToolTip(lblTitle, "Tastenkombination Strg + #")
        Else
            ToolTip3.SetToolTip(lblTitle, "Tastenkombination AltGr + #")
        End If
        lblTitle.Text = xTitel
        ' Centres the title horizontally: with a form width of 600 and a label width of 200, the
        ' label starts at x 200.
        lblTitle.Location = New Point(CInt(Me.Width / 2) - CInt(lblTitle.Width / 2), 7)

        ' Grafik fuer Speicherformat loeschen
        Me.picSpeicherformat.Image = Nothing

        Me.XpsAbschluss1.StatusVisible = True
        Me.XpsAbschluss1.StatusTextVisible = True

        ' bInit stays True while the controls are filled and is reset to False just before the
        ' scheme name is selected.
        bInit = True

        '1104 Zoom wieder freischalten
        If miAnzahlSeiten = 1 Then
            ' For a single page, the page range and zooms 2 and 4 are locked. ZoomO_Click(1) and
            ' ZoomA_Click(1) run before the zoom 1 boxes are disabled, so the zoom is set to 1
            ' first.
            txtDruckbereichVon.Enabled = False
            txtDruckbereichBis.Enabled = False
            lblBis.Enabled = False

            XpChkZoomO2.Enabled = False
            XpChkZoomO4.Enabled = False
            ZoomO_Click(1)

            XpChkZoomO1.Enabled = False

            XpChkZoomA2.Enabled = False
            XpChkZoomA4.Enabled = False
            ZoomA_Click(1)

            XpChkZoomA1.Enabled = False
        Else
            ' For several pages, the range end defaults to the last page.
            txtDruckbereichBis.Text = miAnzahlSeiten.ToString
        End If
        '1104 Ende

        MoeglicheSpeichereien = New Verwaltung_SpeicherOptionenUndModi(False, oDDSpWerteVerwaltung.WebAkteMoeglich, False)
        ' When ELO replaces the E-Akte, the E-Akte checkbox is switched to save to ELO and takes
        ' the ELO box's width, and the separate ELO box is hidden.
        If MoeglicheSpeichereien.ModusAktiv(Verwaltung_SpeicherOptionenUndModi.AktiveModi.ELOstattEAkte) Then
            Me.chkRASaveEAkte.SaveWhat = SaveControls.RASaveCheckBox.RASaveWhat.ELO
            Me.chkRASaveEAkte.Width = Me.chkRASaveELO.Width
            Me.chkRASaveELO.Enabled = False
            Me.chkRASaveELO.Visible = False
        Else
            Me.chkRASaveELO.Enabled = False
            ' Otherwise the ELO box is shown only when ELO runs in addition and E-Akte saving is
            ' possible; it is disabled in both branches.
            Me.chkRASaveELO.Visible = MoeglicheSpeichereien.ModusAktiv(Verwaltung_SpeicherOptionenUndModi.AktiveModi.ELOzusaetzlich) And MoeglicheSpeichereien.OptionMoeglich(Verwaltung_SpeicherOptionenUndModi.SaveOptions.EAkte)
        End If

        '<Zustellanwaelte>
        AktualisiereZustellAnwaelte(-1)
        '</Zustellanwaelte>

        ' Zusatzschreiben
        If oZusatzschreiben.MandantenAnzahl = 0 Then
            ' Without any Mandant, the Zusatzschreiben e-mail and KB options cannot be used.
            Me.chkEMailText.Enabled = False
            Me.chkEMailPDF.Enabled = False
            Me.chkEMailKB.Enabled = False
            Me.chkKBdruck.Enabled = False
        End If

        ' 0047 Ersatzlos entfallen jetzt die ganzen E-Mail-, Fax- und ELO-Sektionen.
        If MoeglicheSpeichereien.OptionExclusiv(Verwaltung_SpeicherOptionenUndModi.SaveOptions.none) Then
            ' The cascade below applies only its first matching case; with no save option at all,
            ' the whole save panel is hidden.
            Me.panSaveAll.Visible = False
        Else
            ' If EAkte is exclusive, both SpeichernWegDD(False) and SpeichernWegText are called.
            ' If Druckdatei is exclusive, the E-Akte box is hidden and only SpeichernWegText is
            ' called. If Text is exclusive, the box is hidden and only SpeichernWegDD(True) is
            ' called.
            If MoeglicheSpeichereien.OptionExclusiv(Verwaltung_SpeicherOptionenUndModi.SaveOptions.EAkte) Then
                Me.SpeichernWegDD(False)
                Me.SpeichernWegText()
            Else
                If MoeglicheSpeichereien.OptionExclusiv(Verwaltung_SpeicherOptionenUndModi.SaveOptions.Druckdatei) Then
                    Me.chkRASaveEAkte.Visible = False
                    Me.SpeichernWegText()
                Else
                    If MoeglicheSpeichereien.OptionExclusiv(Verwaltung_SpeicherOptionenUndModi.SaveOptions.Text) Then
                        Me.chkRASaveEAkte.Visible = False
                        Me.SpeichernWegDD(True)
                    Else
                        ' If no option is exclusive, SpeichernWegText is called when Text saving
                        ' is impossible, otherwise SpeichernWegDD(True) when Druckdatei is
                        ' impossible. Only when both are possible is the E-Akte box hidden, and
                        ' only for lack of E-Akte.
                        If Not MoeglicheSpeichereien.OptionMoeglich(Verwaltung_SpeicherOptionenUndModi.SaveOptions.Text) Then
                            ' Dann kannst du auch nix doppelt reinrattern.
                            Me.SpeichernWegText()
                        Else
                            If Not MoeglicheSpeichereien.OptionMoeglich(Verwaltung_SpeicherOptionenUndModi.SaveOptions.Druckdatei) Then
                                ' Dann kannst du auch nix doppelt reinrattern.
                                Me.SpeichernWegDD(True)
                            Else
                                If Not MoeglicheSpeichereien.OptionMoeglich(Verwaltung_SpeicherOptionenUndModi.SaveOptions.EAkte) Then
                                    Me.chkRASaveEAkte.Visible = False
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        End If

        ' Runs after the save path choice; its pixel shift is kept and returned at the end.
        inbehaltenerVerschiebeIntervall = Me.BlendeAusSpeicherZusaetze

        ' Setzt den Zustand der Anlagen
        Me.chkAnlagenalsPDF.Checked = Me.oDruckschemen.AnlagenImmerPDF

        ' Set up in this order: save format, printers, imprint combos, then the scheme list.
        Me.oSpeicherformat = New clsSpeicherformat(False, False)
        Me.InitDrucker()
        Me.InitCombos()
        Me.LeseDruckschemata()

        If MoeglicheSpeichereien.OptionMoeglich(Verwaltung_SpeicherOptionenUndModi.SaveOptions.Druckdatei) Then
            Me.oDDSpWerteVerwaltung.FuelleDruckdateiCombo(Me.DdNummerAuswahl1)
            ' Stretches the Druckdatei combo from the left edge of txtSave to the right edge of
            ' cmdSaveOpen. With txtSave.Left 10, cmdSaveOpen.Left 300 and a button width of 25,
            ' the width is 315, ending at 325.
            Me.DdNummerAuswahl1.Width = Me.cmdSaveOpen.Left - Me.txtSave.Left + Me.cmdSaveOpen.Width
        Else
            ' Without Druckdatei saving, the combo is still initialised, with empty arguments.
            Me.DdNummerAuswahl1.Init(Nothing, Nothing, Nothing)
        End If
        If MoeglicheSpeichereien.OptionMoeglich(Verwaltung_SpeicherOptionenUndModi.SaveOptions.Text) Then
            txtSave.Text = oDDSpWerteVerwaltung.GetDokumentNameIfNotDDAndNotReadOnly()
            ' XpComfo1 is set up as a simple editable combo on txtSave's left edge and height, and
            ' starts with the same text.
            With XpComfo1
                .Maske = XPMasken.NormalerText
                .DropDownStyle = ComboBoxStyle.Simple
                .ShowEditButton = True
                .TabStopButton = True
                .Left = Me.txtSave.Left
                .Height = Me.txtSave.Height
                .Text = txtSave.Text
            End With
        End If

        If MoeglicheSpeichereien.ModusAktiv(Verwaltung_SpeicherOptionenUndModi.AktiveModi.Rubrik) Then
            oDDSpWerteVerwaltung.PutRubrik(cboRubrik)
        End If

        ' Style and filter are set even when the Schlagwort row is hidden; only the values depend
        ' on the mode.
        Me.cboSchlagwort.DropDownStyle = ComboBoxStyle.DropDown
        Me.cboSchlagwort.FilterType = ComfoBoxFilterType.FirstColumn
        If MoeglicheSpeichereien.ModusAktiv(Verwaltung_SpeicherOptionenUndModi.AktiveModi.Schlagwort) Then
            oDDSpWerteVerwaltung.PutSchlagwort(Me.cboSchlagwort)
        End If
        If MoeglicheSpeichereien.ModusAktiv(Verwaltung_SpeicherOptionenUndModi.AktiveModi.Unterordner) Then
            oDDSpWerteVerwaltung.PutUnterordner(Me.cboUnterordner)
        End If
        If Not oDDSpWerteVerwaltung.ControlText_Bemerkung Is Nothing Then
            cboBemerkung.Text = oDDSpWerteVerwaltung.ControlText_Bemerkung
        End If
        If oXPTrace.RADebugFlag Then
            oXPTrace.Monitor("frmDrucken2017:InitF", "DokBearbStatus = " & oDDSpWerteVerwaltung.ControlValue_Bearbeitungsstatus.ToString)
        End If
        ' -1 leaves the status combo untouched, 0 is shown as UNGUELTIGER_STATUS, and any other
        ' value is passed on as is.
        If oDDSpWerteVerwaltung.ControlValue_Bearbeitungsstatus <> -1 Then
            If oDDSpWerteVerwaltung.ControlValue_Bearbeitungsstatus = 0 Then
                Me.cmbDokStatus.DokumentBearbeitungStatus = frmDrucken2017.UNGUELTIGER_STATUS
            Else
                Me.cmbDokStatus.DokumentBearbeitungStatus = oDDSpWerteVerwaltung.ControlValue_Bearbeitungsstatus
            End If
        End If
        If MoeglicheSpeichereien.ModusAktiv(Verwaltung_SpeicherOptionenUndModi.AktiveModi.Dokumentenkennsystem) Then
            oDDSpWerteVerwaltung.PutValuesDKS(CtrlDKSVonAn1, CmbDKSWeg1)
        End If
        ' The web save box is disabled here in every case.
        Me.chkRASaveWeb2.Enabled = False

        ' The direction is overwritten with Ausgang_Eingang only when one is already set; a
        ' missing direction stays Nothing.
        If CtrlDKSVonAn1.TheDKSValueObject.TheRichtung IsNot Nothing Then
            CtrlDKSVonAn1.TheDKSValueObject.TheRichtung = New CDKSRichtung(EingangAusgangModi.Ausgang_Eingang)
        End If
        oDDSpWerteVerwaltung.PutEmpfaenger(cboAbsenderEmpfaenger)
        Dim bNichtmobil As Boolean = MoeglicheSpeichereien.ModusAktiv(Verwaltung_SpeicherOptionenUndModi.AktiveModi.Postkorb)

        Dim bInitPostKorb As Boolean
        ' The enabled case takes the stored check state, disabled_mobil checks the box, and every
        ' other availability leaves it unchecked.
        Select Case oDDSpWerteVerwaltung.GetPostkorbTag(bNichtmobil)
            Case galvolin.tvp.saveword.WerteVW_DDSpeichern.PostkorbVerfuegbarkeit.enabled
                bInitPostKorb = oDDSpWerteVerwaltung.GetPostkorbCheckOrNot()
            Case galvolin.tvp.saveword.WerteVW_DDSpeichern.PostkorbVerfuegbarkeit.disabled_mobil
                bInitPostKorb = True
            Case Else
                bInitPostKorb = False
        End Select
        ' mbInitPK is True only while the initial check state is being assigned.
        mbInitPK = True
        Me.chkRASavePK2.Checked = bInitPostKorb
        mbInitPK = False

        Dim bPruefeComboAufEinträge As Boolean
        ' Without scheme objects this returns False, so new, delete and rename stay disabled.
        bPruefeComboAufEinträge = HatErDasVerwalterRecht("btnDruckschemaNeu.Enabled")
        Me.btnDruckschemaNeu.Enabled = bPruefeComboAufEinträge

        Me.DruckschemaLöschenToolStripMenuItem.Enabled = bPruefeComboAufEinträge
        Me.DruckschemaUmbenennenToolStripMenuItem.Enabled = bPruefeComboAufEinträge


        ' Printing is on and cannot be switched off in this dialog.
        Me.chkDruck.Enabled = False
        Me.chkDruck.Checked = True
        ' Fax needs a fax printer name, which the tooltip shows; with an empty name the fax box is
        ' locked and cleared.
        If Me.oDruckschemen.Faxdrucker.Length > 0 Then
            Me.ToolTip1.SetToolTip(Me.chkFax, Me.oDruckschemen.Faxdrucker)
        Else
            Me.chkFax.Enabled = False
            Me.chkFax.Checked = False
        End If

        ' Das richtige Bild verwenden
        If Helper.ELOzusaetzlich Then
            ' With ELO in addition, the format picture and its label move down 25 pixels.
            Me.picSpeicherformat.Top += 25
            Me.lblFormat.Top += 25
        End If

        Me.EnableDisableOkButton()

        ' Reads the attachment string once the controls are ready, then repositions the checkboxes
        ' and turns off the context menu.
        AnlagedateienEintragen()

        Me.PositionCheckerAccordingToTheZeitgeist()
        Me.DeaktiviereKontextmenu()
        bInit = False

        '1079

        '#3318 mit finden kann es nicht vorhanden sein
        Me.cmbDruckschema.SelectedIndex = -1

        ' The name is read from the active scheme and put into the combo after bInit is False and
        ' the selection has been cleared.
        PutTextToCombo(cmbDruckschema, oDruckschemen.SchemaAktiv.GetValue(DSchemawerte.Name, False), True)
        '1079 Ende

        Return inbehaltenerVerschiebeIntervall

    End Function


End Class
