' Handles the option controls of a print dialog and keeps them in step with the active print
' schema (oDruckschemen.SchemaAktiv). Most handlers first settle dependent controls, such as pairs
' that exclude each other or duplex sub-options that follow their parent, and then, if
' ChangePossible accepts the handler's key, write the new value with SetValue. After a successful
' write, the schema-save button is enabled from the schema's Changed flag. The auto-delivery and
' short-letter checkboxes raise a copy count when checked and keep the previous count in
' miAnzahlBeglOld or miAnzahlAbschriftOld, with -1 meaning nothing is stored, so that unchecking
' can restore it.
Imports talrevik.central.user.interface.components
Imports talrevik.centrel.global
Imports talrevik.business.stammdaten.ui
Imports talrevik.business.stammdaten
Imports talrevik.central.global.definitions
Imports galvolin.common.runtime
Imports galvolin.tvp.printword

Imports TXTextControl

Partial Public Class frmDrucken5
    Inherits System.Windows.Forms.Form

#Region "Declarations"

    'Member für Zwischenspeicherung im Abhängigkeit des Aufrufs von Autozustell

    Public Delegate Sub OnCenterDialogEventHandler(ByVal sender As Object, ByVal e As CenterFormEventArgs)

    ''' <summary>
    ''' The values are distinct powers of two, so they can be combined bitwise; for example, EAkte
    ''' Or Text gives 5.
    ''' </summary>
    Friend Enum SaveOptions As Integer
        none = 0
        EAkte = 1
        Druckdatei = 2
        Text = 4
    End Enum

    Public Enum TV_PrintMode As Short
        TV_PrintMode_Standard = 0
        TV_PrintMode_SelvoLio = 1
    End Enum

#End Region '"Declarations"

#Region "Events CheckedChanged"

