' Drives a print dialog and stores its choices in the active print scheme. InitFormular sets up
' the dialog while bInit is True: title, page range, save options, delivery lawyers, printers,
' combos and print schemes. The printer and tray combo handlers refill the tray lists from
' oDruckerInfo and set which duplex options are offered. Only when ChangePossible allows it do
' they write the selection into oDruckschemen.SchemaAktiv and let the save button follow the
' scheme's Changed flag. SavePrinterProfiles writes the printer and trays for original, copy and
' LAbschrift into the ini file under the current scheme name.
Imports galvolin.common.ramain
Imports galvolin.tvp.printword
Imports System.ComponentModel
Imports galvolin.common.xptrace
Imports galvolin.common.generic
Imports galvolin.common.in_
Imports galvolin.ui
Imports galvolin.common.[out].Printer
Imports galvolin.bu.textverarbeitung
Imports galvolin.bu.documentmanager
Imports galvolin.bu.expressdoctor
Imports galvolin.common.out
Imports galvolin.bu.dms
Imports Selvolio.Legacy.Interface
Imports galvolin.central.routines.win.RegistrySettings
Imports galvolin.central.routines.win
Imports galvolin.common
Imports galvolin.bu.dss
Imports galvolin.bu.textverarbeitung.ImportFromExcel.Aktion
Imports galvolin.bu.textverarbeitung.RAPichartcontrol.Biblio
Imports galvolin.bu.dbtypes
Imports Selvolio.Central.Documents.Channels

