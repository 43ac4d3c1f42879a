' Event handlers of a print dialog that copy each control change into the active print schema
' through oDruckschemen.SchemaAktiv.SetValue. Each write is gated by ChangePossible, and
' AbleSchemaSpeichernButton is called only when SetValue returns True. Alongside the writes, the
' handlers keep related controls consistent: duplex sub-options, boxes that exclude each other,
' page range limits, the fax/print pairing and automatic delivery. Earlier counts are parked in
' miAnzahlOrigOld and miAnzahlBeglOld, with -1 meaning nothing is parked. Many handlers set
' another control's Checked or Text, which raises that control's handler before the current one
' continues, so the order of statements matters.
Imports galvolin.ui
Imports galvolin.common.contracts
Imports galvolin.tvp.printword
Imports galvolin.tvp.saveword

Partial Public Class frmDrucken2017
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Shared by the three main duplex boxes; the sender's Name picks the schema key, the matching
    ''' first-page and following-pages duplex boxes, and whether the two tray combos show the same
    ''' text.
    ''' </summary>
    Private Sub Duplex_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkOriginalDuplex.CheckedChanged, chkAbschriftDuplex.CheckedChanged, chkLAbschriftDuplex.CheckedChanged
        ' While bInit is set the handler returns at once, so neither the sub-boxes nor the schema
        ' are touched.
        If bInit Then Exit Sub

        Dim chk As XPCheckButton = sender
        Dim Name As String = chk.Name
        Dim vScheme As DSchemawerte
        Dim chkDuplexS1 As XPCheckButton = Nothing
        Dim chkDuplexF As XPCheckButton = Nothing
        Dim iDelta As Boolean

        ' Names are matched exactly, so renaming one of these controls sends it to Case Else.
        Select Case Name
            Case "chkOriginalDuplex"
                vScheme = DSchemawerte.Original_Duplex
                chkDuplexS1 = chkOriginalDuplexS1
                chkDuplexF = chkOriginalDuplexF
                iDelta = cmbSchachtS1Original.Text = cmbSchachtFolgeOriginal.Text
            Case "chkAbschriftDuplex"
                vScheme = DSchemawerte.Abschrift_Duplex
                chkDuplexS1 = chkAbschriftDuplexS1
                chkDuplexF = chkAbschriftDuplexF
                iDelta = cmbSchachtS1Abschrift.Text = cmbSchachtFolgeAbschrift.Text
            Case "chkLAbschriftDuplex"
                vScheme = DSchemawerte.LA_Duplex
                chkDuplexS1 = chkLAbschriftDuplexS1
                chkDuplexF = chkLAbschriftDuplexF
                iDelta = cmbSchachtS1LAbschrift.Text = cmbSchachtFolgeLAbschrift.Text
            Case Else
                ' On an unknown name chkDuplexS1 stays Nothing, so everything below is skipped
                ' after the message.
                MsgBox("ungültig: " & Name)
        End Select

        If Not chkDuplexS1 Is Nothing Then
            Dim bDuplex As Boolean = chk.Checked
            ' bSetDuplex is held True while the sub-boxes are set, so a nested call arriving in
            ' that time skips this cascade but still writes its own value below.
            If Not bSetDuplex Then
                bSetDuplex = True
                ' In mode 0 the first-page box follows only when both trays match; e.g. first page
                ' from one tray and following pages from another, so checking duplex sets only the
                ' following-pages box. In any other mode both sub-boxes follow.
                If iTVPrintMode = 0 Then
                    If iDelta Then
                        chkDuplexS1.Checked = bDuplex
                        chkDuplexF.Checked = bDuplex
                    Else
                        chkDuplexF.Checked = bDuplex
                    End If
                Else
                    chkDuplexS1.Checked = bDuplex
                    chkDuplexF.Checked = bDuplex
                End If
                bSetDuplex = False
            End If
            ' The schema stores the main box state, not the sub-boxes.
            If ChangePossible(Name) Then
                If oXPTrace.RADebugFlag() Then oXPTrace.Monitor(Name, "SetValue(" & bDuplex.ToString & ")")
                If oDruckschemen.SchemaAktiv.SetValue(vScheme, bDuplex) Then
                    If oXPTrace.RADebugFlag() Then oXPTrace.Monitor(Name, "SetValue = True")
                    AbleSchemaSpeichernButton()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' The schema key comes from substrings of the sender's name, so test order matters.
    ''' chkSignetOriginal also contains "Original", so the Signet tests must come first. The final
    ''' Else catches only chkAufdruckAbschrift, because every other listed name matches an earlier
    ''' test.
    ''' </summary>
    Private Sub SomeCheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkAufdruckOriginal.CheckedChanged, chkAufdruckAbschrift.CheckedChanged, chkAufdruckBeglaubigteAbschrift.CheckedChanged, chkSignetOriginal.CheckedChanged, chkSignetAbschrift.CheckedChanged, chkSignetLAbschrift.CheckedChanged, chkMarkLAbschrift.CheckedChanged, chkEMailKB.CheckedChanged, chkEMailPDF.CheckedChanged, chkEMailText.CheckedChanged
        Dim chk As XPCheckButton = sender
        Dim name As String = chk.Name
        Dim vScheme As DSchemawerte
        If ChangePossible("SomeCheckedChanged") Then
            If name.Contains("SignetOrig") Then
                vScheme = DSchemawerte.Original_MitSignet
            ElseIf name.Contains("SignetAbschr") Then
                vScheme = DSchemawerte.Abschrift_MitSignet
            ElseIf name.Contains("SignetLA") Then
                vScheme = DSchemawerte.LA_MitSignet
            ElseIf name.Contains("MarkLA") Then
                vScheme = DSchemawerte.LA_Markierung
            ElseIf name.Contains("Original") Then
                vScheme = DSchemawerte.Original_MitAufdruck
            ElseIf name.Contains("Beglaubigt") Then
                vScheme = DSchemawerte.Beglaubigt_MitAufdruck
            ElseIf name.Contains("EMailKB") Then
                vScheme = DSchemawerte.Mandant_KBemail
            ElseIf name.Contains("EMailPDF") Then
                vScheme = DSchemawerte.Versand_PDF
            ElseIf name.Contains("EMailText") Then
                vScheme = DSchemawerte.Versand_Text
            Else
                vScheme = DSchemawerte.Abschrift_MitAufdruck
            End If
            If oXPTrace.RADebugFlag Then oXPTrace.Monitor("SomeCheckedChanged", "SetValue", vScheme.ToString)
            If oDruckschemen.SchemaAktiv.SetValue(vScheme, chk.Checked) Then
                If oXPTrace.RADebugFlag Then oXPTrace.Monitor("SomeCheckedChanged", "SetValue = True")
                AbleSchemaSpeichernButton()
            End If
        End If

        ' Signet and marking on the LA copy exclude each other: the box just changed wins and the
        ' other is cleared. Clearing it re-enters this handler for that box, which writes its
        ' False to the schema. This part runs even when ChangePossible refused the write.
        If name.Contains("LA") AndAlso (chkSignetLAbschrift.Checked And chkMarkLAbschrift.Checked) Then
            If name.Contains("Signet") Then
                chkMarkLAbschrift.Checked = False
            Else
                chkSignetLAbschrift.Checked = False
            End If
        End If

    End Sub

    ''' <summary>
    ''' Clamps the page range after editing and writes the text back only when s is not Nothing. For
    ''' Von, empty, non-numeric or 0 becomes "1". A value above Bis (when Bis is above 0) becomes
    ''' Bis, and a value above the page count becomes the count. E.g. with 12 pages and Bis empty,
    ''' Von "20" becomes "12".
    ''' </summary>
    Private Sub Druckbereich_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtDruckbereichBis.Validated, txtDruckbereichVon.Validated
        If oXPTrace.RADebugFlag Then oXPTrace.Monitor("Druckbereich_Validated")
        Dim txt As System.Windows.Forms.TextBox = sender
        Dim s As String = txt.Text
        If txt.Name.Contains("Von") Then
            If s.Length = 0 Then
                s = "1"
            ElseIf Not IsNumeric(s) Then
                s = "1"
            ElseIf Val(s) = 0 Then
                s = "1"
            ElseIf Val(s) > Val(txtDruckbereichBis.Text) AndAlso Val(txtDruckbereichBis.Text) > 0 Then
                s = txtDruckbereichBis.Text
            ElseIf Val(s) > miAnzahlSeiten Then
                s = miAnzahlSeiten.ToString
            Else
                s = Nothing
            End If
        Else
            ' For Bis, empty is left alone and non-numeric is emptied. A value below Von is raised
            ' to Von, e.g. Von 5 and Bis 3 gives "5", and a value above miAnzahlSeiten is cut to
            ' it.
            If s.Length > 0 Then
                If Not IsNumeric(s) Then
                    s = String.Empty
                ElseIf Val(s) < Val(txtDruckbereichVon.Text) Then
                    s = txtDruckbereichVon.Text
                ElseIf Val(s) > miAnzahlSeiten Then
                    s = miAnzahlSeiten.ToString
                Else
                    s = Nothing
                End If
            Else
                s = Nothing
            End If
        End If
        If Not s Is Nothing Then
            txt.Text = s
        End If
    End Sub

    ''' <summary>
    ''' Maps each count box to its schema key by name and stores the raw text, not a number; the
    ''' final Else maps any other name to Seiten_Von or Seiten_Bis.
    ''' </summary>
    Private Sub SomeTextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtAnzahlOriginal.TextChanged, txtAnzahlAbschriftFrei.TextChanged, txtAnzahlEntwurf.TextChanged, txtAnzahlLAbschrift.TextChanged
        If oXPTrace.RADebugFlag Then oXPTrace.Monitor("SomeTextChanged")
        Dim vScheme As DSchemawerte
        Dim txt As System.Windows.Forms.TextBox = sender
        Dim name As String = txt.Name
        If name.Contains("Original") Then
            vScheme = DSchemawerte.Original_Anzahl
        ElseIf name.Contains("Frei") Then
            vScheme = DSchemawerte.FreieA_Anzahl
            ' Val of an empty or non-numeric text is 0, so the imprint combo is enabled only for a
            ' count of at least 1; the LA branch below does the same.
            cmbAufdruckAbschrift.Enabled = Val(txt.Text) > 0
        ElseIf name.Contains("Entwurf") Then
            vScheme = DSchemawerte.Entwurf_Anzahl
        ElseIf name.Contains("LAb") Then
            vScheme = DSchemawerte.LA_Anzahl
            cmbAufdruckLAbschrift.Enabled = Val(txt.Text) > 0
        Else
            If txt.Name.Contains("Von") Then
                vScheme = DSchemawerte.Seiten_Von
            Else
                vScheme = DSchemawerte.Seiten_Bis
            End If
        End If
        If ChangePossible("SomeTextChanged") Then
            If oXPTrace.RADebugFlag Then oXPTrace.Monitor("SomeTextChanged", "SetValue", vScheme.ToString)
            If oDruckschemen.SchemaAktiv.SetValue(vScheme, txt.Text) Then
                If oXPTrace.RADebugFlag Then oXPTrace.Monitor("SomeTextChanged", "SetValue = True")
                AbleSchemaSpeichernButton()
            End If
        End If
    End Sub

    ''' <summary>
    ''' While automatic delivery is on, the certified copy count may not drop below the number of
    ''' selected lawyers.
    ''' </summary>
    Private Sub txtAnzahlBeglaubigteAbschrift_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtAnzahlBeglaubigteAbschrift.TextChanged
        If oXPTrace.RADebugFlag Then oXPTrace.Monitor("SomeTextChanged3")
        Dim s As String = txtAnzahlBeglaubigteAbschrift.Text
        If chkAutoZustell.Checked Then
            Dim iAnzAnwaelte As Integer = AnzahlAnwaelteAusgewaehlt()
            ' E.g. 3 lawyers selected and "2" typed: 2 is parked in miAnzahlBeglOld and automatic
            ' delivery is unchecked. Its handler writes "2" back into this box, which re-enters
            ' here with delivery already off, and then resets the parked value to -1. The value
            ' typed by the user is therefore kept, and "2" is still written below.
            If Val(s) < iAnzAnwaelte Then
                miAnzahlBeglOld = CInt(Val(s))
                chkAutoZustell.Checked = False
            End If
        End If
        If ChangePossible("SomeTextChanged3") Then
            If oXPTrace.RADebugFlag Then oXPTrace.Monitor("SomeTextChanged3", "SetValue", s)
            If oDruckschemen.SchemaAktiv.SetValue(DSchemawerte.Beglaubigt_Anzahl, s) Then
                If oXPTrace.RADebugFlag Then oXPTrace.Monitor("SomeTextChanged3", "SetValue = True")
                AbleSchemaSpeichernButton()
            End If
        End If
    End Sub

    Private Sub txtAnzahlAbschrift_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtAnzahlAbschrift.TextChanged
        If oXPTrace.RADebugFlag Then oXPTrace.Monitor("SomeTextChanged2")
        Dim s As String = txtAnzahlAbschrift.Text
        ' The printing option bound to chkKBdruck is switched off once the copy count is 0 or
        ' empty.
        If chkKBdruck.Checked AndAlso Val(s) = 0 Then
            chkKBdruck.Checked = False
        End If
        If ChangePossible("SomeTextChanged2") Then
            If oXPTrace.RADebugFlag Then oXPTrace.Monitor("SomeTextChanged2", "SetValue", s)
            If oDruckschemen.SchemaAktiv.SetValue(DSchemawerte.Abschrift_Anzahl, s) Then
                If oXPTrace.RADebugFlag Then oXPTrace.Monitor("SomeTextChanged2", "SetValue = True")
                AbleSchemaSpeichernButton()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Only matters together with fax. With fax on, turning printing off locks the original count
    ''' to "1" and parks the old count; turning printing back on restores the parked count and the
    ''' label. Without fax, unchecking printing only logs a warning.
    ''' </summary>
    Private Sub chkDruck_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkDruck.CheckedChanged
        If chkDruck.Checked Then
            If chkFax.Checked Then
                txtAnzahlOriginal.Enabled = True
                ' -1 in miAnzahlOrigOld means no count is parked, so the text is left alone.
                If miAnzahlOrigOld <> -1 Then
                    txtAnzahlOriginal.Text = miAnzahlOrigOld.ToString
                    miAnzahlOrigOld = -1
                End If
                chkAufdruckOriginal.Text = " Original - vorab per Fax"
                chkDruck.Enabled = True
            End If
        Else
            If chkFax.Checked Then
                txtAnzahlOriginal.Enabled = False
                ' CInt(Val(...)) turns empty or non-numeric text into 0, which the restore later
                ' writes back as "0".
                miAnzahlOrigOld = CInt(Val(txtAnzahlOriginal.Text))
                txtAnzahlOriginal.Text = "1"
                chkAufdruckOriginal.Text = " Original"
            Else
                If oXPTrace.RADebugFlag(XPtraceSysDebug.tdfWarning) Then
                    oXPTrace.Monitor("chkDruck", "automatisch nur Fax?!")
                End If
            End If
        End If

        If ChangePossible("chkDruck") Then
            If oXPTrace.RADebugFlag Then oXPTrace.Monitor("chkDruck:nur Fax", "SetValue", (chkFax.Checked And Not chkDruck.Checked).ToString)
            ' Fax_zusaetzlich is written only if the Fax_Nur write returns True. E.g. fax on and
            ' printing off gives Fax_Nur True and Fax_zusaetzlich False.
            If oDruckschemen.SchemaAktiv.SetValue(DSchemawerte.Fax_Nur, chkFax.Checked And Not chkDruck.Checked) Then
                If oXPTrace.RADebugFlag Then oXPTrace.Monitor("chkDruck", "SetValue = True")
                oDruckschemen.SchemaAktiv.SetValue(DSchemawerte.Fax_zusaetzlich, chkFax.Checked And chkDruck.Checked)
                AbleSchemaSpeichernButton()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Keeps at least one of fax and printing active. With fax on, the print box becomes editable
    ''' so printing can be dropped. With fax off, the print box is locked, and if printing was off
    ''' too it is forced on after restoring the parked original count.
    ''' </summary>
    Private Sub chkFax_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkFax.CheckedChanged
        If chkFax.Checked Then
            If chkDruck.Checked Then
                chkAufdruckOriginal.Text = " Original - vorab per Fax"
                chkDruck.Enabled = True
            Else
                If oXPTrace.RADebugFlag(XPtraceSysDebug.tdfWarning) Then
                    oXPTrace.Monitor("chkFax_CheckedChanged", "nichts --> nur Fax ?!")
                End If
            End If
        Else
            If chkDruck.Checked Then
                chkAufdruckOriginal.Text = " Original"
                chkDruck.Enabled = False
            Else
                txtAnzahlOriginal.Enabled = True
                If miAnzahlOrigOld <> -1 Then
                    txtAnzahlOriginal.Text = miAnzahlOrigOld.ToString
                    miAnzahlOrigOld = -1
                End If
                ' Raises chkDruck_CheckedChanged, which with fax already off only performs its
                ' schema write.
                chkDruck.Checked = True
            End If
            chkDruck.Enabled = False
        End If
        If ChangePossible("chkFax") Then
            If oXPTrace.RADebugFlag Then oXPTrace.Monitor("chkFax", "SetValue", (chkFax.Checked And chkDruck.Checked).ToString)
            ' Same pair of schema writes as in chkDruck_CheckedChanged, but in the opposite order:
            ' Fax_Nur depends here on the Fax_zusaetzlich result.
            If oDruckschemen.SchemaAktiv.SetValue(DSchemawerte.Fax_zusaetzlich, chkFax.Checked And chkDruck.Checked) Then
                If oXPTrace.RADebugFlag Then oXPTrace.Monitor("chkFax", "SetValue = True")
                oDruckschemen.SchemaAktiv.SetValue(DSchemawerte.Fax_Nur, chkFax.Checked And Not chkDruck.Checked)
                AbleSchemaSpeichernButton()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Stores the imprint text of the free copies when an entry is picked from the list.
    ''' </summary>
    Private Sub cmbAufdruckAbschrift_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbAufdruckAbschrift.SelectedIndexChanged
        If oXPTrace.RADebugFlag Then oXPTrace.Monitor("cmbAufdruckAbschrift", "SelIndxChngd " & cmbAufdruckAbschrift.SelectedIndex.ToString)
        If ChangePossible("cmbAufdruckAbschrift") Then
            If oXPTrace.RADebugFlag Then oXPTrace.Monitor("cmbAufdruckAbschrift", "SetValue", cmbAufdruckAbschrift.Text)
            If oDruckschemen.SchemaAktiv.SetValue(DSchemawerte.FreieA_Aufdruck, cmbAufdruckAbschrift.Text) Then
                If oXPTrace.RADebugFlag Then oXPTrace.Monitor("cmbAufdruckAbschrift", "SetValue = True")
                AbleSchemaSpeichernButton()
            End If
        End If
    End Sub

    Private Sub cmbAufdruckLAbschrift_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbAufdruckLAbschrift.SelectedIndexChanged
        If oXPTrace.RADebugFlag Then oXPTrace.Monitor("cmbAufdruckLAbschrift", "SelIndxChngd " & cmbAufdruckLAbschrift.SelectedIndex.ToString)
        If ChangePossible("cmbAufdruckLAbschrift") Then
            If oXPTrace.RADebugFlag Then oXPTrace.Monitor("cmbAufdruckLAbschrift", "SetValue", cmbAufdruckLAbschrift.Text)
            If oDruckschemen.SchemaAktiv.SetValue(DSchemawerte.LA_Aufdruck, cmbAufdruckLAbschrift.Text) Then
                If oXPTrace.RADebugFlag Then oXPTrace.Monitor("cmbAufdruckLAbschrift", "SetValue = True")
                AbleSchemaSpeichernButton()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Text typed rather than picked leaves SelectedIndex at -1; it is stored once the combo is
    ''' validated, under its own ChangePossible key.
    ''' </summary>
    Private Sub cmbAufdruckLAbschrift_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbAufdruckLAbschrift.Validated
        If oXPTrace.RADebugFlag Then oXPTrace.Monitor("cmbAufdruckLAbschrift", "Validated")
        If cmbAufdruckLAbschrift.SelectedIndex = -1 AndAlso ChangePossible("cmbAufdruckLAbschrift2") Then
            If oXPTrace.RADebugFlag Then oXPTrace.Monitor("cmbAufdruckLAbschrift2", "SetValue", cmbAufdruckLAbschrift.Text)
            If oDruckschemen.SchemaAktiv.SetValue(DSchemawerte.LA_Aufdruck, cmbAufdruckLAbschrift.Text) Then
                If oXPTrace.RADebugFlag Then oXPTrace.Monitor("cmbAufdruckLAbschrift2", "SetValue = True")
                AbleSchemaSpeichernButton()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same as the LA combo: typed imprint text for free copies is stored on validation.
    ''' </summary>
    Private Sub cmbAufdruckAbschrift_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbAufdruckAbschrift.Validated
        If oXPTrace.RADebugFlag Then oXPTrace.Monitor("cmbAufdruckAbschrift", "Validated")
        If cmbAufdruckAbschrift.SelectedIndex = -1 AndAlso ChangePossible("cmbAufdruckAbschrift2") Then
            If oXPTrace.RADebugFlag Then oXPTrace.Monitor("cmbAufdruckAbschrift2", "SetValue", cmbAufdruckAbschrift.Text)
            If oDruckschemen.SchemaAktiv.SetValue(DSchemawerte.FreieA_Aufdruck, cmbAufdruckAbschrift.Text) Then
                If oXPTrace.RADebugFlag Then oXPTrace.Monitor("cmbAufdruckAbschrift2", "SetValue = True")
                AbleSchemaSpeichernButton()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Saving as a text file. It toggles the path controls and excludes saving a print file. When
    ''' the box is unchecked, the status text is parked in the Tag so that checking it again
    ''' restores the text instead of recomputing it.
    ''' </summary>
    Private Sub chkSaveOrdner_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkRASaveText2.CheckedChanged
        Dim bEnableEndfassung As Boolean = True
        Dim enable As Boolean = chkRASaveText2.Checked
        Me.txtSave.Enabled = enable
        Me.cmdSaveOpen.Enabled = enable
        XpComfo1.Enabled = enable
        If ChangePossible("chkSaveOrdner_CheckChngd") Then
            If oDruckschemen.SchemaAktiv.SetValue(DSchemawerte.Speichern_Text, chkRASaveText2.Checked) Then
                If oXPTrace.RADebugFlag Then oXPTrace.Monitor("chkSaveOrdner_CheckChngd", "SetValue", "Result True")
                AbleSchemaSpeichernButton()
            End If
        End If

        ' In this branch bEnableEndfassung is always True. Clearing chkRASaveDD2 runs its handler,
        ' which sees this box checked and skips SaveOptionsChanged, so the refresh below happens
        ' only once.
        If chkRASaveText2.Checked Then
            If chkRASaveDD2.Checked Then
                bEnableEndfassung = True
                chkRASaveDD2.Checked = False
            End If
            If chkRASaveText2.Tag IsNot Nothing Then
                XpsAbschluss1.StatusText = chkRASaveText2.Tag.ToString
            Else
                ' With no parked text, the timer is stopped before TextFileProofing(True) supplies
                ' a fresh status text.
                If (Not oTimer Is Nothing) AndAlso oTimer.Enabled Then
                    oTimer.Stop()
                End If
                XpsAbschluss1.StatusText = TextFileProofing(True)
            End If
        Else
            chkRASaveText2.Tag = XpsAbschluss1.StatusText
            XpsAbschluss1.StatusText = String.Empty
            ' When unchecked, the storage format is refreshed only if the print file option is off
            ' as well.
            bEnableEndfassung = Not chkRASaveDD2.Checked
        End If
        If bEnableEndfassung Then
            SaveOptionsChanged()
        End If

        EnableDisableOkButton()

    End Sub

    ''' <summary>
    ''' Recomputes the storage format image from the e-file flag and whether either file save is on,
    ''' and shows sHintList as its tooltip. The function has no Return, so it yields False; no
    ''' caller here uses the result.
    ''' </summary>
    Private Function SaveOptionsChanged() As Boolean
        Dim sHintList As String = Nothing
        picSpeicherformat.Image = oSpeicherformat.SpeicherOptionenChanged(sHintList,
                                                                             chkRASaveEAkte.Checked,
                                                                             chkRASaveDD2.Checked Or chkRASaveText2.Checked,
                                                                             False)
        ToolTip1.SetToolTip(picSpeicherformat, sHintList)
        PruefeAufEndfassungGeaendert("SaveOptionsChanged")
    End Function

    ''' <summary>
    ''' Saving a print file, the counterpart of chkSaveOrdner_CheckedChanged: same exclusion and Tag
    ''' handling, but with no parked text the status is simply emptied, and the number selector
    ''' follows this box.
    ''' </summary>
    Private Sub chkSaveDruckdatei_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkRASaveDD2.CheckedChanged
        Dim bEnableEndfassung As Boolean = True
        If ChangePossible("chkSaveDruckdatei_CheckChngd") Then
            If oDruckschemen.SchemaAktiv.SetValue(DSchemawerte.Speichern_Druckdatei, chkRASaveDD2.Checked) Then
                If oXPTrace.RADebugFlag Then oXPTrace.Monitor("chkSaveDruckdatei_CheckChngd", "SetValue", "Result True")
                AbleSchemaSpeichernButton()
            End If
        End If
        If chkRASaveDD2.Checked Then
            If chkRASaveText2.Checked Then
                bEnableEndfassung = True
                chkRASaveText2.Checked = False
            End If
            If chkRASaveDD2.Tag IsNot Nothing Then
                XpsAbschluss1.StatusText = chkRASaveDD2.Tag.ToString
            Else
                XpsAbschluss1.StatusText = String.Empty
            End If
        Else
            chkRASaveDD2.Tag = XpsAbschluss1.StatusText
            XpsAbschluss1.StatusText = String.Empty
            bEnableEndfassung = Not chkRASaveText2.Checked
        End If
        DdNummerAuswahl1.Enabled = chkRASaveDD2.Checked

        If bEnableEndfassung Then
            SaveOptionsChanged()
        End If

        ' Runs even when SaveOptionsChanged was skipped, so the nested call from the text-file
        ' handler still updates these controls.
        CheckPostkorbEnabled()
        EnableDisableOkButton()
    End Sub

    ''' <summary>
    ''' E-file saving. It mirrors the box into chkRASaveELO when that mode is active, writes the
    ''' schema, refreshes the storage format and OK button, then adjusts the web file box.
    ''' </summary>
    Private Sub chkSaveEAkte_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkRASaveEAkte.CheckedChanged
        If oXPTrace.RADebugFlag Then oXPTrace.Monitor("SaveEAkte_CheckChngd", chkRASaveEAkte.Checked.ToString)
        If MoeglicheSpeichereien.ModusAktiv(Verwaltung_SpeicherOptionenUndModi.AktiveModi.ELOzusaetzlich) Then
            chkRASaveELO.Checked = chkRASaveEAkte.Checked
        End If

        If ChangePossible("SaveEAkte_CheckChngd") Then
            If oDruckschemen.SchemaAktiv.SetValue(DSchemawerte.Speichern_EAkte, chkRASaveEAkte.Checked) Then
                If oXPTrace.RADebugFlag Then oXPTrace.Monitor("SaveEAkte_CheckChngd", "SetValue = True")
                AbleSchemaSpeichernButton()
            End If
        End If
        SaveOptionsChanged()

        EnableDisableOkButton()

        Try
            Dim cb As XPCheckButton = Me.chkRASaveWeb2
            ' Without a file number the web option is disabled and cleared.
            If (AktenNr.Akte Is Nothing) OrElse (String.IsNullOrEmpty(AktenNr.Akte.sAktennummer)) Then
                If oXPTrace.RADebugFlag Then oXPTrace.Monitor("SaveEAkte_CheckChngd", "ohne Akte keine WebAkte")
                cb.Enabled = False
                cb.Checked = False
            ElseIf chkRASaveEAkte.Checked Then
                Dim wc As New WebAkteChecker()
                If oXPTrace.RADebugFlag Then oXPTrace.Monitor("SaveEAkte_CheckChngd", "ValuesFromTag")
                ' The Tag holds the web box state parked the last time e-file saving was turned
                ' off.
                wc.SetValuesFromTag(cb.Tag)

                If oXPTrace.RADebugFlag Then oXPTrace.Monitor("SaveEAkte_CheckChngd", "vergleiche Akten")
                ' The parked state is reused only for the same file number; otherwise WebAkteAblen
                ' decides whether the box is enabled.
                If wc.Aktennummer = AktenNr.Akte.sAktennummer Then
                    If oXPTrace.RADebugFlag Then oXPTrace.Monitor("SaveEAkte_CheckChngd", "Akte schon geprüft")
                    cb.Enabled = wc.Enabled
                    cb.Checked = wc.Checked
                Else
                    If oXPTrace.RADebugFlag Then oXPTrace.Monitor("SaveEAkte_CheckChngd", "prüfe WebAkte")
                    cb.Enabled = WebAkteAblen()
                End If
            Else
                If oXPTrace.RADebugFlag Then oXPTrace.Monitor("SaveEAkte_CheckChngd", "merke Werte WebAkte")
                ' Parks number, Enabled and Checked before disabling, so re-checking e-file saving
                ' for the same file restores them.
                cb.Tag = New WebAkteChecker(AktenNr.Akte.sAktennummer, cb.Enabled, cb.Checked)
                cb.Enabled = False
                cb.Checked = False
            End If
            cb = Nothing
        Catch ex As Exception
            ' Any failure here is only logged, so the e-file change itself is not undone.
            If oXPTrace.RADebugFlag Then oXPTrace.Monitor("SaveEAkte_CheckChngd", "WebAkte", ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' With exactly one lawyer the result is 1 whatever the combo holds; otherwise it is the count
    ''' of items selected in XPComboAZ, which matches that combo only being enabled for more than
    ''' one lawyer.
    ''' </summary>
    Private Function AnzahlAnwaelteAusgewaehlt() As Integer
        If oZusatzschreiben.AnwaelteAnzahl = 1 Then
            Return 1
        End If
        Return XPComboAZ.GetSelectedItems.Count
    End Function

    ''' <summary>
    ''' Turning automatic delivery on parks the current certified copy count and raises it to the
    ''' number of selected lawyers if it is lower. E.g. count 1 and 3 lawyers gives "3", and turning
    ''' the option off restores "1". A count of 0 is cleared instead, and the parked value is reset
    ''' to -1.
    ''' </summary>
    Private Sub chkAutoZustell_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkAutoZustell.CheckedChanged
        If chkAutoZustell.Checked Then
            miAnzahlBeglOld = CInt(Val(txtAnzahlBeglaubigteAbschrift.Text))
            Dim iAnzAnwaelte As Integer = AnzahlAnwaelteAusgewaehlt()
            If oXPTrace.RADebugFlag Then oXPTrace.Monitor("chkAutoZustell_ChckdChngd", "AnzAnwaelteAusgewaehlt: " & iAnzAnwaelte.ToString)
            If miAnzahlBeglOld < iAnzAnwaelte Then
                ' This re-enters txtAnzahlBeglaubigteAbschrift_TextChanged, but the new count
                ' equals the lawyer count, so automatic delivery stays on.
                txtAnzahlBeglaubigteAbschrift.Text = iAnzAnwaelte.ToString
            Else
                If oXPTrace.RADebugFlag Then oXPTrace.Monitor("chkAutoZustell_ChckdChngd", "Anz.begl.A lassen: " & miAnzahlBeglOld.ToString)
            End If
            optZA1.Enabled = True
            optZA2.Enabled = True
            XPComboAZ.Enabled = oZusatzschreiben.AnwaelteAnzahl > 1
            TextBox1.Enabled = True
            ' The acknowledgement box becomes editable only when oZusatzschreiben preselects it.
            chkEB.Enabled = oZusatzschreiben.EmpfangsbekenntnisPreChecked
        Else
            If miAnzahlBeglOld > 0 Then
                txtAnzahlBeglaubigteAbschrift.Text = miAnzahlBeglOld.ToString
            Else
                txtAnzahlBeglaubigteAbschrift.Clear()
            End If
            miAnzahlBeglOld = -1
            optZA1.Enabled = False
            optZA2.Enabled = False
            XPComboAZ.Enabled = False
            TextBox1.Enabled = False
            chkEB.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Electronic letter and signature folder exclude each other; clearing the other box raises its
    ''' handler, which does nothing when unchecked.
    ''' </summary>
    Private Sub chkEBrief_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkEBrief.CheckedChanged
        If chkEBrief.Checked Then
            chkSignaturmappe.Checked = False
        End If
    End Sub

    Private Sub chkSignaturmappe_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkSignaturmappe.CheckedChanged
        If chkSignaturmappe.Checked Then
            chkEBrief.Checked = False
        End If
    End Sub

End Class
