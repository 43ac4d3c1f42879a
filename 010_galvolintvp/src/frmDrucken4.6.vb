' These handlers run the print-options part of the print dialog. Each control change is copied
' into the active print schema (oDruckschemen.SchemaAktiv) through SetValue, gated by
' ChangePossible with a caller tag; when SetValue returns True, the save-schema button follows
' SchemaAktiv.Changed(). The shared flag bInit stops the duplex handlers from writing while the
' form starts, and bSetDuplex stops the combined and per-tray duplex checkboxes from
' re-propagating when they set each other. Several handlers keep control pairs mutually exclusive
' or stash a previous count in miAnzahlOrigOld or miAnzahlBeglOld (-1 meaning none) so that
' unchecking an option restores it. Page-range boxes are clamped against miAnzahlSeiten once they
' are validated.
Imports galvolin.win.rc
Imports System.Windows.Forms
Imports galvolin.tvp.printword
Imports galvolin.tvp.EAkte
Imports galvolin.business.sia
Imports galvolin.tvp.Serienbrief
Imports galvolin.tvp.Mailing
Imports galvolin.textverarbeitung.fönixdat7112.tvp.textverarbeitung
Imports galvolin.common.desktop
Imports galvolin.common.datatypes.generictypes
Imports galvolin.windows.ui.winQueriesProcedures
Imports galvolin.windows.ui.winStartTextverarbeitung
Imports galvolin.crypto
Imports System.Threading
Imports Selvolio.Office.Druckdateien.KBOutputBOL
Imports galvolin.di

Partial Public Class frmDrucken4
    Inherits System.Windows.Forms.Form

