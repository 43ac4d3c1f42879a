' Drives the printer, tray and duplex controls of the print dialog for three output groups
' (Original, Abschrift and LAbschrift), plus the page-range fields. Choosing a printer reloads
' that group's first-page and following-page tray lists, re-evaluates duplex support and colours
' the printer combo when it matches sDefaultPrinter. A change to a tray then re-decides whether
' first-page duplex can be enabled. Within each group a master duplex checkbox and its S1/F
' checkboxes keep each other in step. The shared flag bInit is set around programmatic changes so
' that the handlers they trigger skip their own logic. Printer and tray lists come from
' PrinterCache when it holds entries, otherwise from the printer library.
Namespace ui
Partial Class frmDrucken
    Inherits System.Windows.Forms.Form

#Region "Methoden"
    ''' <summary>
    ''' Sets PrinterCombo to the printer stored for the given type and schema. It falls back to
    ''' sDefaultPrinter when nothing is stored or when the stored name is not in lAvailablePrinters,
    ''' so a printer that has since been removed is never shown.
    ''' </summary>
    Private Sub PrinterProfilesMitLokalEinstellung(ByVal sPrinterTyp As String, ByVal sDruckschema As String, ByVal PrinterCombo As ComboBox)
        Dim sTempDrucker As String = ""

        ' The key is the printer type with the schema appended directly, with no separator, so
        ' type "X" and schema "Y" read key "XY" in section "PrinterProfiles" of sIniFile. An empty
        ' default makes a missing key look the same as an empty entry.
        sTempDrucker = galvolin.common.ramain.RARuntime.Instance.RAGetProfile("PrinterProfiles", sPrinterTyp & sDruckschema, String.Empty, sIniFile)

        If String.IsNullOrEmpty(sTempDrucker) Then
            PrinterCombo.Text = sDefaultPrinter
            Exit Sub
        End If
        ' The match is an exact string comparison against the installed-printer list.
        If lAvailablePrinters.Contains(sTempDrucker) Then
            PrinterCombo.Text = sTempDrucker
        Else
            PrinterCombo.Text = sDefaultPrinter
        End If
    End Sub

    ''' <summary>
    ''' Sets SchachtCombo to the stored tray for the given type and schema, but only if IsTrayOK
    ''' accepts it for the trays of sDrucker. Otherwise it uses the first available tray, or empty
    ''' text when the printer reports no trays. sDrucker is only read here.
    ''' </summary>
    Private Sub SchachtProfilesMitLoKalEinstellung(ByRef sDrucker As String, ByVal sPrinterTyp As String, ByVal sDruckschema As String, ByVal SchachtCombo As ComboBox)
        Dim sTempSchacht As String = ""
        Dim availableTrays As List(Of galvolin.common.out.Printer.Printer.P_Schacht)

        ' Trays are fetched before the profile is read so that both the validation and the
        ' fallback use the same list.
        availableTrays = GetAvailableTrays(sDrucker, bStandardModus)

        sTempSchacht = galvolin.common.ramain.RARuntime.Instance.RAGetProfile("PrinterProfiles", sPrinterTyp & sDruckschema, String.Empty, sIniFile)
        If Not String.IsNullOrEmpty(sTempSchacht) Then
            ' Double quotes are stripped because the stored value may be quoted. A stored "Tray 2"
            ' in quotes is then compared as Tray 2 without them.
            sTempSchacht = sTempSchacht.Replace("""", String.Empty)
            If IsTrayOK(availableTrays, sTempSchacht) Then
                SchachtCombo.Text = sTempSchacht
            Else
                ' A stored tray that the printer no longer offers is replaced by the first tray,
                ' so the combo never shows an unusable tray.
                If availableTrays.Count > 0 Then
                    SchachtCombo.Text = availableTrays(0).Schachtname
                Else
                    SchachtCombo.Text = String.Empty
                End If
            End If
        Else
            ' With no stored tray the same fallback applies: the first tray, or empty when the
            ' list is empty.
            If availableTrays.Count > 0 Then
                SchachtCombo.Text = availableTrays(0).Schachtname
            Else
                SchachtCombo.Text = String.Empty
            End If
        End If
    End Sub

    ''' <summary>
    ''' Shared change handler for schema-related controls, wired up without a Handles clause. It
    ''' marks the schema as modified and then refreshes the schema values. It does nothing while
    ''' bUseAutoChangeEvent is False, which lets code fill controls without flagging a change.
    ''' </summary>
    Private Sub ÄndereSchemaDefinition(ByVal sender As Object,
                                        ByVal e As System.EventArgs)
        Try
            If bUseAutoChangeEvent = True Then
                If TypeOf (sender) Is ComboBox Then
                    Dim cmb As ComboBox
                    cmb = sender
                    If Not cmb.Tag Is Nothing Then
                        ' A combo tagged "OnlyPrinterSettings" only sets bOnlyPrinterSettings and
                        ' leaves the save button untouched. Every other sender, including
                        ' non-combo controls and untagged combos, enables btnDruckschemaSpeichern.
                        If cmb.Tag.ToString = "OnlyPrinterSettings" Then
                            bOnlyPrinterSettings = True
                        Else
                            If btnDruckschemaSpeichern.Enabled = False Then
                                btnDruckschemaSpeichern.Enabled = True
                            End If
                        End If
                    Else
                        If btnDruckschemaSpeichern.Enabled = False Then
                            btnDruckschemaSpeichern.Enabled = True
                        End If
                    End If
                Else
                    If btnDruckschemaSpeichern.Enabled = False Then
                        btnDruckschemaSpeichern.Enabled = True
                    End If
                End If

                ' This runs for every sender once the gate is open, whichever branch was taken
                ' above.
                AktualisiereSchemaWerte(False)
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Fills the three printer combos.
    ''' </summary>
    Private Sub InitDrucker()

        ' With the parameter active, the combos get plain items from lAvailablePrinters and no
        ' default printer is selected here. Otherwise each combo is data-bound and then set to the
        ' system default printer.
        If Helper.AufParameterAktiv(70006, 0) Then
            ' sonst wird unter Vista die Drucker erst geladen, wenn man auf die dropdownliste geht -> cmb.selectionchange wird aufgerufen -> eine sekunde warten -.- -> tvp startet zu langsam
            For Each lPrinter In lAvailablePrinters
                cmbDruckerOriginal.Items.Add(lPrinter)
                cmbDruckerAbschrift.Items.Add(lPrinter)
                cmbDruckerLAbschrift.Items.Add(lPrinter)
            Next
        Else
            ' Each combo gets its own list from a separate GetAvailablePrinters call. Binding all
            ' three to one list instance would share a single binding position, so selecting a
            ' printer in one combo would move the others.
            cmbDruckerOriginal.DataSource = GetAvailablePrinters()
            SetAsDefaultPrinter(cmbDruckerOriginal)
            cmbDruckerAbschrift.DataSource = GetAvailablePrinters()
            SetAsDefaultPrinter(cmbDruckerAbschrift)
            cmbDruckerLAbschrift.DataSource = GetAvailablePrinters()
            SetAsDefaultPrinter(cmbDruckerLAbschrift)
        End If
    End Sub

    ''' <summary>
    ''' Returns True only when the printer library reported a non-empty default printer and it was
    ''' written into the combo's text. On an empty name or an exception the combo is left unchanged
    ''' and False is returned.
    ''' </summary>
    Private Function SetAsDefaultPrinter(ByRef oComboBox As ComboBox) As Boolean
        Dim sDefaulPrinter As String = ""
        Dim bDefaultPrinterDone As Boolean = False

        Try

            sDefaulPrinter = galvolin.common.out.Printer.Printer.GetDefaultPrinter(False)
            If Not String.IsNullOrEmpty(sDefaulPrinter) Then
                oComboBox.Text = sDefaulPrinter
                bDefaultPrinterDone = True
            End If
        Catch ex As Exception
            ' Exceptions are traced only when the debug channel flag is on. Otherwise they are
            ' dropped silently and the caller just sees False.
            If oXPTrace.RADebugFlag(galvolin.common.contracts.XPtraceSysDebug.Channel) = True Then
                oXPTrace.Monitor("SetAsDefaultPrinter", "Printer.GetDefaultPrinter", ex.Message)
            End If
        End Try
        Return bDefaultPrinterDone
    End Function

    ''' <summary>
    ''' Returns printer names from the keys of PrinterCache when the cache exists and holds at least
    ''' one entry. Otherwise it asks the printer library, so an empty cache counts the same as no
    ''' cache.
    ''' </summary>
    Private Function GetAvailablePrinters() As List(Of String)
        Dim printers As New List(Of String)

        ' Names taken from the cache are copied into a new list. The fallback branch returns the
        ' library's list directly.
        If (PrinterCache IsNot Nothing AndAlso PrinterCache.Count > 0) Then
            printers.AddRange(PrinterCache.Keys)
        Else
            printers = galvolin.common.out.Printer.Printer.GetAvailablePrinters()
        End If

        Return printers
    End Function

    ''' <summary>
    ''' Looks up trays for one printer, preferring PrinterCache. A printer that is missing from a
    ''' non-empty cache, or any printer when the cache is empty or absent, is queried live with the
    ''' given StandardModus.
    ''' </summary>
    Private Function GetAvailableTrays(ByVal Drucker As String, ByVal StandardModus As Boolean) As List(Of galvolin.common.out.Printer.Printer.P_Schacht)
        Dim schächte As New List(Of galvolin.common.out.Printer.Printer.P_Schacht)
        If (PrinterCache IsNot Nothing AndAlso PrinterCache.Count > 0) Then
            ' An exact key match on the printer name is needed. A partially typed name falls
            ' through to the live query.
            If PrinterCache.ContainsKey(Drucker) Then
                schächte = PrinterCache(Drucker).Trays
            Else
                schächte = galvolin.common.out.Printer.Printer.GetAvailableTrays(Drucker, StandardModus)
            End If
        Else
            schächte = galvolin.common.out.Printer.Printer.GetAvailableTrays(Drucker, StandardModus)
        End If
        Return schächte
    End Function
#End Region

#Region "Ereignisse"

    ''' <summary>
    ''' Rebuilds both Original tray combos for the printer now shown, then enables or disables
    ''' duplex and colours the printer combo.
    ''' </summary>
    Private Sub cmbDruckerOriginal_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbDruckerOriginal.SelectedIndexChanged

        With cmbSchachtS1Original
            .SuspendLayout()
            ' DisplayMember and ValueMember are set before DataSource so the binding shows
            ' Schachtname and uses SchachtID as the value from the start.
            .DisplayMember = "Schachtname"
            .ValueMember = "SchachtID"
            .DataSource = GetAvailableTrays(cmbDruckerOriginal.Text, bStandardModus)
            .ResumeLayout()
        End With

        With cmbSchachtFolgeOriginal
            .SuspendLayout()
            ' The following-page combo gets copies of the first-page items instead of the same
            ' DataSource. It is therefore not data-bound and keeps a selection independent of the
            ' first-page combo.
            .Items.Clear()
            For i As Integer = 0 To cmbSchachtS1Original.Items.Count - 1
                .Items.Add(cmbSchachtS1Original.Items(i))
            Next

            If cmbSchachtFolgeOriginal.Items.Count > 0 Then
                ' Its text is set to the ToString of the first tray object, so it shows whatever
                ' that type's ToString returns. With no trays, this selection and the ResumeLayout
                ' call are both skipped.
                cmbSchachtFolgeOriginal.Text = cmbSchachtFolgeOriginal.Items(0).ToString()
                .DisplayMember = "Schachtname"
                .ValueMember = "SchachtID"
                .ResumeLayout()
            End If
        End With

        ' Setting Enabled raises chkOriginalDuplex_EnabledChanged whenever the value changes,
        ' which enables or disables the S1 and F checkboxes together with it.
        chkOriginalDuplex.Enabled = galvolin.common.out.Printer.Printer.IsDuplexPrinter(cmbDruckerOriginal.Text)
        ' The default printer is shown in dark blue (RGB 0, 0, 192) and any other printer in
        ' black, so the user can see at a glance whether the default is selected.
        If sDefaultPrinter = cmbDruckerOriginal.Text Then
            cmbDruckerOriginal.ForeColor = Color.FromArgb(0, 0, 192)
        Else
            cmbDruckerOriginal.ForeColor = Color.Black
        End If
    End Sub

    ''' <summary>
    ''' Pushes the master Original duplex state down to the first-page and following-page
    ''' checkboxes.
    ''' </summary>
    Private Sub chkOriginalDuplex_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkOriginalDuplex.CheckedChanged
        'Wenn iTVPrintMode 0=Original gewählt ist, haengen S1 und folge zusammen
        If Not bInit Then
            If iTVPrintMode = TV_PrintMode.TV_PrintMode_Standard Then 'Original
                ' In standard mode, first-page duplex is only coupled when both pages use the same
                ' tray. With different trays only the following-page box follows and S1 keeps its
                ' own state.
                If cmbSchachtS1Original.Text = cmbSchachtFolgeOriginal.Text Then
                    ' bInit is raised so the S1/F handlers fired by these assignments skip their
                    ' logic and do not write back into the master box while it is being applied.
                    bInit = True
                    chkOriginalDuplexS1.Checked = chkOriginalDuplex.Checked
                    chkOriginalDuplexF.Checked = chkOriginalDuplex.Checked
                    bInit = False
                Else
                    bInit = True
                    chkOriginalDuplexF.Checked = chkOriginalDuplex.Checked
                    bInit = False
                End If
            Else
                ' In every other print mode both sub-checkboxes follow the master, whatever the
                ' trays.
                bInit = True
                chkOriginalDuplexS1.Checked = chkOriginalDuplex.Checked
                chkOriginalDuplexF.Checked = chkOriginalDuplex.Checked
                bInit = False
            End If
        End If
    End Sub

    ''' <summary>
    ''' The S1 and F checkboxes always share the master's Enabled state, so a non-duplex printer
    ''' greys out all three.
    ''' </summary>
    Private Sub chkOriginalDuplex_EnabledChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkOriginalDuplex.EnabledChanged
        chkOriginalDuplexS1.Enabled = chkOriginalDuplex.Enabled
        chkOriginalDuplexF.Enabled = chkOriginalDuplex.Enabled
    End Sub

    ''' <summary>
    ''' Same rebuild as for Original, but both tray combos are bound to separate lists from two
    ''' calls, so each keeps its own selection. The trays come straight from the printer library, so
    ''' PrinterCache is not consulted here.
    ''' </summary>
    Private Sub cmbDruckerAbschrift_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbDruckerAbschrift.SelectedIndexChanged
        [cmbSchachtS1Abschrift].SuspendLayout()
        [cmbSchachtS1Abschrift].DisplayMember = "Schachtname"
        [cmbSchachtS1Abschrift].ValueMember = "SchachtID"
        [cmbSchachtS1Abschrift].DataSource = galvolin.common.out.Printer.Printer.GetAvailableTrays(Me.cmbDruckerAbschrift.Text, bStandardModus)
        [cmbSchachtS1Abschrift].ResumeLayout()

        [cmbSchachtFolgeAbschrift].SuspendLayout()
        [cmbSchachtFolgeAbschrift].DisplayMember = "Schachtname"
        [cmbSchachtFolgeAbschrift].ValueMember = "SchachtID"
        [cmbSchachtFolgeAbschrift].DataSource = galvolin.common.out.Printer.Printer.GetAvailableTrays(Me.cmbDruckerAbschrift.Text, bStandardModus)
        [cmbSchachtFolgeAbschrift].ResumeLayout()


        ' An Enabled change raises chkAbschriftDuplex_EnabledChanged, which copies the state to
        ' the S1 and F boxes.
        chkAbschriftDuplex.Enabled = galvolin.common.out.Printer.Printer.IsDuplexPrinter(Me.cmbDruckerAbschrift.Text)
        If sDefaultPrinter = Me.cmbDruckerAbschrift.Text Then
            Me.cmbDruckerAbschrift.ForeColor = System.Drawing.Color.FromArgb(0, 0, 192)
        Else
            Me.cmbDruckerAbschrift.ForeColor = System.Drawing.Color.Black
        End If
    End Sub

    ''' <summary>
    ''' Abschrift version of the master duplex coupling. In standard mode S1 follows only when the
    ''' first-page and following-page trays match, and in other modes both follow.
    ''' </summary>
    Private Sub chkAbschriftDuplex_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkAbschriftDuplex.CheckedChanged

        'Wenn iTVPrintMode 0 = Original gewählt ist, haengen S1 und folge zusammen
        If Not bInit Then
            If iTVPrintMode = TV_PrintMode.TV_PrintMode_Standard Then
                If cmbSchachtS1Abschrift.Text = cmbSchachtFolgeAbschrift.Text Then
                    bInit = True
                    chkAbschriftDuplexS1.Checked = chkAbschriftDuplex.Checked
                    chkAbschriftDuplexF.Checked = chkAbschriftDuplex.Checked
                    bInit = False
                Else
                    bInit = True
                    chkAbschriftDuplexF.Checked = chkAbschriftDuplex.Checked
                    bInit = False
                End If
            Else
                bInit = True
                chkAbschriftDuplexS1.Checked = chkAbschriftDuplex.Checked
                chkAbschriftDuplexF.Checked = chkAbschriftDuplex.Checked
                bInit = False
            End If
        End If
    End Sub

    Private Sub chkAbschriftDuplex_EnabledChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkAbschriftDuplex.EnabledChanged
        chkAbschriftDuplexS1.Enabled = Me.chkAbschriftDuplex.Enabled
        chkAbschriftDuplexF.Enabled = Me.chkAbschriftDuplex.Enabled
    End Sub

    ''' <summary>
    ''' Derives the master Abschrift duplex box from its two sub-boxes: the master is checked only
    ''' when both S1 and F are checked.
    ''' </summary>
    Private Sub chkAbschriftDuplexS1_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkAbschriftDuplexS1.CheckedChanged
        'Wenn im Doppildruckamodus eine Folgeseite selektiert wird, muss auch die Vorderseite markiert werden.
        If Not bInit Then
            ' The master is set without raising bInit, so its CheckedChanged handler runs and
            ' writes True back to the sub-boxes. Both are already True, so nothing changes.
            If chkAbschriftDuplexF.Checked And chkAbschriftDuplexS1.Checked Then
                chkAbschriftDuplex.Checked = True
            ElseIf Not chkAbschriftDuplexF.Checked Or Not chkAbschriftDuplexS1.Checked Then
                bInit = True
                chkAbschriftDuplex.Checked = False
                bInit = False
            End If
        End If
        ' Runs even while bInit is set, so it follows programmatic changes as well as user clicks.
        chkCheckBox_EnabledChanged(sender, e)
    End Sub
    ''' <summary>
    ''' Mirror of the S1 handler: the master is checked only when F and S1 are both checked, and is
    ''' otherwise cleared without feeding back.
    ''' </summary>
    Private Sub chkAbschriftDuplexF_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkAbschriftDuplexF.CheckedChanged
        'Wenn im Doppildruckamodus eine Folgeseite selektiert wird, muss auch die Vorderseite markiert werden.
        If Not bInit Then
            If chkAbschriftDuplexF.Checked And chkAbschriftDuplexS1.Checked Then
                chkAbschriftDuplex.Checked = True
            ElseIf Not chkAbschriftDuplexF.Checked Or Not chkAbschriftDuplexS1.Checked Then
                bInit = True
                chkAbschriftDuplex.Checked = False
                bInit = False
            End If
        End If
        chkCheckBox_EnabledChanged(sender, e)
    End Sub
    ''' <summary>
    ''' Same derivation for the Original group. Unchecking F clears chkOriginalDuplex under bInit,
    ''' which leaves chkOriginalDuplexS1 as it was.
    ''' </summary>
    Private Sub chkOriginalDuplexF_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkOriginalDuplexF.CheckedChanged
        'Wenn im Doppildruckamodus eine Folgeseite selektiert wird, muss auch die Vorderseite markiert werden.
        If Not bInit Then
            If chkOriginalDuplexF.Checked And chkOriginalDuplexS1.Checked Then
                chkOriginalDuplex.Checked = True
            ElseIf Not chkOriginalDuplexF.Checked Or Not chkOriginalDuplexS1.Checked Then
                bInit = True
                chkOriginalDuplex.Checked = False
                bInit = False
            End If
        End If
        chkCheckBox_EnabledChanged(sender, e)
    End Sub

    ''' <summary>
    ''' Original first-page counterpart. The master becomes True only once both S1 and F are
    ''' checked.
    ''' </summary>
    Private Sub chkOriginalDuplexS1_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkOriginalDuplexS1.CheckedChanged
        'Wenn im Doppildruckamodus eine Folgeseite selektiert wird, muss auch die Vorderseite markiert werden.
        If Not bInit Then
            If chkOriginalDuplexF.Checked And chkOriginalDuplexS1.Checked Then
                chkOriginalDuplex.Checked = True
            ElseIf Not chkOriginalDuplexF.Checked Or Not chkOriginalDuplexS1.Checked Then
                bInit = True
                chkOriginalDuplex.Checked = False
                bInit = False
            End If
        End If
        chkCheckBox_EnabledChanged(sender, e)
    End Sub
    ''' <summary>
    ''' LAbschrift version of the master duplex coupling. Unlike the Original and Abschrift
    ''' handlers, it also calls chkCheckBox_EnabledChanged at the end, and does so even when bInit
    ''' suppressed the coupling.
    ''' </summary>
    Private Sub chkLAbschriftDuplex_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkLAbschriftDuplex.CheckedChanged
        'Wenn iTVPrintMode 0 = Original gewählt ist, haengen S1 und folge zusammen
        If Not bInit Then
            If iTVPrintMode = TV_PrintMode.TV_PrintMode_Standard Then
                If cmbSchachtS1LAbschrift.Text = cmbSchachtFolgeLAbschrift.Text Then
                    bInit = True
                    chkLAbschriftDuplexS1.Checked = chkLAbschriftDuplex.Checked
                    chkLAbschriftDuplexF.Checked = chkLAbschriftDuplex.Checked
                    bInit = False
                Else
                    bInit = True
                    chkLAbschriftDuplexF.Checked = chkLAbschriftDuplex.Checked
                    bInit = False
                End If
            Else
                bInit = True
                chkLAbschriftDuplexS1.Checked = chkLAbschriftDuplex.Checked
                chkLAbschriftDuplexF.Checked = chkLAbschriftDuplex.Checked
                bInit = False
            End If
        End If
        chkCheckBox_EnabledChanged(sender, e)
    End Sub

    ''' <summary>
    ''' LAbschrift following-page box: the master is checked when both sub-boxes are checked and
    ''' cleared otherwise. The clear is guarded so the master's handler does not touch S1.
    ''' </summary>
    Private Sub chkLAbschriftDuplexF_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkLAbschriftDuplexF.CheckedChanged
        'Wenn im Doppildruckamodus eine Folgeseite selektiert wird, muss auch die Vorderseite markiert werden.
        If Not bInit Then
            If chkLAbschriftDuplexF.Checked And chkLAbschriftDuplexS1.Checked Then
                chkLAbschriftDuplex.Checked = True
            ElseIf Not chkLAbschriftDuplexF.Checked Or Not chkLAbschriftDuplexS1.Checked Then
                bInit = True
                chkLAbschriftDuplex.Checked = False
                bInit = False
            End If
        End If
        chkCheckBox_EnabledChanged(sender, e)

    End Sub
    ''' <summary>
    ''' LAbschrift first-page counterpart of the handler above.
    ''' </summary>
    Private Sub chkLAbschriftDuplexS1_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkLAbschriftDuplexS1.CheckedChanged
        'Wenn im Doppildruckamodus eine Folgeseite selektiert wird, muss auch die Vorderseite markiert werden.
        If Not bInit Then
            If chkLAbschriftDuplexF.Checked And chkLAbschriftDuplexS1.Checked Then
                chkLAbschriftDuplex.Checked = True
            ElseIf Not chkLAbschriftDuplexF.Checked Or Not chkLAbschriftDuplexS1.Checked Then
                bInit = True
                chkLAbschriftDuplex.Checked = False
                bInit = False
            End If
        End If
        chkCheckBox_EnabledChanged(sender, e)

    End Sub
    ''' <summary>
    ''' Validates the start page as it is typed and keeps the page range consistent with the
    ''' document's page count from wrGibAnzahlSeiten.
    ''' </summary>
    Private Sub txtDruckbereichVon_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDruckbereichVon.TextChanged

        If bInit = False Then
            If txtDruckbereichVon.Text.Trim.Length > 0 Then
                If IsNumeric(txtDruckbereichVon.Text.Trim) = False Then

                    ' A non-numeric entry loses its last character. This assumes the offending
                    ' character was just typed at the end, so pasting "12a" leaves "12".
                    txtDruckbereichVon.Text = txtDruckbereichVon.Text.Trim.Substring(0, txtDruckbereichVon.Text.Trim.Length - 1)
                    Beep()
                    ' Selecting everything and then sending a Right key press moves the caret to
                    ' the end of the text after it has been reassigned.
                    txtDruckbereichVon.SelectionLength = txtDruckbereichVon.TextLength
                    System.Windows.Forms.SendKeys.Send("{Right}")
                Else
                    ' Numbers are normalised through Val, Abs and CInt, so "-3" becomes "3" and
                    ' "007" becomes "7". CInt rounds fractions half to even, so "2.5" becomes "2".
                    txtDruckbereichVon.Text = CInt(Math.Abs(Val(txtDruckbereichVon.Text))).ToString
                    ' Any start above zero switches to page-range printing, so typing a start page
                    ' on its own selects that mode.
                    If CInt(txtDruckbereichVon.Text) > 0 And radDruckenSeitenbereich.Checked = False Then
                        radDruckenSeitenbereich.Checked = True
                    End If
                    If radDruckenSeitenbereich.Checked = True Then
                        txtDruckbereichVon.Enabled = True
                        txtDruckbereichBis.Enabled = True
                    End If

                    ' A start beyond the last page resets to "1" with a beep. With 10 pages,
                    ' typing 12 gives 1, not 10.
                    If CInt(txtDruckbereichVon.Text) > clsTVFunktionen.wrGibAnzahlSeiten() Then
                        txtDruckbereichVon.Text = "1"
                        txtDruckbereichVon.SelectionLength = txtDruckbereichVon.Text.Length
                        Beep()
                    End If
                    ' An end value that is empty, zero or non-numeric is filled with the page
                    ' count. With 10 pages and an empty end, entering start 3 gives the range 3 to
                    ' 10.
                    If txtDruckbereichBis.TextLength = 0 Or CInt(Val(txtDruckbereichBis.Text)) = 0 Or Not IsNumeric(txtDruckbereichBis.Text) Then
                        txtDruckbereichBis.Text = clsTVFunktionen.wrGibAnzahlSeiten().ToString
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Validates the end page the same way as the start page, but clamps to the last page instead
    ''' of resetting.
    ''' </summary>
    Private Sub txtDruckbereichBis_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDruckbereichBis.TextChanged
        If bInit = False Then
            If txtDruckbereichBis.Text.Trim.Length > 0 Then
                If IsNumeric(txtDruckbereichBis.Text.Trim) = False Then
                    txtDruckbereichBis.Text = txtDruckbereichBis.Text.Trim.Substring(0, txtDruckbereichBis.Text.Trim.Length - 1)
                    Beep()
                    txtDruckbereichBis.SelectionLength = txtDruckbereichBis.TextLength
                    System.Windows.Forms.SendKeys.Send("{Right}")
                Else
                    txtDruckbereichBis.Text = CInt(Math.Abs(Val(txtDruckbereichBis.Text))).ToString
                    If CInt(txtDruckbereichBis.Text) > 0 And radDruckenSeitenbereich.Checked = False Then
                        radDruckenSeitenbereich.Checked = True
                    End If

                    ' With 10 pages, typing 15 becomes 10 and beeps. The start page is not
                    ' compared, so an end lower than the start is accepted here.
                    If CInt(txtDruckbereichBis.Text) > clsTVFunktionen.wrGibAnzahlSeiten() Then
                        txtDruckbereichBis.Text = clsTVFunktionen.wrGibAnzahlSeiten().ToString
                        txtDruckbereichBis.SelectionLength = txtDruckbereichBis.Text.Length
                        Beep()
                    End If
                End If
            End If
            ' This runs even when the end field is empty, so clearing the end field still sets an
            ' empty start to "1".
            If txtDruckbereichVon.Text.Trim.Length = 0 Then txtDruckbereichVon.Text = "1"
        End If
    End Sub

    ''' <summary>
    ''' Same rebuild for LAbschrift: each tray combo is bound to its own freshly queried list, then
    ''' duplex support and the default-printer colour are updated.
    ''' </summary>
    Private Sub cmbDruckerLAbschrift_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbDruckerLAbschrift.SelectedIndexChanged
        [cmbSchachtS1LAbschrift].SuspendLayout()
        [cmbSchachtS1LAbschrift].DisplayMember = "Schachtname"
        [cmbSchachtS1LAbschrift].ValueMember = "SchachtID"
        [cmbSchachtS1LAbschrift].DataSource = galvolin.common.out.Printer.Printer.GetAvailableTrays(cmbDruckerLAbschrift.Text, bStandardModus)
        [cmbSchachtS1LAbschrift].ResumeLayout()

        [cmbSchachtFolgeLAbschrift].SuspendLayout()
        [cmbSchachtFolgeLAbschrift].DisplayMember = "Schachtname"
        [cmbSchachtFolgeLAbschrift].ValueMember = "SchachtID"
        [cmbSchachtFolgeLAbschrift].DataSource = galvolin.common.out.Printer.Printer.GetAvailableTrays(Me.cmbDruckerLAbschrift.Text, bStandardModus)
        [cmbSchachtFolgeLAbschrift].ResumeLayout()

        ' Through chkLAbschriftDuplex_EnabledChanged, disabling this box also unchecks it.
        chkLAbschriftDuplex.Enabled = galvolin.common.out.Printer.Printer.IsDuplexPrinter(Me.cmbDruckerLAbschrift.Text)
        If sDefaultPrinter = Me.cmbDruckerLAbschrift.Text Then
            cmbDruckerLAbschrift.ForeColor = System.Drawing.Color.FromArgb(0, 0, 192)
        Else
            cmbDruckerLAbschrift.ForeColor = System.Drawing.Color.Black
        End If
    End Sub

    ''' <summary>
    ''' Besides copying Enabled to the S1 and F boxes, this clears the master when it becomes
    ''' disabled. Only this group does that.
    ''' </summary>
    Private Sub chkLAbschriftDuplex_EnabledChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkLAbschriftDuplex.EnabledChanged
        chkLAbschriftDuplexS1.Enabled = chkLAbschriftDuplex.Enabled
        chkLAbschriftDuplexF.Enabled = chkLAbschriftDuplex.Enabled

        If chkLAbschriftDuplex.Enabled = False Then
            ' This change is not guarded by bInit, so unless bInit is already set, the master's
            ' CheckedChanged handler also unchecks the S1 and F boxes.
            chkLAbschriftDuplex.Checked = False
        End If
    End Sub

    ''' <summary>
    ''' Auto-completes the printer text and, when the auto-change event is off, refreshes the trays
    ''' directly.
    ''' </summary>
    Private Sub cmbDruckerOriginal_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbDruckerOriginal.TextChanged
        If Not bInit Then

            ' bInit is held while CboAutoVervollständigen is called repeatedly until it returns
            ' True. TextChanged events raised during that loop skip the auto-completion, so it
            ' does not recurse.
            bInit = True
            Do While Not Helper.CboAutoVervollständigen(cmbDruckerOriginal, True)
            Loop
            bInit = False
        End If

        ' When bUseAutoChangeEvent is False, SelectedIndexChanged is called directly so that
        ' typing a printer name still reloads trays and duplex state. This call runs even while
        ' bInit is set.
        If Not bUseAutoChangeEvent Then
            cmbDruckerOriginal_SelectedIndexChanged(sender, e)
        End If
    End Sub
    ''' <summary>
    ''' Abschrift version of the same auto-complete and tray refresh.
    ''' </summary>
    Private Sub cmbDruckerAbschrift_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbDruckerAbschrift.TextChanged
        If Not bInit Then
            bInit = True
            Do While Not Helper.CboAutoVervollständigen(cmbDruckerAbschrift, True)
            Loop
            bInit = False
        End If
        If Not bUseAutoChangeEvent Then
            cmbDruckerAbschrift_SelectedIndexChanged(sender, e)
        End If
    End Sub
    ''' <summary>
    ''' LAbschrift version of the same auto-complete and tray refresh.
    ''' </summary>
    Private Sub cmbDruckerLAbschrift_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbDruckerLAbschrift.TextChanged
        If Not bInit Then
            bInit = True
            Do While Not Helper.CboAutoVervollständigen(cmbDruckerLAbschrift, True)
            Loop
            bInit = False
        End If
        If Not bUseAutoChangeEvent Then
            cmbDruckerLAbschrift_SelectedIndexChanged(sender, e)
        End If
    End Sub
    ''' <summary>
    ''' After auto-completion, standard mode re-decides whether first-page duplex is available for
    ''' the Original group.
    ''' </summary>
    Private Sub cmbSchachtS1Original_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbSchachtS1Original.TextChanged
        If Not bInit Then
            bInit = True
            Do While Not Helper.CboAutoVervollständigen(cmbSchachtS1Original, True)
            Loop
            bInit = False
            If Me.iTVPrintMode = TV_PrintMode.TV_PrintMode_Standard Then
                ' S1 duplex is enabled only when first-page and following-page trays match and the
                ' printer supports duplex. For example, two different trays on a duplex printer
                ' give False.
                chkOriginalDuplexS1.Enabled = cmbSchachtS1Original.Text = cmbSchachtFolgeOriginal.Text And galvolin.common.out.Printer.Printer.IsDuplexPrinter(cmbDruckerOriginal.Text)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Following-page counterpart: changing this tray re-evaluates the same Original S1 duplex
    ''' condition.
    ''' </summary>
    Private Sub cmbSchachtFolgeOriginal_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbSchachtFolgeOriginal.TextChanged
        If Not bInit Then
            bInit = True
            Do While Not Helper.CboAutoVervollständigen(cmbSchachtFolgeOriginal, True)
            Loop
            bInit = False
            If Me.iTVPrintMode = TV_PrintMode.TV_PrintMode_Standard Then
                chkOriginalDuplexS1.Enabled = cmbSchachtS1Original.Text = cmbSchachtFolgeOriginal.Text And galvolin.common.out.Printer.Printer.IsDuplexPrinter(cmbDruckerOriginal.Text)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Abschrift first-page tray: after auto-completion, standard mode enables S1 duplex only for
    ''' matching trays on a duplex printer.
    ''' </summary>
    Private Sub cmbSchachtS1Abschrift_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbSchachtS1Abschrift.TextChanged
        If Not bInit Then
            bInit = True
            Do While Not Helper.CboAutoVervollständigen(cmbSchachtS1Abschrift, True)
            Loop
            bInit = False
            If Me.iTVPrintMode = TV_PrintMode.TV_PrintMode_Standard Then
                chkAbschriftDuplexS1.Enabled = cmbSchachtS1Abschrift.Text = cmbSchachtFolgeAbschrift.Text And galvolin.common.out.Printer.Printer.IsDuplexPrinter(cmbDruckerAbschrift.Text)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Abschrift following-page tray, using the same S1 duplex rule as its first-page counterpart.
    ''' </summary>
    Private Sub cmbSchachtFolgeAbschrift_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbSchachtFolgeAbschrift.TextChanged
        If Not bInit Then
            bInit = True
            Do While Not Helper.CboAutoVervollständigen(cmbSchachtFolgeAbschrift, True)
            Loop
            bInit = False
            If Me.iTVPrintMode = TV_PrintMode.TV_PrintMode_Standard Then
                chkAbschriftDuplexS1.Enabled = cmbSchachtS1Abschrift.Text = cmbSchachtFolgeAbschrift.Text And galvolin.common.out.Printer.Printer.IsDuplexPrinter(cmbDruckerAbschrift.Text)
            End If
        End If
    End Sub
    ''' <summary>
    ''' LAbschrift first-page tray: after auto-completion, standard mode enables S1 duplex only when
    ''' both trays match and the printer supports duplex.
    ''' </summary>
    Private Sub cmbSchachtS1LAbschrift_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbSchachtS1LAbschrift.TextChanged
        If Not bInit Then
            bInit = True
            Do While Not Helper.CboAutoVervollständigen(cmbSchachtS1LAbschrift, True)
            Loop
            bInit = False
            If Me.iTVPrintMode = TV_PrintMode.TV_PrintMode_Standard Then
                chkLAbschriftDuplexS1.Enabled = cmbSchachtS1LAbschrift.Text = cmbSchachtFolgeLAbschrift.Text And galvolin.common.out.Printer.Printer.IsDuplexPrinter(cmbDruckerLAbschrift.Text)
            End If
        End If
    End Sub
#End Region

End Class
End Namespace
