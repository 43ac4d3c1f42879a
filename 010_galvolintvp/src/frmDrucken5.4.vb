' Backs a print dialog form. It toggles print options in an ini file, moves the attachment list
' between a legacy "path|remark@" string and a list of EGVPDocumentsItem, and opens the
' attachments dialog. It also initialises the form and handles the printer and tray combos.
' InitFormular runs the setup. It sets bInit to True while the combos are filled so that
' TextChanged handling and ChangePossible stay inactive, then clears it before the active print
' scheme is selected. Attachments are held either in Anlagedateien or in AnlagedateienString. Once
' the attachments dialog returns documents, the list replaces the string. Printer and tray choices
' are stored per scheme name under keys built from an identifier: O, A or LA.
Imports System.Runtime.InteropServices
Imports galvolin.common.xptrace
Imports galvolin.common.contracts
Imports galvolin.common.ramain
Imports galvolin.ui
Imports galvolin.tvp.printword
Imports System.Collections.Generic

Imports Selvolio.Office.Druckdateien
Imports galvolin.bu
Imports PDFNet

Imports System.Threading
Imports galvolin.bu.dms

Imports talrevik.business.documentmanager.struct
Imports talrevik.business.documentmanager
Imports talrevik.business.documentmanager.interfaces
Imports System.IO
Imports talrevik.business.windowsdatamanager.interfaces
Imports galvolin.vb
Imports System.Xml.Serialization
Imports System.ComponentModel

Partial Public Class frmDrucken5
    Inherits System.Windows.Forms.Form

