' Prepares the layout of a form with printer, duplex, save and dispatch controls when it loads,
' before it is shown. The handler adjusts the file-label and save-area controls, and narrows the
' form when parameter 70092 is active. It normalises check-button captions and stacks the
' attachments and original panels hidden over the save panel. It then corrects positions for 125%
' and 150% display scaling, colours the title bar from the accent colour, adds three buttons to
' the closing strip and compacts everything for screens narrower than 1356 pixels. Only after all
' size changes does it call InitFormular and PasseLeistenAn and centre the form.
Imports galvolin.common.contracts
Imports galvolin.common.ramain
Imports galvolin.ui

Partial Public Class frmDrucken2017
    Inherits System.Windows.Forms.Form

    Private Sub Me_Load(sender As Object, e As System.EventArgs) Handles MyBase.Load
        Try
            ' Entry and exit are traced only when the matching debug flags are set; the exit trace
            ' at the end runs even after a caught exception.
            If oXPTrace.RADebugFlag(XPtraceSysDebug.Method_Enter) Then oXPTrace.Monitor("frmDrucken2017", "Me.Load")
            Me.Icon = GetActualIconWord(False)
            With Me.cboRubrik
                If oXPTrace.RADebugFlag Then oXPTrace.Monitor("frmDrucken2017", "Rubrik.Ziffernwahl = " & cboRubrik.Ziffernwahl.ToString)
                ' If digit selection is on for the rubric combo, it is switched off here and Tag
                ' is set to "1" as a marker that this happened; nothing in this method reads that
                ' marker.
                If .Ziffernwahl = True Then
                    If oXPTrace.RADebugFlag Then oXPTrace.Monitor("frmDrucken2017", "Ziffernwahl überlisten")
                    .Ziffernwahl = False
                    .Tag = "1"
                End If
            End With

            ' Only shortens the caption if it contains the exact phrase; any other caption stays
            ' unchanged.
            chkSofortnachricht.Text = chkSofortnachricht.Text.Replace("als Sofortnachricht anzeigen", "Sofortnachricht")

            ' When parameter 70092 is active, the form loses 80 pixels of width and the right-hand
            ' save controls move left by the same 80 so they stay inside. The date picker and
            ' calendar icon also move up 28 pixels; the narrow-screen branch below applies its own
            ' shift on top of this, so both can add up (e.g. Top moves 56 in total).
            If AufParameterAktiv(70092, 0) Then
                Dim iBreite As Integer = 80
                Me.Width -= iBreite
                panSaveAll.Width -= iBreite
                panAnlagen.Width -= iBreite
                cmdSaveOpen.Left -= iBreite
                XpDatumN1.Left -= iBreite
                XpDatumN1.Top -= 28
                picKalender.Left -= iBreite
                picKalender.Top -= 28
                lblAktenbezeichnung.Width += 70
            End If

            ' Lets an ampersand in the file label text show literally instead of underlining the
            ' following character.
            Me.lblAktenbezeichnung.UseMnemonic = False

            ' Gives the mailbox combo the same tab index as the save-to-mailbox check box, so
            ' tabbing reaches both at the same point.
            cboPostkorb.TabIndex = chkRASavePK2.TabIndex
            cboBemerkung.TabStopButton = True
            cboSchlagwort.TabStopButton = True
            cboRubrik.TabStopButton = True
            SetTabStopButtonTrue(cmbDokStatus)

            SetTabStopButtonTrue(CtrlDKSVonAn1)

            lblAktenbezeichnung.Text = String.Empty

            CtrlDKSVonAn1.TheAbsenderEmpfaengerV2 = cboAbsenderEmpfaenger
            txtSave.Enabled = False 'wird in der Function Diverse erledigt
            cmdSaveOpen.Enabled = False
            XpComfo1.Enabled = False
            XPComboAZ.Font = New Font("Segoe UI", 10)
            XPComboAZ.Height = 25

            ' The helper object is built from the ini file, the current file number and the trace
            ' object, with the fourth argument left as Nothing.
            oZusatzschreiben = New printword.Zusatzschreiben(sIniFile, msAktennummer, oXPTrace, Nothing)

            ' Only check buttons that sit directly inside a Panel that is itself directly on the
            ' form are touched; deeper nesting is not searched.
            For Each oPanel As Control In Me.Controls
                If TypeOf oPanel Is Panel Then
                    For Each oControl As Control In oPanel.Controls
                        If TypeOf oControl Is XPCheckButton Then
                            Dim oCheckBox As XPCheckButton = oControl
                            ' Trims the caption and prefixes exactly one space, e.g. "  Duplex "
                            ' becomes " Duplex"; an empty caption becomes " " and TrimEnd turns it
                            ' back into "".
                            oCheckBox.Text = (Space(1) & oCheckBox.Text.Trim).TrimEnd
                            If oCheckBox.BoxTextSpacing <> 3 Then oCheckBox.BoxTextSpacing = 3
                        End If
                    Next
                End If
            Next

            XpDatumN1.Value = Now ' set current time

            panSaveAll.BackColor = Color.White
            ' The attachments and original panels share the save panel's position and start
            ' hidden, so the code can later show one of them in place of the save area; the
            ' original panel is inset 5 pixels down and made 10 narrower.
            panAnlagen.Location = panSaveAll.Location
            panAnlagen.Visible = False

            panOriginal.Location = panSaveAll.Location
            panOriginal.Top += 5
            panOriginal.Width -= 10
            panOriginal.Visible = False

            ' DpiX 120 and 144 correspond to 125% and 150% scaling; at any other DPI none of these
            ' pixel corrections are applied.
            If CreateGraphics.DpiX = 120 OrElse CreateGraphics.DpiX = 144 Then

                If CreateGraphics.DpiX = 144 Then
                    panTitle.Height += 3
                    panTitle.Width -= 1
                    panLine.Height += 3
                    lblTitle.Top -= 4
                    picCancel.Top -= 4
                    picHilfe.Top -= 4
                    picInfodesk.Top -= 4
                    btnDruckschemaSpeichern.Width += 5
                    btnRefreshPrinterList.Top -= 6

                    picSignatur.Top += 4
                    picBEA.Top += 6
                    picKalender.Height -= 3
                    picKalender.Width += 2
                    picKalender.Left -= 5
                    lblSaveStat.Top -= 3
                    lblSaveSubf.Top -= 2
                    lblSaveDK.Top -= 3
                    lblSaveRubrik.Top -= 2
                    lblSaveWeg.Top -= 2
                    Me.lblSaveBemerk.Top -= 2
                Else
                    Label12.Top -= 1
                    btnRefreshPrinterList.Top -= 4

                    picSignatur.Top += 3
                    picBEA.Top += 4
                    picKalender.Top -= 1
                    picKalender.Height -= 2
                End If
                picCancel.Height -= 5
                picCancel.Width -= 5
                picHilfe.Height -= 5
                picHilfe.Width -= 5
                picInfodesk.Height -= 5
                picInfodesk.Width -= 5

                ' Chains the two schema buttons to the right edge of the schema combo with a
                ' 1-pixel overlap, e.g. a combo at Left 10 and Width 200 puts the new button at
                ' 209.
                btnDruckschemaNeu.Left = cmbDruckschema.Left + cmbDruckschema.Width - 1
                btnDruckschemaNeu.Height = cmbDruckschema.Height
                btnDruckschemaSpeichern.Height = cmbDruckschema.Height
                btnDruckschemaSpeichern.Left = btnDruckschemaNeu.Left + btnDruckschemaNeu.Width - 1
                btnDruckschemaSpeichern.Width += 5

                cmdSaveOpen.Height = txtSave.Height

                ' At scaled DPI the XpComfo1 control is hidden and Label12 is shown instead.
                XpComfo1.Visible = False
                Label12.Visible = True

            End If

            ' The printer-list refresh menu item and button appear only when parameter 70511 is
            ' active and RADat(256) does not contain "KL"; And evaluates both sides.
            If AufParameterAktiv(70511, 0) And Not RARuntime.Instance.RADat(256).Contains("KL") Then
                Me.DruckerlisteaktualisierenToolStripMenuItem.Visible = True
                btnRefreshPrinterList.Visible = True
            Else
                Me.DruckerlisteaktualisierenToolStripMenuItem.Visible = False
                btnRefreshPrinterList.Visible = False
            End If

            'Gesamtfarbe holen und entsprechende Helligkeit bestimmen
            accentColor = GetAccentColor(True)
            panTitle.BackColor = accentColor
            picTitle.BackColor = Color.Transparent
            picCancel.BackColor = Color.Transparent
            panLine.BackColor = accentColor

            ' Accent colours brighter than 130 get black title text and the 04 icon set; 130 or
            ' darker get white text and the 05 icon set, keeping contrast readable.
            If PerceivedBrightness(accentColor) > 130 Then
                lblTitle.ForeColor = Color.Black
                picInfodesk.Image = My.Resources.Info04
                picHilfe.Image = My.Resources.Fragezeichen04
                picCancel.Image = My.Resources.Close04
            Else
                lblTitle.ForeColor = Color.White
                picInfodesk.Image = My.Resources.Info05
                picHilfe.Image = My.Resources.Fragezeichen05
                picCancel.Image = My.Resources.Close05
            End If

            '#66038 Verfügungs-Button auf Formular Dokumentenausgabe optisch verbessern
            btnVerfuegung.Visible = True
            btnNotiz.Visible = True
            btnWiedervorlagen.Visible = True
            ' The E-Versand and Rotzettel check boxes are hidden; their function is offered
            ' instead by image buttons added to the closing strip below, with their own click
            ' handlers.
            cbEVersand.Visible = False
            cbRotzettel.Visible = False
            chkEVersand.Visible = False

            XpsAbschluss1.Add(New XPButton.BtnStdType, True, True, "", "Senden an E-Versand", My.Resources.E_Versand_CheckBox_off, AddressOf pbCheckEVersand_Click)
            XpsAbschluss1.Add(New XPButton.BtnStdType, True, True, "", "Rotzettel", My.Resources.Rotzettel_CheckBox_off, AddressOf pbCheckRotzettel_Click)
            XpsAbschluss1.Add(New XPButton.BtnStdType, True, True, "SClip", "Sprachnachricht aufnehmen", My.Resources.DictaNet_Sclip_32x32, AddressOf pbSclip_Click)

            ' When RADat(249) contains "I", buttons 17 and 18 switch to the text variants of the
            ' E-Versand and Rotzettel images and button 19 gets black text; these fixed indices
            ' depend on the strip's button order.
            If RARuntime.Instance.RADat(249).Contains("I") Then
                XpsAbschluss1.Button(17).Image = My.Resources.E_Versand_Text_CheckBox_off
                XpsAbschluss1.Button(18).Image = My.Resources.Rotzettel_Text_CheckBox_off
                XpsAbschluss1.Button(19).ForeColor = Color.Black
            End If


            ' With no current screen the compaction is skipped; below 1356 pixels of screen width
            ' (e.g. 1280) the form is fixed at 1020 pixels and controls are shifted and narrowed
            ' to fit.
            If (CurrentScreen IsNot Nothing) Then
                If (CurrentScreen.Bounds.Width < 1356) Then
                    Me.Width = 1020

                    cmbDruckschema.Width -= 44
                    btnDruckschemaSpeichern.Left -= 44
                    btnDruckschemaNeu.Left -= 44

                    cmbAufdruckAbschrift.Width -= 60
                    cmbAufdruckAbschrift.SelectionLength = 0
                    cmbAufdruckLAbschrift.Width -= 60
                    cmbAufdruckLAbschrift.SelectionLength = 0

                    cmbKurzbrief.Width = 145
                    cmbGrussformel.Width = 145

                    panDrucker.Left -= 60
                    panZustell.Left -= 60
                    Label5.Left -= 130
                    panDrucker.Width -= 60

                    chkOriginalDuplex.Left -= 60
                    chkOriginalDuplexS1.Left -= 60
                    chkOriginalDuplexF.Left -= 60

                    chkAbschriftDuplex.Left -= 60
                    chkAbschriftDuplexS1.Left -= 60
                    chkAbschriftDuplexF.Left -= 60

                    chkLAbschriftDuplex.Left -= 60
                    chkLAbschriftDuplexS1.Left -= 60
                    chkLAbschriftDuplexF.Left -= 60

                    btnRefreshPrinterList.Left -= 60
                    Label14.Left -= 60
                    btnSignO.Left -= 60
                    btnSignA.Left -= 60
                    btnSignLA.Left -= 60
                    btnMarkLA.Left -= 60

                    XPComboAZ.Width -= 30
                    XPComboAZ.Left -= 0
                    optZA1.Left -= 20
                    optZA2.Left -= 25

                    ' The save label moves 135 left and loses 205 width; the save panel moves by
                    ' the same 135 so the label stays aligned with it.
                    lblSpeichern.Left -= 135
                    lblSpeichern.Width -= 205

                    panSaveAll.Width = 470
                    panSaveAll.Left -= 135


                    chkRASaveDD2.Left -= 30
                    chkRASaveText2.Left -= 30
                    DdNummerAuswahl1.Left -= 145
                    DdNummerAuswahl1.Width -= 60
                    txtSave.Left -= 145
                    txtSave.Width -= 60
                    AktenNr.Left -= 30
                    CtrlDKSVonAn1.Left -= 30
                    CtrlDKSVonAn1.Width += 30
                    cboAbsenderEmpfaenger.Left -= 30
                    cboAbsenderEmpfaenger.Width += 30

                    cboBemerkung.Left -= 30
                    cboBemerkung.Width += 30
                    cboSchlagwort.Left -= 30
                    cboSchlagwort.Width += 30
                    cboRubrik.Left -= 30
                    cboRubrik.Width += 30
                    CmbDKSWeg1.Left -= 30
                    CmbDKSWeg1.Width += 30
                    cboUnterordner.Left -= 30
                    cboUnterordner.Width += 30
                    cmbDokStatus.Left -= 30
                    cmbDokStatus.Width += 30
                    cboPostkorb.Left -= 30
                    cboPostkorb.Width += 30
                    chkRASavePK2.Width += 30
                    chkSofortnachricht.Width += 30
                    chkRASaveWeb2.Width += 30

                    ' These shifts add to those from the parameter 70092 branch when both apply,
                    ' e.g. cmdSaveOpen then moves 285 pixels left in total.
                    cmdSaveOpen.Left -= 205
                    XpDatumN1.Left -= 205
                    XpDatumN1.Top -= 28
                    picKalender.Left -= 205
                    picKalender.Top -= 28
                    lblAktenbezeichnung.Left -= 30
                    lblAktenbezeichnung.Width = 200

                    ' Each of the three buttons loses 65 pixels, and each is moved 65 further than
                    ' the one before (140, 205, 270), so the spacing between them is kept after
                    ' narrowing.
                    btnVerfuegung.Width -= 65
                    btnNotiz.Width -= 65
                    btnWiedervorlagen.Width -= 65

                    btnVerfuegung.Left -= 140
                    btnNotiz.Left -= 205
                    btnWiedervorlagen.Left -= 270
                End If
            End If

            ' Runs after all layout changes, so CenterToScreen uses the final width of the form.
            InitFormular()
            PasseLeistenAn()
            Me.CenterToScreen()
        Catch ex As Exception
            ' A failure skips the rest of the load, including centring; the error is traced and
            ' shown only when the catch debug flag is set, otherwise it passes silently.
            If oXPTrace.RADebugFlag(XPtraceSysDebug.Method_Catch) Then
                oXPTrace.Monitor("frmDrucken2017", "Load", ex.ToString)
                MessageBox.Show(ex.ToString, "Fehlermeldung", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If
        End Try
        If oXPTrace.RADebugFlag(XPtraceSysDebug.Method_Exit) Then oXPTrace.Monitor("frmDrucken2017", "Me.Load")
    End Sub

End Class
