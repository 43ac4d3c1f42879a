' Event handlers of the print dialog that keep its printer, tray, duplex, copy-count, imprint and
' fax controls consistent and write user changes into the active print scheme,
' oDruckschemen.SchemaAktiv. A typical handler first adjusts dependent controls, then asks
' ChangePossible whether the scheme may be updated, and only then calls SetValue with the matching
' DSchemawerte key; when SetValue returns True, the save-scheme button follows the scheme's
' Changed flag. There are three parallel control groups (Original, Abschrift, LAbschrift), and
' shared handlers find the sender's group by its exact control name or by substrings of it. The
' form-level flags bInit and bSetDuplex keep the duplex handlers idle during initialisation and
' stop them re-propagating when one duplex checkbox sets another.
Option Strict Off
Option Explicit On

Imports Selvolio.Windows
Imports System.Drawing.Printing
Imports galvolin.common.dokument
Imports galvolin.common
Imports galvolin.common.out
Imports galvolin.common.out.Printer
Imports galvolin.common.out.Printer.Printer
Imports galvolin.common.dokument.OfficeHelper
Imports galvolin.common.tools
Imports galvolin.common.types
Imports galvolin.common.xplatform
Imports galvolin.common.xplatform.Forms
Imports galvolin.common.xplatform.UserControls
Imports galvolin.common.xplatform.replacer
Imports galvolin.Legacy.Interfaces
Imports galvolin.tvp.printword
Imports galvolin.ui