#Region " Declarations "

    ''' <summary>
    ''' The check state is flipped first, so the value written, "1" or "0" under section Abschrift,
    ''' key DoNotPrintDrawingObjects in sIniFile, always matches the new state.
    ''' </summary>
    Private Sub ZeichnungenUndTextfelderBeimOriginalAusblendenToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ZeichnungenUndTextfelderBeimOriginalAusblendenToolStripMenuItem.Click
        ZeichnungenUndTextfelderBeimOriginalAusblendenToolStripMenuItem.Checked = Not ZeichnungenUndTextfelderBeimOriginalAusblendenToolStripMenuItem.Checked
        Helper.SetIniEntryFromFile("Abschrift", "DoNotPrintDrawingObjects", IIf(ZeichnungenUndTextfelderBeimOriginalAusblendenToolStripMenuItem.Checked, "1", "0").ToString, sIniFile)
    End Sub

    ''' <summary>
    ''' Same toggle as for the original, but it is stored under the key with suffix A so that copies
    ''' get their own setting.
    ''' </summary>
    Private Sub ZeichnungenUndTextfelderBeiAbschriftAusblendenToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ZeichnungenUndTextfelderBeiAbschriftAusblendenToolStripMenuItem.Click
        ZeichnungenUndTextfelderBeiAbschriftAusblendenToolStripMenuItem.Checked = Not ZeichnungenUndTextfelderBeiAbschriftAusblendenToolStripMenuItem.Checked
        Helper.SetIniEntryFromFile("Abschrift", "DoNotPrintDrawingObjectsA", IIf(ZeichnungenUndTextfelderBeiAbschriftAusblendenToolStripMenuItem.Checked, "1", "0").ToString, sIniFile)
    End Sub

    ''' <summary>
    ''' Opens the Word settings of clsWordGEs on settings page 3 with no StampITParams. The
    ''' centering handler is attached only around Show, so centering requests from that dialog are
    ''' forwarded through CenterDialog while it runs, and the handler is detached once Show returns.
    ''' </summary>
    Private Sub WordSchnittstelleToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles WordSchnittstelleToolStripMenuItem.Click
        Dim Params As MSWord.clsWordGEs.StampITParams = Nothing
        Dim oWordGEs As New MSWord.clsWordGEs(Me.Name) With {.sAufrufer = "2007", .EinstellungenRegister = 3}

        AddHandler oWordGEs.OnCenterDialog, AddressOf CenterDialog
        oWordGEs.Show(True, True, False, Params)
        RemoveHandler oWordGEs.OnCenterDialog, AddressOf CenterDialog
    End Sub

    ''' <summary>
    ''' Builds Anlagedateien from the legacy string only when no list exists yet and a string is
    ''' present, so an existing list is never overwritten. Any exception is swallowed and traced
    ''' only when the system debug flag is set.
    ''' </summary>
    Private Sub WandleAnlagenStringInListe()
        Try
            If Anlagedateien Is Nothing AndAlso _
                Not AnlagedateienString Is Nothing Then

                'der legacy modus: mit .|. liste aufbauen... (durch einen string).

                Dim DateiListe() As String
                Dim EinzelDatei() As String

                Dim ND As EGVPDocumentsItem
                DateiListe = Split(AnlagedateienString, "@")
                Anlagedateien = New Generic.List(Of EGVPDocumentsItem)

                For Each EinzelString As String In DateiListe
                    EinzelDatei = Split(EinzelString, "|")
                    If EinzelDatei.Length >= 2 Then
                        ND = New EGVPDocumentsItem()
                        ND.FilePath = EinzelDatei(0)
                        ND.Bemerkung = EinzelDatei(1)
                        ' Every entry parsed from the string starts without a print target.
                        ND.Druckziel = DruckZiel.None
                        Anlagedateien.Add(ND)
                    End If
                Next
            End If
        Catch ex As Exception
            If oXPTrace.RADebugFlag(XPtraceSysDebug.XPSysDebug) Then
                oXPTrace.Monitor("WandleAnlagenStringInListe", "Fehler", ex.Message)
            End If
        End Try
    End Sub

    Private Function WandleAnlagenlisteInString() As String
        Dim sResult As String = Nothing

        If Not Anlagedateien Is Nothing AndAlso _
            Anlagedateien.Count > 0 Then

            sResult = String.Empty

            For Each Datei As EGVPDocumentsItem In Anlagedateien
                sResult &= Datei.FilePath & "|" & Datei.Bemerkung & "@"
            Next
        End If

        Return sResult
    End Function


    ''' <summary>
    ''' Startet die Routine zur Behandlung der Anlagedateien: Die Dateien werden nochmals angezeigt. Dort kann der Stempel aufgebracht werden.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub picAnlage_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles picAnlage.Click
        ' The dialog is centered through the form's OnCenterDialog event before it is configured
        ' and shown.
        Dim oForm As New galvolin.tvp.frmAttachments()
        RaiseEvent OnCenterDialog(oForm, New CenterFormEventArgs(oForm))

        ' Startet die Routine zur Behandlung der Anlagedateien
        With oForm
            ' Documents is cleared so that a non-Nothing value after ShowDialog can only come from
            ' the dialog itself; Nothing is treated as cancel.
            .Documents = Nothing
            ' The dialog gets the attachments as a string: the legacy string while no list exists,
            ' otherwise the list serialised back into the same format.
            If Anlagedateien Is Nothing Then
                .AnlagedateienString = AnlagedateienString
            Else
                .AnlagedateienString = WandleAnlagenlisteInString()
            End If

            .Aktennummer = sAktennummer

            'DAS hier steuert die Handling-Optionen
            If AnlageBemerkung Or AnlageEinPDF Then
                DirectCast(.chkAnlageGesammelt, CheckBox).Checked = True
            Else
                DirectCast(.chkAnlageGesammelt, CheckBox).Checked = AnlageImmerPDF
            End If
            DirectCast(.chkAnlagestempelBemerkung, CheckBox).Checked = AnlageBemerkung
            DirectCast(.chkOnePDF, CheckBox).Checked = AnlageEinPDF
            ' The two radio buttons are set as complements of AnlageWieOriginal, so exactly one of
            ' them is checked.
            DirectCast(.radAnlageAbschrift, RadioButton).Checked = Not AnlageWieOriginal
            DirectCast(.radAnlageOriginal, RadioButton).Checked = AnlageWieOriginal
            .ShowDialog()

            If Not .Documents Is Nothing Then
                If oXPTrace.RADebugFlag Then oXPTrace.Monitor("picAnlage_Click", "OK")

                ' On accept, the list becomes authoritative and the string is cleared, so the next
                ' call serialises the list instead of reusing stale text. The four options are
                ' read back from the dialog's controls.
                Anlagedateien = .Documents
                AnlagedateienString = Nothing

                AnlageBemerkung = DirectCast(.chkAnlagestempelBemerkung, CheckBox).Checked
                AnlageImmerPDF = DirectCast(.chkAnlageGesammelt, CheckBox).Checked
                AnlageEinPDF = DirectCast(.chkOnePDF, CheckBox).Checked
                AnlageWieOriginal = DirectCast(.radAnlageOriginal, RadioButton).Checked
            Else
                If oXPTrace.RADebugFlag Then
                    oXPTrace.Monitor("picAnlage_Click", "Abbruch")
                End If
            End If

            ' Close is called after ShowDialog returns, whether the dialog was accepted or
            ' cancelled.
            .Close()
        End With
    End Sub


    ''' <summary>
    ''' Hover highlights the attachment icon and shows its tooltip; MouseLeave reverts both.
    ''' </summary>
    Private Sub picAnlage_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles picAnlage.MouseHover
        picAnlage.BackColor = Color.LightGray
        ToolTip2.SetToolTip(picAnlage, "Click to pick Attachements")
    End Sub

    Private Sub picAnlage_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles picAnlage.MouseLeave
        picAnlage.BackColor = Color.White
        ' Passing Nothing removes the tooltip that hover set.
        ToolTip2.SetToolTip(picAnlage, Nothing)
    End Sub

    ''' <summary>
    ''' Forwards a center request from the Word dialog as this form's own OnCenterDialog, wrapping
    ''' the same form in CenterFormEventArgs.
    ''' </summary>
    Private Sub CenterDialog(ByVal sender As Object, ByVal e As MSWord.clsWordGEs.CenterDialogEventArgs)
        RaiseEvent OnCenterDialog(sender, New CenterFormEventArgs(e.Form))
    End Sub

#End Region


    ''' <summary>
    ''' Returns VerwalterRecht of the scheme object. When oDruckschemen is Nothing, it shows a
    ''' message naming the caller and falls through to the Boolean default False. InitFormular uses
    ''' the result to enable the scheme buttons and menu items.
    ''' </summary>
    Private Function HatErDasVerwalterRecht(ByVal sAufrufer As String) As Boolean
        If oDruckschemen Is Nothing Then
            MsgBox("oDruckschemen ist noch NIX!", vbOKOnly, "Caller:" & sAufrufer)
        Else
            Return oDruckschemen.VerwalterRecht
        End If
    End Function

