' Partial form code for print schemas (Druckschema). WendeAktivesDruckschemaAn copies the active
' schema's printers, trays, counts, fax, e-mail, save and attachment settings into the dialog
' controls. The button and menu handlers create, save, delete and rename schemas and store two
' drawing-object flags in sIniFile. The attachment change handlers write control states back into
' oDruckschemen.SchemaAktiv and enable the save button when SetValue reports success. bInit is
' raised while controls are filled by code and lowered afterwards. bNeuesDruckschema marks a
' pending new schema and blocks saving.
Option Strict Off
Option Explicit On

Imports galvolin.common.contracts
Imports talrevik.business.documentmanager
Imports talrevik.business.stammdaten
Imports galvolin.tvp.MSWord
Imports galvolin.tvp.ui
Imports galvolin.tvp.printword
Imports galvolin.tvp.saveword
Imports galvolin.ui
Imports galvolin.Common

Partial Public Class frmDrucken2017
    Inherits System.Windows.Forms.Form

#Region " Druckschema "
    ''' <summary>
    ''' Returns True only when every step runs through. It returns False when there is no schema
    ''' collection, no active schema, or any exception occurs. bInit is reset after the Try block in
    ''' all cases.
    ''' </summary>
    Private Function WendeAktivesDruckschemaAn() As Boolean

        ' The default is False, so every Exit Try and every caught exception leaves the result
        ' False.
        WendeAktivesDruckschemaAn = False

        Try

            ' Exit Try jumps past End Try, so bInit is still reset and the exit trace is still
            ' written.
            If oDruckschemen Is Nothing Then Exit Try
            Dim oSchema As DruckSchema = oDruckschemen.SchemaAktiv

            If oSchema Is Nothing Then Exit Try

            If oXPTrace.RADebugFlag(XPtraceSysDebug.Display) Then oXPTrace.Monitor("WendeAktivesDruckschemaAn")

            ' Stays True until after End Try, while all controls below are set programmatically.
            bInit = True
            Dim iPrinter As Integer
            Dim sPrinter As String
            ' sS1 and sSF are handed to GetLocalSavedPrinter together with the printer key. When
            ' the local printer is found, they are written into the schema as tray values.
            Dim sS1 As String = Nothing
            Dim sSF As String = Nothing

            'Original
            'Drucker mit Default überschreiben, falls nicht im Bediener-Vorlagenkatalog definiert
            sPrinter = oDruckschemen.GetLocalSavedPrinter(sS1, sSF, DSchemawerte.Original_Drucker)
            ' Printer lookup falls back in three steps: locally saved printer, then the schema's
            ' printer, then the system default. Example: the local name is unknown (-1) and the
            ' schema printer is at index 2, so index 2 is used with the schema's trays. If the
            ' schema printer is also -1, the default index is used and both trays are cleared.
            iPrinter = oDruckerInfo.GetPrinterIndex(sPrinter)
            If iPrinter = -1 Then    '29.01.10
                sPrinter = oSchema.GetValue(DSchemawerte.Original_Drucker, False)
                iPrinter = oDruckerInfo.GetPrinterIndex(sPrinter)

                If iPrinter = -1 Then
                    iPrinter = oDruckerInfo.DefaultPrinterIndex
                    sS1 = Nothing
                    sSF = Nothing
                Else
                    sS1 = oSchema.GetValue(DSchemawerte.Original_Schacht1, False)
                    sSF = oSchema.GetValue(DSchemawerte.Original_SchachtF, False)
                End If

            Else
                ' A known local printer overrides the schema, so the schema's printer and tray
                ' values are replaced by the local ones.
                oSchema.SetValue(DSchemawerte.Original_Drucker, sPrinter)
                oSchema.SetValue(DSchemawerte.Original_Schacht1, sS1)
                oSchema.SetValue(DSchemawerte.Original_SchachtF, sSF)
            End If

            ' iPrinter here is always a found index or DefaultPrinterIndex.
            cmbDruckerOriginal.SelectedIndex = iPrinter

            PutTextToCombo(cmbSchachtS1Original, sS1, False)
            PutTextToCombo(cmbSchachtFolgeOriginal, sSF, False)

            ' Duplex boxes are only set when the group box is enabled. The first-page box
            ' additionally needs to be enabled itself.
            If chkOriginalDuplex.Enabled Then
                If chkOriginalDuplexS1.Enabled Then
                    chkOriginalDuplexS1.Checked = oSchema.GetValueBool(DSchemawerte.Original_DuplexE)
                End If
                chkOriginalDuplexF.Checked = oSchema.GetValueBool(DSchemawerte.Original_DuplexF)
            End If

            'Abschrift
            'Drucker mit Default überschreiben, falls nicht im Bediener-Vorlagenkatalog definiert
            sPrinter = oDruckschemen.GetLocalSavedPrinter(sS1, sSF, DSchemawerte.Abschrift_Drucker)
            ' Same three-step printer and tray fallback as for the original, using the Abschrift
            ' keys.
            iPrinter = oDruckerInfo.GetPrinterIndex(sPrinter)
            If iPrinter = -1 Then    '29.01.10
                sPrinter = oSchema.GetValue(DSchemawerte.Abschrift_Drucker, False)
                iPrinter = oDruckerInfo.GetPrinterIndex(sPrinter)

                If iPrinter = -1 Then
                    iPrinter = oDruckerInfo.DefaultPrinterIndex
                    sS1 = Nothing
                    sSF = Nothing
                Else
                    sS1 = oSchema.GetValue(DSchemawerte.Abschrift_Schacht1, False)
                    sSF = oSchema.GetValue(DSchemawerte.Abschrift_SchachtF, False)
                End If

            Else
                oSchema.SetValue(DSchemawerte.Abschrift_Drucker, sPrinter)
                oSchema.SetValue(DSchemawerte.Abschrift_Schacht1, sS1)
                oSchema.SetValue(DSchemawerte.Abschrift_SchachtF, sSF)
            End If

            cmbDruckerAbschrift.SelectedIndex = iPrinter

            PutTextToCombo(cmbSchachtS1Abschrift, sS1, False)
            PutTextToCombo(cmbSchachtFolgeAbschrift, sSF, False)

            If chkAbschriftDuplex.Enabled Then
                If chkAbschriftDuplexS1.Enabled Then
                    chkAbschriftDuplexS1.Checked = oSchema.GetValueBool(DSchemawerte.Abschrift_DuplexE)
                End If
                chkAbschriftDuplexF.Checked = oSchema.GetValueBool(DSchemawerte.Abschrift_DuplexF)
            End If

            'LAbschrift
            'Drucker mit Default überschreiben, falls nicht im Bediener-Vorlagenkatalog definiert
            sPrinter = oDruckschemen.GetLocalSavedPrinter(sS1, sSF, DSchemawerte.LA_Drucker)
            ' Same three-step printer and tray fallback, using the LA keys.
            iPrinter = oDruckerInfo.GetPrinterIndex(sPrinter)
            If iPrinter = -1 Then    '29.01.10
                sPrinter = oSchema.GetValue(DSchemawerte.LA_Drucker, False)
                iPrinter = oDruckerInfo.GetPrinterIndex(sPrinter)

                If iPrinter = -1 Then
                    iPrinter = oDruckerInfo.DefaultPrinterIndex
                    sS1 = Nothing
                    sSF = Nothing
                Else
                    sS1 = oSchema.GetValue(DSchemawerte.LA_Schacht1, False)
                    sSF = oSchema.GetValue(DSchemawerte.LA_SchachtF, False)
                End If

            Else
                oSchema.SetValue(DSchemawerte.LA_Drucker, sPrinter)
                oSchema.SetValue(DSchemawerte.LA_Schacht1, sS1)
                oSchema.SetValue(DSchemawerte.LA_SchachtF, sSF)
            End If

            cmbDruckerLAbschrift.SelectedIndex = iPrinter

            PutTextToCombo(cmbSchachtS1LAbschrift, sS1, False)
            PutTextToCombo(cmbSchachtFolgeLAbschrift, sSF, False)

            chkAufdruckOriginal.Checked = oSchema.GetValueBool(DSchemawerte.Original_MitAufdruck)
            chkAufdruckBeglaubigteAbschrift.Checked = oSchema.GetValueBool(DSchemawerte.Beglaubigt_MitAufdruck)

            'Anzahl beglaubigte Abschriften
            If Me.oZusatzschreiben.AnwaelteAnzahl > 0 And chkAutoZustell.Checked Then
                ' With lawyers present and auto-delivery checked, the count shown is the number of
                ' selected lawyers. The schema's count is parsed into miAnzahlBeglOld instead. Val
                ' reads the leading number: "3" gives 3, while "" or text gives 0.
                txtAnzahlBeglaubigteAbschrift.Text = AnzahlAnwaelteAusgewaehlt.ToString
                miAnzahlBeglOld = CType(Val(oSchema.GetValue(DSchemawerte.Beglaubigt_Anzahl, True)), Integer)
            Else
                txtAnzahlBeglaubigteAbschrift.Text = oSchema.GetValue(DSchemawerte.Beglaubigt_Anzahl, True)
            End If

            chkAufdruckAbschrift.Checked = oSchema.GetValueBool(DSchemawerte.Abschrift_MitAufdruck)

            'Anzahl Kurzbriefabschriften
            If Me.oZusatzschreiben.MandantenAnzahl > 0 Then
                ' With client entries present and the Kurzbrief flag set, the client count
                ' replaces the schema's copy count. The schema value is kept in
                ' miAnzahlAbschriftOld.
                chkKBdruck.Checked = oSchema.GetValueBool(DSchemawerte.Mandant_Kurzbrief)
                If chkKBdruck.Checked Then
                    txtAnzahlAbschrift.Text = oZusatzschreiben.MandantenAnzahl.ToString
                    miAnzahlAbschriftOld = CType(Val(oSchema.GetValue(DSchemawerte.Abschrift_Anzahl, True)), Integer)
                Else
                    txtAnzahlAbschrift.Text = oSchema.GetValue(DSchemawerte.Abschrift_Anzahl, True)
                End If
            Else
                txtAnzahlAbschrift.Text = oSchema.GetValue(DSchemawerte.Abschrift_Anzahl, True)
            End If

            'Aufdruck
            sPrinter = oSchema.GetValue(DSchemawerte.FreieA_Aufdruck, False)
            ' bei irgendwelchen Fehlern trotzdem nicht leer lassen
            If String.IsNullOrEmpty(sPrinter) Then sPrinter = mksOhneAufdruck
            ' Empty or Nothing imprint values fall back to mksOhneAufdruck, so the combo never
            ' receives an empty text.
            PutTextToCombo(cmbAufdruckAbschrift, sPrinter, False)
            sPrinter = oSchema.GetValue(DSchemawerte.LA_Aufdruck, False)
            ' bei irgendwelchen Fehlern trotzdem nicht leer lassen
            If String.IsNullOrEmpty(sPrinter) Then sPrinter = mksOhneAufdruck
            PutTextToCombo(cmbAufdruckLAbschrift, sPrinter, False)

            'Duplex
            If chkLAbschriftDuplex.Enabled Then
                If chkLAbschriftDuplexS1.Enabled Then
                    chkLAbschriftDuplexS1.Checked = oSchema.GetValueBool(DSchemawerte.LA_DuplexE)
                End If
                chkLAbschriftDuplexF.Checked = oSchema.GetValueBool(DSchemawerte.LA_DuplexF)
            End If

            'Zust.Anzahl
            txtAnzahlOriginal.Text = oSchema.GetValue(DSchemawerte.Original_Anzahl, True)
            txtAnzahlAbschriftFrei.Text = oSchema.GetValue(DSchemawerte.FreieA_Anzahl, True)
            txtAnzahlEntwurf.Text = oSchema.GetValue(DSchemawerte.Entwurf_Anzahl, True)
            txtAnzahlLAbschrift.Text = oSchema.GetValue(DSchemawerte.LA_Anzahl, True)

            ' Fax_zusaetzlich is checked before Fax_Nur, so it wins when both are set. Both fax
            ' modes only change the checkboxes when Faxdrucker is non-empty; otherwise the boxes
            ' keep their previous state. With neither flag set, the mode is print only.
            If oSchema.GetValueBool(DSchemawerte.Fax_zusaetzlich) Then        'Fax auch drucken
                '#5291 ff Nur wenn Fax-Drucker Treiber vorhanden!
                If oDruckschemen.Faxdrucker.Length > 0 Then
                    chkDruck.Checked = True
                    chkFax.Checked = True
                End If
            ElseIf oSchema.GetValueBool(DSchemawerte.Fax_Nur) Then            'Nur Fax
                '#5291 ff Nur wenn Fax-Drucker Treiber vorhanden!
                If oDruckschemen.Faxdrucker.Length > 0 Then
                    chkFax.Checked = True
                    chkDruck.Checked = False
                End If
            Else                                                            'Nicht Fax
                chkDruck.Checked = True
                chkFax.Checked = False
            End If

            ' Rotzettel anzeigen oder nicht...?
            If oSchema.GetValueBool(DSchemawerte.Open_Dialog_EBrief_Rotzettel) Then
                cbRotzettel.Checked = True
            Else
                cbRotzettel.Checked = False
            End If
            ' Button 18 of XpsAbschluss1 is brought in line with the new checkbox state.
            ChangeRotzettelButtonState(XpsAbschluss1.Button(18), cbRotzettel.Checked)

            If oSchema.GetValueBool(DSchemawerte.Open_Dialog_EVersand) Then
                cbEVersand.Checked = True
                chkEVersand.Checked = True
            Else
                cbEVersand.Checked = False
                chkEVersand.Checked = False
            End If
            ' Button 17 is synchronised the same way for electronic dispatch.
            ChangeEVersandButtonState(XpsAbschluss1.Button(17), cbEVersand.Checked)

            'Nachbearbeitung
            If oSchema.GetValueBool(DSchemawerte.Original_MitSignet) Then
                ' Highlighted means the schema option is on; enabled means it is off.
                PictureButtonHighlight(btnSignO)
            Else
                PictureButtonEnable(btnSignO)
            End If
            If oSchema.GetValueBool(DSchemawerte.Abschrift_MitSignet) Then
                PictureButtonHighlight(btnSignA)
            Else
                PictureButtonEnable(btnSignA)
            End If
            ' LA_Markierung takes precedence. When it is set, the LA signet button is only
            ' enabled, whatever LA_MitSignet says.
            If oSchema.GetValueBool(DSchemawerte.LA_Markierung) Then
                PictureButtonHighlight(btnMarkLA)
                PictureButtonEnable(btnSignLA)
            Else
                PictureButtonEnable(btnMarkLA)
                If oSchema.GetValueBool(DSchemawerte.LA_MitSignet) Then
                    PictureButtonHighlight(btnSignLA)
                Else
                    PictureButtonEnable(btnSignLA)
                End If
            End If

            'E-Mail
            If Me.oZusatzschreiben.MandantenAnzahl > 0 Then
                ' E-mail options, including the Kurzbrief flag, are only applied when there are
                ' client entries. Otherwise the boxes keep their current state.
                chkEMailPDF.Checked = oSchema.GetValueBool(DSchemawerte.Versand_PDF)

                chkEMailText.Checked = oSchema.GetValueBool(DSchemawerte.Versand_Text)
                chkEMailKB.Checked = oSchema.GetValueBool(DSchemawerte.Mandant_KBemail)
                'Nur hier Kurzbrief an Mandant, auch wenn Mandanten-Aufdruck 
                chkKBdruck.Checked = oSchema.GetValueBool(DSchemawerte.Mandant_Kurzbrief)
            End If

            'Speichern
            If Not MoeglicheSpeichereien Is Nothing Then
                ' Each save option is only applied when MoeglicheSpeichereien allows it. A
                ' disallowed option keeps its checkbox unchanged.
                If MoeglicheSpeichereien.OptionMoeglich(Verwaltung_SpeicherOptionenUndModi.SaveOptions.EAkte) Then _
                    chkRASaveEAkte.Checked = oSchema.GetValueBool(DSchemawerte.Speichern_EAkte)
                If MoeglicheSpeichereien.OptionMoeglich(Verwaltung_SpeicherOptionenUndModi.SaveOptions.Druckdatei) Then _
                    chkRASaveDD2.Checked = oSchema.GetValueBool(DSchemawerte.Speichern_Druckdatei)
                If MoeglicheSpeichereien.OptionMoeglich(Verwaltung_SpeicherOptionenUndModi.SaveOptions.Text) Then _
                    chkRASaveText2.Checked = oSchema.GetValueBool(DSchemawerte.Speichern_Text)

                ' 5939 Bei Druckschemawechsel
                If chkRASaveEAkte.Checked And chkRASaveDD2.Checked Then
                    ' When both e-file and print-file saving are active, picSpeicherformat_Click
                    ' is used as a toggle. It is called only when the current final-version choice
                    ' differs from Speichern_Endfassung.
                    If oSchema.GetValueBool(DSchemawerte.Speichern_Endfassung) Then
                        If Not IstEndfassungGewaehlt() Then picSpeicherformat_Click(Nothing, New EventArgs)
                    Else
                        If IstEndfassungGewaehlt() Then picSpeicherformat_Click(Nothing, New EventArgs)
                    End If
                End If
            End If

            'Zoom
            sPrinter = oSchema.GetValue(DSchemawerte.Zoom_Sammelwert, False)
            ' The zoom settings come as one combined string, which PutZoomValues applies.
            PutZoomValues(sPrinter)

            'Anlagen
            sPrinter = oSchema.GetValue(DSchemawerte.Anlagen_gesammelt, False)
            ' An empty schema value falls back to the collection-wide default. Any other value
            ' except "0" counts as checked: "1" is checked, "0" is unchecked.
            If String.IsNullOrEmpty(sPrinter) Then
                chkAnlageGesammelt.Checked = oDruckschemen.AnlageGesammeltEinePDF
            Else
                chkAnlageGesammelt.Checked = (sPrinter <> "0")
            End If
            sPrinter = oSchema.GetValue(DSchemawerte.Anlagen_BemerkungAlsStempel, False)
            If String.IsNullOrEmpty(sPrinter) Then
                chkAnlagestempelBemerkung.Checked = oDruckschemen.AnlageBemerkungAlsStempel
            Else
                chkAnlagestempelBemerkung.Checked = (sPrinter <> "0")
            End If
            sPrinter = oSchema.GetValue(DSchemawerte.Anlagen_alsPDF, False)
            If String.IsNullOrEmpty(sPrinter) Then
                chkAnlagenalsPDF.Checked = oDruckschemen.AnlagenImmerPDF
            Else
                chkAnlagenalsPDF.Checked = (sPrinter <> "0")
            End If
            sPrinter = oSchema.GetValue(DSchemawerte.Anlagen_PreDruck, False)
            If String.IsNullOrEmpty(sPrinter) Then
                ' Unlike the options above, pre-print and pre-e-file have no collection default
                ' and are unchecked when empty.
                chkAnlage_Druck.Checked = False
            Else
                chkAnlage_Druck.Checked = (sPrinter <> "0")
            End If
            sPrinter = oSchema.GetValue(DSchemawerte.Anlagen_PreEAkte, False)
            If String.IsNullOrEmpty(sPrinter) Then
                chkAnlage_EAkte.Checked = False
            Else
                chkAnlage_EAkte.Checked = (sPrinter <> "0")
            End If
            sPrinter = oSchema.GetValue(DSchemawerte.Anlagen_wieOriginal, False)
            Dim sPrintOrig As String = oSchema.GetValue(DSchemawerte.Anlagen_wieAbschrift, False)
            ' Anlagen_wieOriginal decides first. If it is empty, Anlagen_wieAbschrift decides,
            ' with inverted meaning. If both are empty, AnlageWieOriginal decides. Example:
            ' wieOriginal empty and wieAbschrift "0" selects the original radio button.
            If String.IsNullOrEmpty(sPrinter) Then
                If String.IsNullOrEmpty(sPrintOrig) Then
                    radAnlageAbschrift.Checked = Not oDruckschemen.AnlageWieOriginal
                    radAnlageOriginal.Checked = oDruckschemen.AnlageWieOriginal
                Else
                    radAnlageAbschrift.Checked = (sPrintOrig <> "0")
                    radAnlageOriginal.Checked = (sPrintOrig = "0")
                End If
            Else
                radAnlageAbschrift.Checked = (sPrinter = "0")
                radAnlageOriginal.Checked = (sPrinter <> "0")
            End If
            If oSchema.GetValueBool(DSchemawerte.Mandant_Kurzbrief) Then

                If Not String.IsNullOrEmpty(oZusatzschreiben.Kurzbrieftextbaustein) Then
                    ' The combo selection only changes when a match is found (dInt > -1).
                    ' Otherwise the previous selection stays.
                    Dim dInt As Integer = cmbKurzbrief.FindStringCol(0, oZusatzschreiben.Kurzbrieftextbaustein, 1)
                    If dInt > -1 Then cmbKurzbrief.SelectedIndex = dInt
                Else
                    cmbKurzbrief.SelectedIndex = -1
                End If

                If Not String.IsNullOrEmpty(oZusatzschreiben.GrussformelMandant) Then
                    Dim dInt As Integer = cmbGrussformel.FindStringCol(0, oZusatzschreiben.GrussformelMandant, 1)
                    If dInt > -1 Then cmbGrussformel.SelectedIndex = dInt
                Else
                    cmbGrussformel.SelectedIndex = -1
                End If

            Else
                cmbKurzbrief.SelectedIndex = -1
                cmbGrussformel.SelectedIndex = -1
            End If

            ' Only reached when no step above threw or exited.
            WendeAktivesDruckschemaAn = True
        Catch ex As Exception
            ' Errors are only traced and not shown to the user; the caller receives False.
            If oXPTrace.RADebugFlag(XPtraceSysDebug.Errors) Then oXPTrace.Monitor("WendeAktivesDruckschemaAn", "Fehler", ex.Message)
        End Try

        bInit = False
        If oXPTrace.RADebugFlag(XPtraceSysDebug.Exit) Then oXPTrace.Monitor("WendeAktivesDruckschemaAn", WendeAktivesDruckschemaAn.ToString)

    End Function

    ''' <summary>
    ''' Switches the dialog into new-schema mode, and the new name is to be typed into
    ''' cmbDruckschema. Unsaved changes to the current schema are offered for saving first. The New
    ''' and Save buttons are disabled until later code changes them.
    ''' </summary>
    Private Sub btnDruckschemaNeu_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnDruckschemaNeu.Click
        'Bestehendes Druckschema speichern
        If btnDruckschemaSpeichern.Enabled = True Then
            If NewMsgQuestion("Sollen die Änderungen am Druckschema " & Chr(13) &
                              "'" & cmbDruckschema.Text & "' gespeichert werden?",
                              "RamFrage", Nothing) Then

                ' Must run before bNeuesDruckschema is set, because the save handler exits at once
                ' while that flag is True.
                btnDruckschemaSpeichern_Click(Nothing, New EventArgs)
            End If
        End If

        bNeuesDruckschema = True

        bInit = True
        ' bInit covers the message and the text reset, so clearing cmbDruckschema happens while
        ' the flag is raised.
        ZeigeRAMsgBox("Es ist erforderlich, eine Bezeichnung " &
                      "für das neue Druckschema einzugeben.", False, "Schnittstelle MS Word")
        cmbDruckschema.ResetText()
        cmbDruckschema.Focus()
        btnDruckschemaNeu.Enabled = False
        btnDruckschemaSpeichern.Enabled = False
        bInit = False

    End Sub


    Private Sub btnDruckschemaSpeichern_Click(ByVal sender   As System.Object,
                                              ByVal e        As System.EventArgs) _
                                              Handles btnDruckschemaSpeichern.Click


        ' A pending new schema has no stored counterpart yet, so saving is skipped in that state.
        If bNeuesDruckschema Then Exit Sub


        If ChangePossible("btnDruckschemaSpeichern") Then       '#4731 wg. Transferproblem in BA SGO

            ' On success the save button is disabled again until the next change enables it. On
            ' failure it stays enabled so the user can retry.
            If oDruckschemen.SpeichereAktuellesSchema() Then
                ZeigeRAMsgBox("Das geänderte Druckschema wurde gespeichert.", True, "Schnittstelle MS Word")
                btnDruckschemaSpeichern.Enabled = False
            Else
                ZeigeRAMsgBox("Schema konnte nicht gespeichert werden!", True, "Schnittstelle MS Word")
            End If
        End If
    End Sub


    ''' <summary>
    ''' The help keyword is temporarily switched to "5320" and restored at the end only if the
    ''' previous one was non-empty. A message appears when deletion is not allowed or fails.
    ''' Declining the question shows nothing.
    ''' </summary>
    Private Sub DruckschemaLöschenToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles DruckschemaLöschenToolStripMenuItem.Click

        Dim levelHelp As String = Nothing  

        Dim meldung As String = Nothing

        If oDruckschemen.CanDeleteOrRename Then
            levelHelp = RaHelpProvider1.GetHelpKeyword(Me)
            RaHelpProvider1.SetHelpKeyword(Me, "5320")
            Dim sSchema As String = cmbDruckschema.Text
            meldung = "Soll das ausgewählte Druckschema gelöscht werden?"
            If NewMsgQuestion(meldung, "RamFrage", Nothing) Then
                If oDruckschemen.LoescheSchema() Then
                    Dim dIndex As Integer = cmbDruckschema.SelectedIndex
                    ' The combo item at the current index is removed after the schema collection
                    ' deleted it. If that leaves no selection, the first entry is selected.
                    cmbDruckschema.Items.RemoveAt(dIndex)
                    If cmbDruckschema.SelectedIndex = -1 Then cmbDruckschema.SelectedIndex = 0
                    meldung = Nothing


                Else
                    meldung = "Dieses Druckschema kann nicht gelöscht werden!"
                End If
            Else
                meldung = Nothing
            End If
        Else
            meldung = "Dieses Druckschema kann nicht gelöscht werden!"
        End If
        If meldung IsNot Nothing Then
            NewHinweis(meldung, "SelvolioDat.st.Hinweis", "")
        End If

        If Not String.IsNullOrEmpty(levelHelp) Then _
         RaHelpProvider1.SetHelpKeyword(Me, levelHelp)
    End Sub

    ''' <summary>
    ''' Shows an input dialog repeatedly until ok stays True. An empty name and a failed
    ''' DruckschemaUmbenennen each show the dialog again. Cancel or an unchanged name leave the loop
    ''' without any change.
    ''' </summary>
    Private Sub DruckschemaUmbenennenToolStripMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles DruckschemaUmbenennenToolStripMenuItem.Click

        Dim levelHelp As String = Nothing  
        If oDruckschemen.CanDeleteOrRename() Then
            levelHelp = RaHelpProvider1.GetHelpKeyword(Me)
            RaHelpProvider1.SetHelpKeyword(Me, "5330")
            Dim sSchema As String = cmbDruckschema.Text


            Dim f As frmInputBox = New frmInputBox(Me.Name, sHelpfile, oXPTrace, 5330)
            ' The dialog is offered for centering through the OnCenterDialog event before being
            ' shown.
            RaiseEvent OnCenterDialog(Me, New CenterFormEventArgs(f))
            With f
                .Text = "Druckschema umbenennen"
                .Eingabe = sSchema
                .Meldungszeile = "Neue Bezeichnung:"

                Dim ok As Boolean
                Dim iIndex As Integer
                Dim sCaption As String
                Do
                    ok = True
                    If .ShowDialog() = DialogResult.OK Then
                        iIndex = cmbDruckschema.SelectedIndex
                        sCaption = .Eingabe.Trim()

                        If sCaption.Length() = 0 Then
                            ZeigeRAMsgBox("Es ist erforderlich, eine Bezeichnung " &
                                   "für das neue Druckschema einzugeben.", True, "Schnittstelle MS Word")
                            ok = False
                        ElseIf Not sCaption = sSchema Then
                            If oDruckschemen.DruckschemaUmbenennen(sCaption) Then
                                ' bInit is raised around the item text replacement, as for the
                                ' other programmatic control updates. msSchemaAngewendet is
                                ' updated to the new name as well.
                                bInit = True
                                cmbDruckschema.Items(iIndex) = sCaption
                                msSchemaAngewendet = sCaption
                                bInit = False
                            Else
                                ok = False
                            End If
                        End If
                    End If
                Loop Until ok

                ' The dialog instance is reused for every loop pass and disposed only once the
                ' loop ends.
                .Close()
                .Dispose()
            End With

            If Not String.IsNullOrEmpty(levelHelp) Then _
                RaHelpProvider1.SetHelpKeyword(Me, levelHelp)
        Else
            NewHinweis("Dieses Druckschema kann nicht umbenannt werden!", "SelvolioDat.st.Hinweis", "")
        End If

    End Sub

    ''' <summary>
    ''' Toggles the menu check mark and persists it as "1" or "0" under key DoNotPrintDrawingObjects
    ''' in section Abschrift of sIniFile.
    ''' </summary>
    Private Sub ZeichnungenUndTextfelderBeimOriginalAusblendenToolStripMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ZeichnungenUndTextfelderBeimOriginalAusblendenToolStripMenuItem.Click

        ZeichnungenUndTextfelderBeimOriginalAusblendenToolStripMenuItem.Checked = Not ZeichnungenUndTextfelderBeimOriginalAusblendenToolStripMenuItem.Checked

        SetIniEntryFromFile("Abschrift",
                            "DoNotPrintDrawingObjects",
                            IIf(ZeichnungenUndTextfelderBeimOriginalAusblendenToolStripMenuItem.Checked,
                                "1",
                                "0").ToString,
                            sIniFile)

    End Sub

    ''' <summary>
    ''' Same toggle as for the original, but stored under key DoNotPrintDrawingObjectsA in the same
    ''' section.
    ''' </summary>
    Private Sub ZeichnungenUndTextfelderBeiAbschriftAusblendenToolStripMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ZeichnungenUndTextfelderBeiAbschriftAusblendenToolStripMenuItem.Click

        ZeichnungenUndTextfelderBeiAbschriftAusblendenToolStripMenuItem.Checked = Not ZeichnungenUndTextfelderBeiAbschriftAusblendenToolStripMenuItem.Checked

        SetIniEntryFromFile("Abschrift",
                            "DoNotPrintDrawingObjectsA",
                            IIf(ZeichnungenUndTextfelderBeiAbschriftAusblendenToolStripMenuItem.Checked,
                                "1", "0").ToString,
                                sIniFile)

    End Sub


    ''' <summary>
    ''' Opens the Word interface settings on register 3 with caller tag "2007". CenterDialog is
    ''' attached only for the span of the Show call and removed as soon as Show returns.
    ''' </summary>
    Private Sub WordSchnittstelleToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles WordSchnittstelleToolStripMenuItem.Click

        Dim dummyx As clsWordGEs.StampITParams = Nothing
        Dim f As New clsWordGEs(Me.Name)
        f.sAufrufer = "2007"
        f.EinstellungenRegister = 3
        AddHandler f.OnCenterDialog, AddressOf CenterDialog
        f.Show(True, True, False, dummyx)
        RemoveHandler f.OnCenterDialog, AddressOf CenterDialog

    End Sub
    ''' <summary>
    ''' One handler serves both pre-attachment checkboxes. A sender name containing "Druck" selects
    ''' Anlagen_PreDruck, otherwise Anlagen_PreEAkte. Example: chkAnlage_Druck writes
    ''' Anlagen_PreDruck.
    ''' </summary>
    Private Sub chkAnlagePre_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) _
  Handles chkAnlage_EAkte.CheckedChanged, chkAnlage_Druck.CheckedChanged
        If Not ChangePossible("chkAnlagePre_CheckChngd") Then Exit Sub

        Dim sw As DSchemawerte
        Dim cb As XPCheckButton
        ' Under Option Strict Off the sender is converted to XPCheckButton at run time, so only
        ' that control type may be wired to this handler.
        cb = sender
        If cb.Name.Contains("Druck") Then
            sw = DSchemawerte.Anlagen_PreDruck
        Else
            sw = DSchemawerte.Anlagen_PreEAkte
        End If
        If oXPTrace.RADebugFlag() Then oXPTrace.Monitor("chkAnlagePre_CheckChngd", "SetValue", sw.ToString)
        ' The save button is only enabled when SetValue returns True. A False result leaves it
        ' untouched.
        If oDruckschemen.SchemaAktiv.SetValue(sw, cb.Checked) Then
            If oXPTrace.RADebugFlag() Then oXPTrace.Monitor("chkAnlagePre_CheckChngd", "SetValue = True")
            AbleSchemaSpeichernButton()
        End If

    End Sub


    ''' <summary>
    ''' Same pattern as above: guard with ChangePossible, write Anlagen_alsPDF, and enable saving
    ''' only when SetValue returns True.
    ''' </summary>
    Private Sub chkAnlagenalsPDF_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) _
     Handles chkAnlagenalsPDF.CheckedChanged
        If Not ChangePossible("chkAnlPDF_CheckChngd") Then Exit Sub
        If oXPTrace.RADebugFlag() Then oXPTrace.Monitor("chkAnlPDF_CheckChngd", "SetValue(" & chkAnlagenalsPDF.Checked.ToString & ")")
        If oDruckschemen.SchemaAktiv.SetValue(DSchemawerte.Anlagen_alsPDF, chkAnlagenalsPDF.Checked) Then
            If oXPTrace.RADebugFlag() Then oXPTrace.Monitor("chkAnlPDF_CheckChngd", "SetValue = True")
            AbleSchemaSpeichernButton()
        End If

    End Sub
#End Region
End Class
