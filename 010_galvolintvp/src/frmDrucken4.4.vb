' Fills the print dialog from the active print schema and handles creating, saving, deleting and
' renaming schemas, the drawing-object INI switches, the Word interface settings and the
' attachment picker. WendeAktivesDruckschemaAn reads oDruckschemen.SchemaAktiv and copies printer,
' tray, duplex, count, stamp, e-mail and save settings into the controls, with bInit held True
' while it runs. InitCombos, InitDrucker and LeseDruckschemata fill the lists that it later
' selects from. Attachments are kept either as the list Anlagedateien or as the string
' AnlagedateienString in the form "path|remark@", and the two Wandle methods convert between them.
Imports galvolin.tvp.printword
Imports galvolin.common.contracts
Partial Public Class frmDrucken4
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Returns True only when a schema was applied completely. It returns False with the controls
    ''' unchanged if there is no schema collection or no active schema, and False with the controls
    ''' partly filled if any step throws.
    ''' </summary>
    Private Function WendeAktivesDruckschemaAn() As Boolean
        Dim bResult As Boolean = False
        Try
            If oDruckschemen Is Nothing Then Exit Try
            Dim oDruckSchema As DruckSchema = oDruckschemen.SchemaAktiv
            If oDruckSchema Is Nothing Then Exit Try
            ' The start trace is written only after both early exits are passed, while the end
            ' trace below is always written.
            If oXPTrace.RADebugFlag(XPtraceSysDebug.MethodenStart) Then oXPTrace.Monitor("WendeAktivesDruckschemaAn")
            bInit = True
            Dim sSchacht1 As String = Nothing
            Dim sSchachtF As String = Nothing
            ' Original : 
            Dim sDrucker As String = oDruckschemen.GetLocalSavedPrinter(sSchacht1, sSchachtF, DSchemawerte.Original_Drucker)
            ' Printer resolution for the original runs in three steps: the printer saved locally
            ' on this machine, then the schema's printer, then the system default. GetPrinterIndex
            ' yields -1 when a name is not in the printer list.
            Dim nIndex As Integer = oDruckerInfo.GetPrinterIndex(sDrucker)
            If nIndex = -1 Then
                'kein lokaler Wert vorhanden. Holen wir uns den aus dem Druckschema
                sDrucker = oDruckSchema.GetValue(DSchemawerte.Original_Drucker, False)
                nIndex = oDruckerInfo.GetPrinterIndex(sDrucker)
                If nIndex = -1 Then
                    'auch im Schema kein gültiger Wert
                    'Jetzt greift aber die Defaultlogik
                    nIndex = oDruckerInfo.DefaultPrinterIndex
                    ' Tray names belong to the unresolved printer, so they are cleared and the
                    ' tray combos are filled with Nothing.
                    sSchacht1 = Nothing
                    sSchachtF = Nothing
                Else
                    sSchacht1 = oDruckSchema.GetValue(DSchemawerte.Original_Schacht1, False)
                    sSchachtF = oDruckSchema.GetValue(DSchemawerte.Original_SchachtF, False)
                End If
            Else
                ' local gefunden, den Wert ins Schema eintragen
                oDruckSchema.SetValue(DSchemawerte.Original_Drucker, sDrucker)
                ' A locally saved printer wins over the schema: it and the tray variables, as they
                ' stand after GetLocalSavedPrinter, are written back into the active schema.
                oDruckSchema.SetValue(DSchemawerte.Original_Schacht1, sSchacht1)
                oDruckSchema.SetValue(DSchemawerte.Original_SchachtF, sSchachtF)
            End If
            cmbDruckerOriginal.SelectedIndex = nIndex
            PutTextToCombo(cmbSchachtS1Original, sSchacht1, True)
            PutTextToCombo(cmbSchachtFolgeOriginal, sSchachtF, True)
            ' Duplex values are loaded only into enabled checkboxes, and the first-page box also
            ' needs its own Enabled flag. A disabled box keeps its current state.
            If chkOriginalDuplex.Enabled Then
                If chkOriginalDuplexS1.Enabled Then chkOriginalDuplexS1.Checked = oDruckSchema.GetValueBool(DSchemawerte.Original_DuplexE)
                chkOriginalDuplexF.Checked = oDruckSchema.GetValueBool(DSchemawerte.Original_DuplexF)
            End If
            'original
            ' Abschrift: 
            sDrucker = oDruckschemen.GetLocalSavedPrinter(sSchacht1, sSchachtF, DSchemawerte.Abschrift_Drucker)
            nIndex = oDruckerInfo.GetPrinterIndex(sDrucker)
            If nIndex = -1 Then
                'kein lokaler Wert vorhanden. Holen wir uns den aus dem Druckschema
                sDrucker = oDruckSchema.GetValue(DSchemawerte.Abschrift_Drucker, False)
                nIndex = oDruckerInfo.GetPrinterIndex(sDrucker)
                If nIndex = -1 Then
                    'auch im Schema kein gültiger Wert
                    'Jetzt greift aber die Defaultlogik
                    nIndex = oDruckerInfo.DefaultPrinterIndex
                    sSchacht1 = Nothing
                    sSchachtF = Nothing
                Else
                    sSchacht1 = oDruckSchema.GetValue(DSchemawerte.Abschrift_Schacht1, False)
                    sSchachtF = oDruckSchema.GetValue(DSchemawerte.Abschrift_SchachtF, False)
                End If
            Else
                ' local gefunden, den Wert ins Schema eintragen
                oDruckSchema.SetValue(DSchemawerte.Abschrift_Drucker, sDrucker)
                oDruckSchema.SetValue(DSchemawerte.Abschrift_Schacht1, sSchacht1)
                oDruckSchema.SetValue(DSchemawerte.Abschrift_SchachtF, sSchachtF)
            End If
            cmbDruckerAbschrift.SelectedIndex = nIndex
            PutTextToCombo(cmbSchachtS1Abschrift, sSchacht1, True)
            PutTextToCombo(cmbSchachtFolgeAbschrift, sSchachtF, True)
            If chkAbschriftDuplex.Enabled Then
                If chkAbschriftDuplexS1.Enabled Then chkAbschriftDuplexS1.Checked = oDruckSchema.GetValueBool(DSchemawerte.Abschrift_DuplexE)
                chkAbschriftDuplexF.Checked = oDruckSchema.GetValueBool(DSchemawerte.Abschrift_DuplexF)
            End If
            'Abschrift
            ' LA
            sDrucker = oDruckschemen.GetLocalSavedPrinter(sSchacht1, sSchachtF, DSchemawerte.LA_Drucker)
            nIndex = oDruckerInfo.GetPrinterIndex(sDrucker)
            If nIndex = -1 Then
                'kein lokaler Wert vorhanden. Holen wir uns den aus dem Druckschema
                sDrucker = oDruckSchema.GetValue(DSchemawerte.LA_Drucker, False)
                nIndex = oDruckerInfo.GetPrinterIndex(sDrucker)
                If nIndex = -1 Then
                    'auch im Schema kein gültiger Wert
                    'Jetzt greift aber die Defaultlogik
                    nIndex = oDruckerInfo.DefaultPrinterIndex
                    sSchacht1 = Nothing
                    sSchachtF = Nothing
                Else
                    sSchacht1 = oDruckSchema.GetValue(DSchemawerte.LA_Schacht1, False)
                    sSchachtF = oDruckSchema.GetValue(DSchemawerte.LA_SchachtF, False)
                End If
            Else
                ' local gefunden, den Wert ins Schema eintragen
                oDruckSchema.SetValue(DSchemawerte.LA_Drucker, sDrucker)
                oDruckSchema.SetValue(DSchemawerte.LA_Schacht1, sSchacht1)
                oDruckSchema.SetValue(DSchemawerte.LA_SchachtF, sSchachtF)
            End If
            cmbDruckerLAbschrift.SelectedIndex = nIndex
            PutTextToCombo(cmbSchachtS1LAbschrift, sSchacht1, True)
            PutTextToCombo(cmbSchachtFolgeLAbschrift, sSchachtF, True)
            '----
            chkAufdruckOriginal.Checked = oDruckSchema.GetValueBool(DSchemawerte.Original_MitAufdruck)
            chkAufdruckBeglaubigteAbschrift.Checked = oDruckSchema.GetValueBool(DSchemawerte.Beglaubigt_MitAufdruck)
            ' With lawyers present and automatic service checked, the certified-copy count is the
            ' number of selected lawyers, and the schema's own count is kept in miAnzahlBeglOld.
            ' Val then CInt turns "3" into 3, text without a leading number into 0, and "2.5" into
            ' 2 because CInt rounds halves to even.
            If oZusatzschreiben.AnwaelteAnzahl > 0 Then
                'versuchen, die Anwaelteanzahl richtig zu ermitteln
                If chkAutoZustell.Checked Then
                    txtAnzahlBeglaubigteAbschrift.Text = AnzahlAnwaelteAusgewaehlt().ToString
                    miAnzahlBeglOld = CInt(Val(oDruckSchema.GetValue(DSchemawerte.Beglaubigt_Anzahl, True)))
                Else
                    txtAnzahlBeglaubigteAbschrift.Text = oDruckSchema.GetValue(DSchemawerte.Beglaubigt_Anzahl, True)
                End If
            Else
                txtAnzahlBeglaubigteAbschrift.Text = oDruckSchema.GetValue(DSchemawerte.Beglaubigt_Anzahl, True)
            End If
            chkAufdruckAbschrift.Checked = oDruckSchema.GetValueBool(DSchemawerte.Abschrift_MitAufdruck)
            ' With clients present, the client short-letter flag decides the copy count. When it
            ' is set, the count equals MandantenAnzahl (e.g. 2 clients give "2") and the schema's
            ' count goes to miAnzahlAbschriftOld. Otherwise the schema value is shown.
            If oZusatzschreiben.MandantenAnzahl > 0 Then
                chkKBdruck.Checked = oDruckSchema.GetValueBool(DSchemawerte.Mandant_Kurzbrief)
                If chkKBdruck.Checked Then
                    txtAnzahlAbschrift.Text = oZusatzschreiben.MandantenAnzahl.ToString
                    miAnzahlAbschriftOld = CInt(Val(oDruckSchema.GetValue(DSchemawerte.Abschrift_Anzahl, True)))
                Else
                    txtAnzahlAbschrift.Text = oDruckSchema.GetValue(DSchemawerte.Abschrift_Anzahl, True)
                End If
            Else
                txtAnzahlAbschrift.Text = oDruckSchema.GetValue(DSchemawerte.Abschrift_Anzahl, True)
            End If
            sDrucker = oDruckSchema.GetValue(DSchemawerte.FreieA_Aufdruck, False)
            ' An empty stamp value selects the "no stamp" entry that InitCombos adds first, so the
            ' combo never stays blank because of a missing schema value.
            If String.IsNullOrEmpty(sDrucker) Then sDrucker = mksOhneAufdruck
            PutTextToCombo(cmbAufdruckAbschrift, sDrucker, False)

            sDrucker = oDruckSchema.GetValue(DSchemawerte.LA_Aufdruck, False)
            If String.IsNullOrEmpty(sDrucker) Then sDrucker = mksOhneAufdruck
            PutTextToCombo(cmbAufdruckLAbschrift, sDrucker, False)

            If chkLAbschriftDuplex.Enabled Then
                If chkLAbschriftDuplexS1.Enabled Then chkLAbschriftDuplexS1.Checked = oDruckSchema.GetValueBool(DSchemawerte.LA_DuplexE)
                chkLAbschriftDuplexF.Checked = oDruckSchema.GetValueBool(DSchemawerte.LA_DuplexF)
            End If

            txtAnzahlOriginal.Text = oDruckSchema.GetValue(DSchemawerte.Original_Anzahl, True)
            txtAnzahlAbschriftFrei.Text = oDruckSchema.GetValue(DSchemawerte.FreieA_Anzahl, True)
            txtAnzahlEntwurf.Text = oDruckSchema.GetValue(DSchemawerte.Entwurf_Anzahl, True)
            txtAnzahlLAbschrift.Text = oDruckSchema.GetValue(DSchemawerte.LA_Anzahl, True)


            chkFaxZusaetzlich.Checked = oDruckSchema.GetValueBool(DSchemawerte.Fax_zusaetzlich)
            chkOperFax.Checked = oDruckSchema.GetValueBool(DSchemawerte.Fax_Nur)
            chkSignetOriginal.Checked = oDruckSchema.GetValueBool(DSchemawerte.Original_MitSignet)
            chkSignetAbschrift.Checked = oDruckSchema.GetValueBool(DSchemawerte.Abschrift_MitSignet)
            chkSignetLAbschrift.Checked = oDruckSchema.GetValueBool(DSchemawerte.LA_MitSignet)
            chkMarkLAbschrift.Checked = oDruckSchema.GetValueBool(DSchemawerte.LA_Markierung)
            ' EMail
            If oZusatzschreiben.MandantenAnzahl > 0 Then
                chkEMailPDF.Checked = oDruckSchema.GetValueBool(DSchemawerte.Versand_PDF)
                chkEMailText.Checked = oDruckSchema.GetValueBool(DSchemawerte.Versand_Text)
                chkEMailKB.Checked = oDruckSchema.GetValueBool(DSchemawerte.Mandant_KBemail)
                chkKBdruck.Checked = oDruckSchema.GetValueBool(DSchemawerte.Mandant_Kurzbrief)
            End If

            ' MoeglicheSpeichereien is a SaveOptions bit mask, and each save checkbox is loaded
            ' only when its bit is set. For example, with EAkte and Text set, chkSaveDruckdatei
            ' keeps its current state.
            If MoeglicheSpeichereien <> 0 Then
                If (MoeglicheSpeichereien And SaveOptions.EAkte) = SaveOptions.EAkte Then chkSaveEAkte.Checked = oDruckSchema.GetValueBool(DSchemawerte.Speichern_EAkte)
                If (MoeglicheSpeichereien And SaveOptions.Druckdatei) = SaveOptions.Druckdatei Then chkSaveDruckdatei.Checked = oDruckSchema.GetValueBool(DSchemawerte.Speichern_Druckdatei)
                If (MoeglicheSpeichereien And SaveOptions.Text) = SaveOptions.Text Then chkSaveOrdner.Checked = oDruckSchema.GetValueBool(DSchemawerte.Speichern_Text)
            End If
            bResult = True
        Catch ex As Exception
            If oXPTrace.RADebugFlag(XPtraceSysDebug.Methodenfehler) Then oXPTrace.Monitor("WendeAktivesDruckschemaAn", ex.Message)
        End Try
        ' bInit is reset outside the Try, so it is cleared after a failure or an early exit as
        ' well.
        bInit = False
        If oXPTrace.RADebugFlag(XPtraceSysDebug.MethodenEnd) Then oXPTrace.Monitor("WendeAktivesDruckschemaAn", bResult.ToString)

        Return bResult
    End Function

    ''' <summary>
    ''' An Integer used as a condition is True for any value other than zero, so every selection
    ''' except the first, including -1 for no selection, goes through the administrator check. Index
    ''' 0 returns True.
    ''' </summary>
    Private Function SaveEnabledMAYBENOTUSED() As Boolean
        If cmbDruckschema.SelectedIndex Then
            Return HatErDasVerwalterRecht("SaveEnabled")
        Else
            Return True
        End If
    End Function


    ''' <summary>
    ''' Starts entering a new schema name: the schema combo text is cleared and focused, and the
    ''' button stays disabled. bNeuesDruckschema blocks the save button until that state is cleared
    ''' elsewhere.
    ''' </summary>
    Private Sub btnDruckschemaNeu_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDruckschemaNeu.Click
        bNeuesDruckschema = True
        bInit = True
        Helper.ZeigeRAMsgBox("Neue Druckschemabezeichnung eingeben!", False, "Schnittstelle MS Word")
        cmbDruckschema.ResetText()
        cmbDruckschema.Focus()
        btnDruckschemaNeu.Enabled = False
        bInit = False
    End Sub

    Private Sub btnDruckschemaSpeichern_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDruckschemaSpeichern.Click
        ' A pending new schema has no stored entry to overwrite, so saving is skipped while it is
        ' pending.
        If bNeuesDruckschema Then Exit Sub
        If ChangePossible("btnDruckschemaSpeichern") Then
            If oDruckschemen.SpeichereAktuellesSchema() Then
                Helper.ZeigeRAMsgBox("Geändertes Schema gespeichert.", True, "Schnittstelle MS Word")
                ' After a successful save the button is disabled until the next change enables it.
                btnDruckschemaSpeichern.Enabled = False
            Else
                MsgBox("Schema konnte nicht gespeichert werden!")
            End If
        End If
    End Sub

    Private Sub DruckschemaLöschenToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DruckschemaLöschenToolStripMenuItem.Click
        Dim sMSG As String
        Dim sSchema As String
        Dim sSavedHelpkeyword As String = Nothing
        Dim nIndex As Integer
        ' The help keyword is switched to "5320" only while deleting and is restored afterwards,
        ' but only if there was one before.
        If oDruckschemen.CanDeleteOrRename() Then
            sSavedHelpkeyword = RaHelpProvider1.GetHelpKeyword(Me)
            RaHelpProvider1.SetHelpKeyword(Me, "5320")
            sSchema = cmbDruckschema.Text
            sMSG = "Möchten Sie das ausgewählte Druckschema" & vbNewLine & sSchema & " wirklich löschen?"
            If Helper.NewMsgQuestion(sMSG, "RamFrage", Nothing) = True Then
                If oDruckschemen.LoescheSchema Then
                    ' erfolgreich gelöscht
                    nIndex = cmbDruckschema.SelectedIndex
                    cmbDruckschema.Items.RemoveAt(nIndex)
                    If cmbDruckschema.SelectedIndex = -1 Then cmbDruckschema.SelectedIndex = 0
                    ' Nothing in sMSG means no note is shown, which covers both a successful
                    ' delete and a declined question.
                    sMSG = Nothing
                Else
                    sMSG = "Dieses Druckschema kann nicht gelöscht werden!"
                End If
            Else
                sMSG = Nothing
            End If
        Else
            sMSG = "Dieses Druckschema kann nicht gelöscht werden!"
        End If
        If sMSG IsNot Nothing Then Helper.NewHinweis(sMSG, "SelvolioDat.st.Hinweis", "")
        If String.IsNullOrEmpty(sSavedHelpkeyword) = False Then RaHelpProvider1.SetHelpKeyword(Me, sSavedHelpkeyword)
    End Sub

    ''' <summary>
    ''' Renames the current schema through an input dialog that reopens until the input is accepted
    ''' or the dialog is cancelled.
    ''' </summary>
    Private Sub DruckschemaUmbenennenToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DruckschemaUmbenennenToolStripMenuItem.Click
        Dim sAlt As String
        Dim sNeu As String
        Dim sSavedHelpkeyword As String = Nothing
        Dim nIndex As Integer
        If oDruckschemen.CanDeleteOrRename() Then
            sSavedHelpkeyword = RaHelpProvider1.GetHelpKeyword(Me)
            RaHelpProvider1.SetHelpKeyword(Me, "5330")
            sAlt = cmbDruckschema.Text
            Dim InputForm As New ui.frmInputBox(Me.Name, sHelpfile, oXPTrace, 5330)
            RaiseEvent OnCenterDialog(Me, New CenterFormEventArgs(InputForm))
            With InputForm
                .Text = "Druckschema umbenennen"
                .Eingabe = sAlt
                .Meldungszeile = "Neue Bezeichnung:"
                Dim bOK As Boolean = False
                ' The loop ends on Cancel, on an unchanged name or on a successful rename. It
                ' repeats after an empty name or a rename that DruckschemaUmbenennen refuses.
                Do
                    bOK = True
                    If .ShowDialog = DialogResult.OK Then
                        nIndex = cmbDruckschema.SelectedIndex
                        ' Surrounding blanks are trimmed, so "  A  " is stored as "A" and input
                        ' made only of blanks counts as empty.
                        sNeu = .Eingabe.Trim()
                        If sNeu.Length = 0 Then
                            MsgBox("Druckschema ohne Bezeichnung nicht zulässig." & vbCr & "Bitte wählen Sie eine Bezeichnung.", MsgBoxStyle.OkOnly, "Druckschema umbenennen")
                            bOK = False
                        ElseIf sNeu <> sAlt Then
                            If oDruckschemen.DruckschemaUmbenennen(sNeu) Then
                                ' The combo entry and msSchemaAngewendet are updated under bInit,
                                ' and only after the stored rename succeeds.
                                bInit = True
                                cmbDruckschema.Items.Item(nIndex) = sNeu
                                msSchemaAngewendet = sNeu
                                bInit = False
                            Else
                                bOK = False
                            End If
                        End If
                    End If
                Loop Until bOK
                ' The dialog is created once and reused by every pass of the loop, so it is closed
                ' and disposed only after the loop ends.
                .Close()
                .Dispose()
            End With
            If String.IsNullOrEmpty(sSavedHelpkeyword) = False Then RaHelpProvider1.SetHelpKeyword(Me, sSavedHelpkeyword)
        Else
            Helper.NewHinweis("Dieses Druckschema kann nicht umbenannt werden!", "SelvolioDat.st.Hinweis", "")
        End If
    End Sub

    Private Sub ZeichnungenUndTextfelderBeimOriginalAusblendenToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ZeichnungenUndTextfelderBeimOriginalAusblendenToolStripMenuItem.Click
        ' The menu item toggles its own check mark and writes the new state at once as "1" or "0"
        ' to key DoNotPrintDrawingObjects in section Abschrift of sIniFile.
        ZeichnungenUndTextfelderBeimOriginalAusblendenToolStripMenuItem.Checked = Not ZeichnungenUndTextfelderBeimOriginalAusblendenToolStripMenuItem.Checked
        Helper.SetIniEntryFromFile("Abschrift", "DoNotPrintDrawingObjects", IIf(ZeichnungenUndTextfelderBeimOriginalAusblendenToolStripMenuItem.Checked = True, "1", "0").ToString, sIniFile)
    End Sub

    Private Sub ZeichnungenUndTextfelderBeiAbschriftAusblendenToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ZeichnungenUndTextfelderBeiAbschriftAusblendenToolStripMenuItem.Click
        ' Same toggle for the copy. It uses the separate key DoNotPrintDrawingObjectsA in the same
        ' section.
        ZeichnungenUndTextfelderBeiAbschriftAusblendenToolStripMenuItem.Checked = Not ZeichnungenUndTextfelderBeiAbschriftAusblendenToolStripMenuItem.Checked
        Helper.SetIniEntryFromFile("Abschrift", "DoNotPrintDrawingObjectsA", IIf(ZeichnungenUndTextfelderBeiAbschriftAusblendenToolStripMenuItem.Checked = True, "1", "0").ToString, sIniFile)
    End Sub

    Private Sub WordSchnittstelleToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles WordSchnittstelleToolStripMenuItem.Click
        Dim Params As New MSWord.clsWordGEs.StampITParams

        Dim frm As New MSWord.clsWordGEs(Me.Name)
        frm.sAufrufer = "2007"
        frm.EinstellungenRegister = 3
        ' The centering handler is attached only while the settings window is shown and detached
        ' after Show returns, so the form holds no handler on that object afterwards.
        AddHandler frm.OnCenterDialog, AddressOf CenterDialog
        frm.Show(True, True, False, Params)
        RemoveHandler frm.OnCenterDialog, AddressOf CenterDialog
    End Sub


    Private Sub WandleAnlagenStringInListe()
        Try
            If Anlagedateien Is Nothing AndAlso AnlagedateienString IsNot Nothing Then
                Dim saTemp As String()
                Dim saTable() As String = Split(AnlagedateienString, "@")
                Anlagedateien = New List(Of EGVPDocumentsItem)
                Dim item As EGVPDocumentsItem
                For Each sZeile As String In saTable
                    saTemp = Split(sZeile, "|")
                    ' Fields beyond the second are ignored, and every item starts with
                    ' DruckZiel.None.
                    If saTemp.Length >= 2 Then
                        item = New EGVPDocumentsItem
                        item.FilePath = saTemp(0)
                        item.Bemerkung = saTemp(1)
                        item.Druckziel = DruckZiel.None
                        Anlagedateien.Add(item)
                    End If
                Next
            End If
        Catch ex As Exception
            ' On an error the items added so far stay in the list.
            If oXPTrace.RADebugFlag(XPtraceSysDebug.Methodenfehler) Then oXPTrace.Monitor("WandleAnlagenStringInListe", "Fehler", ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Returns Nothing for a missing or empty list, otherwise "path|remark@" for each item,
    ''' including a trailing "@", which WandleAnlagenStringInListe skips on reading.
    ''' </summary>
    Private Function WandleAnlagenlisteInString() As String
        Dim sTemp As String = Nothing
        If Anlagedateien IsNot Nothing AndAlso Anlagedateien.Count > 0 Then
            sTemp = String.Empty
            For Each DocItemInfo As EGVPDocumentsItem In Anlagedateien
                sTemp &= DocItemInfo.FilePath & "|" & DocItemInfo.Bemerkung & "@"
            Next
        End If
        Return sTemp
    End Function

    ''' <summary>
    ''' Opens the attachment dialog with whichever form of the attachments is current. The list wins
    ''' once it exists, otherwise the stored string is passed on.
    ''' </summary>
    Private Sub picAnlage_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles picAnlage.Click
        Dim FormAttachments As New frmAttachments()
        RaiseEvent OnCenterDialog(FormAttachments, New CenterFormEventArgs(FormAttachments))
        With FormAttachments
            ' Documents is cleared before the dialog is shown, so a non-Nothing value afterwards
            ' means the user confirmed.
            .Documents = Nothing
            If Anlagedateien Is Nothing Then
                .AnlagedateienString = AnlagedateienString
            Else
                .AnlagedateienString = WandleAnlagenlisteInString()
            End If
            .Aktennummer = sAktennummer
            ' The collect option is forced on when the remark stamp or the single PDF is active;
            ' otherwise it follows AnlageImmerPDF.
            If AnlageBemerkung Or AnlageEinPDF Then
                .chkAnlageGesammelt.Checked = True
            Else
                .chkAnlageGesammelt.Checked = AnlageImmerPDF
            End If
            .chkAnlagestempelBemerkung.Checked = AnlageBemerkung
            .chkOnePDF.Checked = AnlageEinPDF
            .radAnlageAbschrift.Checked = Not AnlageWieOriginal
            .radAnlageOriginal.Checked = AnlageWieOriginal

            .ShowDialog()
            If .Documents IsNot Nothing Then
                If oXPTrace.RADebugFlag() Then oXPTrace.Monitor("picAnlage_Click", "OK")
                ' On confirm the returned list becomes the only source, and the string is cleared
                ' so it cannot later replace the list.
                Anlagedateien = .Documents
                AnlagedateienString = Nothing
                AnlageBemerkung = .chkAnlagestempelBemerkung.Checked
                AnlageImmerPDF = .chkAnlageGesammelt.Checked
                AnlageEinPDF = .chkOnePDF.Checked
                AnlageWieOriginal = .radAnlageOriginal.Checked
            Else
                If oXPTrace.RADebugFlag() Then oXPTrace.Monitor("picAnlage_Click", "Abbruch")
            End If
            .Close()
        End With
    End Sub

    ''' <summary>
    ''' Hover highlights the picture and sets the tooltip, and MouseLeave below restores white and
    ''' removes the tooltip.
    ''' </summary>
    Private Sub picAnlage_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles picAnlage.MouseHover
        picAnlage.BackColor = Color.LightGray
        ToolTip2.SetToolTip(picAnlage, "Click to pick Attachements")
    End Sub

    Private Sub picAnlage_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles picAnlage.MouseLeave
        picAnlage.BackColor = Color.White
        ToolTip2.SetToolTip(picAnlage, Nothing)
    End Sub

    ''' <summary>
    ''' Forwards the Word settings window's centering request as this form's OnCenterDialog, with
    ''' the window's Form wrapped in CenterFormEventArgs.
    ''' </summary>
    Private Sub CenterDialog(ByVal sender As Object, ByVal e As MSWord.clsWordGEs.CenterDialogEventArgs)
        RaiseEvent OnCenterDialog(sender, New CenterFormEventArgs(e.Form))
    End Sub


    ''' <summary>
    ''' Without a schema collection it shows a message and returns False, the default value of a
    ''' Boolean function that reaches its end without Return.
    ''' </summary>
    Private Function HatErDasVerwalterRecht(ByVal sAufrufer As String) As Boolean
        If oDruckschemen Is Nothing Then
            MsgBox("oDruckschemen ist noch NIX!", , "Caller:" & sAufrufer)
        Else
            Return oDruckschemen.VerwalterRecht
        End If
    End Function

    ''' <summary>
    ''' Without a schema collection the schema combo is disabled. Otherwise it is filled and the
    ''' save button starts disabled.
    ''' </summary>
    Private Sub LeseDruckschemata()
        If oDruckschemen Is Nothing Then
            cmbDruckschema.Enabled = False
        Else
            oDruckschemen.FuelleListe(cmbDruckschema)
            btnDruckschemaSpeichern.Enabled = False
        End If
    End Sub

    Private Sub InitCombos()
        ' Items.Add returns the new entry's index, so n is the position of the "no stamp" entry,
        ' and it is selected as the starting value of each combo.
        Dim n As Integer = cmbAufdruckLAbschrift.Items.Add(mksOhneAufdruck)
        cmbAufdruckLAbschrift.Items.Add("Letzte Abschrift")
        cmbAufdruckLAbschrift.Items.Add("Abschrift")
        cmbAufdruckLAbschrift.Items.Add("Mandant hat Abschrift")
        cmbAufdruckLAbschrift.Items.Add("Mandant hat Abschrift per E-Mail")
        cmbAufdruckLAbschrift.Items.Add("Kopie")
        cmbAufdruckLAbschrift.Items.Add("Entwurf")
        cmbAufdruckLAbschrift.Items.Add("1. Ausfertigung")
        cmbAufdruckLAbschrift.SelectedIndex = n
        n = cmbAufdruckAbschrift.Items.Add(mksOhneAufdruck)
        cmbAufdruckAbschrift.Items.Add("Kopie")
        cmbAufdruckAbschrift.Items.Add("Entwurf")
        cmbAufdruckAbschrift.Items.Add("1. Ausfertigung")
        cmbAufdruckAbschrift.Items.Add("Mandant hat Abschrift")
        cmbAufdruckAbschrift.SelectedIndex = n
    End Sub
    Private Sub InitDrucker()
        ' A missing default printer (-1) becomes 0, so each printer combo starts on its first
        ' entry.
        Dim nDefaultPrinter As Integer = oDruckerInfo.DefaultPrinterIndex
        If nDefaultPrinter = -1 Then nDefaultPrinter = 0
        ' Each combo is bound to the result of its own call. If the same list object were bound to
        ' all three, the form's shared binding context would keep their selections in step.
        cmbDruckerOriginal.DataSource = oDruckerInfo.GetAvailablePrintersEx()
        cmbDruckerOriginal.SelectedIndex = nDefaultPrinter
        cmbDruckerAbschrift.DataSource = oDruckerInfo.GetAvailablePrintersEx()
        cmbDruckerAbschrift.SelectedIndex = nDefaultPrinter
        cmbDruckerLAbschrift.DataSource = oDruckerInfo.GetAvailablePrintersEx()
        cmbDruckerLAbschrift.SelectedIndex = nDefaultPrinter
    End Sub

End Class