#Region " Init "

    ''' <summary>
    ''' Without a scheme object, the scheme combo is disabled. Otherwise it is filled and the save
    ''' button starts disabled.
    ''' </summary>
    Private Sub LeseDruckschemata()
        If Not oDruckschemen Is Nothing Then
            oDruckschemen.FuelleListe(cmbDruckschema)
            btnDruckschemaSpeichern.Enabled = False
        Else
            cmbDruckschema.Enabled = False
        End If

    End Sub

    ''' <summary>
    ''' Items.Add returns the index of the added entry, so each combo ends up selecting its
    ''' mksOhneAufdruck entry, index 0 when the combo starts empty. The other labels follow in a
    ''' fixed order.
    ''' </summary>
    Private Sub InitCombos()
        Dim iResult As Integer

        'Aufdrucke
        iResult = cmbAufdruckLAbschrift.Items.Add(mksOhneAufdruck)
        cmbAufdruckLAbschrift.Items.Add("Letzte Abschrift")
        cmbAufdruckLAbschrift.Items.Add("Abschrift")
        cmbAufdruckLAbschrift.Items.Add("Mandant hat Abschrift")
        cmbAufdruckLAbschrift.Items.Add("Mandant hat Abschrift per E-Mail")
        cmbAufdruckLAbschrift.Items.Add("Kopie")
        cmbAufdruckLAbschrift.Items.Add("Entwurf")
        cmbAufdruckLAbschrift.Items.Add("1. Ausfertigung")
        cmbAufdruckLAbschrift.SelectedIndex = iResult

        iResult = cmbAufdruckAbschrift.Items.Add(mksOhneAufdruck)
        cmbAufdruckAbschrift.Items.Add("Kopie")
        cmbAufdruckAbschrift.Items.Add("Entwurf")
        cmbAufdruckAbschrift.Items.Add("1. Ausfertigung")
        cmbAufdruckAbschrift.Items.Add("Mandant hat Abschrift")
        cmbAufdruckAbschrift.SelectedIndex = iResult
    End Sub

    ''' <summary>
    ''' A missing default printer (index -1) falls back to the first printer. Each of the three
    ''' printer combos receives its own GetAvailablePrintersEx result and the same start index.
    ''' </summary>
    Private Sub InitDrucker()
        Dim iIndex As Integer

        iIndex = oDruckerInfo.DefaultPrinterIndex

        If iIndex = -1 Then iIndex = 0

        cmbDruckerOriginal.DataSource = oDruckerInfo.GetAvailablePrintersEx
        cmbDruckerOriginal.SelectedIndex = iIndex

        cmbDruckerAbschrift.DataSource = oDruckerInfo.GetAvailablePrintersEx
        cmbDruckerAbschrift.SelectedIndex = iIndex

        cmbDruckerLAbschrift.DataSource = oDruckerInfo.GetAvailablePrintersEx
        cmbDruckerLAbschrift.SelectedIndex = iIndex
    End Sub


    ''' <summary>
    ''' Erstinitialisierung. aus Load heruasgenommen, damit Lesevorgang nciht zu lang dauert.
    ''' Also - Farben, Kontextmenüs, Druckerlisten, Akteninfos
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub InitFormular()
        ' Runs the one-time setup in a fixed order. Colours and title come first, then page range
        ' and save options. Printers, combos and schemes are filled while bInit is True, and the
        ' active scheme is selected last.
        Dim sAktenzusatz As String

        'Farben für alle Kontextmenüs ab sofort !
        Me.XpToolBar1.Button(BtnIds.idOK).BackColor = System.Drawing.Color.White

        Me.ToolStripEinstellungen.BackColor = System.Drawing.Color.White
        Me.ToolStripEinstellungen.DropDown.BackColor = System.Drawing.Color.White
        Me.ToolStripDropDownButton1.BackColor = Color.White
        Me.ToolStripDropDownButton1.DropDown.BackColor = Color.White
        Me.WordSchnittstelleToolStripMenuItem.BackColor = System.Drawing.Color.White

        Me.ZeichnungenUndTextfelderBeimOriginalAusblendenToolStripMenuItem.BackColor = System.Drawing.Color.White
        Me.ZeichnungenUndTextfelderBeiAbschriftAusblendenToolStripMenuItem.BackColor = System.Drawing.Color.White

        Me.DruckschemaLöschenToolStripMenuItem.BackColor = System.Drawing.Color.White
        Me.DruckschemaUmbenennenToolStripMenuItem.BackColor = System.Drawing.Color.White

        Me.btnDruckschemaNeu.FlatStyle = FlatStyle.Flat
        Me.btnDruckschemaSpeichern.FlatStyle = FlatStyle.Flat


        If String.IsNullOrEmpty(sAktennummer) Then
            sAktenzusatz = String.Empty
        Else
            sAktenzusatz = " zu Akte " & sAktennummer
        End If

        ' The title gets the file number, when there is one, plus a shortcut hint chosen by
        ' bAltGrFkt.
        Me.lblTitle.Text = Me.lblTitle.Text & sAktenzusatz

        'Steuerungstaste dazutun, wenn 4-bit-Keyboard
        If bAltGrFkt Then
            Me.lblTitle.Text &= " (Strg+#)"
        Else
            Me.lblTitle.Text &= " (AltGr+#)"
        End If

        ' Centers the title horizontally at y = 7. For example, form width 600 and label width 200
        ' give x = 300 - 100 = 200.
        Me.lblTitle.Location = New System.Drawing.Point(CInt(Me.Width / 2) - CInt(Me.lblTitle.Width / 2), 7)
        ' From here until bInit is cleared below, SchachtOderDrucker_TextChanged returns at once
        ' and ChangePossible reports False, so filling controls is not treated as user edits.
        bInit = True

        'Druckbereich initialisieren
        If miAnzahlSeiten = 1 Then
            'Wenn nur eine Seite zu drucken ist kann auch kein Druckbereich eingegeben werden
            txtDruckbereichVon.Enabled = False
            txtDruckbereichBis.Enabled = False
            lblBis.Enabled = False
        Else
            txtDruckbereichBis.Text = miAnzahlSeiten.ToString()
        End If

        ' Must run before the save-panel block below, because it computes MoeglicheSpeichereien.
        InitMoeglicheSpeichervarianten()

        AktualisiereZustellAnwaelte()

        'Keine Mandanten, dann kein Versand möglich
        If oZusatzschreiben.MandantenAnzahl = 0 Then
            ' With zero clients, all e-mail and KB options are disabled.
            Me.chkEMailText.Enabled = False
            Me.chkEMailPDF.Enabled = False
            Me.chkEMailKB.Enabled = False
            Me.chkKBdruck.Enabled = False
        End If

        ' Comparing the enum with Nothing tests for zero, so no allowed save option hides the
        ' whole panel. The next three branches handle exactly one flag each, moving the remaining
        ' checkbox into the first slot where needed.
        If Me.MoeglicheSpeichereien = Nothing Then
            Me.panSave.Visible = False
        ElseIf Me.MoeglicheSpeichereien = SaveOptions.EAkte Then
            'Mehr ist da nicht zu sehen
            Me.chkSaveDruckdatei.Visible = False
            Me.chkSaveOrdner.Visible = False
            Me.chkSaveEAkte.Checked = True
        ElseIf Me.MoeglicheSpeichereien = SaveOptions.Druckdatei Then
            'Nur eine Speicherart möglich: Druckdatei
            Me.chkSaveDruckdatei.Left = Me.chkSaveEAkte.Left
            Me.chkSaveEAkte.Visible = False
            Me.chkSaveOrdner.Visible = False
            Me.chkSaveDruckdatei.Checked = True

        ElseIf Me.MoeglicheSpeichereien = SaveOptions.Text Then
            'Nur Text
            Me.chkSaveEAkte.Visible = False
            Me.chkSaveDruckdatei.Visible = False
            Me.chkSaveOrdner.Checked = True
            Me.chkSaveOrdner.Left = Me.chkSaveEAkte.Left
            Me.chkSaveOrdner.Top = Me.chkSaveEAkte.Top
        Else
            'also irgendein verzwicktes Mischverhältnis: Text UND entweder Druckdatei oder Akte, vllt sogar beides
            If (MoeglicheSpeichereien And SaveOptions.Text) <> SaveOptions.Text Then
                Me.chkSaveOrdner.Visible = False
            Else
                If (MoeglicheSpeichereien And SaveOptions.Druckdatei) <> SaveOptions.Druckdatei Then
                    Me.chkSaveDruckdatei.Visible = False
                    Me.chkSaveOrdner.Location = Me.chkSaveDruckdatei.Location
                Else
                    If (MoeglicheSpeichereien And SaveOptions.EAkte) <> SaveOptions.EAkte Then
                        Me.chkSaveEAkte.Visible = False
                        Me.chkSaveOrdner.Location = New Point(Me.chkSaveDruckdatei.Left + 5, Me.chkSaveDruckdatei.Top)
                        Me.chkSaveDruckdatei.Location = Me.chkSaveEAkte.Location
                    End If
                End If
            End If
        End If

        ' Printers and imprint combos are filled while bInit is still True.
        InitDrucker()
        InitCombos()

        LeseDruckschemata()

        ' Creating, deleting and renaming schemes all follow the manager right of the current
        ' user.
        btnDruckschemaNeu.Enabled = HatErDasVerwalterRecht("btnDruckschemaNeu.Enabled")
        Me.DruckschemaLöschenToolStripMenuItem.Enabled = btnDruckschemaNeu.Enabled
        Me.DruckschemaUmbenennenToolStripMenuItem.Enabled = btnDruckschemaNeu.Enabled

        ' A non-empty fax printer name becomes the tooltip of both fax options. An empty name
        ' disables them.
        If oDruckschemen.Faxdrucker.Length > 0 Then
            ToolTip1.SetToolTip(chkFaxZusaetzlich, oDruckschemen.Faxdrucker)
            ToolTip1.SetToolTip(chkOperFax, oDruckschemen.Faxdrucker)
        Else
            chkFaxZusaetzlich.Enabled = False
            chkOperFax.Enabled = False
        End If

        Dim sERVMeldung As String = Nothing
        ' The signature folder option is enabled only when CheckAdresseERV accepts the address
        ' number.
        chkSignaturmappe.Enabled = Helper.CheckAdresseERV(sAdressNummer, Me.oXPTrace, sERVMeldung)

        ' The e-letter box is preset only when both boxes are enabled, and only when the runtime
        ' setting read through RADat contains "L".
        If Me.chkEBrief.Enabled And Me.chkSignaturmappe.Enabled Then
            'Immer ins Ausgabeverzeichnis? Dann auch in Strichliste aufnehmen

            Me.chkEBrief.Checked = RARuntime.Instance.RADat(642).Contains("L")
        End If

        PositionCheckerAccordingToTheZeitgeist()

        DeaktiviereKontextmenu()

        ' bInit is cleared before the scheme is selected, so that selection is handled like a
        ' normal change.
        bInit = False

        ' Resetting to -1 first makes the following assignment a real index change, even if the
        ' active scheme already sat at the same index. Because bMustExist is True, an unknown name
        ' is not added, and an empty name selects the first entry.
        cmbDruckschema.SelectedIndex = -1
        Me.PutTextToCombo(cmbDruckschema, oDruckschemen.SchemaAktiv.GetValue(DSchemawerte.Name, False), True)

    End Sub

    Private Sub DeaktiviereKontextmenu()
        ' Assigns ContextMenuStrip1 to all six count fields, replacing the standard TextBox
        ' context menu there. Right-clicks on these fields are also used by txtAnzahl_MouseDown to
        ' decrement.
        Me.txtAnzahlOriginal.ContextMenuStrip = ContextMenuStrip1
        Me.txtAnzahlAbschrift.ContextMenuStrip = ContextMenuStrip1
        Me.txtAnzahlBeglaubigteAbschrift.ContextMenuStrip = ContextMenuStrip1
        Me.txtAnzahlAbschriftFrei.ContextMenuStrip = ContextMenuStrip1
        Me.txtAnzahlEntwurf.ContextMenuStrip = ContextMenuStrip1
        Me.txtAnzahlLAbschrift.ContextMenuStrip = ContextMenuStrip1
    End Sub

    ''' <summary>
    ''' Für ACD und Bürovorlagename
    ''' </summary>
    ''' <param name="oCombo"></param>
    ''' <param name="sText"></param>
    ''' <remarks></remarks>
    Private Sub PutTextToCombo(ByRef oCombo As System.Windows.Forms.ComboBox, ByVal sText As String, Optional ByVal bMustExist As Boolean = False)
        ' Selects sText in oCombo, matching case-insensitively, e.g. "kopie" matches "Kopie". An
        ' empty text either selects index 0 (bMustExist) or is replaced by mksOhneAufdruck. A text
        ' that is not found is appended and selected unless bMustExist, in which case the
        ' selection is left unchanged.
        Dim iIndex As Integer = -1

        If oXPTrace.RADebugFlag Then oXPTrace.Monitor("PutTextToCombo", oCombo.Name, sText)

        If String.IsNullOrEmpty(sText) Then
            If bMustExist Then
                iIndex = 0
            Else
                sText = mksOhneAufdruck
            End If
        End If

        If iIndex = -1 Then
            'evtl. schauen ob der Text schon enthalten ist?
            For i = 0 To oCombo.Items.Count - 1
                If sText.Equals(oCombo.Items.Item(i).ToString, System.StringComparison.OrdinalIgnoreCase) Then
                    iIndex = i
                    Exit For
                End If
            Next
            'Wert aufnehmen, falls nicht gefunden
            If iIndex = -1 AndAlso Not bMustExist Then iIndex = oCombo.Items.Add(sText)
        End If

        If oXPTrace.RADebugFlag Then oXPTrace.Monitor("PutTextToCombo", "Index = " & iIndex.ToString)

        If iIndex > -1 Then oCombo.SelectedIndex = iIndex
    End Sub

    ''' <summary>
    ''' Wenn wir nicht mit dem Workflow kommen, kann es trotzdem möglich sein, zu speichern.
    ''' Aber nur wenn eine SaveString also eine Liste von möglichen Speicherdateien vorhanden ist
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub InitMoeglicheSpeichervarianten()
        ' Builds the flags of MoeglicheSpeichereien from the active DMS modes. The e-file step
        ' assigns, and the print-file and text steps OR into the result. Example: modes EAkte and
        ' File with no restrictions give EAkte Or Text.
        Dim DMSModus As DMSModes

        DMSModus = RARuntime.Instance.RAGetActiveDMSModes

        'Test: DMS-Modus wechseln
        If Val(RARuntime.Instance.RAGetProfile("Druck", "Test", "0", sIniFile)) >= 4 Then
            DMSModus = CType(Val(InputBox("1,2 oder 4?", "DMS", CStr(Val(DMSModus)))), DMSModes)
        End If

        ' When the setting read through RADat contains "ELO", the checkboxes are relabelled and
        ' e-file storage is allowed regardless of the DMS mode.
        If RARuntime.Instance.RADat(607).Contains("ELO") Then
            Me.chkSaveEAkte.Text = "ELO"
            'Nur ein Speichermedium geht, E-Akte!
            chkSaveDruckdatei.Text = "Entwurfsdatei"
            Me.MoeglicheSpeichereien = SaveOptions.EAkte
        ElseIf Not Helper.KeineEAkteImDatenpool(False) AndAlso (DMSModus And DMSModes.EAkte) = DMSModes.EAkte Then
            Me.MoeglicheSpeichereien = SaveOptions.EAkte
        End If

        If Not Helper.KeinDruckdateispeichern() AndAlso (DMSModus And DMSModes.Drucker) = DMSModes.Drucker Then
            Me.MoeglicheSpeichereien = Me.MoeglicheSpeichereien Or SaveOptions.Druckdatei
        End If

        If Not Helper.IsNebenbenutzerOhneSchreibrecht() AndAlso (DMSModus And DMSModes.File) = DMSModes.File Then
            Me.MoeglicheSpeichereien = Me.MoeglicheSpeichereien Or SaveOptions.Text
        End If
    End Sub

    ''' <summary>
    ''' Reads Druck/PDFDruck from the ini file: "0" or a missing value gives False, and any non-zero
    ''' number gives True. On an exception the result stays False, and the fallback is traced.
    ''' </summary>
    Private Function DruckersteuerungVoreinstellung() As Boolean

        Dim iResult As Boolean = False

        Try
            iResult = CBool(Val(RARuntime.Instance.RAGetProfile("Druck", "PDFDruck", "0", sIniFile)))

            If oXPTrace.RADebugFlag Then
                If iResult Then
                    oXPTrace.Monitor("Form:Drucken", "Druckersteuerung", "SELVOLIO = ExtendedPDF lt GE")
                Else
                    oXPTrace.Monitor("Form:Drucken", "Druckersteuerung", "Word = normal lt GE")
                End If
            End If

        Catch ex As Exception
            If oXPTrace.RADebugFlag Then oXPTrace.Monitor("Form:Drucken", "Druckersteuerung", "Word = normal weil Fehler")
        End Try

        Return iResult
    End Function

    Private Sub PositionCheckerAccordingToTheZeitgeist()
    End Sub


    ''' <summary>
    ''' Liest für den aktuellen Aufruf und den eingetragenen Mandanten die ZustellAnwälte aus.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function AktualisiereZustellAnwaelte() As Boolean
        ' Resets the delivery options, then fills them from oZusatzschreiben. One lawyer is shown
        ' in a read-only-looking TextBox placed over the combo. Several lawyers are listed in the
        ' multi-select combo, all preselected. Returns True exactly when at least one lawyer
        ' exists.
        Dim iAben As Integer
        Dim iIndex As Integer

        Me.optZA1.Enabled = False
        Me.optZA2.Enabled = False
        Me.chkEB.Enabled = False

        iAben = oZusatzschreiben.AnwaelteAnzahl

        If iAben > 0 Then

            If iAben = 1 Then
                Me.XPComboAZ.MultiSelect = False
            End If

            For Each ZA In oZusatzschreiben.Zustellanwaelte
                iIndex = Me.XPComboAZ.AddItem(ZA.AName)
                Dim cba As CboItem = DirectCast(Me.XPComboAZ.Items.Item(iIndex), CboItem)
                ' The lawyer's ID is kept as ItemData, so selected entries can later be mapped
                ' back to IDs.
                cba.ItemData = ZA.ID

                If iAben > 1 Then 'eine Liste
                    cba.ItemSelected = 1
                Else
                    TextBox1.Text = ZA.AName
                    TextBox1.Visible = True
                    Me.XPComboAZ.Visible = False


                    TextBox1.Location = Me.XPComboAZ.Location
                    TextBox1.Width = Me.XPComboAZ.Width

                End If
                cba = Nothing
            Next

            ' A value of 2 selects the second option; any other value selects the first.
            If oZusatzschreiben.AutoZustellWert = 2 Then
                Me.optZA2.Checked = True
            Else
                Me.optZA1.Checked = True
            End If

            If oZusatzschreiben.EmpfangsbekenntnisPreChecked Then
                Me.chkEB.Checked = True
            Else
                Me.chkEB.Checked = False
            End If

            Me.chkAutoZustell.Enabled = True
            Me.chkAutoZustell.Checked = oZusatzschreiben.AutoZustellPreChecked

            Return True

        Else

            ' Without lawyers, automatic delivery and the acknowledgement of receipt are switched
            ' off and both selectors are disabled.
            Me.chkAutoZustell.Enabled = False
            Me.chkAutoZustell.Checked = False
            Me.chkEB.Checked = False
            Me.XPComboAZ.Enabled = False
            Me.TextBox1.Enabled = False

            Return False

        End If

    End Function

#End Region

    ''' <summary>
    ''' Flag auf Validität aus dem Geschäftsobjekt
    ''' </summary>
    ''' <returns>Boolean: kann man ändern oder nicht</returns>
    ''' <remarks>max. Caller: ChangePossible; nur für einen Button</remarks>
    Private Overloads Function ChangePossible(ByVal sAufrufer As String) As Boolean
        ' Reports False during initialisation or when no scheme or active scheme exists. Otherwise
        ' it returns CanChangeValues of the scheme object; the sAufrufer argument only labels the
        ' trace.
        Dim bResult As Boolean = False

        If bInit Then
            If oXPTrace.RADebugFlag Then oXPTrace.Monitor("ChangePossible", sAufrufer, "Still Initialising")
        Else
            If Not Me.oDruckschemen Is Nothing Then
                If Not Me.oDruckschemen.SchemaAktiv Is Nothing Then
                    bResult = Me.oDruckschemen.CanChangeValues
                Else
                    If oXPTrace.RADebugFlag Then oXPTrace.Monitor("ChangePossible", sAufrufer, "SchemaAktiv uninitiated!")
                End If
            Else
                If oXPTrace.RADebugFlag Then oXPTrace.Monitor("ChangePossible", sAufrufer, "oDruckschemen uninitiated!")
            End If
        End If

        Return bResult
    End Function