Partial Public Class frmDrucken5
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Runs when either LAbschrift tray combo is left. Whole-set duplex is switched off once the
    ''' first-page and following-page trays differ. Clearing the checkbox raises
    ''' Duplex_CheckedChanged, which stores the new value in the scheme.
    ''' </summary>
    Private Sub SchachtLAbschrift_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles cmbSchachtS1LAbschrift.Validating, cmbSchachtFolgeLAbschrift.Validating
        If cmbSchachtS1LAbschrift.Text <> cmbSchachtFolgeLAbschrift.Text And chkLAbschriftDuplex.Checked Then
            chkLAbschriftDuplex.Checked = False
        End If
    End Sub
    ''' <summary>
    ''' Refills both Original tray combos from the chosen printer's trays and sets duplex
    ''' availability from the printer. Only after that does it record the printer name in the
    ''' scheme.
    ''' </summary>
    Private Sub cmbDruckerOriginal_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cmbDruckerOriginal.SelectedIndexChanged
        ' With no selection, the default printer index is set instead. That assignment raises this
        ' event again, so the refill runs in the nested call, and this call exits.
        If (cmbDruckerOriginal.SelectedIndex = -1) Then
            cmbDruckerOriginal.SelectedIndex = oDruckerInfo.DefaultPrinterIndex
            Exit Sub
        End If

        ' Both combos get the same tray list in the same order, so index 0 is the same tray in
        ' each.
        Dim oSchachtListe As List(Of P_Schacht) = oDruckerInfo.GetAvailableTraysEx(cmbDruckerOriginal.Text)
        With cmbSchachtS1Original
            .SuspendLayout()
            .Items.Clear()
            For Each oSchacht As P_Schacht In oSchachtListe
                .Items.Add(oSchacht.Schachtname)
            Next
            ' This assignment raises cmbSchachtOriginal_SelectedIndexChanged before the Folge list
            ' is refilled, so that call compares against the old Folge text. The assignment on the
            ' Folge combo below runs the handler again with both lists current.
            .SelectedIndex = 0
        End With

        With cmbSchachtFolgeOriginal
            .SuspendLayout()
            .Items.Clear()
            For Each oSchacht As P_Schacht In oSchachtListe
                .Items.Add(oSchacht.Schachtname)
            Next
            .SelectedIndex = 0
            .ResumeLayout()
        End With

        ' Resumed only after both lists are filled, matching the SuspendLayout above.
        cmbSchachtS1Original.ResumeLayout()

        ' Set from the printer's capability before the ChangePossible check, so the control
        ' reflects the printer even when the scheme is not written.
        chkOriginalDuplex.Enabled = oDruckerInfo.IsDuplex(cmbDruckerOriginal.Text)

        ' When ChangePossible refuses, the tray lists and duplex state stay updated, but the
        ' scheme keeps its old printer. The string passed only identifies the caller.
        If (Not ChangePossible("DruckerOrig_SelIndChngd")) Then
            Return
        End If

        ' The save button follows Changed instead of simply being switched on, so it reflects the
        ' scheme's overall state after this value.
        If oDruckschemen.SchemaAktiv.SetValue(DSchemawerte.Original_Drucker, cmbDruckerOriginal.Text) Then
            btnDruckschemaSpeichern.Enabled = oDruckschemen.SchemaAktiv.Changed
        End If
    End Sub
    ''' <summary>
    ''' Same sequence as the Original printer handler, for the Abschrift group. There is no fallback
    ''' for a missing selection here; the current Text is used as is.
    ''' </summary>
    Private Sub cmbDruckerAbschrift_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbDruckerAbschrift.SelectedIndexChanged
        Dim oSchachtListe As List(Of P_Schacht) = oDruckerInfo.GetAvailableTraysEx(cmbDruckerAbschrift.Text)
        With cmbSchachtS1Abschrift
            .SuspendLayout()
            .Items.Clear()
            For Each oSchacht As P_Schacht In oSchachtListe
                .Items.Add(oSchacht.Schachtname)
            Next
            .SelectedIndex = 0
        End With

        With cmbSchachtFolgeAbschrift
            .SuspendLayout()
            .Items.Clear()
            For Each oSchacht As P_Schacht In oSchachtListe
                .Items.Add(oSchacht.Schachtname)
            Next
            .SelectedIndex = 0
            .ResumeLayout()
        End With

        cmbSchachtS1Abschrift.ResumeLayout()

        chkAbschriftDuplex.Enabled = oDruckerInfo.IsDuplex(cmbDruckerAbschrift.Text)

        If (Not ChangePossible("DruckerAbschr_SelIndChngd")) Then
            Return
        End If

        If oDruckschemen.SchemaAktiv.SetValue(DSchemawerte.Abschrift_Drucker, cmbDruckerAbschrift.Text) Then
            btnDruckschemaSpeichern.Enabled = oDruckschemen.SchemaAktiv.Changed
        End If
    End Sub
    ''' <summary>
    ''' Same sequence for the LAbschrift group, storing under the LA_Drucker key.
    ''' </summary>
    Private Sub cmbDruckerLAbschrift_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbDruckerLAbschrift.SelectedIndexChanged
        Dim oSchachtListe As List(Of P_Schacht) = oDruckerInfo.GetAvailableTraysEx(cmbDruckerLAbschrift.Text)
        With cmbSchachtS1LAbschrift
            .SuspendLayout()
            .Items.Clear()
            For Each oSchacht As P_Schacht In oSchachtListe
                .Items.Add(oSchacht.Schachtname)
            Next
            .SelectedIndex = 0
        End With

        With cmbSchachtFolgeLAbschrift
            .SuspendLayout()
            .Items.Clear()
            For Each oSchacht As P_Schacht In oSchachtListe
                .Items.Add(oSchacht.Schachtname)
            Next
            .SelectedIndex = 0
            .ResumeLayout()
        End With

        cmbSchachtS1LAbschrift.ResumeLayout()

        chkLAbschriftDuplex.Enabled = oDruckerInfo.IsDuplex(cmbDruckerLAbschrift.Text)

        If (Not ChangePossible("DruckerLA_SelIndChngd")) Then
            Return
        End If

        If oDruckschemen.SchemaAktiv.SetValue(DSchemawerte.LA_Drucker, cmbDruckerLAbschrift.Text) Then
            btnDruckschemaSpeichern.Enabled = oDruckschemen.SchemaAktiv.Changed
        End If
    End Sub
    ''' <summary>
    ''' Handles both Original tray combos. In standard print mode, first-page duplex is usable only
    ''' when both trays match and the printer supports duplex. For example, first tray "Tray 1" with
    ''' following tray "Tray 2" disables chkOriginalDuplexS1.
    ''' </summary>
    Private Sub cmbSchachtOriginal_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbSchachtS1Original.SelectedIndexChanged, cmbSchachtFolgeOriginal.SelectedIndexChanged
        Dim oCombobox As ComboBox
        Dim oSchemawert As DSchemawerte

        If iTVPrintMode = TV_PrintMode.TV_PrintMode_Standard Then
            chkOriginalDuplexS1.Enabled = (cmbSchachtS1Original.Text = cmbSchachtFolgeOriginal.Text) AndAlso oDruckerInfo.IsDuplex(cmbDruckerOriginal.Text)
        End If

        If Not ChangePossible("SchachtOrg_SelIndChngd") Then
            Return
        End If

        oCombobox = DirectCast(sender, ComboBox)
        ' A combo whose name contains "Folge" maps to the following-pages tray key; any other
        ' sender maps to the first-page tray key.
        If oCombobox.Name.Contains("Folge") Then
            oSchemawert = DSchemawerte.Original_SchachtF
        Else
            oSchemawert = DSchemawerte.Original_Schacht1
        End If
        If oDruckschemen.SchemaAktiv.SetValue(oSchemawert, oCombobox.Text) Then
            btnDruckschemaSpeichern.Enabled = oDruckschemen.SchemaAktiv.Changed
        End If
    End Sub
    ''' <summary>
    ''' Abschrift counterpart of the Original tray handler, with the same name-based key choice.
    ''' </summary>
    Private Sub cmbSchachtAbschrift_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbSchachtS1Abschrift.SelectedIndexChanged, cmbSchachtFolgeAbschrift.SelectedIndexChanged
        Dim oCombobox As ComboBox
        Dim oSchemawert As DSchemawerte

        If iTVPrintMode = TV_PrintMode.TV_PrintMode_Standard Then
            chkAbschriftDuplexS1.Enabled = (cmbSchachtS1Abschrift.Text = cmbSchachtFolgeAbschrift.Text) AndAlso oDruckerInfo.IsDuplex(cmbDruckerAbschrift.Text)
        End If

        If Not ChangePossible("SchachtAbschr_SelIndChngd") Then
            Return
        End If

        oCombobox = DirectCast(sender, ComboBox)
        If oCombobox.Name.Contains("Folge") Then
            oSchemawert = DSchemawerte.Abschrift_SchachtF
        Else
            oSchemawert = DSchemawerte.Abschrift_Schacht1
        End If
        If oDruckschemen.SchemaAktiv.SetValue(oSchemawert, oCombobox.Text) Then
            btnDruckschemaSpeichern.Enabled = oDruckschemen.SchemaAktiv.Changed
        End If
    End Sub
    ''' <summary>
    ''' LAbschrift counterpart of the Original tray handler, with the same name-based key choice.
    ''' </summary>
    Private Sub cmbSchachtLAbschrift_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbSchachtS1LAbschrift.SelectedIndexChanged, cmbSchachtFolgeLAbschrift.SelectedIndexChanged
        Dim oCombobox As ComboBox
        Dim oSchemawert As DSchemawerte

        If iTVPrintMode = TV_PrintMode.TV_PrintMode_Standard Then
            chkLAbschriftDuplexS1.Enabled = (cmbSchachtS1LAbschrift.Text = cmbSchachtFolgeLAbschrift.Text) AndAlso oDruckerInfo.IsDuplex(cmbDruckerLAbschrift.Text)
        End If

        If Not ChangePossible("SchachtLA_SelIndChngd") Then
            Return
        End If

        oCombobox = DirectCast(sender, ComboBox)
        If oCombobox.Name.Contains("Folge") Then
            oSchemawert = DSchemawerte.LA_SchachtF
        Else
            oSchemawert = DSchemawerte.LA_Schacht1
        End If
        If oDruckschemen.SchemaAktiv.SetValue(oSchemawert, oCombobox.Text) Then
            btnDruckschemaSpeichern.Enabled = oDruckschemen.SchemaAktiv.Changed
        End If
    End Sub
    ''' <summary>
    ''' Handles the six per-page duplex checkboxes (first page S1, following pages F) of all three
    ''' groups. It maps the exact control name to its scheme key, refreshes the group's overall
    ''' duplex box, and then stores the value.
    ''' </summary>
    Private Sub DuplexSchacht_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkLAbschriftDuplexF.CheckedChanged, chkLAbschriftDuplexS1.CheckedChanged, chkAbschriftDuplexF.CheckedChanged, chkAbschriftDuplexS1.CheckedChanged, chkOriginalDuplexF.CheckedChanged, chkOriginalDuplexS1.CheckedChanged
        Dim oSchemawert As DSchemawerte
        Dim sCtrlname As String

        ' While bInit is set, checkbox changes come from loading values, not from the user, so
        ' nothing is propagated or stored.
        If bInit Then Return

        With DirectCast(sender, XPCheckButton)
            sCtrlname = .Name
            Select Case sCtrlname
                Case "chkOriginalDuplexS1"
                    oSchemawert = DSchemawerte.Original_DuplexE

                Case "chkOriginalDuplexF"
                    oSchemawert = DSchemawerte.Original_DuplexF

                Case "chkAbschriftDuplexS1"
                    oSchemawert = DSchemawerte.Abschrift_DuplexE

                Case "chkAbschriftDuplexF"
                    oSchemawert = DSchemawerte.Abschrift_DuplexF

                Case "chkLAbschriftDuplexS1"
                    oSchemawert = DSchemawerte.LA_DuplexE

                Case "chkLAbschriftDuplexF"
                    oSchemawert = DSchemawerte.LA_DuplexF

                Case Else
                    MsgBox("ungültig: " & sCtrlname)

            End Select

            ' Setting the overall box raises Duplex_CheckedChanged, which would push values back
            ' to the per-page boxes. bSetDuplex makes that nested call skip its propagation. The
            ' overall box is checked only when both per-page boxes are checked; for example S1
            ' True and F False gives False.
            If Not bSetDuplex Then
                bSetDuplex = True
                ' "Original" is tested first and "LAbs" second. Any other name belongs to the
                ' Abschrift group.
                If sCtrlname.Contains("Original") Then
                    chkOriginalDuplex.Checked = chkOriginalDuplexF.Checked And chkOriginalDuplexS1.Checked
                ElseIf sCtrlname.Contains("LAbs") Then
                    chkLAbschriftDuplex.Checked = chkLAbschriftDuplexF.Checked And chkLAbschriftDuplexS1.Checked
                Else
                    chkAbschriftDuplex.Checked = chkAbschriftDuplexF.Checked And chkAbschriftDuplexS1.Checked
                End If
                bSetDuplex = False
            End If

            If (Not ChangePossible(sCtrlname)) Then
                Return
            End If
            If oXPTrace.RADebugFlag() Then oXPTrace.Monitor(sCtrlname, "SetValue", .Checked.ToString())
            If oDruckschemen.SchemaAktiv.SetValue(oSchemawert, .Checked) Then
                If oXPTrace.RADebugFlag() Then oXPTrace.Monitor(sCtrlname, "SetValue", "Result True")
                btnDruckschemaSpeichern.Enabled = oDruckschemen.SchemaAktiv.Changed
            End If
        End With
    End Sub
    ''' <summary>
    ''' Handles each group's overall duplex checkbox. It pushes its state to the group's per-page
    ''' boxes according to print mode and tray equality, then stores the overall value.
    ''' </summary>
    Private Sub Duplex_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkOriginalDuplex.CheckedChanged, chkAbschriftDuplex.CheckedChanged, chkLAbschriftDuplex.CheckedChanged
        Dim oSchemawert As DSchemawerte
        Dim bIsSchacht1gleichFolge As Boolean
        Dim sCtrlname As String

        If bInit Then Return

        With DirectCast(sender, XPCheckButton)
            sCtrlname = .Name
            ' These stay Nothing for an unrecognised sender, and the method then leaves before
            ' touching any control.
            Dim ButtonLeft As XPCheckButton = Nothing
            Dim ButtonRight As XPCheckButton = Nothing

            Select Case sCtrlname
                Case "chkOriginalDuplex"
                    oSchemawert = DSchemawerte.Original_Duplex
                    ButtonLeft = chkOriginalDuplexS1
                    ButtonRight = chkOriginalDuplexF
                    bIsSchacht1gleichFolge = (cmbSchachtS1Original.Text = cmbSchachtFolgeOriginal.Text)

                Case "chkAbschriftDuplex"
                    oSchemawert = DSchemawerte.Abschrift_Duplex
                    ButtonLeft = chkAbschriftDuplexS1
                    ButtonRight = chkAbschriftDuplexF
                    bIsSchacht1gleichFolge = (cmbSchachtS1Abschrift.Text = cmbSchachtFolgeAbschrift.Text)

                Case "chkLAbschriftDuplex"
                    oSchemawert = DSchemawerte.LA_Duplex
                    ButtonLeft = chkLAbschriftDuplexS1
                    ButtonRight = chkLAbschriftDuplexF
                    bIsSchacht1gleichFolge = (cmbSchachtS1LAbschrift.Text = cmbSchachtFolgeLAbschrift.Text)

                Case Else
                    MsgBox("ungültig: " & sCtrlname)

            End Select

            If ButtonLeft Is Nothing Then
                Exit Sub
            End If

            Dim bChecked As Boolean

            ' The state is captured once and used both for the per-page boxes and for the scheme
            ' value. While bSetDuplex is set, the nested per-page handlers do not write back to
            ' this box.
            bChecked = .Checked

            If Not bSetDuplex Then
                bSetDuplex = True
                ' In standard mode, matching trays set both per-page boxes, while differing trays
                ' set only the following-pages box. For example, Original trays "A"/"B" with the
                ' overall box checked gives only chkOriginalDuplexF checked. Other modes set both.
                If iTVPrintMode = TV_PrintMode.TV_PrintMode_Standard Then
                    If bIsSchacht1gleichFolge Then
                        ButtonLeft.Checked = bChecked
                        ButtonRight.Checked = bChecked
                    Else
                        'orginal: rightpage1->leftpage1
                        ButtonRight.Checked = bChecked
                    End If
                Else
                    'orginal: duplex all
                    ButtonLeft.Checked = bChecked
                    ButtonRight.Checked = bChecked
                End If
                ' Cleared so the next user change on a per-page box can update the overall box
                ' again.
                bSetDuplex = False
            End If

            If Not ChangePossible(sCtrlname) Then
                Return
            End If
            If oXPTrace.RADebugFlag() Then oXPTrace.Monitor(sCtrlname, "SetValue", bChecked.ToString())
            If oDruckschemen.SchemaAktiv.SetValue(oSchemawert, bChecked) Then
                If oXPTrace.RADebugFlag() Then oXPTrace.Monitor(sCtrlname, "SetValue", "Result True")
                btnDruckschemaSpeichern.Enabled = oDruckschemen.SchemaAktiv.Changed
            End If
        End With
    End Sub
    ''' <summary>
    ''' Handles signet, marking, imprint and e-mail checkboxes. The order of the substring tests
    ''' matters: "chkSignetOriginal" also contains "Original", and "chkAufdruckBeglaubigteAbschrift"
    ''' would otherwise fall to the default. chkAufdruckAbschrift is the one that reaches the final
    ''' Else.
    ''' </summary>
    Private Sub SomeCheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkAufdruckOriginal.CheckedChanged, chkAufdruckBeglaubigteAbschrift.CheckedChanged, chkAufdruckAbschrift.CheckedChanged, chkMarkLAbschrift.CheckedChanged, chkSignetLAbschrift.CheckedChanged, chkSignetOriginal.CheckedChanged, chkSignetAbschrift.CheckedChanged, chkEMailKB.CheckedChanged, chkEMailPDF.CheckedChanged, chkEMailText.CheckedChanged
        Dim oSchemawert As DSchemawerte

        With DirectCast(sender, XPCheckButton)
            Dim sCtrlname As String = .Name
            If ChangePossible("SomeCheckedChanged") Then
                If sCtrlname.Contains("SignetOrig") Then
                    oSchemawert = DSchemawerte.Original_MitSignet
                ElseIf sCtrlname.Contains("SignetAbschr") Then
                    oSchemawert = DSchemawerte.Abschrift_MitSignet
                ElseIf sCtrlname.Contains("SignetLA") Then
                    oSchemawert = DSchemawerte.LA_MitSignet
                ElseIf sCtrlname.Contains("MarkLA") Then
                    oSchemawert = DSchemawerte.LA_Markierung
                ElseIf sCtrlname.Contains("Original") Then
                    oSchemawert = DSchemawerte.Original_MitAufdruck
                ElseIf sCtrlname.Contains("Beglaubigt") Then
                    oSchemawert = DSchemawerte.Beglaubigt_MitAufdruck
                ElseIf sCtrlname.Contains("EMailKB") Then
                    oSchemawert = DSchemawerte.Mandant_KBemail
                ElseIf sCtrlname.Contains("EMailPDF") Then
                    oSchemawert = DSchemawerte.Versand_PDF
                ElseIf sCtrlname.Contains("EMailText") Then
                    oSchemawert = DSchemawerte.Versand_Text
                Else
                    oSchemawert = DSchemawerte.Abschrift_MitAufdruck
                End If
                If oXPTrace.RADebugFlag() Then oXPTrace.Monitor("SomeCheckedChanged", "SetValue", oSchemawert.ToString())
                If oDruckschemen.SchemaAktiv.SetValue(oSchemawert, .Checked) Then
                    If oXPTrace.RADebugFlag() Then oXPTrace.Monitor("SomeCheckedChanged", "SetValue", "Result True")
                    btnDruckschemaSpeichern.Enabled = oDruckschemen.SchemaAktiv.Changed
                End If
            End If
            ' Signet and marking for LAbschrift exclude each other, and this check runs even when
            ' ChangePossible refused. The box just checked wins: with marking on, checking signet
            ' clears marking. Clearing re-enters this handler, which stores False and stops
            ' because only one box is then checked.
            If sCtrlname.Contains("LA") Then
                If chkSignetLAbschrift.Checked And chkMarkLAbschrift.Checked Then
                    If sCtrlname.Contains("Signet") Then
                        chkMarkLAbschrift.Checked = False
                    Else
                        chkSignetLAbschrift.Checked = False
                    End If
                End If
            End If
        End With
    End Sub
    ''' <summary>
    ''' Corrects the page range after editing. A Von value that is empty, non-numeric or 0 becomes
    ''' "1". A Von value above a positive Bis becomes Bis, and one above the page count becomes
    ''' miAnzahlSeiten. For example, Von "7" with Bis "5" becomes "5".
    ''' </summary>
    Private Sub Druckbereich_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtDruckbereichVon.Validated, txtDruckbereichBis.Validated
        If (oXPTrace.RADebugFlag()) Then oXPTrace.Monitor("Druckbereich_Validated")
        With CType(sender, TextBox)
            Dim newText As String = .Text
            If (.Name.Contains("Von")) Then
                If (newText.Length = 0) Then
                    newText = "1"
                ElseIf (Not IsNumeric(newText)) Then
                    newText = "1"
                ElseIf (Val(newText) = 0) Then
                    newText = "1"
                ElseIf (Val(newText) > Val(txtDruckbereichBis.Text) And Val(txtDruckbereichBis.Text) > 0) Then
                    newText = txtDruckbereichBis.Text
                ElseIf (Val(newText) > miAnzahlSeiten) Then
                    newText = miAnzahlSeiten.ToString
                Else
                    ' Nothing marks "no correction", so Text is assigned only when it actually
                    ' changes and no extra TextChanged is raised.
                    newText = Nothing
                End If
            Else
                ' An empty Bis stays empty. A non-numeric Bis is cleared, one below Von is raised
                ' to Von (Bis "2", Von "4" gives "4"), and one above miAnzahlSeiten is capped.
                If (newText.Length > 0) Then
                    If (Not IsNumeric(newText)) Then
                        newText = String.Empty
                    ElseIf (Val(newText) < Val(txtDruckbereichVon.Text)) Then
                        newText = txtDruckbereichVon.Text
                    ElseIf (Val(newText) > miAnzahlSeiten) Then
                        newText = miAnzahlSeiten.ToString
                    Else
                        newText = Nothing
                    End If
                Else
                    newText = Nothing
                End If
            End If
            If Not newText Is Nothing Then
                .Text = newText
            End If
        End With
    End Sub
    ''' <summary>
    ''' Stores the copy counts for original, LAbschrift, draft and free copies. For free copies and
    ''' LAbschrift, the matching imprint combo is enabled only for a count above zero. Val gives 0
    ''' for empty or non-numeric text, so such text disables the combo. This happens before the
    ''' ChangePossible check.
    ''' </summary>
    Private Sub SomeTextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtAnzahlOriginal.TextChanged, txtAnzahlLAbschrift.TextChanged, txtAnzahlEntwurf.TextChanged, txtAnzahlAbschriftFrei.TextChanged
        Dim oSchemawert As DSchemawerte

        If oXPTrace.RADebugFlag() Then oXPTrace.Monitor("SomeTextChanged")

        With DirectCast(sender, TextBox)
            Dim sCtrlname As String = .Name
            If sCtrlname.Contains("Original") Then
                oSchemawert = DSchemawerte.Original_Anzahl
            ElseIf sCtrlname.Contains("Frei") Then
                oSchemawert = DSchemawerte.FreieA_Anzahl
                cmbAufdruckAbschrift.Enabled = (Val(.Text) > 0)
            ElseIf sCtrlname.Contains("Entwurf") Then
                oSchemawert = DSchemawerte.Entwurf_Anzahl
            ElseIf sCtrlname.Contains("LAb") Then
                oSchemawert = DSchemawerte.LA_Anzahl
                cmbAufdruckLAbschrift.Enabled = (Val(.Text) > 0)
            ElseIf .Name.Contains("Von") Then
                oSchemawert = DSchemawerte.Seiten_Von
            Else
                oSchemawert = DSchemawerte.Seiten_Bis
            End If
            If (Not ChangePossible("SomeTextChanged")) Then
                Return
            End If
            If oXPTrace.RADebugFlag() Then oXPTrace.Monitor("SomeTextChanged", "SetValue", oSchemawert.ToString())
            If oDruckschemen.SchemaAktiv.SetValue(oSchemawert, .Text) Then
                If oXPTrace.RADebugFlag() Then oXPTrace.Monitor("SomeTextChanged", "SetValue", "Result True")
                btnDruckschemaSpeichern.Enabled = oDruckschemen.SchemaAktiv.Changed
            End If
        End With
    End Sub
    ''' <summary>
    ''' Stores the certified-copy count. With auto-delivery on, a count below the number of selected
    ''' lawyers is kept in miAnzahlBeglOld and auto-delivery is switched off. For example, with 3
    ''' lawyers selected, typing "2" stores 2 and clears chkAutoZustell.
    ''' </summary>
    Private Sub txtAnzahlBeglaubigteAbschrift_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtAnzahlBeglaubigteAbschrift.TextChanged
        Dim sNewText As String
        Dim iAnzahlAnwaelte As Integer

        If oXPTrace.RADebugFlag() Then oXPTrace.Monitor("SomeTextChanged3")

        sNewText = txtAnzahlBeglaubigteAbschrift.Text

        'Autom. Zustellung an jeden Anwalt
        If chkAutoZustell.Checked Then
            iAnzahlAnwaelte = AnzahlAnwaelteAusgewaehlt()

            If Val(sNewText) < iAnzahlAnwaelte Then
                miAnzahlBeglOld = CInt(Val(sNewText))
                chkAutoZustell.Checked = False
            End If
        End If
        ' The count is stored even after auto-delivery was switched off above, as long as
        ' ChangePossible allows it.
        If (Not ChangePossible("SomeTextChanged3")) Then Return

        If oXPTrace.RADebugFlag() Then oXPTrace.Monitor("SomeTextChanged3", "SetValue", sNewText)

        If oDruckschemen.SchemaAktiv.SetValue(DSchemawerte.Beglaubigt_Anzahl, sNewText) Then
            If oXPTrace.RADebugFlag() Then oXPTrace.Monitor("SomeTextChanged3", "SetValue", "Result True")
            btnDruckschemaSpeichern.Enabled = oDruckschemen.SchemaAktiv.Changed
        End If

    End Sub
    ''' <summary>
    ''' Stores the copy count. A count of zero, which includes an empty field because Val("") is 0,
    ''' clears chkKBdruck first.
    ''' </summary>
    Private Sub txtAnzahlAbschrift_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtAnzahlAbschrift.TextChanged
        Dim sNewText As String
        If oXPTrace.RADebugFlag() Then oXPTrace.Monitor("SomeTextChanged2")
        sNewText = txtAnzahlAbschrift.Text

        If (chkKBdruck.Checked) Then
            If (Val(sNewText) = 0) Then
                chkKBdruck.Checked = False
            End If
        End If

        If (Not ChangePossible("SomeTextChanged2")) Then Return

        If oXPTrace.RADebugFlag() Then oXPTrace.Monitor("SomeTextChanged2", "SetValue", sNewText)
        If oDruckschemen.SchemaAktiv.SetValue(DSchemawerte.Abschrift_Anzahl, sNewText) Then
            If oXPTrace.RADebugFlag() Then oXPTrace.Monitor("SomeTextChanged2", "SetValue", "Result True")
            btnDruckschemaSpeichern.Enabled = oDruckschemen.SchemaAktiv.Changed
        End If
    End Sub
    ''' <summary>
    ''' Fax-only locks the original count at 1 and keeps the previous count in miAnzahlOrigOld.
    ''' Unchecking restores it once, and -1 marks that nothing is kept. For example, "3" becomes "1"
    ''' on checking and returns to "3" on unchecking. Each Text assignment raises SomeTextChanged,
    ''' which stores Original_Anzahl.
    ''' </summary>
    Private Sub chkOperFax_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkOperFax.CheckedChanged

        If chkOperFax.Checked Then
            ' Fax-only and additional fax exclude each other. Each handler clears the other option
            ' only when its own box is being checked, so the nested call ends the chain.
            chkFaxZusaetzlich.Checked = False
            txtAnzahlOriginal.Enabled = False
            miAnzahlOrigOld = CInt(Val(txtAnzahlOriginal.Text))
            txtAnzahlOriginal.Text = "1"
        Else
            txtAnzahlOriginal.Enabled = True
            If miAnzahlOrigOld <> -1 Then
                txtAnzahlOriginal.Text = miAnzahlOrigOld.ToString
                miAnzahlOrigOld = -1
            End If
        End If

        If (Not ChangePossible("chkOperFax")) Then Return

        If oXPTrace.RADebugFlag() Then oXPTrace.Monitor("chkOperFax", "SetValue", chkOperFax.Checked.ToString())

        If oDruckschemen.SchemaAktiv.SetValue(DSchemawerte.Fax_Nur, chkOperFax.Checked) Then
            If oXPTrace.RADebugFlag() Then oXPTrace.Monitor("chkOperFax", "SetValue", "Result True")
            btnDruckschemaSpeichern.Enabled = oDruckschemen.SchemaAktiv.Changed
        End If
    End Sub
    ''' <summary>
    ''' Additional fax changes the original imprint caption to the pre-fax wording and clears
    ''' fax-only. Unchecking restores the plain caption before the scheme is updated.
    ''' </summary>
    Private Sub chkFaxZusaetzlich_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkFaxZusaetzlich.CheckedChanged
        If chkFaxZusaetzlich.Checked Then
            chkAufdruckOriginal.Text = " ""Original - vorab per Fax"""
            chkOperFax.Checked = False
        Else
            chkAufdruckOriginal.Text = " ""Original"""
        End If

        If (Not ChangePossible("chkFaxZusaetzlich")) Then Return

        If oXPTrace.RADebugFlag() Then oXPTrace.Monitor("chkFaxZusaetzlich", "SetValue", chkFaxZusaetzlich.Checked.ToString())

        If oDruckschemen.SchemaAktiv.SetValue(DSchemawerte.Fax_zusaetzlich, chkFaxZusaetzlich.Checked) Then
            If oXPTrace.RADebugFlag() Then oXPTrace.Monitor("chkFaxZusaetzlich", "SetValue", "Result True")
            btnDruckschemaSpeichern.Enabled = oDruckschemen.SchemaAktiv.Changed
        End If
    End Sub
    ''' <summary>
    ''' Stores the free-copy imprint as the combo's displayed text, not its index. The selection
    ''' change is traced even when ChangePossible refuses the update.
    ''' </summary>
    Private Sub cmbAufdruckAbschrift_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbAufdruckAbschrift.SelectedIndexChanged
        If oXPTrace.RADebugFlag() Then oXPTrace.Monitor("cmbAufdruckAbschrift", "SelIndxChngd " & cmbAufdruckAbschrift.SelectedIndex.ToString())

        If (Not ChangePossible("cmbAufdruckAbschrift")) Then Return

        If oXPTrace.RADebugFlag() Then oXPTrace.Monitor("cmbAufdruckAbschrift", "SetValue", cmbAufdruckAbschrift.Text)

        If oDruckschemen.SchemaAktiv.SetValue(DSchemawerte.FreieA_Aufdruck, cmbAufdruckAbschrift.Text) Then
            If oXPTrace.RADebugFlag() Then oXPTrace.Monitor("cmbAufdruckAbschrift", "SetValue", "Result True")
            btnDruckschemaSpeichern.Enabled = oDruckschemen.SchemaAktiv.Changed
        End If

    End Sub
End Class