#Region "Druckoptionen"

    ''' <summary>
    ''' Runs for both L-copy tray combos. In standard print mode, the first-page duplex box for the
    ''' L-copy is enabled only when both combos name the same tray and the selected printer reports
    ''' duplex; this runs before the ChangePossible gate, so it applies even when nothing is stored.
    ''' </summary>
    Private Sub cmbSchachtLAbschrift_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbSchachtFolgeLAbschrift.SelectedIndexChanged, cmbSchachtS1LAbschrift.SelectedIndexChanged
        'TP 958 Wenn nur ein Laden ausgewählt der 2. Schacht nur duplexfähig wenn benötigt
        If Me.iTVPrintMode = frmDrucken4.TV_PrintMode.TV_PrintMode_Standard Then chkLAbschriftDuplexS1.Enabled = (Me.cmbSchachtS1LAbschrift.Text = Me.cmbSchachtFolgeLAbschrift.Text) AndAlso Me.oDruckerInfo.IsDuplex(cmbDruckerLAbschrift.Text)
        If ChangePossible("SchachtLA_SelIndChngd") Then
            Dim cmb As ComboBox = DirectCast(sender, ComboBox)
            Dim enSW As DSchemawerte
            ' The sender's name picks the schema key: the follow-page combo contains "Folge" and
            ' maps to LA_SchachtF, and every other sender maps to the first-page tray key.
            If cmb.Name.Contains("Folge") Then
                enSW = DSchemawerte.LA_SchachtF
            Else
                enSW = DSchemawerte.LA_Schacht1
            End If
            ' The tray is stored as the combo's text, not its index, so a renamed tray entry
            ' changes what the schema holds.
            If oDruckschemen.SchemaAktiv.SetValue(enSW, cmb.Text) Then btnDruckschemaSpeichern.Enabled = oDruckschemen.SchemaAktiv.Changed()
        End If
    End Sub

    ''' <summary>
    ''' Handles the six per-tray duplex boxes (S1 = first page, F = follow pages) for original, copy
    ''' and L-copy; it maps the box to its schema key, refreshes the matching combined duplex box
    ''' and stores the new state.
    ''' </summary>
    Private Sub DuplexSchacht_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkOriginalDuplexS1.CheckedChanged, chkOriginalDuplexF.CheckedChanged, chkAbschriftDuplexS1.CheckedChanged, chkAbschriftDuplexF.CheckedChanged, chkLAbschriftDuplexS1.CheckedChanged, chkLAbschriftDuplexF.CheckedChanged
        'beim Start Original- und Abschrift-Duplex setzen.
        If Not bInit Then
            Dim chk As galvolin.ui.XPCheckButton = DirectCast(sender, galvolin.ui.XPCheckButton)
            Dim enSW As DSchemawerte
            Select Case DirectCast(sender, Control).Name
                Case "chkOriginalDuplexS1"
                    enSW = DSchemawerte.Original_DuplexE
                Case "chkOriginalDuplexF"
                    enSW = DSchemawerte.Original_DuplexF
                Case "chkAbschriftDuplexS1"
                    enSW = DSchemawerte.Abschrift_DuplexE
                Case "chkAbschriftDuplexF"
                    enSW = DSchemawerte.Abschrift_DuplexF
                Case "chkLAbschriftDuplexS1"
                    enSW = DSchemawerte.LA_DuplexE
                Case "chkLAbschriftDuplexF"
                    enSW = DSchemawerte.LA_DuplexF
                ' Reached only if a control not named in the cases above is added to the Handles
                ' list; enSW then keeps its default value and the code below still runs.
                Case Else
                    MsgBox("ungültig: " & DirectCast(sender, Control).Name)
            End Select
            ' bSetDuplex is True while Duplex_CheckedChanged is pushing its value down into these
            ' boxes; skipping here keeps the combined box from being recomputed in the middle of
            ' that cascade.
            If Not bSetDuplex Then
                bSetDuplex = True
                ' The combined box becomes the AND of its two tray boxes, e.g. follow-page checked
                ' and first-page unchecked gives an unchecked combined box. Setting it raises
                ' Duplex_CheckedChanged, which finds bSetDuplex set, so it only stores its own
                ' value and does not touch the tray boxes.
                If DirectCast(sender, Control).Name.Contains("Original") Then
                    chkOriginalDuplex.Checked = chkOriginalDuplexF.Checked And chkOriginalDuplexS1.Checked
                ElseIf DirectCast(sender, Control).Name.Contains("LAbs") Then
                    chkLAbschriftDuplex.Checked = chkLAbschriftDuplexF.Checked And chkLAbschriftDuplexS1.Checked
                Else
                    chkAbschriftDuplex.Checked = chkAbschriftDuplexF.Checked And chkAbschriftDuplexS1.Checked
                End If
                bSetDuplex = False
            End If
            ' The tray value is stored even while bSetDuplex is set, so each box changed by the
            ' combined box's cascade still reaches the schema on its own.
            If ChangePossible(DirectCast(sender, Control).Name) Then
                If oXPTrace.RADebugFlag() Then oXPTrace.Monitor(DirectCast(sender, Control).Name, "SetValue", chk.Checked.ToString)
                If oDruckschemen.SchemaAktiv.SetValue(enSW, chk.Checked) Then
                    If oXPTrace.RADebugFlag() Then oXPTrace.Monitor(DirectCast(sender, Control).Name, "SetValue", "Result True")
                    Me.btnDruckschemaSpeichern.Enabled = Me.oDruckschemen.SchemaAktiv.Changed()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Handles the three combined duplex boxes; it stores the combined key and mirrors the new
    ''' state into the matching first-page and follow-page boxes.
    ''' </summary>
    Private Sub Duplex_CheckedChanged(sender As Object, e As EventArgs) Handles chkOriginalDuplex.CheckedChanged, chkAbschriftDuplex.CheckedChanged, chkLAbschriftDuplex.CheckedChanged
        'beim Start Original- und Abschrift-Duplex setzen.
        If Not bInit Then
            Dim chk As galvolin.ui.XPCheckButton = DirectCast(sender, galvolin.ui.XPCheckButton)
            Dim enSW As DSchemawerte
            Dim bCbx As galvolin.ui.XPCheckButton = Nothing
            Dim bCbxF As galvolin.ui.XPCheckButton = Nothing
            Dim bSame As Boolean
            Select Case DirectCast(sender, Control).Name
                Case "chkOriginalDuplex"
                    enSW = DSchemawerte.Original_Duplex
                    bCbx = Me.chkOriginalDuplexS1
                    bCbxF = Me.chkOriginalDuplexF
                    ' bSame records whether first and follow pages use the same tray; the
                    ' mirroring below depends on it only in standard print mode.
                    bSame = (Me.cmbSchachtS1Original.Text = Me.cmbSchachtFolgeOriginal.Text)
                Case "chkAbschriftDuplex"
                    enSW = DSchemawerte.Abschrift_Duplex
                    bCbx = Me.chkAbschriftDuplexS1
                    bCbxF = Me.chkAbschriftDuplexF
                    bSame = (Me.cmbSchachtS1Abschrift.Text = Me.cmbSchachtFolgeAbschrift.Text)
                Case "chkLAbschriftDuplex"
                    enSW = DSchemawerte.LA_Duplex
                    bCbx = Me.chkLAbschriftDuplexS1
                    bCbxF = Me.chkLAbschriftDuplexF
                    bSame = (Me.cmbSchachtS1LAbschrift.Text = Me.cmbSchachtFolgeLAbschrift.Text)
                Case Else
                    MsgBox("ungültig: " & DirectCast(sender, Control).Name)
            End Select
            ' bCbx is still Nothing only when the sender fell into Case Else, so an unknown sender
            ' is neither mirrored nor stored.
            If Not bCbx Is Nothing Then
                Dim bChechedCBX As Boolean = DirectCast(sender, CheckBox).Checked
                If Not bSetDuplex Then
                    ' Raising bSetDuplex before setting the tray boxes makes their handlers skip
                    ' recomputing this combined box, which would otherwise be rewritten halfway
                    ' through the update.
                    bSetDuplex = True
                    'TP 958 Wenn nur ein Laden ausgewählt, alle Schalter einheitlich sonst S1 setzen; Folge immer setzen
                    If Me.iTVPrintMode = TV_PrintMode.TV_PrintMode_Standard Then
                        If bSame Then
                            bCbx.Checked = bChechedCBX
                            bCbxF.Checked = bChechedCBX
                        Else
                            bCbxF.Checked = bChechedCBX
                        End If
                    Else
                        bCbx.Checked = bChechedCBX
                        bCbxF.Checked = bChechedCBX
                    End If
                    bSetDuplex = False
                End If
                If ChangePossible(DirectCast(sender, Control).Name) Then
                    If oXPTrace.RADebugFlag() Then oXPTrace.Monitor(DirectCast(sender, Control).Name, "SetValue", bChechedCBX.ToString)
                    If oDruckschemen.SchemaAktiv.SetValue(enSW, bChechedCBX) Then
                        If oXPTrace.RADebugFlag() Then oXPTrace.Monitor(DirectCast(sender, Control).Name, "SetValue", "Result True")
                        Me.btnDruckschemaSpeichern.Enabled = Me.oDruckschemen.SchemaAktiv.Changed()
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Stores signet, imprint, marking and mail options. The key is chosen by substrings of the
    ''' control name, so the order of the tests matters: the signet names also contain "Original" or
    ''' "Abschrift" and must be tested before the plain imprint tests, and chkAufdruckAbschrift
    ''' matches nothing and falls through to Abschrift_MitAufdruck.
    ''' </summary>
    Private Sub SomeCheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) _
    Handles chkSignetOriginal.CheckedChanged, chkAufdruckOriginal.CheckedChanged, chkAufdruckBeglaubigteAbschrift.CheckedChanged, chkAufdruckAbschrift.CheckedChanged, chkSignetAbschrift.CheckedChanged, _
    chkEMailText.CheckedChanged, chkEMailPDF.CheckedChanged, chkEMailKB.CheckedChanged, chkMarkLAbschrift.CheckedChanged, chkSignetLAbschrift.CheckedChanged
        Dim chk As galvolin.ui.XPCheckButton = DirectCast(sender, galvolin.ui.XPCheckButton)
        Dim cnt As String = DirectCast(sender, Control).Name
        If ChangePossible("SomeCheckedChanged") Then
            Dim enSW As DSchemawerte
            If cnt.Contains("SignetOrig") Then
                enSW = DSchemawerte.Original_MitSignet
            ElseIf cnt.Contains("SignetAbschr") Then
                enSW = DSchemawerte.Abschrift_MitSignet
            ElseIf cnt.Contains("SignetLA") Then
                enSW = DSchemawerte.LA_MitSignet
            ElseIf cnt.Contains("MarkLA") Then
                enSW = DSchemawerte.LA_Markierung
            ElseIf cnt.Contains("Original") Then
                enSW = DSchemawerte.Original_MitAufdruck
            ElseIf cnt.Contains("Beglaubigt") Then
                enSW = DSchemawerte.Beglaubigt_MitAufdruck
            ElseIf cnt.Contains("EMailKB") Then
                enSW = DSchemawerte.Mandant_KBemail
            ElseIf cnt.Contains("EMailPDF") Then
                enSW = DSchemawerte.Versand_PDF
            ElseIf cnt.Contains("EMailText") Then
                enSW = DSchemawerte.Versand_Text
            Else
                enSW = DSchemawerte.Abschrift_MitAufdruck
            End If
            If oXPTrace.RADebugFlag() Then oXPTrace.Monitor("SomeCheckedChanged", "SetValue", enSW.ToString)
            If oDruckschemen.SchemaAktiv.SetValue(enSW, chk.Checked) Then
                If oXPTrace.RADebugFlag() Then oXPTrace.Monitor("SomeCheckedChanged", "SetValue", "Result True")
                btnDruckschemaSpeichern.Enabled = oDruckschemen.SchemaAktiv.Changed()
            End If
        End If
        ' Signet and marking on the L-copy exclude each other: if both end up checked, the box
        ' that did not raise the event is cleared. That clearing raises this handler again for the
        ' other box, which then stores False for its own key.
        If cnt.Contains("LA") Then
            If Me.chkSignetLAbschrift.Checked And Me.chkMarkLAbschrift.Checked Then
                If cnt.Contains("Signet") Then
                    Me.chkMarkLAbschrift.Checked = False
                Else
                    Me.chkSignetLAbschrift.Checked = False
                End If
            End If
        End If
    End Sub


    ''' <summary>
    ''' Clamps the page range once the value is committed, so a box left empty by tabbing is handled
    ''' too. sTxt = Nothing means the text stays as typed; any other value replaces it.
    ''' </summary>
    Private Sub Druckbereich_Validated(sender As Object, e As EventArgs) Handles txtDruckbereichVon.Validated, txtDruckbereichBis.Validated
        'Druckbereich_Validating ist zu früh; bei Tabulator und leerer Eingabe kommt es zum Fehler
        If oXPTrace.RADebugFlag() Then oXPTrace.Monitor("Druckbereich_Validated")
        Dim txt As TextBox = DirectCast(sender, TextBox)
        Dim sTxt As String = txt.Text
        ' "Von" falls back to "1" when it is empty, non-numeric or zero. It is pulled down to
        ' "Bis" only when "Bis" is positive, then capped at the page count. With 10 pages, Von
        ' "12" and Bis empty: Val("") is 0, so the "Bis" test is skipped and 12 > 10 gives "10".
        If txt.Name.Contains("Von") Then
            If sTxt.Length = 0 Then
                sTxt = "1"
            ElseIf Not IsNumeric(sTxt) Then
                sTxt = "1"
            ElseIf Val(sTxt) = 0 Then
                sTxt = "1"
            ElseIf Val(sTxt) > Val(txtDruckbereichBis.Text) And Val(txtDruckbereichBis.Text) > 0 Then
                sTxt = txtDruckbereichBis.Text
            ElseIf Val(sTxt) > miAnzahlSeiten Then
                sTxt = miAnzahlSeiten.ToString
            Else
                sTxt = Nothing
            End If
        Else
            ' An empty "Bis" is allowed and left alone. Non-numeric text is cleared, a value below
            ' "Von" is raised to it (Bis "3" with Von "5" becomes "5") and a value above the page
            ' count is capped.
            If sTxt.Length > 0 Then
                If Not IsNumeric(sTxt) Then
                    sTxt = String.Empty
                ElseIf Val(sTxt) < Val(txtDruckbereichVon.Text) Then
                    sTxt = txtDruckbereichVon.Text
                ElseIf Val(sTxt) > miAnzahlSeiten Then
                    sTxt = miAnzahlSeiten.ToString
                Else
                    sTxt = Nothing
                End If
            Else
                sTxt = Nothing
            End If
        End If
        If sTxt IsNot Nothing Then txt.Text = sTxt
    End Sub

    ''' <summary>
    ''' Stores the raw text of the original, free-copy, draft and L-copy counts. Val turns empty or
    ''' non-numeric text into 0, which disables the imprint combo for free copies or L-copies.
    ''' </summary>
    Private Sub SomeTextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtAnzahlOriginal.TextChanged, txtAnzahlAbschriftFrei.TextChanged, txtAnzahlEntwurf.TextChanged, _
        txtAnzahlLAbschrift.TextChanged
        If oXPTrace.RADebugFlag() Then oXPTrace.Monitor("SomeTextChanged")
        Dim txt As TextBox = DirectCast(sender, TextBox)
        Dim enSW As DSchemawerte
        Dim sTxt As String = txt.Name
        If sTxt.Contains("Original") Then
            enSW = DSchemawerte.Original_Anzahl
        ElseIf sTxt.Contains("Frei") Then
            enSW = DSchemawerte.FreieA_Anzahl
            Me.cmbAufdruckAbschrift.Enabled = (Val(txt.Text) > 0)
        ElseIf sTxt.Contains("Entwurf") Then
            enSW = DSchemawerte.Entwurf_Anzahl
        ElseIf sTxt.Contains("LAb") Then
            enSW = DSchemawerte.LA_Anzahl
            Me.cmbAufdruckLAbschrift.Enabled = (Val(txt.Text) > 0)
        ElseIf txt.Name.Contains("Von") Then
            enSW = DSchemawerte.Seiten_Von
        Else
            enSW = DSchemawerte.Seiten_Bis
        End If
        If ChangePossible("SomeTextChanged") Then
            If oXPTrace.RADebugFlag() Then oXPTrace.Monitor("SomeTextChanged", "SetValue", enSW.ToString)
            If oDruckschemen.SchemaAktiv.SetValue(enSW, txt.Text) Then
                If oXPTrace.RADebugFlag() Then oXPTrace.Monitor("SomeTextChanged", "SetValue", "Result True")
                Me.btnDruckschemaSpeichern.Enabled = Me.oDruckschemen.SchemaAktiv.Changed()
            End If
        End If
    End Sub
    ''' <summary>
    ''' Count of certified copies. While automatic delivery to the lawyers is on, the count may not
    ''' drop below the number of selected lawyers: going lower turns delivery off.
    ''' </summary>
    Private Sub txtAnzahlBeglaubigteAbschrift_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtAnzahlBeglaubigteAbschrift.TextChanged
        If oXPTrace.RADebugFlag() Then oXPTrace.Monitor("SomeTextChanged3")
        Dim sTxt = txtAnzahlBeglaubigteAbschrift.Text
        'TP 13296
        If chkAutoZustell.Checked Then
            Dim iZAnz As Integer = Me.AnzahlAnwaelteAusgewaehlt()
            'TP 9982 Reduzieren bei chkZusteller unzulässig
            If Val(sTxt) < iZAnz Then
                ' The lowered count is saved before unchecking because
                ' chkAutoZustell_CheckedChanged restores miAnzahlBeglOld. With 3 lawyers and "2"
                ' typed, "2" is written back; clearing the box gives Val 0, so the handler clears
                ' the box instead.
                miAnzahlBeglOld = CInt(Val(sTxt))
                chkAutoZustell.Checked = False
            End If
        End If

        ' Runs after any change to the delivery box, so the schema receives the count as typed,
        ' including empty text.
        If ChangePossible("SomeTextChanged3") Then
            If oXPTrace.RADebugFlag() Then oXPTrace.Monitor("SomeTextChanged3", "SetValue", sTxt)
            If oDruckschemen.SchemaAktiv.SetValue(DSchemawerte.Beglaubigt_Anzahl, sTxt) Then
                If oXPTrace.RADebugFlag() Then oXPTrace.Monitor("SomeTextChanged3", "SetValue", "Result True")
                btnDruckschemaSpeichern.Enabled = oDruckschemen.SchemaAktiv.Changed()
            End If
        End If
    End Sub

    ''' <summary>
    ''' A copy count of zero or empty (Val gives 0) unchecks chkKBdruck, so that option cannot stay
    ''' on without copies.
    ''' </summary>
    Private Sub txtAnzahlAbschrift_TextChanged(sender As Object, e As EventArgs) Handles txtAnzahlAbschrift.TextChanged
        If oXPTrace.RADebugFlag() Then oXPTrace.Monitor("SomeTextChanged2")
        Dim sTxt = txtAnzahlAbschrift.Text
        'TP 13302
        If Me.chkKBdruck.Checked AndAlso Val(sTxt) = 0 Then
            chkKBdruck.Checked = False
        End If
        If ChangePossible("SomeTextChanged2") Then
            If oXPTrace.RADebugFlag() Then oXPTrace.Monitor("SomeTextChanged2", "SetValue", sTxt)
            If oDruckschemen.SchemaAktiv.SetValue(DSchemawerte.Abschrift_Anzahl, sTxt) Then
                If oXPTrace.RADebugFlag() Then oXPTrace.Monitor("SomeTextChanged2", "SetValue", "Result True")
                Me.btnDruckschemaSpeichern.Enabled = Me.oDruckschemen.SchemaAktiv.Changed()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Fax only: clears the extra-fax option, saves the current original count and locks the count
    ''' at "1". Unchecking unlocks it and restores the saved count only when one was saved (not -1),
    ''' then resets the sentinel.
    ''' </summary>
    Private Sub chkOperFax_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkOperFax.CheckedChanged
        'TP 13247
        If Me.chkOperFax.Checked Then
            Me.chkFaxZusaetzlich.Checked = False
            txtAnzahlOriginal.Enabled = False
            miAnzahlOrigOld = CInt(Val(txtAnzahlOriginal.Text))
            ' Setting the text raises SomeTextChanged, so Original_Anzahl is stored as "1"
            ' alongside Fax_Nur.
            txtAnzahlOriginal.Text = "1"
        Else
            txtAnzahlOriginal.Enabled = True
            If miAnzahlOrigOld <> -1 Then
                txtAnzahlOriginal.Text = miAnzahlOrigOld.ToString
                miAnzahlOrigOld = -1
            End If
        End If
        If ChangePossible("chkOperFax") Then
            If oXPTrace.RADebugFlag() Then oXPTrace.Monitor("chkOperFax", "SetValue", chkOperFax.Checked.ToString)
            If oDruckschemen.SchemaAktiv.SetValue(DSchemawerte.Fax_Nur, chkOperFax.Checked) Then
                If oXPTrace.RADebugFlag() Then oXPTrace.Monitor("chkOperFax", "SetValue", "Result True")
                btnDruckschemaSpeichern.Enabled = oDruckschemen.SchemaAktiv.Changed()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Extra fax and fax only exclude each other through these two handlers; the extra-fax option
    ''' also relabels the original imprint checkbox.
    ''' </summary>
    Private Sub chkFaxZusaetzlich_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkFaxZusaetzlich.CheckedChanged
        'TP 13247
        If Me.chkFaxZusaetzlich.Checked Then
            Me.chkAufdruckOriginal.Text = " ""Original - vorab per Fax"""
            Me.chkOperFax.Checked = False
        Else
            Me.chkAufdruckOriginal.Text = " ""Original"""
        End If
        If ChangePossible("chkFaxZusaetzlich") Then
            If oXPTrace.RADebugFlag() Then oXPTrace.Monitor("chkFaxZusaetzlich", "SetValue", chkFaxZusaetzlich.Checked.ToString)
            If oDruckschemen.SchemaAktiv.SetValue(DSchemawerte.Fax_zusaetzlich, chkFaxZusaetzlich.Checked) Then
                If oXPTrace.RADebugFlag() Then oXPTrace.Monitor("chkFaxZusaetzlich", "SetValue", "Result True")
                btnDruckschemaSpeichern.Enabled = oDruckschemen.SchemaAktiv.Changed()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Fires only when an existing list entry is chosen; the stored value is the entry's text.
    ''' </summary>
    Private Sub cmbAufdruckAbschrift_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbAufdruckAbschrift.SelectedIndexChanged
        If oXPTrace.RADebugFlag() Then oXPTrace.Monitor("cmbAufdruckAbschrift", "SelIndxChngd " & Me.cmbAufdruckAbschrift.SelectedIndex.ToString)
        If ChangePossible("cmbAufdruckAbschrift") Then
            If oXPTrace.RADebugFlag() Then oXPTrace.Monitor("cmbAufdruckAbschrift", "SetValue", cmbAufdruckAbschrift.Text)
            If oDruckschemen.SchemaAktiv.SetValue(DSchemawerte.FreieA_Aufdruck, cmbAufdruckAbschrift.Text) Then
                If oXPTrace.RADebugFlag() Then oXPTrace.Monitor("cmbAufdruckAbschrift", "SetValue", "Result True")
                Me.btnDruckschemaSpeichern.Enabled = Me.oDruckschemen.SchemaAktiv.Changed()
            End If
        End If
    End Sub

    Private Sub cmbAufdruckLAbschrift_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbAufdruckLAbschrift.SelectedIndexChanged
        If oXPTrace.RADebugFlag() Then oXPTrace.Monitor("cmbAufdruckLAbschrift", "SelIndxChngd " & Me.cmbAufdruckLAbschrift.SelectedIndex.ToString)
        If ChangePossible("cmbAufdruckLAbschrift") Then
            If oXPTrace.RADebugFlag() Then oXPTrace.Monitor("cmbAufdruckLAbschrift", "SetValue", cmbAufdruckLAbschrift.Text)
            If oDruckschemen.SchemaAktiv.SetValue(DSchemawerte.LA_Aufdruck, cmbAufdruckLAbschrift.Text) Then
                If oXPTrace.RADebugFlag() Then oXPTrace.Monitor("cmbAufdruckLAbschrift", "SetValue", "Result True")
                Me.btnDruckschemaSpeichern.Enabled = Me.oDruckschemen.SchemaAktiv.Changed()
            End If
        End If
    End Sub

    Private Sub cmbAufdruckLAbschrift_Validated(sender As Object, e As EventArgs) Handles cmbAufdruckLAbschrift.Validated
        'Änderungen bei editierbarer Combobox geben dort KEIN Signal:
        'also: #selected_Item und Item vorhanden = SelectedIndexchanged
        'also : #selected_Item (=-1) und Item nicht vorhanden = Validated 
        If oXPTrace.RADebugFlag() Then oXPTrace.Monitor("cmbAufdruckLAbschrift", "Validated")
        ' An index of -1 means free text that is not in the list. A selected entry was already
        ' stored by SelectedIndexChanged, so it is not written twice.
        If Me.cmbAufdruckLAbschrift.SelectedIndex = -1 Then
            If ChangePossible("cmbAufdruckLAbschrift2") Then
                If oXPTrace.RADebugFlag() Then oXPTrace.Monitor("cmbAufdruckLAbschrift2", "SetValue", cmbAufdruckLAbschrift.Text)
                If oDruckschemen.SchemaAktiv.SetValue(DSchemawerte.LA_Aufdruck, cmbAufdruckLAbschrift.Text) Then
                    If oXPTrace.RADebugFlag() Then oXPTrace.Monitor("cmbAufdruckLAbschrift2", "SetValue", "Result True")
                    Me.btnDruckschemaSpeichern.Enabled = Me.oDruckschemen.SchemaAktiv.Changed()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Saving to a folder and saving a print file exclude each other. Clearing the other box raises
    ''' its handler, which stores False for its key.
    ''' </summary>
    Private Sub chkSaveOrdner_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkSaveOrdner.CheckedChanged
        If chkSaveOrdner.Checked AndAlso chkSaveDruckdatei.Checked Then chkSaveDruckdatei.Checked = False
        If ChangePossible("chkSaveOrdner_CheckChngd") Then
            If oDruckschemen.SchemaAktiv.SetValue(DSchemawerte.Speichern_Text, chkSaveOrdner.Checked) Then
                If oXPTrace.RADebugFlag() Then oXPTrace.Monitor("chkSaveOrdner_CheckChngd", "SetValue", "Result True")
                btnDruckschemaSpeichern.Enabled = oDruckschemen.SchemaAktiv.Changed()
            End If
        End If
    End Sub

    Private Sub chkSaveDruckdatei_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkSaveDruckdatei.CheckedChanged
        If chkSaveDruckdatei.Checked AndAlso chkSaveOrdner.Checked Then chkSaveOrdner.Checked = False
        If ChangePossible("chkSaveDruckdatei_CheckChngd") Then
            If oDruckschemen.SchemaAktiv.SetValue(DSchemawerte.Speichern_Druckdatei, chkSaveDruckdatei.Checked) Then
                If oXPTrace.RADebugFlag() Then oXPTrace.Monitor("chkSaveDruckdatei_CheckChngd", "SetValue", "Result True")
                btnDruckschemaSpeichern.Enabled = oDruckschemen.SchemaAktiv.Changed()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Stores the e-file save option, with no coupling to the other save targets.
    ''' </summary>
    Private Sub chkSaveEAkte_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkSaveEAkte.CheckedChanged
        If ChangePossible("chkSaveEAkte_CheckChngd") Then
            If oDruckschemen.SchemaAktiv.SetValue(DSchemawerte.Speichern_EAkte, chkSaveEAkte.Checked) Then
                If oXPTrace.RADebugFlag() Then oXPTrace.Monitor("chkSaveEAkte_CheckChngd", "SetValue", "Result True")
                btnDruckschemaSpeichern.Enabled = oDruckschemen.SchemaAktiv.Changed()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Number of lawyers delivery is aimed at. With exactly one lawyer it is 1 without reading the
    ''' combo, which is disabled in that case. Otherwise it is the number of items selected in
    ''' XPComboAZ, which may be 0.
    ''' </summary>
    Private Function AnzahlAnwaelteAusgewaehlt() As Integer
        If oZusatzschreiben.AnwaelteAnzahl = 1 Then
            Return 1
        Else
            Return XPComboAZ.GetSelectedItems.Count
        End If
    End Function

    Private Sub chkAutoZustell_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkAutoZustell.CheckedChanged
        'zeigt an, dass Zustellung an beteiligte Rechtsanwälte gewünscht wird
        Dim iZAnz As Integer
        ' Before the count is raised, its current value is remembered so that unchecking can
        ' restore it. Example: count 1 with 3 lawyers selected writes "3" and keeps 1. The
        ' checkbox is already checked when the text changes, and since 3 is not below 3 the text
        ' handler does not turn delivery off again.
        If chkAutoZustell.Checked Then
            miAnzahlBeglOld = CInt(Val(txtAnzahlBeglaubigteAbschrift.Text))
            iZAnz = Me.AnzahlAnwaelteAusgewaehlt()
            If oXPTrace.RADebugFlag() Then oXPTrace.Monitor("chkAutoZustell_ChckdChngd", "AnzahlAnwaelteAusgewaehlt", iZAnz.ToString)
            'TP 9982 sonst bei chkZusteller reduzieren unzulässig
            If miAnzahlBeglOld < iZAnz Then
                txtAnzahlBeglaubigteAbschrift.Text = iZAnz.ToString
            Else
                If oXPTrace.RADebugFlag() Then oXPTrace.Monitor("chkAutoZustell_ChckdChngd", "Anzahl begl.A", miAnzahlBeglOld.ToString)
            End If
            ' The delivery options become usable; the receipt checkbox is enabled only when the
            ' additional letter asks for an acknowledgement of receipt up front.
            optZA1.Enabled = True : optZA2.Enabled = True
            XPComboAZ.Enabled = (oZusatzschreiben.AnwaelteAnzahl > 1)
            TextBox1.Enabled = True
            chkEB.Enabled = oZusatzschreiben.EmpfangsbekenntnisPreChecked
        Else
            ' A remembered count above zero is written back; 0 or the -1 sentinel empties the box.
            ' Either way the text handler stores the restored value.
            If miAnzahlBeglOld > 0 Then
                txtAnzahlBeglaubigteAbschrift.Text = miAnzahlBeglOld.ToString
            Else
                txtAnzahlBeglaubigteAbschrift.Clear()
            End If
            miAnzahlBeglOld = -1
            optZA1.Enabled = False : optZA2.Enabled = False
            XPComboAZ.Enabled = False
            Me.TextBox1.Enabled = False
            chkEB.Enabled = False
        End If
    End Sub

    Private Sub radDruckenSeitenbereich_CheckedChanged(sender As Object, e As EventArgs)
    End Sub

    ''' <summary>
    ''' Electronic letter and signature folder exclude each other; neither handler writes to the
    ''' schema.
    ''' </summary>
    Private Sub chkEBrief_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkEBrief.CheckedChanged
        If Me.chkEBrief.Checked Then chkSignaturmappe.Checked = False
    End Sub

    Private Sub chkSignaturmappe_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkSignaturmappe.CheckedChanged
        If Me.chkSignaturmappe.Checked Then chkEBrief.Checked = False
    End Sub

    ''' <summary>
    ''' Disabling the combined original duplex box unchecks and disables both tray boxes. Their
    ''' CheckedChanged handlers then set the combined box to False and, outside bInit, store False;
    ''' enabling it again does not restore earlier checks.
    ''' </summary>
    Private Sub chkOriginalDuplex_EnabledChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkOriginalDuplex.EnabledChanged
        Dim bEn As Boolean = chkOriginalDuplex.Enabled
        If Not bEn Then chkOriginalDuplexF.Checked = False : chkOriginalDuplexS1.Checked = False
        chkOriginalDuplexS1.Enabled = bEn
        chkOriginalDuplexF.Enabled = bEn
    End Sub

    ''' <summary>
    ''' Same coupling for the copy duplex boxes: disabling clears and locks both tray boxes, and
    ''' enabling only unlocks them.
    ''' </summary>
    Private Sub chkAbschriftDuplex_EnabledChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkAbschriftDuplex.EnabledChanged
        Dim bEn As Boolean = chkAbschriftDuplex.Enabled
        If Not bEn Then chkAbschriftDuplexF.Checked = False : chkAbschriftDuplexS1.Checked = False
        chkAbschriftDuplexS1.Enabled = bEn
        chkAbschriftDuplexF.Enabled = bEn
    End Sub

    ''' <summary>
    ''' Same coupling for the L-copy duplex boxes; unchecking both tray boxes cascades through
    ''' DuplexSchacht_CheckedChanged into the combined box and the schema.
    ''' </summary>
    Private Sub chkLAbschriftDuplex_EnabledChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkLAbschriftDuplex.EnabledChanged
        Dim bEn As Boolean = chkLAbschriftDuplex.Enabled
        If Not bEn Then chkLAbschriftDuplexF.Checked = False : chkLAbschriftDuplexS1.Checked = False
        chkLAbschriftDuplexS1.Enabled = bEn
        chkLAbschriftDuplexF.Enabled = bEn
    End Sub

#End Region
End Class