#Region " Drucker Tab "

    ''' <summary>
    ''' Stores printer and trays of one target under keys built from the identifier and the scheme
    ''' name. For example, "A" with scheme "Standard" gives PrinterA_Standard,
    ''' PrinterTrayA1_Standard and PrinterTrayAF_Standard. Any identifier other than "O" or "A"
    ''' reads the last-copy controls.
    ''' </summary>
    Private Sub SavePrinterProfile(ByVal sDruckschema As String, ByVal sKennung As String)

        Dim sDruckerName As String
        Dim sSchacht1 As String
        Dim sSchachtFolge As String

        'Get drucker
        If sKennung = "O" Then
            sDruckerName = Me.cmbDruckerOriginal.Text
            sSchacht1 = Me.cmbSchachtS1Original.Text
            sSchachtFolge = Me.cmbSchachtFolgeOriginal.Text
        ElseIf sKennung = "A" Then
            sDruckerName = Me.cmbDruckerAbschrift.Text
            sSchacht1 = Me.cmbSchachtS1Abschrift.Text
            sSchachtFolge = Me.cmbSchachtFolgeAbschrift.Text
        Else
            sDruckerName = Me.cmbDruckerLAbschrift.Text
            sSchacht1 = Me.cmbSchachtS1LAbschrift.Text
            sSchachtFolge = Me.cmbSchachtFolgeLAbschrift.Text
        End If

        ' Non-empty tray names are written wrapped in double quotes; empty ones stay empty.
        If sSchacht1.Length > 0 Then sSchacht1 = Chr(34) & sSchacht1 & Chr(34)
        If sSchachtFolge.Length > 0 Then sSchachtFolge = Chr(34) & sSchachtFolge & Chr(34)

        RARuntime.Instance.RAPutProfile("PrinterProfiles", "Printer" & sKennung & "_" & sDruckschema, sDruckerName, sIniFile)
        RARuntime.Instance.RAPutProfile("PrinterProfiles", "PrinterTray" & sKennung & "1_" & sDruckschema, sSchacht1, sIniFile)
        RARuntime.Instance.RAPutProfile("PrinterProfiles", "PrinterTray" & sKennung & "F_" & sDruckschema, sSchachtFolge, sIniFile)
    End Sub

    Private Sub SavePrinterProfiles()


        ' The name is trimmed so keys match the scheme name without surrounding spaces.
        Dim sSchemaName As String

        'Get Schema
        sSchemaName = Me.cmbDruckschema.Text.Trim

        'DruckerOriginal
        SavePrinterProfile(sSchemaName, "O")

        'Abschrift
        SavePrinterProfile(sSchemaName, "A")

        'Letzte Abschrift
        SavePrinterProfile(sSchemaName, "LA")

    End Sub