#Region "Globale Ausgabeoptionen: speichern / anwaltlicher Einbettung / Autozustellung / Kopierbrief"

    Private Sub cmbAufdruckLAbschrift_SelectedIndexChanged _
        (ByVal sender As Object, ByVal e As System.EventArgs) _
    Handles cmbAufdruckLAbschrift.SelectedIndexChanged
        If oXPTrace.RADebugFlag Then oXPTrace.Monitor("cmbAufdruckLAbschrift", _
                       "SelIndxChngd " & cmbAufdruckLAbschrift.SelectedIndex.ToString)
        ' The schema is written only when ChangePossible accepts this key, and the save button
        ' changes only when SetValue returns True.
        If ChangePossible("cmbAufdruckLAbschrift") Then
            If oXPTrace.RADebugFlag Then oXPTrace.Monitor("cmbAufdruckLAbschrift", "SetValue", cmbAufdruckLAbschrift.Text)
            If oDruckschemen.SchemaAktiv.SetValue(DSchemawerte.LA_Aufdruck, cmbAufdruckLAbschrift.Text) Then
                If oXPTrace.RADebugFlag Then oXPTrace.Monitor("cmbAufdruckLAbschrift", "SetValue", "Result True")
                btnDruckschemaSpeichern.Enabled = oDruckschemen.SchemaAktiv.Changed
            End If
        End If
    End Sub

    Private Sub cmbAufdruckLAbschrift_Validated(ByVal sender As Object, ByVal e As System.EventArgs) _
        Handles cmbAufdruckLAbschrift.Validated
        If oXPTrace.RADebugFlag Then oXPTrace.Monitor("cmbAufdruckLAbschrift", "Validated")

        ' Handles text typed into the box that matches no list entry (SelectedIndex -1). When the
        ' control validates, that text is stored as the same LA_Aufdruck value, using its own
        ' ChangePossible key.
        If cmbAufdruckLAbschrift.SelectedIndex = -1 AndAlso ChangePossible("cmbAufdruckLAbschrift2") Then
            If oXPTrace.RADebugFlag Then oXPTrace.Monitor("cmbAufdruckLAbschrift2", "SetValue", cmbAufdruckLAbschrift.Text)
            If oDruckschemen.SchemaAktiv.SetValue(DSchemawerte.LA_Aufdruck, cmbAufdruckLAbschrift.Text) Then
                If oXPTrace.RADebugFlag Then oXPTrace.Monitor("cmbAufdruckLAbschrift2", "SetValue", "Result True")
                btnDruckschemaSpeichern.Enabled = oDruckschemen.SchemaAktiv.Changed
            End If
        End If
    End Sub

    Private Sub chkSaveOrdner_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) _
       Handles chkSaveOrdner.CheckedChanged
        ' The folder and print-file save options exclude each other. Clearing the other box raises
        ' its CheckedChanged handler, which in turn writes False for its own schema value.
        If chkSaveOrdner.Checked AndAlso chkSaveDruckdatei.Checked Then
            chkSaveDruckdatei.Checked = False
        End If
        If ChangePossible("chkSaveOrdner_CheckChngd") Then
            If oDruckschemen.SchemaAktiv.SetValue(DSchemawerte.Speichern_Text, chkSaveOrdner.Checked) Then
                If oXPTrace.RADebugFlag Then oXPTrace.Monitor("chkSaveOrdner_CheckChngd", "SetValue", "Result True")
                btnDruckschemaSpeichern.Enabled = oDruckschemen.SchemaAktiv.Changed
            End If
        End If
    End Sub

    Private Sub chkSaveDruckdatei_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) _
    Handles chkSaveDruckdatei.CheckedChanged
        ' This is the mirror of chkSaveOrdner. Clearing chkSaveOrdner here runs its handler, which
        ' writes Speichern_Text as False.
        If chkSaveDruckdatei.Checked AndAlso chkSaveOrdner.Checked Then
            chkSaveOrdner.Checked = False
        End If
        If ChangePossible("chkSaveDruckdatei_CheckChngd") Then
            If oDruckschemen.SchemaAktiv.SetValue(DSchemawerte.Speichern_Druckdatei, chkSaveDruckdatei.Checked) Then
                If oXPTrace.RADebugFlag Then oXPTrace.Monitor("chkSaveDruckdatei_CheckChngd", "SetValue", "Result True")
                btnDruckschemaSpeichern.Enabled = oDruckschemen.SchemaAktiv.Changed
            End If
        End If
    End Sub

    Private Sub chkSaveEAkte_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) _
        Handles chkSaveEAkte.CheckedChanged
        If ChangePossible("chkSaveEAkte_CheckChngd") Then
            If oDruckschemen.SchemaAktiv.SetValue(DSchemawerte.Speichern_EAkte, chkSaveEAkte.Checked) Then
                If oXPTrace.RADebugFlag Then oXPTrace.Monitor("chkSaveEAkte_CheckChngd", "SetValue", "Result True")
                btnDruckschemaSpeichern.Enabled = oDruckschemen.SchemaAktiv.Changed
            End If
        End If
    End Sub

    ''' <summary>
    ''' With exactly one lawyer, the function returns 1 without reading the combo, which stays
    ''' disabled in that case (see chkAutoZustell). Otherwise it counts the items ticked in
    ''' XPComboAZ.
    ''' </summary>
    Private Function AnzahlAnwaelteAusgewaehlt() As Integer
        If oZusatzschreiben.AnwaelteAnzahl = 1 Then
            Return 1
        Else
            Return XPComboAZ.GetSelectedItems.Count
        End If
    End Function

    Private Sub chkAutoZustell_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) _
        Handles chkAutoZustell.CheckedChanged
        If chkAutoZustell.Checked Then
            ' Stores the current certified-copy count so that unchecking can restore it. Val of an
            ' empty text gives 0.
            miAnzahlBeglOld = CInt(Val(txtAnzahlBeglaubigteAbschrift.Text))

            Dim iAnzahlAw As Integer = AnzahlAnwaelteAusgewaehlt()
            If oXPTrace.RADebugFlag Then oXPTrace.Monitor("chkAutoZustell_ChckdChngd", "AnzahlAnwaelteAusgewaehlt", iAnzahlAw.ToString)
            ' The count is only raised, never lowered. For example, text "1" with 3 lawyers
            ' selected becomes "3", while text "5" stays "5".
            If miAnzahlBeglOld < iAnzahlAw Then
                txtAnzahlBeglaubigteAbschrift.Text = iAnzahlAw.ToString
            Else
                If oXPTrace.RADebugFlag Then oXPTrace.Monitor("chkAutoZustell_ChckdChngd", "Anzahl begl.A", miAnzahlBeglOld.ToString)
            End If

            optZA1.Enabled = True
            optZA2.Enabled = True
            XPComboAZ.Enabled = oZusatzschreiben.AnwaelteAnzahl > 1
            TextBox1.Enabled = True
            chkEB.Enabled = oZusatzschreiben.EmpfangsbekenntnisPreChecked

        Else
            ' Restores the stored count, for example "1" after the raise to "3" above. A stored 0
            ' (the field was empty) clears the field instead, and -1 marks that nothing is stored.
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

    Private Sub radDruckenSeitenbereich_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs)

    End Sub

    Private Sub ShowChange(c As Object)
        Dim notified As Boolean

        ' c is typed Object, so Name and Checked are resolved at run time on whatever control is
        ' passed in.
        If oXPTrace.RADebugFlag AndAlso ChangePossible("RadChenged") Then
            oXPTrace.Monitor("Rad", c.Name, c.Checked.ToString, "time", Date.Now.ToLongTimeString)
        End If
    End Sub

    Private Sub chkEBrief_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) _
        Handles chkEBrief.CheckedChanged
        ' E-letter and signature folder exclude each other. Only the checking side acts, so
        ' clearing the other box does not bounce back here.
        If chkEBrief.Checked Then
            'Setzen der Druckeinstellungen
            chkSignaturmappe.Checked = False
        End If
    End Sub

    Private Sub chkSignaturmappe_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) _
        Handles chkSignaturmappe.CheckedChanged
        If chkSignaturmappe.Checked Then
            'Setzen der Druckeinstellungen
            chkEBrief.Checked = False
        End If
    End Sub

    Private Sub chkOriginalDuplex_EnabledChanged(ByVal sender As Object, ByVal e As System.EventArgs) _
        Handles chkOriginalDuplex.EnabledChanged
        ' When the main duplex option is disabled, its sub-options are unchecked before being
        ' disabled, so no hidden checked state remains. When it is re-enabled, they become usable
        ' again but stay unchecked.
        Dim bEnableDupleCheckboxes As Boolean = chkOriginalDuplex.Enabled
        If Not bEnableDupleCheckboxes Then
            chkOriginalDuplexF.Checked = False
            chkOriginalDuplexS1.Checked = False
        End If
        chkOriginalDuplexS1.Enabled = bEnableDupleCheckboxes
        chkOriginalDuplexF.Enabled = bEnableDupleCheckboxes
    End Sub

    Private Sub chkAbschriftDuplex_EnabledChanged(ByVal sender As Object, ByVal e As System.EventArgs) _
        Handles chkAbschriftDuplex.EnabledChanged

        ' Same cascade as for the original, applied to the copy's duplex sub-options.
        Dim bEnableDupleCheckboxes As Boolean = chkAbschriftDuplex.Enabled
        If Not bEnableDupleCheckboxes Then
            chkAbschriftDuplexF.Checked = False
            chkAbschriftDuplexS1.Checked = False
        End If
        chkAbschriftDuplexS1.Enabled = bEnableDupleCheckboxes
        chkAbschriftDuplexF.Enabled = bEnableDupleCheckboxes

    End Sub

    Private Sub chkLAbschriftDuplex_EnabledChanged(ByVal sender As Object, ByVal e As System.EventArgs) _
        Handles chkLAbschriftDuplex.EnabledChanged

        ' Same cascade as for the original, applied to the LAbschrift duplex sub-options.
        Dim bEnableDupleCheckboxes As Boolean = chkLAbschriftDuplex.Enabled
        If Not bEnableDupleCheckboxes Then
            chkLAbschriftDuplexF.Checked = False
            chkLAbschriftDuplexS1.Checked = False
        End If
        chkLAbschriftDuplexS1.Enabled = bEnableDupleCheckboxes
        chkLAbschriftDuplexF.Enabled = bEnableDupleCheckboxes

    End Sub

#End Region '"Globale Ausgabeoptionen: speichern / anwaltlicher Einbettung / Autozustellung / Kopierbrief"

    Private Sub chkKBdruck_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) _
        Handles chkKBdruck.CheckedChanged
        If chkKBdruck.Checked Then 'Kurzbrief gewünscht
            ' Raises the copy count to at least the number of clients. For example, text "2" with
            ' MandantenAnzahl 4 becomes "4", and the original 2 is stored so unchecking can put
            ' "2" back.
            Dim iAnzahlAbschrift As Integer = CInt(Val(txtAnzahlAbschrift.Text))
            If iAnzahlAbschrift < oZusatzschreiben.MandantenAnzahl Then
                txtAnzahlAbschrift.Text = oZusatzschreiben.MandantenAnzahl.ToString
            End If

            miAnzahlAbschriftOld = iAnzahlAbschrift
        Else 'vorher gewünscht dann oriAnzahlAbschr restituieren
            ' A stored 0 (the field was empty) clears the field rather than writing "0". The store
            ' is then reset to -1.
            If miAnzahlAbschriftOld > 0 Then
                txtAnzahlAbschrift.Text = miAnzahlAbschriftOld.ToString
            Else
                txtAnzahlAbschrift.Clear()
            End If
            miAnzahlAbschriftOld = -1
        End If

        ' The schema is updated after the copy count, so the count adjustment happens even when
        ' ChangePossible rejects this key.
        If ChangePossible("chkKBdruck_CheckChngd") Then
            If oDruckschemen.SchemaAktiv.SetValue(DSchemawerte.Mandant_Kurzbrief, chkKBdruck.Checked) Then
                If oXPTrace.RADebugFlag Then oXPTrace.Monitor("chkKBdruck_CheckChngd", "SetValue", "Result True")
                btnDruckschemaSpeichern.Enabled = oDruckschemen.SchemaAktiv.Changed
            End If
        End If

    End Sub

    Private Sub XPComboAZ_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) _
        Handles XPComboAZ.SelectedIndexChanged

        Dim value As Integer
        value = XPComboAZ.GetSelectedItems.Count

        ' With no lawyer ticked, the item at index 1 is marked selected and the caption shows 1,
        ' but the certified-copy count text is left unchanged. Otherwise the count follows the
        ' selection; for example, two ticked items give "2" and "Auswahl: 2".
        If value = 0 Then
            DirectCast(XPComboAZ.Items(1), galvolin.ui.CboItem).ItemSelected = 1
            value = 1
        Else
            txtAnzahlBeglaubigteAbschrift.Text = value.ToString
        End If

        XPComboAZ.Text = "Auswahl: " & value.ToString
    End Sub

    Private Sub TabControl1_DrawItem(sender As Object, e As Windows.Forms.DrawItemEventArgs)

        ' how big is the area at the right of the tabs?
        Dim sobrang As New SolidBrush(Color.Red)
        ' The strip starts at the right edge of the last tab header and is as tall as that header
        ' plus one pixel. For example, a last tab ending at 300 with TabControl1.Right at 500
        ' gives a strip 200 wide.
        Dim tabRect As Rectangle = TabControl1.GetTabRect(TabControl1.TabPages.Count - 1)

        ' create an appropriate rectangle, where to draw the border
        Dim rectBorder As Rectangle = New Rectangle
        rectBorder.Location = New Point(tabRect.Right, 0)
        rectBorder.Size = New Size((TabControl1.Right - rectBorder.Left), tabRect.Height + 1)

        ' Draw background
        e.Graphics.FillRectangle(sobrang, rectBorder)
    End Sub

#End Region '"Events CheckedChanged"

    Private Sub CmbDKSWeg5_Load(sender As Object, e As EventArgs) Handles CmbDKSWeg5.Load

    End Sub
End Class