Partial Class frmDrucken4
    Inherits System.Windows.Forms.Form


    Private Sub InitFormular()

        XpToolBar1.Button(BtnIds.idOK).BackColor = Color.White

        ToolStripEinstellungen.BackColor = Color.White
        ToolStripEinstellungen.DropDown.BackColor = Color.White

        ToolStripDropDownButton1.BackColor = Color.White
        ToolStripDropDownButton1.DropDown.BackColor = Color.White

        WordSchnittstelleToolStripMenuItem.BackColor = Color.White
        ZeichnungenUndTextfelderBeimOriginalAusblendenToolStripMenuItem.BackColor = Color.White
        ZeichnungenUndTextfelderBeiAbschriftAusblendenToolStripMenuItem.BackColor = Color.White

        DruckschemaLöschenToolStripMenuItem.BackColor = Color.White
        DruckschemaUmbenennenToolStripMenuItem.BackColor = Color.White

        btnDruckschemaNeu.FlatStyle = FlatStyle.Flat
        btnDruckschemaSpeichern.FlatStyle = FlatStyle.Flat

        'Titelzeile mit Aktennummer ergänzen
        Dim sTmp As String = ""
        sTmp = lblTitle.Text
        If Not String.IsNullOrEmpty(sAktennummer) Then
            sTmp = sTmp & " zu Akte " & sAktennummer
        End If
        ' The shortcut hint depends on bAltGrFkt. For example, title "Drucken", file number "123"
        ' and bAltGrFkt False give "Drucken zu Akte 123 (AltGr+#)".
        If bAltGrFkt Then
            sTmp = sTmp & " (Strg+#)"
        Else
            sTmp = sTmp & " (AltGr+#)"
        End If
        lblTitle.Text = sTmp
        ' Centering uses the label's current Width, so the text has to be set first; the vertical
        ' position stays fixed at 7.
        lblTitle.Location = New System.Drawing.Point(CInt(Me.Width / 2) - CInt(lblTitle.Width / 2), 7)

        ' While bInit is True, ChangePossible returns False and SchachtOderDrucker_TextChanged
        ' skips auto-completion, so filling the combos below writes nothing into the active
        ' scheme.
        bInit = True                    'sagen, dass wir noch initialisieren

        If (miAnzahlSeiten) = 1 Then
            'Seitenangabe deaktivieren, weil wir wissen dass es nur 1 Seite ist
            txtDruckbereichVon.Enabled = False
            txtDruckbereichBis.Enabled = False
            lblBis.Enabled = False
        Else
            ' Every count other than 1, including 0, takes this branch and presets the upper bound
            ' of the range to miAnzahlSeiten.
            txtDruckbereichBis.Text = miAnzahlSeiten.ToString
        End If

        ' This must run before the save-option branch below, because it fills
        ' MoeglicheSpeichereien, which that branch reads.
        InitMoeglicheSpeichervarianten()

        'Auswahl der Zustellanwälte, Behelfs-Zustelladresse
        AktualisiereZustellAnwaelte()

        'Wenn es noch keinen Mandaten enthaltenden Zusatzschreiben für kleinen Brief gibt, dann sind die CheckBoxes nicht nutzbar
        If (oZusatzschreiben.MandantenAnzahl = 0) Then
            Me.chkEMailText.Enabled = False
            Me.chkEMailPDF.Enabled = False
            Me.chkEMailKB.Enabled = False
            Me.chkKBdruck.Enabled = False
        End If
        'Ermittle die möglichen Speichervarianten
        'wenn EAkte mit Druckdateispeichern
        'bzw. Druckdateispeichern ohne EAkte
        'Speichervarianten ohne Checkbox (da nur je eine vorhanden und bereits oben ermittelt)
        If MoeglicheSpeichereien = SaveOptions.None Then
            'Wenn keine Speichervariante verfügbar ist, sollten wir die Checkboxen gar nicht anzeigen!
            Me.panSave.Visible = False
        ElseIf MoeglicheSpeichereien = SaveOptions.EAkte Then
            ' The first three branches match a single option exactly. With EAkte alone, only that
            ' box stays visible and it is pre-checked.
            Me.chkSaveDruckdatei.Visible = False
            Me.chkSaveOrdner.Visible = False
            Me.chkSaveEAkte.Checked = True
        ElseIf MoeglicheSpeichereien = SaveOptions.Druckdatei Then
            ' With Druckdatei alone, that box moves into the EAkte slot so that it sits where the
            ' first box would be.
            Me.chkSaveDruckdatei.Left = Me.chkSaveEAkte.Left
            Me.chkSaveEAkte.Visible = False
            Me.chkSaveOrdner.Visible = False
            Me.chkSaveDruckdatei.Checked = True
        ElseIf MoeglicheSpeichereien = SaveOptions.Text Then
            ' With Text alone, the Ordner box is checked and moved onto the EAkte box's position.
            Me.chkSaveEAkte.Visible = False
            Me.chkSaveDruckdatei.Visible = False
            Me.chkSaveOrdner.Checked = True
            Me.chkSaveOrdner.Left = Me.chkSaveEAkte.Left
            Me.chkSaveOrdner.Top = Me.chkSaveEAkte.Top
            ' Speichervarianten mit mehreren Checkboxen         
        ElseIf (MoeglicheSpeichereien And SaveOptions.Text) <> SaveOptions.Text Then
            ' The branches from here on are reached only when two or three flags are set. Because
            ' of ElseIf, only the first missing flag is handled, and with all three set nothing is
            ' hidden. For example, EAkte Or Druckdatei (Text missing) hides only the Ordner box.
            Me.chkSaveOrdner.Visible = False
        ElseIf (MoeglicheSpeichereien And SaveOptions.Druckdatei) <> SaveOptions.Druckdatei Then
            Me.chkSaveDruckdatei.Visible = False
            Me.chkSaveOrdner.Location = Me.chkSaveDruckdatei.Location
        ElseIf (MoeglicheSpeichereien And SaveOptions.EAkte) <> SaveOptions.EAkte Then
            Me.chkSaveEAkte.Visible = False
            ' Ordner takes Druckdatei's position (5 pixels to the right) before Druckdatei moves
            ' into the EAkte slot. Swapping these two lines would put Ordner next to the moved box
            ' instead of in the freed place.
            Me.chkSaveOrdner.Location = New Point(Me.chkSaveDruckdatei.Left + 5, Me.chkSaveDruckdatei.Top)
            Me.chkSaveDruckdatei.Location = Me.chkSaveEAkte.Location
        End If

        InitDrucker()               ' Drucker initialisieren
        InitCombos()                ' alle Comboboxen initialisieren

        LeseDruckschemata()         ' Druckschemata bereitstellen
        ' One rights check decides the new-scheme button, and the delete and rename menu items
        ' take over the same result.
        btnDruckschemaNeu.Enabled = HatErDasVerwalterRecht("btnDruckschemaNeu.Enabled")
        DruckschemaLöschenToolStripMenuItem.Enabled = btnDruckschemaNeu.Enabled
        DruckschemaUmbenennenToolStripMenuItem.Enabled = btnDruckschemaNeu.Enabled

        ' The fax options need a fax printer name. That name becomes their tooltip; if it is
        ' empty, both fax checkboxes are disabled.
        If oDruckschemen.Faxdrucker.Length > 0 Then
            ToolTip1.SetToolTip(chkFaxZusaetzlich, oDruckschemen.Faxdrucker)
            ToolTip1.SetToolTip(chkOperFax, oDruckschemen.Faxdrucker)
        Else
            chkFaxZusaetzlich.Enabled = False
            chkOperFax.Enabled = False
        End If
        ' The signature-folder option depends on Helper.CheckAdresseERV for the current address.
        ' The e-letter box is preset only when both boxes are enabled and RADat(642) contains "L".
        chkSignaturmappe.Enabled = Helper.CheckAdresseERV(sAdressNummer, oXPTrace, Nothing)
        If Me.chkEBrief.Enabled And Me.chkSignaturmappe.Enabled Then
            Me.chkEBrief.Checked = RARuntime.Instance.RADat(642).Contains("L")
        End If

        PositionCheckerAccordingToTheZeitgeist()

        DeaktiviereKontextmenu()

        bInit = False               'jetzt haben wir die Initialisierung beendet
        ' Resetting to -1 makes sure that the following selection raises SelectedIndexChanged even
        ' if the same index was already selected. That event then fires with bInit already False.
        cmbDruckschema.SelectedIndex = -1
        ' Because bMustExist is True, an empty name selects the first entry, and a name that is
        ' not in the list leaves the combo with no selection.
        PutTextToCombo(cmbDruckschema, oDruckschemen.SchemaAktiv.GetValue(DSchemawerte.Name, False), True)
    End Sub

    ''' <summary>
    ''' Gives all six count boxes the form's own ContextMenuStrip1 instead of the TextBox default
    ''' menu; right clicks on these boxes are used by txtAnzahl_MouseDown to lower the count.
    ''' </summary>
    Private Sub DeaktiviereKontextmenu()
        'Lösung des Problems mit dem Kontextmenu
        txtAnzahlOriginal.ContextMenuStrip = ContextMenuStrip1
        txtAnzahlAbschrift.ContextMenuStrip = ContextMenuStrip1
        txtAnzahlBeglaubigteAbschrift.ContextMenuStrip = ContextMenuStrip1
        txtAnzahlAbschriftFrei.ContextMenuStrip = ContextMenuStrip1
        txtAnzahlEntwurf.ContextMenuStrip = ContextMenuStrip1
        txtAnzahlLAbschrift.ContextMenuStrip = ContextMenuStrip1
    End Sub

    ''' <summary>
    ''' Selects sText in the combo using a case-insensitive match. If sText is empty, index 0 is
    ''' selected when bMustExist is set; otherwise sText becomes mksOhneAufdruck and is then
    ''' searched. Text not found is appended and selected unless bMustExist is set. For example,
    ''' with items {"A","B"}, "b" selects index 1, and "C" with bMustExist False is added at index 2
    ''' and selected.
    ''' </summary>
    Private Sub PutTextToCombo(ByRef oCombo As ComboBox, ByVal sText As String, Optional bMustExist As Boolean = False)
        'sucht eine in der Liste erfasste Sonderschrift heraus
        Dim iIndex As Integer = -1
        If oXPTrace.RADebugFlag Then
            oXPTrace.Monitor("PutTextToCombo", oCombo.Name, sText)
        End If
        If String.IsNullOrEmpty(sText) Then
            If bMustExist Then
                iIndex = 0
            Else
                sText = mksOhneAufdruck
            End If
        End If
        If iIndex = -1 Then
            ' bisher nicht initialisert?
            ' oder sogar erstmalig initialisiert?
            For i As Int32 = 0 To oCombo.Items.Count - 1
                If sText.Equals(oCombo.Items(i).ToString, StringComparison.OrdinalIgnoreCase) Then
                    iIndex = i
                    Exit For
                End If
            Next
            If iIndex = -1 AndAlso bMustExist = False Then
                ' Wert gar nicht gefunden -> zur Liste hinzufügen
                iIndex = oCombo.Items.Add(sText)
            End If
        End If

        If oXPTrace.RADebugFlag Then
            oXPTrace.Monitor("PutTextToCombo", "Index = " & iIndex.ToString)
        End If
        If iIndex > -1 Then
            oCombo.SelectedIndex = iIndex
        End If
    End Sub

    ''' <summary>
    ''' Analysieren, welche Speichervarianten möglich sind 
    ''' und Abhängigkeiten berücksichtigen
    ''' </summary>
    ''' <remarks>
    ''' Abhängigkeiten:
    '''   Wenn keine EAkte: Speicherung als EAkte nicht anbieten
    '''
    ''' </remarks>
    Private Sub InitMoeglicheSpeichervarianten()
        'mode 1: EAkte (auch 8193 für alten Zugriff auf ELO)
        'mode 2: Text
        'mode 4: Druckdatei
        Dim eMode As DMSModes = RARuntime.Instance.RAGetActiveDMSModes() 'Eigentlich Spiegel vom Tool in TVP etc bearbeiten, nicht zugreifen
        ' If the Druck/Test profile value is 4 or more, the DMS mode comes from an input box
        ' asking for 1, 2 or 4, prefilled with the current mode.
        Dim sTmp As String = RARuntime.Instance.RAGetProfile("Druck", "Test", "0", sIniFile)
        If Val(sTmp) >= 4 Then
            ' Testi-Testi
            eMode = CType(CInt(Val(InputBox("1,2 oder 4?", "DMS", CStr(Val(eMode))))), DMSModes)
        End If
        ' versehentliche AdressNummer in der EAKte - Abfrage ist hier nun nicht greifbar, daher lassen wir sie weg
        If RARuntime.Instance.RADat(607).Contains("ELO") Then
            ' Keine EAkte im Datenpool , aber eine für ELO verwenden zu wollen
            ' wenn es die Checkbox jetzt schon gibt
            chkSaveEAkte.Text = "ELO"
            ' When RADat(607) contains "ELO", EAkte is offered regardless of eMode and both
            ' checkbox captions are relabelled.
            chkSaveDruckdatei.Text = "Entwurfsdatei"
            MoeglicheSpeichereien = SaveOptions.EAkte
        ElseIf Not Helper.KeineEAkteImDatenpool(False) AndAlso ((eMode And DMSModes.EAkte) = DMSModes.EAkte) Then
            ' Both EAkte branches assign rather than OR, replacing any earlier value. The two
            ' checks below add the Druckdatei and Text bits. For example, eMode EAkte Or Text, an
            ' EAkte in the data pool and a user with write rights give EAkte Or Text, so
            ' InitFormular hides only the Druckdatei box.
            MoeglicheSpeichereien = SaveOptions.EAkte
        End If
        If Not Helper.KeinDruckdateispeichern() AndAlso ((eMode And DMSModes.Druckdatei) = DMSModes.Druckdatei) Then
            MoeglicheSpeichereien = MoeglicheSpeichereien Or SaveOptions.Druckdatei
        End If
        If Not Helper.IsNebenbenutzerOhneSchreibrecht() AndAlso ((eMode And DMSModes.Text) = DMSModes.Text) Then
            MoeglicheSpeichereien = MoeglicheSpeichereien Or SaveOptions.Text
        End If
    End Sub

    ''' <summary>
    ''' Returns True only when Druck/PDFDruck in the ini profile reads as a non-zero number; an
    ''' exception while reading yields False. Apart from that, the branches differ only in their
    ''' debug trace text.
    ''' </summary>
    Private Function DruckersteuerungVoreinstellung() As Boolean
        'wenn kein Drucken über Windows möglich ist (Flag in RAINI.PrinterControlMethod auf PDFControl gesetzt) 
        'oder Config in registry auf extended PDF gesetzt ist, benutzen wir die RA-Druckersteuerung.
        Dim bExtendedPDF As Boolean = False
        Try
            bExtendedPDF = Val(RARuntime.Instance.RAGetProfile("Druck", "PDFDruck", "0", sIniFile)) <> 0
            If oXPTrace.RADebugFlag Then
                If bExtendedPDF Then
                    oXPTrace.Monitor("Form:Drucken", "Druckersteuerung", "SELVOLIO = ExtendedPDF lt GE")
                Else
                    oXPTrace.Monitor("Form:Drucken", "Druckersteuerung", "Word = normal lt GE")
                End If
            End If
        Catch ex As Exception
            If oXPTrace.RADebugFlag Then
                oXPTrace.Monitor("Form:Drucken", "Druckersteuerung", "Word = normal weil Fehler")
            End If
        End Try
        Return bExtendedPDF
    End Function

    Private Sub PositionCheckerAccordingToTheZeitgeist()


    End Sub

    ''' <summary>
    ''' Fills XPComboAZ with the delivery lawyers of oZusatzschreiben, storing each lawyer's ID in
    ''' ItemData. With several lawyers, all entries start selected. With exactly one, multi-select
    ''' is switched off and TextBox1, showing the name, takes the combo's place and width. Returns
    ''' True when at least one lawyer exists.
    ''' </summary>
    Private Function AktualisiereZustellAnwaelte() As Boolean
        ' Zustellanwälte aktualisieren
        optZA1.Enabled = False
        optZA2.Enabled = False
        chkEB.Enabled = False
        Dim iItmPos As Integer
        Dim iAnzahl As Integer = oZusatzschreiben.AnwaelteAnzahl

        If iAnzahl > 0 Then
            If iAnzahl = 1 Then
                XPComboAZ.MultiSelect = False
            End If

            For Each oAnwalt In oZusatzschreiben.Zustellanwaelte
                iItmPos = XPComboAZ.AddItem(oAnwalt.AName)
                With CType(XPComboAZ.Items(iItmPos), CboItem)
                    .ItemData = oAnwalt.ID
                    If iAnzahl > 1 Then
                        .ItemSelected = 1
                    Else
                        TextBox1.Text = oAnwalt.AName
                        TextBox1.Visible = True
                        XPComboAZ.Visible = False
                        TextBox1.Location = XPComboAZ.Location
                        TextBox1.Width = XPComboAZ.Width
                    End If
                End With
            Next

            ' An AutoZustellWert of 2 selects the second option; any other value selects the
            ' first.
            If oZusatzschreiben.AutoZustellWert = 2 Then
                optZA2.Checked = True
            Else
                optZA1.Checked = True
            End If
            If oZusatzschreiben.EmpfangsbekenntnisPreChecked Then
                chkEB.Checked = True
            Else
                chkEB.Checked = False
            End If
            chkAutoZustell.Enabled = True
            chkAutoZustell.Checked = oZusatzschreiben.AutoZustellPreChecked
            AktualisiereZustellAnwaelte = True
        Else
            ' With no lawyers, the auto-delivery and EB boxes are unchecked and the lawyer
            ' controls are disabled.
            chkAutoZustell.Enabled = False
            chkAutoZustell.Checked = False
            chkEB.Checked = False
            XPComboAZ.Enabled = False
            TextBox1.Enabled = False
            AktualisiereZustellAnwaelte = False
        End If
    End Function

    ''' <summary>
    ''' Feststellen, ob wir im "Init" sind oder ob auch aufgrund von 
    ''' Sachfehlern die Selecte_reason_called nicht gefeuert wurde
    ''' </summary>
    Private Function ChangePossible(sAufrufer As String) As Boolean
        ' Returns oDruckschemen.CanChangeValues only outside initialisation and only when both the
        ' scheme collection and its active scheme exist. Every other case returns False and, with
        ' the debug flag set, traces the caller and the reason.
        Dim bRet As Boolean = False
        If bInit = False Then
            If Not oDruckschemen Is Nothing Then
                If Not oDruckschemen.SchemaAktiv Is Nothing Then
                    bRet = oDruckschemen.CanChangeValues
                Else
                    If oXPTrace.RADebugFlag Then oXPTrace.Monitor("ChangePossible", sAufrufer, _
                                                                  "SchemaAktiv uninitiated!")
                End If
            Else
                If oXPTrace.RADebugFlag Then oXPTrace.Monitor("ChangePossible", sAufrufer, _
                                                              "oDruckschemen uninitiated!")
            End If
        Else
            If oXPTrace.RADebugFlag Then oXPTrace.Monitor("ChangePossible", sAufrufer, _
                                                          "Still Initialising")
        End If
        Return bRet
    End Function

    Private Sub SavePrinterProfile(ByVal sDruckschema As String, ByVal sKennung As String)
        Dim sDrucker As String, sSchacht1 As String, sSchachtFolge As String

        ' sKennung "O" selects the original combos and "A" the copy combos; any other value, such
        ' as "LA", selects the LAbschrift combos.
        If sKennung = "O" Then
            sDrucker = Me.cmbDruckerOriginal.Text
            sSchacht1 = Me.cmbSchachtS1Original.Text
            sSchachtFolge = Me.cmbSchachtFolgeOriginal.Text

        ElseIf sKennung = "A" Then
            sDrucker = Me.cmbDruckerAbschrift.Text
            sSchacht1 = Me.cmbSchachtS1Abschrift.Text
            sSchachtFolge = Me.cmbSchachtFolgeAbschrift.Text
        Else
            sDrucker = Me.cmbDruckerLAbschrift.Text
            sSchacht1 = Me.cmbSchachtS1LAbschrift.Text
            sSchachtFolge = Me.cmbSchachtFolgeLAbschrift.Text
        End If
        'Ist Leerstring oder was anderes als Systemvorgabe ins Profile putten
        If sSchacht1.Length > 0 Then
            sSchacht1 = """" & sSchacht1 & """"
        End If
        If sSchachtFolge.Length > 0 Then
            sSchachtFolge = """" & sSchachtFolge & """"
        End If
        ' Key names combine the marker and the scheme name. For example, "A" with scheme
        ' "Standard" writes PrinterA_Standard, PrinterTrayA1_Standard and PrinterTrayAF_Standard;
        ' non-empty tray values are enclosed in double quotes.
        RARuntime.Instance.RAPutProfile("PrinterProfiles", "Printer" & sKennung & "_" & sDruckschema, sDrucker, sIniFile)
        RARuntime.Instance.RAPutProfile("PrinterProfiles", "PrinterTray" & sKennung & "1_" & sDruckschema, sSchacht1, sIniFile)
        RARuntime.Instance.RAPutProfile("PrinterProfiles", "PrinterTray" & sKennung & "F_" & sDruckschema, sSchachtFolge, sIniFile)

    End Sub

    Private Sub SavePrinterProfiles()
        'Eingabehilfe "Drucker speichern"
        Dim sDruckschema As String = cmbDruckschema.Text.Trim

        ' All three printer sets are written under the trimmed scheme name, so surrounding blanks
        ' in the combo text do not become part of the keys.
        SavePrinterProfile(sDruckschema, "O")
        SavePrinterProfile(sDruckschema, "A")
        SavePrinterProfile(sDruckschema, "LA")

    End Sub

    Private Sub txtAnzahl_MouseHover(sender As Object, e As System.EventArgs) Handles txtAnzahlAbschriftFrei.MouseHover, txtAnzahlOriginal.MouseHover, _
                                                                        txtAnzahlAbschrift.MouseHover, txtAnzahlLAbschrift.MouseHover, txtAnzahlEntwurf.MouseHover, txtAnzahlBeglaubigteAbschrift.MouseHover
        ' Hover and MouseDown share iAnzahltETB, so tooltip stETB appears only for the first eight
        ' such events together and stays inactive after that.
        ToolTip1.Active = False
        If iAnzahltETB < 8 Then
            ToolTip1.Active = True
            ToolTip1.AutomaticDelay = 800
            ToolTip1.AutoPopDelay = 3000
            ToolTip1.SetToolTip(CType(sender, Control), stETB)
            iAnzahltETB += 1

        End If
    End Sub

    Private Sub txtAnzahl_MouseDown(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles txtAnzahlAbschriftFrei.MouseDown, txtAnzahlOriginal.MouseDown, _
                                                                          txtAnzahlAbschrift.MouseDown, txtAnzahlLAbschrift.MouseDown, txtAnzahlEntwurf.MouseDown, txtAnzahlBeglaubigteAbschrift.MouseDown
        Dim txtTemp As System.Windows.Forms.TextBox
        txtTemp = Nothing
        txtTemp = TryCast(sender, TextBox)
        If Not txtTemp Is Nothing Then
            txtTemp.Focus()

            ' A left click raises the count by one. A right click lowers it, and a result of 0 or
            ' less empties the box. Val reads empty text as 0, so a left click on an empty box
            ' gives "1" and a right click on "1" clears it.
            If e.Button = MouseButtons.Left Then
                txtTemp.Text = (CInt(Val(txtTemp.Text)) + 1).ToString
            ElseIf e.Button = MouseButtons.Right Then
                Dim i As Integer = CInt(Val(txtTemp.Text)) - 1
                If i <= 0 Then
                    txtTemp.Text = String.Empty
                Else
                    txtTemp.Text = i.ToString
                End If
            End If
        End If
        ToolTip1.Active = False
        If iAnzahltETB < 8 Then
            ToolTip1.Active = True
            ' A delay of 0 here, unlike 800 on hover, makes the tooltip appear right after a
            ' click.
            ToolTip1.AutomaticDelay = 0
            ToolTip1.SetToolTip(CType(sender, Control), stETB)
            iAnzahltETB += 1
        End If
    End Sub

    Private Sub Drucker_DrawItem(sender As Object, e As System.Windows.Forms.DrawItemEventArgs) Handles cmbDruckerLAbschrift.DrawItem, _
        cmbDruckerAbschrift.DrawItem, cmbDruckerOriginal.DrawItem

        ' The printer combos are drawn only when oDruckschemen exists and a default printer index
        ' is known; otherwise the item is not drawn at all. The default printer's entry is drawn
        ' in dark blue, all others in black.
        If oDruckschemen IsNot Nothing AndAlso _
            oDruckerInfo.DefaultPrinterIndex > -1 Then
            With CType(sender, ComboBox)
                Dim oFont As Drawing.Font = .Font
                e.DrawBackground()

                If (e.Index = oDruckerInfo.DefaultPrinterIndex) Then
                    'nur für den Standarddrucker:
                    Dim oBrush As SolidBrush = New SolidBrush(Color.FromArgb(0, 0, 192))
                    e.Graphics.DrawString(.Items(e.Index).ToString, oFont, oBrush, _
                                                  New RectangleF(e.Bounds.X, e.Bounds.Y, e.Bounds.Width, e.Bounds.Height))
                Else
                    e.Graphics.DrawString(.Items(e.Index).ToString, oFont, System.Drawing.Brushes.Black, _
                                                  New RectangleF(e.Bounds.X, e.Bounds.Y, e.Bounds.Width, e.Bounds.Height))
                End If
                e.DrawFocusRectangle()
            End With
        End If
    End Sub

    Private Sub Schacht_DrawItem(sender As Object, e As System.Windows.Forms.DrawItemEventArgs) _
        Handles cmbSchachtFolgeLAbschrift.DrawItem, cmbSchachtS1LAbschrift.DrawItem, _
                cmbSchachtFolgeAbschrift.DrawItem, cmbSchachtS1Abschrift.DrawItem, cmbSchachtFolgeOriginal.DrawItem, _
                cmbSchachtS1Original.DrawItem
        With CType(sender, ComboBox)
            Dim oFont As Drawing.Font = .Font
            e.DrawBackground()
            e.Graphics.DrawString(.Items(e.Index).ToString, oFont, System.Drawing.Brushes.Black, _
                                  New RectangleF(e.Bounds.X, e.Bounds.Y, e.Bounds.Width, e.Bounds.Height))
            e.DrawFocusRectangle()
        End With
    End Sub

    Private Sub SchachtOderDrucker_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbDruckerAbschrift.TextChanged, _
        cmbDruckerLAbschrift.TextChanged, cmbDruckerOriginal.TextChanged, _
        cmbSchachtFolgeAbschrift.TextChanged, cmbSchachtFolgeLAbschrift.TextChanged, cmbSchachtFolgeOriginal.TextChanged, _
        cmbSchachtS1Abschrift.TextChanged, cmbSchachtS1LAbschrift.TextChanged, cmbSchachtS1Original.TextChanged
        'Suchfunktion in Combo realisieren
        If bInit = False Then
            ' bInit is raised around the auto-completion so that the text changes it causes
            ' neither re-run this handler nor pass ChangePossible. The loop repeats the helper
            ' call until it returns True.
            Dim oCombo As ComboBox = CType(sender, Windows.Forms.ComboBox)
            bInit = True

            Do
            Loop While Not Helper.CboAutoVervollständigen(oCombo, True)

            bInit = False
        End If
    End Sub

    Private Sub SchachtOriginal_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles cmbSchachtS1Original.Validating, _
        cmbSchachtFolgeOriginal.Validating
        ' Duplex is unchecked as soon as the first-page and following-page trays differ, while
        ' matching trays leave it unchanged. The copy and LAbschrift handlers below apply the same
        ' rule to their own combos.
        If Me.cmbSchachtS1Original.Text <> Me.cmbSchachtFolgeOriginal.Text And Me.chkOriginalDuplex.Checked Then
            Me.chkOriginalDuplex.Checked = False
        End If
    End Sub

    Private Sub SchachtAbschrift_Validating(sender As Object, e As CancelEventArgs) Handles cmbSchachtS1Abschrift.Validating, _
        cmbSchachtFolgeAbschrift.Validating
        If Me.cmbSchachtS1Abschrift.Text <> Me.cmbSchachtFolgeAbschrift.Text And Me.chkAbschriftDuplex.Checked Then
            Me.chkAbschriftDuplex.Checked = False
        End If
    End Sub

    Private Sub SchachtLAbschrift_Validating(sender As Object, e As CancelEventArgs) Handles cmbSchachtS1LAbschrift.Validating, _
        cmbSchachtFolgeLAbschrift.Validating
        If Me.cmbSchachtS1LAbschrift.Text <> Me.cmbSchachtFolgeLAbschrift.Text And Me.chkLAbschriftDuplex.Checked Then
            Me.chkLAbschriftDuplex.Checked = False
        End If
    End Sub

    Private Sub cmbDruckerOriginal_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbDruckerOriginal.SelectedIndexChanged
        ' A lost selection is replaced by the default printer index, which raises this handler
        ' again with that index. If the default index is itself -1, nothing changes.
        If cmbDruckerOriginal.SelectedIndex = -1 Then
            ' was ist da passiert?
            cmbDruckerOriginal.SelectedIndex = oDruckerInfo.DefaultPrinterIndex
        Else
            Dim oAvailableTrays As List(Of Printer.P_Schacht) = oDruckerInfo.GetAvailableTraysEx(cmbDruckerOriginal.Text)
            With Me.cmbSchachtS1Original
                'einlesen der Schächte zum Drucker in die Schachtcombos
                .SuspendLayout()
                .Items.Clear()
                For Each oItem As Printer.P_Schacht In oAvailableTrays
                    .Items.Add(oItem.Schachtname)
                Next
                ' Both tray combos get the same tray list and start on its first entry. Setting
                ' SelectedIndex fires cmbSchachtOriginal_SelectedIndexChanged, whose scheme write
                ' is blocked by ChangePossible during initialisation.
                .SelectedIndex = 0
            End With

            With Me.cmbSchachtFolgeOriginal
                .SuspendLayout()
                .Items.Clear()

                For Each oItem As Printer.P_Schacht In oAvailableTrays
                    .Items.Add(oItem.Schachtname)
                Next
                .SelectedIndex = 0
                .ResumeLayout()
            End With
            Me.cmbSchachtS1Original.ResumeLayout()

            ' Duplex is offered only for duplex-capable printers. The printer name reaches the
            ' active scheme only when ChangePossible allows it and SetValue returns True; the save
            ' button then follows the scheme's Changed flag.
            Me.chkOriginalDuplex.Enabled = oDruckerInfo.IsDuplex(cmbDruckerOriginal.Text)
            If ChangePossible("DruckerOrig_SelIndChngd") AndAlso _
               oDruckschemen.SchemaAktiv.SetValue(DSchemawerte.Original_Drucker, cmbDruckerOriginal.Text) Then
                Me.btnDruckschemaSpeichern.Enabled = oDruckschemen.SchemaAktiv.Changed
            End If
        End If
    End Sub

    Private Sub cmbDruckerAbschrift_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbDruckerAbschrift.SelectedIndexChanged
        ' This handler and the LAbschrift one below refill the trays and store the printer the
        ' same way as for the original, but under Abschrift_Drucker and LA_Drucker, with no check
        ' for a lost selection.
        Dim oAvailableTrays As List(Of Printer.P_Schacht) = oDruckerInfo.GetAvailableTraysEx(cmbDruckerAbschrift.Text)
        With Me.cmbSchachtS1Abschrift
            'einlesen der Schächte zum Drucker in die Schachtcombos
            .SuspendLayout()
            .Items.Clear()
            For Each oItem As Printer.P_Schacht In oAvailableTrays
                .Items.Add(oItem.Schachtname)
            Next
            .SelectedIndex = 0
        End With

        With Me.cmbSchachtFolgeAbschrift
            .SuspendLayout()
            .Items.Clear()
            For Each oItem As Printer.P_Schacht In oAvailableTrays
                .Items.Add(oItem.Schachtname)
            Next
            .SelectedIndex = 0
            .ResumeLayout()
        End With
        Me.cmbSchachtS1Abschrift.ResumeLayout()
        Me.chkAbschriftDuplex.Enabled = oDruckerInfo.IsDuplex(cmbDruckerAbschrift.Text)
        If ChangePossible("DruckerAbschr_SelIndChngd") AndAlso _
           oDruckschemen.SchemaAktiv.SetValue(DSchemawerte.Abschrift_Drucker, cmbDruckerAbschrift.Text) Then
            Me.btnDruckschemaSpeichern.Enabled = oDruckschemen.SchemaAktiv.Changed

        End If
    End Sub

    Private Sub cmbDruckerLAbschrift_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbDruckerLAbschrift.SelectedIndexChanged
        Dim oAvailableTrays As List(Of Printer.P_Schacht) = oDruckerInfo.GetAvailableTraysEx(cmbDruckerLAbschrift.Text)
        With Me.cmbSchachtS1LAbschrift
            'einlesen der Schächte zum Drucker in die Schachtcombos
            .SuspendLayout()
            .Items.Clear()

            For Each oItem As Printer.P_Schacht In oAvailableTrays
                .Items.Add(oItem.Schachtname)
            Next
            .SelectedIndex = 0
        End With

        With Me.cmbSchachtFolgeLAbschrift
            .SuspendLayout()
            .Items.Clear()
            For Each oItem As Printer.P_Schacht In oAvailableTrays
                .Items.Add(oItem.Schachtname)
            Next
            .SelectedIndex = 0
            .ResumeLayout()
        End With
        cmbSchachtS1LAbschrift.ResumeLayout()
        Me.chkLAbschriftDuplex.Enabled = oDruckerInfo.IsDuplex(cmbDruckerLAbschrift.Text)
        If ChangePossible("DruckerLA_SelIndChngd") AndAlso oDruckschemen.SchemaAktiv.SetValue(DSchemawerte.LA_Drucker, cmbDruckerLAbschrift.Text) Then
            btnDruckschemaSpeichern.Enabled = oDruckschemen.SchemaAktiv.Changed
        End If
    End Sub

    Private Sub cmbSchachtOriginal_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbSchachtS1Original.SelectedIndexChanged, _
        cmbSchachtFolgeOriginal.SelectedIndexChanged
        ' In standard print mode, first-page duplex is enabled only when both trays match and the
        ' printer supports duplex.
        If iTVPrintMode = TV_PrintMode.TV_PrintMode_Standard Then
            'Zugriff auf Schachtname in der Declare Klasse definit vom Printer übernehmen
            Me.chkOriginalDuplexS1.Enabled = Me.cmbSchachtS1Original.Text = Me.cmbSchachtFolgeOriginal.Text AndAlso oDruckerInfo.IsDuplex(cmbDruckerOriginal.Text)
        End If
        If ChangePossible("SchachtOrg_SelIndChngd") Then
            Dim oSchacht As DSchemawerte
            Dim oCombo As ComboBox = CType(sender, ComboBox)
            ' The sender's control name decides which scheme value is set: names containing
            ' "Folge" map to the following-page tray, all others to the first-page tray, so
            ' renaming the combos changes this mapping.
            If oCombo.Name.Contains("Folge") Then
                oSchacht = DSchemawerte.Original_SchachtF
            Else
                oSchacht = DSchemawerte.Original_Schacht1
            End If
            If oDruckschemen.SchemaAktiv.SetValue(oSchacht, oCombo.Text) Then
                btnDruckschemaSpeichern.Enabled = oDruckschemen.SchemaAktiv.Changed
            End If
        End If
    End Sub

    Private Sub cmbSchachtAbschrift_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbSchachtS1Abschrift.SelectedIndexChanged, _
        cmbSchachtFolgeAbschrift.SelectedIndexChanged
        ' Same rule as for the original, using the copy printer and trays and the Abschrift scheme
        ' values.
        If iTVPrintMode = TV_PrintMode.TV_PrintMode_Standard Then
            'Zugriff auf Schachtname in der Declare Klasse definit vom Printer übernehmen
            Me.chkAbschriftDuplexS1.Enabled = Me.cmbSchachtS1Abschrift.Text = Me.cmbSchachtFolgeAbschrift.Text AndAlso oDruckerInfo.IsDuplex(cmbDruckerAbschrift.Text)
        End If
        If ChangePossible("SchachtAbschr_SelIndChngd") Then
            Dim oSchacht As DSchemawerte
            Dim oCombo As ComboBox = CType(sender, ComboBox)
            If oCombo.Name.Contains("Folge") Then
                oSchacht = DSchemawerte.Abschrift_SchachtF
            Else
                oSchacht = DSchemawerte.Abschrift_Schacht1
            End If
            If oDruckschemen.SchemaAktiv.SetValue(oSchacht, oCombo.Text) Then
                btnDruckschemaSpeichern.Enabled = oDruckschemen.SchemaAktiv.Changed
            End If
        End If
    End Sub
End Class