#End Region

#Region " Standard-Events "



    Private Sub txtAnzahl_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles _
        txtAnzahlOriginal.MouseHover, txtAnzahlBeglaubigteAbschrift.MouseHover, _
        txtAnzahlAbschrift.MouseHover, txtAnzahlAbschriftFrei.MouseHover, _
        txtAnzahlEntwurf.MouseHover, txtAnzahlLAbschrift.MouseHover

        ' The tooltip is shown for at most the first eight hovers or clicks. The counter
        ' iAnzahltETB is shared with txtAnzahl_MouseDown.
        Me.ToolTip1.Active = False

        If iAnzahltETB < 8 Then
            Me.ToolTip1.Active = True
            Me.ToolTip1.AutomaticDelay = 800
            Me.ToolTip1.AutoPopDelay = 3000
            Me.ToolTip1.SetToolTip(DirectCast(sender, Control), stETB)
            iAnzahltETB = iAnzahltETB + 1
        End If

    End Sub

    Private Sub txtAnzahl_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles _
        txtAnzahlOriginal.MouseDown, txtAnzahlBeglaubigteAbschrift.MouseDown, _
        txtAnzahlAbschrift.MouseDown, txtAnzahlAbschriftFrei.MouseDown, _
        txtAnzahlEntwurf.MouseDown, txtAnzahlLAbschrift.MouseDown
        ' A left click adds one and a right click subtracts one. Val makes non-numeric text count
        ' as 0, so "abc" becomes "1". Results of 0 or less clear the field, so "1" right-clicked
        ' becomes empty.
        Dim iAnzahl As Integer
        Dim oText As System.Windows.Forms.TextBox = Nothing

        oText = TryCast(sender, System.Windows.Forms.TextBox)

        If Not oText Is Nothing Then
            oText.Focus()

            If e.Button = MouseButtons.Left Then
                oText.Text = (CInt(Val(oText.Text)) + 1).ToString
            ElseIf e.Button = MouseButtons.Right Then
                iAnzahl = CInt(Val(oText.Text)) - 1
                If iAnzahl <= 0 Then
                    oText.Text = String.Empty
                Else
                    oText.Text = iAnzahl.ToString
                End If
            End If
        End If

        ' Same shared tooltip counter as on hover, but shown without delay.
        Me.ToolTip1.Active = False

        If iAnzahltETB < 8 Then
            Me.ToolTip1.Active = True
            Me.ToolTip1.AutomaticDelay = 0
            Me.ToolTip1.SetToolTip(DirectCast(sender, Control), stETB)
            iAnzahltETB = iAnzahltETB + 1
        End If
    End Sub

    Private Sub Drucker_DrawItem(ByVal sender As Object, ByVal e As System.Windows.Forms.DrawItemEventArgs) Handles _
        cmbDruckerLAbschrift.DrawItem, cmbDruckerAbschrift.DrawItem, cmbDruckerOriginal.DrawItem
        ' Owner-draws the printer lists and paints the default printer's entry in dark blue.
        ' Nothing is drawn while oDruckschemen is Nothing or when no default printer is known.
        Dim oCombo As System.Windows.Forms.ComboBox
        Dim oFont As Font
        Dim oBrush As System.Drawing.SolidBrush

        If oDruckschemen Is Nothing Then Return

        If oDruckerInfo.DefaultPrinterIndex > -1 Then

            oCombo = DirectCast(sender, System.Windows.Forms.ComboBox)
            oFont = oCombo.Font

            e.DrawBackground()

            If e.Index = oDruckerInfo.DefaultPrinterIndex Then
                'Special Font
                oBrush = New System.Drawing.SolidBrush(Color.FromArgb(0, 0, 192))
                e.Graphics.DrawString( _
                    oCombo.Items.Item(e.Index).ToString, oFont, oBrush, _
                    New System.Drawing.RectangleF(e.Bounds.X, e.Bounds.Y, e.Bounds.Width, e.Bounds.Height) _
                )

            Else
                'Normal font
                e.Graphics.DrawString( _
                    oCombo.Items.Item(e.Index).ToString, oFont, _
                    Brushes.Black, _
                    New System.Drawing.RectangleF(e.Bounds.X, e.Bounds.Y, e.Bounds.Width, e.Bounds.Height) _
                )
            End If

            e.DrawFocusRectangle()
        End If
    End Sub

    Private Sub Schacht_DrawItem(ByVal sender As Object, ByVal e As System.Windows.Forms.DrawItemEventArgs) _
        Handles cmbSchachtFolgeLAbschrift.DrawItem, cmbSchachtS1LAbschrift.DrawItem, _
                cmbSchachtFolgeAbschrift.DrawItem, cmbSchachtS1Abschrift.DrawItem, _
                cmbSchachtFolgeOriginal.DrawItem, cmbSchachtS1Original.DrawItem
        ' Owner-draws the tray lists in plain black text with the combo's font.
        Dim oCombo As System.Windows.Forms.ComboBox

        oCombo = DirectCast(sender, System.Windows.Forms.ComboBox)

        e.DrawBackground()
        e.Graphics.DrawString( _
            oCombo.Items.Item(e.Index).ToString, oCombo.Font, _
            Brushes.Black, _
            New System.Drawing.RectangleF(e.Bounds.X, e.Bounds.Y, e.Bounds.Width, e.Bounds.Height) _
        )
        e.DrawFocusRectangle()

    End Sub

    Private Sub SchachtOderDrucker_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles _
        cmbSchachtFolgeLAbschrift.TextChanged, cmbSchachtS1LAbschrift.TextChanged, cmbDruckerLAbschrift.TextChanged, _
        cmbSchachtFolgeAbschrift.TextChanged, cmbSchachtS1Abschrift.TextChanged, cmbDruckerAbschrift.TextChanged, _
        cmbSchachtFolgeOriginal.TextChanged, cmbSchachtS1Original.TextChanged, cmbDruckerOriginal.TextChanged
        Dim oCombo As System.Windows.Forms.ComboBox
        ' bInit also guards against re-entry. CboAutoVervollständigen changes the combo text,
        ' which raises TextChanged again, and the loop repeats the helper until it returns True.
        If bInit Then Return

        oCombo = DirectCast(sender, ComboBox)
        bInit = True

        Do Until Helper.CboAutoVervollständigen(oCombo, True)

        Loop
        bInit = False
    End Sub

    Private Sub SchachtOriginal_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles _
        cmbSchachtFolgeOriginal.Validating, cmbSchachtS1Original.Validating

        ' Duplex stays enabled only when the first-page tray and the following-page tray agree;
        ' when they differ on validation, duplex is unchecked.
        If Me.cmbSchachtS1Original.Text <> Me.cmbSchachtFolgeOriginal.Text And _
            Me.chkOriginalDuplex.Checked Then Me.chkOriginalDuplex.Checked = False
    End Sub

    Private Sub SchachtAbschrift_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles _
        cmbSchachtFolgeAbschrift.Validating, cmbSchachtS1Abschrift.Validating
        ' Same tray and duplex rule for the copy printer.
        If Me.cmbSchachtS1Abschrift.Text <> Me.cmbSchachtFolgeAbschrift.Text And _
            Me.chkAbschriftDuplex.Checked Then Me.chkAbschriftDuplex.Checked = False
    End Sub

#End Region

End Class
