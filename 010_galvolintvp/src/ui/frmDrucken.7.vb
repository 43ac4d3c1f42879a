' Event handlers of the print dialog keep copy counts, paper trays and duplex options,
' print-schema choice and the electronic-dispatch options in step with each other. The shared flag
' bInit works as a reentrancy guard: code sets it while changing controls itself, and handlers
' that test it skip their side effects. Print schemas are kept in oDruckschemata as pipe-separated
' control states, which AktualisiereSchemaWerte builds, the save handler writes to ini files and
' WendeDruckschemaAn applies. Naming a new schema starts in btnDruckschemaNeu_Click and finishes
' in the KeyDown or Validating handler of cmbDruckschema, all gated by bNeuesDruckschema.
Imports galvolin.common.ramain
Imports galvolin.common.dbase
Imports galvolin.common.app
Imports galvolin.common.rahelper
Imports galvolin.windows.datamanager
Imports galvolin.common.out
Imports System.Runtime.InteropServices
Imports galvolin.common.[global]
Imports galvolin.ui
Imports galvolin.common.printer
Imports System.Collections.Generic
Imports Selvolio.Office.Controls
Imports talrevik.business.textverarbeitung.Common
Imports galvolin.common.rainterfaces
Imports Microsoft.VisualBasic.Compatibility.VB6
Imports galvolin.common


Namespace ui
Partial Public Class frmDrucken
    Inherits System.Windows.Forms.Form

#Region "Control-Events"

    ''' <summary>
    ''' Autocompletes the following-pages tray of the L-Abschrift copy. In SelvoLio print mode it
    ''' then decides whether duplex from page one is offered.
    ''' </summary>
    Private Sub cmbSchachtFolgeLAbschrift_TextChanged(sender As Object, e As System.EventArgs) Handles cmbSchachtFolgeLAbschrift.TextChanged
        If Not bInit Then
            ' bInit stays set while autocompletion rewrites the text, so the TextChanged this
            ' raises does not enter this block again.
            bInit = True
            ' Repeats until the helper reports success. The loop has no other way out, so a helper
            ' that never returns True would hang the UI thread.
            Do While Not Helper.CboAutoVervollständigen(cmbSchachtFolgeLAbschrift, True)
            Loop
            bInit = False
            If iTVPrintMode = TV_PrintMode.TV_PrintMode_SelvoLio Then
                ' Duplex from page one is only allowed when page one and the following pages come
                ' from the same tray and the chosen printer can print duplex. For example,
                ' "Schacht 1" and "Schacht 2" leave the box disabled.
                chkLAbschriftDuplexS1.Enabled = (cmbSchachtS1LAbschrift.Text = cmbSchachtFolgeLAbschrift.Text) And Global.galvolin.common.out.Printer.Printer.IsDuplexPrinter(cmbDruckerLAbschrift.Text)
            End If
        End If
    End Sub

    Private Sub cmbSchachtS1Original_Validating(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles cmbSchachtS1Original.Validating
        ' Duplex only works with a single tray. Leaving either tray box of the Original with a
        ' different tray than the other clears the duplex check. The same rule is repeated below
        ' for the other copy kinds.
        If cmbSchachtS1Original.Text <> cmbSchachtFolgeOriginal.Text And chkOriginalDuplex.Checked Then chkOriginalDuplex.Checked = False
    End Sub

    Private Sub cmbSchachtFolgeOriginal_Validating(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles cmbSchachtFolgeOriginal.Validating
        If cmbSchachtS1Original.Text <> cmbSchachtFolgeOriginal.Text And chkOriginalDuplex.Checked Then chkOriginalDuplex.Checked = False
    End Sub

    Private Sub cmbSchachtS1LAbschrift_Validating(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles cmbSchachtS1LAbschrift.Validating
        If cmbSchachtS1LAbschrift.Text <> cmbSchachtFolgeLAbschrift.Text And chkLAbschriftDuplex.Checked Then chkLAbschriftDuplex.Checked = False
    End Sub

    Private Sub cmbSchachtFolgeLAbschrift_Validating(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles cmbSchachtFolgeLAbschrift.Validating
        If cmbSchachtS1LAbschrift.Text <> cmbSchachtFolgeLAbschrift.Text And chkLAbschriftDuplex.Checked Then chkLAbschriftDuplex.Checked = False
    End Sub

    Private Sub cmbSchachtFolgeAbschrift_Validating(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles cmbSchachtFolgeAbschrift.Validating
        If cmbSchachtS1Abschrift.Text <> cmbSchachtFolgeAbschrift.Text And chkAbschriftDuplex.Checked Then chkAbschriftDuplex.Checked = False
    End Sub

    Private Sub cmbSchachtS1Abschrift_Validating(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles cmbSchachtS1Abschrift.Validating
        If cmbSchachtS1Abschrift.Text <> cmbSchachtFolgeAbschrift.Text And chkAbschriftDuplex.Checked Then chkAbschriftDuplex.Checked = False
    End Sub

    ''' <summary>
    ''' Whenever the check box flips while bInit is clear, an empty, zero or non-numeric count is
    ''' set to 1. Val returns 0 for such text, so "" and "abc" both become "1".
    ''' </summary>
    Private Sub chkAufdruckOriginal_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles chkAufdruckOriginal.CheckedChanged
        If Not bInit Then
            If CInt(Val(txtAnzahlOriginal.Text)) = 0 Then txtAnzahlOriginal.Text = "1"
        End If
    End Sub

    Private Sub txtAnzahlOriginal_Enter(sender As Object, e As System.EventArgs) Handles txtAnzahlOriginal.Enter
        If Not bInit Then
            ' Entering an empty count box fills in 1. SelectAll makes the first keystroke replace
            ' it. bInit keeps the programmatic change from setting off the guarded handlers.
            If CInt(Val(txtAnzahlOriginal.Text)) = 0 Then
                bInit = True
                txtAnzahlOriginal.Text = "1"
                txtAnzahlOriginal.SelectAll()
                bInit = False
            End If
        End If
    End Sub

    ''' <summary>
    ''' Shared click handler for all six count boxes. A left click adds one copy and a right click
    ''' removes one. Example: "1" right-clicked becomes "0" and then an empty box; an empty box
    ''' left-clicked becomes "1".
    ''' </summary>
    Private Sub txtAnzahl_MouseClick(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles txtAnzahlOriginal.MouseClick, txtAnzahlBeglaubigteAbschrift.MouseClick, txtAnzahlAbschrift.MouseClick, txtAnzahlEntwurf.MouseClick, txtAnzahlAbschriftFrei.MouseClick, txtAnzahlLAbschrift.MouseClick
        Dim oTextbox As TextBox = Nothing

        ' Only an exact TextBox is handled. For other senders only the tooltip part below runs.
        If sender.GetType Is GetType(TextBox) Then oTextbox = CType(sender, TextBox)
        If Not (oTextbox Is Nothing) Then
            ' Focusing the clicked box is tied to a program parameter, so it only happens when
            ' that parameter is active.
            If Helper.AufParameterAktiv(eParameterTVPrint.GenderKeydownSetFocus, 0) Then
                oTextbox.Focus()
            End If
            If e.Button = Windows.Forms.MouseButtons.Left Then
                oTextbox.Text = (CInt(Val(oTextbox.Text)) + 1).ToString()
            ElseIf e.Button = Windows.Forms.MouseButtons.Right Then
                oTextbox.Text = (CInt(Val(oTextbox.Text)) - 1).ToString()
                If CInt(Val(oTextbox.Text)) <= 0 Then oTextbox.Text = String.Empty
            End If
        End If
        ' iAnzahltETB is shared with the hover handler, so the stETB hint is attached at most five
        ' times in total. On a click it shows with no delay.
        If iAnzahltETB < 5 Then
            ToolTip1.AutomaticDelay = 0
            ToolTip1.SetToolTip(sender, stETB)
            iAnzahltETB += 1
        End If
    End Sub

    ''' <summary>
    ''' Sets bInit while the pointer rests on a count box. A click that empties a count then
    ''' unchecks the matching Aufdruck box through its TextChanged handler, and the guarded
    ''' CheckedChanged handler does not reset the count to 1.
    ''' </summary>
    Private Sub txtAnzahl_MouseHover(sender As Object, e As System.EventArgs) Handles txtAnzahlOriginal.MouseHover, txtAnzahlBeglaubigteAbschrift.MouseHover, txtAnzahlAbschrift.MouseHover, txtAnzahlEntwurf.MouseHover, txtAnzahlAbschriftFrei.MouseHover, txtAnzahlLAbschrift.MouseHover
        bInit = True
        ' Hover uses a 0.7 s delay and a 3 s display time, unlike the instant tooltip on click. It
        ' counts against the same five-time limit.
        If iAnzahltETB < 5 Then

            ToolTip1.AutomaticDelay = 700
            ToolTip1.AutoPopDelay = 3000
            ToolTip1.SetToolTip(sender, stETB)
            iAnzahltETB += 1
        End If
    End Sub

    Private Sub txtAnzahl_MouseLeave(sender As Object, e As System.EventArgs) Handles txtAnzahlOriginal.MouseLeave, txtAnzahlBeglaubigteAbschrift.MouseLeave, txtAnzahlAbschrift.MouseLeave, txtAnzahlEntwurf.MouseLeave, txtAnzahlAbschriftFrei.MouseLeave, txtAnzahlLAbschrift.MouseLeave
        ' Clears the guard set on hover, so the check-box and Enter handlers act normally again.
        bInit = False
    End Sub

    ''' <summary>
    ''' The dummy context menu is never shown. On the print tab a right click is turned into a
    ''' decrement of the count box under the pointer.
    ''' </summary>
    Private Sub mnuDummy_Opening(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles mnuDummy.Opening
        Dim objControl As Object
        ' The screen position is taken once and converted into GroupBox2 client coordinates,
        ' because GetChildAtPoint expects coordinates of that group box.
        Dim MouseScreenPosition As Point = New Point(Control.MousePosition.X, Control.MousePosition.Y)
        Dim MousePos As Point

        e.Cancel = True

        If TabControl1.SelectedTab Is TabDrucken Then
            MousePos = GroupBox2.PointToClient(MouseScreenPosition)
            objControl = GroupBox2.GetChildAtPoint(MousePos)

            ' The child can be any control inside GroupBox2. txtAnzahl_MouseClick ignores senders
            ' that are not TextBoxes, apart from the tooltip.
            If Not (objControl Is Nothing) Then
                ' Restlichen Code beim Baseevent über folgenden Dummy aufrufen...
                txtAnzahl_MouseClick(objControl, New Windows.Forms.MouseEventArgs(Windows.Forms.MouseButtons.Right, 1, Control.MousePosition.X, Control.MousePosition.Y, 0))
            End If
            Exit Sub
        End If

    End Sub

    Private Sub chkAufdruckBeglaubigteAbschrift_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles chkAufdruckBeglaubigteAbschrift.CheckedChanged
        If Not bInit Then
            If CInt(Val(txtAnzahlBeglaubigteAbschrift.Text)) = 0 Then txtAnzahlBeglaubigteAbschrift.Text = "1"
        End If
    End Sub

    Private Sub cmbAufdruckAbschrift_TextChanged(sender As System.Object, e As System.EventArgs) Handles cmbAufdruckAbschrift.TextChanged
    End Sub

    Private Sub cmbAufdruckLAbschrift_TextChanged(sender As System.Object, e As System.EventArgs) Handles cmbAufdruckLAbschrift.TextChanged
    End Sub

    ''' <summary>
    ''' Key handling for the schema combo. It has separate paths for finishing a new schema name,
    ''' clearing the text, and choosing between applying and only browsing a schema.
    ''' </summary>
    Private Sub cmbDruckschema_KeyDown(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles cmbDruckschema.KeyDown

        If e.KeyCode = System.Windows.Forms.Keys.Tab Or e.KeyCode = Windows.Forms.Keys.Enter Then
            ' Tab or Enter while a new name is being typed commits it. Moving focus away raises
            ' cmbDruckschema_Validating while bNeuesDruckschema is still True, which creates the
            ' schema. The flags are reset only after that, and focus then returns to the combo.
            If bNeuesDruckschema Then
                e.Handled = True
                Me.SelectNextControl(cmbDruckschema, True, True, True, True)
                cmbDruckschema.Focus()
                bKeinDruckschemaAnwenden = False
                bNeuesDruckschema = False
                ' The new-schema button comes back only for users with the administrator right.
                btnDruckschemaNeu.Enabled = HatErDasVerwalterRecht("cmbDruckschema_KeyDown")
                bInit = False
                Exit Sub
            End If
        End If

        ' Outside naming mode, Delete and Backspace wipe the whole text at once instead of single
        ' characters, so autocompletion can start again.
        If ((e.KeyCode = System.Windows.Forms.Keys.Delete) Or (e.KeyCode = Windows.Forms.Keys.Back)) And Not bNeuesDruckschema Then
            cmbDruckschema.Text = String.Empty
            e.Handled = True
            Exit Sub
        End If

        ' Enter applies the schema on the next TextChanged. Any other key opens the list and sets
        ' bKeinDruckschemaAnwenden, so arrow browsing does not apply each schema it passes.
        If e.KeyCode = Windows.Forms.Keys.Enter Then
            bKeinDruckschemaAnwenden = False
        ElseIf Not cmbDruckschema.DroppedDown And Not bNeuesDruckschema Then
            cmbDruckschema.DroppedDown = True
            bKeinDruckschemaAnwenden = True
        Else
            bKeinDruckschemaAnwenden = True
        End If

    End Sub

    ''' <summary>
    ''' Leaving the combo re-enables automatic schema application that KeyDown or TextChanged may
    ''' have turned off.
    ''' </summary>
    Private Sub cmbDruckschema_Leave(sender As Object, e As System.EventArgs) Handles cmbDruckschema.Leave
        bUseAutoChangeEvent = True
        bKeinDruckschemaAnwenden = False
    End Sub

    ''' <summary>
    ''' Loads the two save flags stored with the selected schema and shows them in the save check
    ''' boxes. It then enables or disables those boxes.
    ''' </summary>
    Private Sub cmbDruckschema_SelectedIndexChanged(sender As Object, e As System.EventArgs) Handles cmbDruckschema.SelectedIndexChanged
        Dim sFile As String
        Dim sValues As String
        Dim bDDSpeichern As Boolean
        Dim bEAkteSpeichern As Boolean
        Dim sSection As String

        sFile = vbNullString

        If Not bInit Then
            bKeinDruckschemaAnwenden = False
        End If

        ' sFile is only filled when the DD save mode bit is set in iSaveModiPoss. Without that bit
        ' the flag loading below is skipped.
        If ((iSaveModiPoss And Save_Modi_Poss.SAVE_MODE_DD) = Save_Modi_Poss.SAVE_MODE_DD) Then
            sFile = cmbDruckschema.Text.Trim
        End If

        If Not String.IsNullOrEmpty(sFile) Then
            Try
                ' The individual schema keeps its flags in the user's own ini (sIniFile). Every
                ' other schema reads them from the shared WWDRCK ini that clsIniPrepare reports.
                If sFile = ksSchemaIndividuell Then
                    sValues = RARuntime.Instance.RAGetProfile("DruckSaveschema", sFile, String.Empty, sIniFile)
                Else
                    Dim oIniPrepare As clsIniPrepare = New clsIniPrepare(Me.Name)

                    sSection = oIniPrepare.sWWDRCKiniPfad
                    sValues = RARuntime.Instance.RAGetProfile("DruckSaveschema", sFile, String.Empty, sSection)
                    oIniPrepare.Dispose()
                End If

                ' The stored value is a digit string such as "10". Character 1 is the E-Akte flag
                ' and character 2 is the DD flag, so "10" gives E-Akte True and DD False. Any
                ' other length, including a missing entry, turns both off.
                If sValues.Length = 2 Or sValues.Length = 3 Then
                    bEAkteSpeichern = CType(sValues.Substring(0, 1), Boolean)
                    bDDSpeichern = CType(sValues.Substring(1, 1), Boolean)
                Else
                    bEAkteSpeichern = False
                    bDDSpeichern = False
                End If

                ' mbGEohneAktenretent forces E-Akte saving on, whatever the schema stored.
                If mbGEohneAktenretent Then bEAkteSpeichern = True

                ' Ablegewesens-Modi aktiv? = Alles darf neu eingestellt werden!
                If mbLogik2016 And bEAkteSpeichern And bDDSpeichern Then
                    bEAkteSpeichern = False
                End If

                ' With both modes available, or with mbLogik2016, each flag gets its own box.
                ' Otherwise one combined box is checked if a flag is set whose mode bit is present
                ' in iSaveModiPoss.
                If iSaveModiPoss = Save_Modi_Poss.SAVE_MODE_BOTH Or mbLogik2016 Then
                    ' Checkboxen individuell setzen
                    EAkteSpeichernSetCheck(bEAkteSpeichern)
                    DDSpeichernSetCheck(bDDSpeichern)
                Else
                    ' Old Mode = Eine Speicherchkbox 
                    If bEAkteSpeichern And ((iSaveModiPoss And Save_Modi_Poss.SAVE_MODE_EAKTE) = 0) Then
                        bEAkteSpeichern = False
                    End If
                    If bDDSpeichern And ((iSaveModiPoss And Save_Modi_Poss.SAVE_MODE_DD) = 0) Then
                        bDDSpeichern = False
                    End If
                    chkDokumentSpeichern.Checked = CType(bEAkteSpeichern Or bDDSpeichern, Boolean)
                End If
            Catch exOGI As Exception
                ' Any failure while reading or converting the stored flags is shown to the user,
                ' and the rest of the handler still runs.
                MsgBox(exOGI)
            End Try
        End If

        If (iSaveModiPoss And Save_Modi_Poss.SAVE_MODE_DD) = Save_Modi_Poss.SAVE_MODE_DD Then
            ' The E-Akte box is additionally blocked by mbGEohneAktenretent unless mbLogik2016 is
            ' set, because that flag has already forced E-Akte saving on.
            Dim bSaveModiEnable As Boolean = SaveEnabled()
            DDSpeichernAblen(bSaveModiEnable)
            If (mbLogik2016) Then
                EAkteSpeichernAblen(bSaveModiEnable)
            Else
                EAkteSpeichernAblen(bSaveModiEnable And (Not mbGEohneAktenretent))
            End If

        End If

    End Sub

    ''' <summary>
    ''' The first schema in the list (index 0) always allows changing the save options. Other
    ''' schemas need the administrator right or a mobile-box environment.
    ''' </summary>
    Private Function SaveEnabled() As Boolean
        Dim returnvalue As Boolean

        If cmbDruckschema.SelectedIndex <> 0 Then
            returnvalue = HatErDasVerwalterRecht("SaveEnabled") Or Helper.IsRMMobilBox()
        Else
            returnvalue = True
        End If
        Return returnvalue
    End Function

    ''' <summary>
    ''' Autocompletes the schema name and, unless browsing was flagged in KeyDown, applies the
    ''' matching schema at once. Naming mode skips all of this so a name being typed is not matched
    ''' against existing schemas.
    ''' </summary>
    Private Sub cmbDruckschema_TextChanged(sender As Object, e As System.EventArgs) Handles cmbDruckschema.TextChanged
        If Not bNeuesDruckschema And Not bInit Then
            bInit = True
            Do While Not Helper.CboAutoVervollständigen(cmbDruckschema, True)
            Loop
            bUseAutoChangeEvent = False
            If Not bKeinDruckschemaAnwenden Then
                WendeDruckschemaAn(cmbDruckschema.Text, False)
                ' A schema that has just been applied has no unsaved changes, so saving is
                ' disabled until something changes again.
                btnDruckschemaSpeichern.Enabled = False
            End If
            bInit = False
        End If
    End Sub

    Private Sub chkAufdruckAbschrift_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles chkAufdruckAbschrift.CheckedChanged
        If Not bInit Then
            If CInt(Val(txtAnzahlAbschrift.Text)) = 0 Then txtAnzahlAbschrift.Text = "1"
        End If
    End Sub

    ''' <summary>
    ''' Choosing a page range opens the from/to boxes and defaults an empty or zero start page to 1.
    ''' </summary>
    Private Sub radDruckenSeitenbereich_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles radDruckenSeitenbereich.CheckedChanged
        If Not bInit Then

            txtDruckbereichVon.Enabled = True
            txtDruckbereichBis.Enabled = True

            If CInt(Val(txtDruckbereichVon.Text)) = 0 Then txtDruckbereichVon.Text = "1"
        End If
    End Sub

    ''' <summary>
    ''' Writes the schemas to the ini files. Administrators rewrite all shared schemas; everyone
    ''' else saves only the individual schema to their own ini.
    ''' </summary>
    Private Sub btnDruckschemaSpeichern_Click(sender As System.Object, e As System.EventArgs) Handles btnDruckschemaSpeichern.Click
        Dim oIniprepare As clsIniPrepare = New clsIniPrepare(Nothing)
        Dim sDruckFile As String
        Dim sNeuesSchema As String
        Dim iSchemaZahl As Integer
        Dim j As Integer

        If bNeuesDruckschema Then
            Exit Sub
        End If

        Try
            ' Moving focus to the combo and pumping messages lets pending Validating and Leave
            ' events finish, for example a new schema name, before the values are written.
            cmbDruckschema.Focus()
            System.Windows.Forms.Application.DoEvents()

            sDruckFile = oIniprepare.sWWDRCKiniPfad
            If Not HatErDasVerwalterRecht("btnDruckschemaSpeichern_Click") Then
                clsTVFunktionen.ShowMessageBox(clsTVFunktionen.MSG_INTERFACE_INFORMATION, "Ohne Verwalter-Recht wird lediglich das" & vbCrLf & _
                                "individuelle Druckschema gespeichert!", vbOKOnly + vbInformation)
            Else
                clsTVFunktionen.wrSetStatusBarText("Verwalterrechte... speichere übrige Druckschemen")
                ' Position 0 of oDruckschemata is the individual schema, which belongs to the
                ' user's ini. The shared count is therefore one less than the dictionary size, and
                ' entries 1 to n are written.
                iSchemaZahl = oDruckschemata.Count - 1
                Helper.SetIniEntryFromFile("Druckschemata", "Schemazahl", iSchemaZahl.ToString, sDruckFile)

                For j = 1 To iSchemaZahl
                    Helper.SetIniEntryFromFile("Druckschemata", j.ToString, oDruckschemata.Values(j), sDruckFile)

                    ' The first pipe-separated field of a stored schema is its name. Only the
                    ' schema now shown in the combo gets its save flags written, as a two-digit
                    ' string such as "01".
                    sNeuesSchema = oDruckschemata.Values(j).Split({"|"}, StringSplitOptions.None)(0)
                    If sNeuesSchema.Trim = cmbDruckschema.Text.Trim Then
                        Helper.SetIniEntryFromFile("DruckSaveschema", sNeuesSchema, _
                                             IIf(EAkteSpeichernGetChecked, "1", "0").ToString & IIf(DDSpeichernGetChecked, "1", "0").ToString, _
                                             sDruckFile)
                    End If
                Next
                ' Clears the entry just past the new count if it still has a value. After a
                ' deletion, for example from 5 to 4 shared schemas, the old entry 5 would
                ' otherwise stay in the file.
                If RARuntime.Instance.RAGetProfile("Druckschemata", (iSchemaZahl + 1).ToString, "", sDruckFile).Length > 0 Then
                    Helper.SetIniEntryFromFile("Druckschemata", (iSchemaZahl + 1).ToString, "", sDruckFile)
                End If

                ' sIniFile statt sDruckFile, da es sich um eine *.ini-Einstellung des angemeldeten Benutzers handelt.
                Helper.SetIniEntryFromFile("Druckschemata", "SchemaAktuell", cmbDruckschema.Text, sIniFile)
            End If

            clsTVFunktionen.wrSetStatusBarText("Speichere individuelles Druckschema")
            ' The individual schema is always saved to the user's ini as entry "0", with or
            ' without the administrator right.
            Helper.SetIniEntryFromFile("Druckschemata", "0", oDruckschemata.Item(ksSchemaIndividuell), sIniFile)
            If (cmbDruckschema.Text.Trim = ksSchemaIndividuell) Then
                Helper.SetIniEntryFromFile("DruckSaveschema", oDruckschemata.Values(0).Split({"|"}, StringSplitOptions.None)(0), _
                                     IIf(EAkteSpeichernGetChecked, "1", "0").ToString & IIf(DDSpeichernGetChecked, "1", "0").ToString, _
                                     sIniFile)
            End If

            SavePrinterProfiles()
        Catch exDSS As Exception
            clsTVFunktionen.GenerateError("btnDruckschemaSpeichern", exDSS)
        Finally
            ' The save button is disabled and focus restored even if saving failed, since the
            ' finally block always runs.
            btnDruckschemaSpeichern.Enabled = False
            cmbDruckschema.Focus()
        End Try

    End Sub

    ''' <summary>
    ''' Serializes the states of the controls in Me.oControls into one pipe-separated string and
    ''' stores it under the name in the combo. The field order is the order of that array, which the
    ''' stored strings depend on.
    ''' </summary>
    Private Sub AktualisiereSchemaWerte(Optional ByVal bNeuEintrag As Boolean = False)
        Dim oControl As Control
        Dim sNeueWerte As String = String.Empty
        Dim oControls As Control()

        If bEnableUpdateSchema Then

            ' Only controls of exactly one of the listed types add a field, because the types are
            ' compared exactly. A null slot still adds an empty field so the positions after it
            ' keep their place. Example: a TextBox "2", a checked CheckBox and a null slot give
            ' "2|1||", which is trimmed to "2|1|".
            oControls = Me.oControls
            For Each oControl In oControls
                If Not oControl Is Nothing Then
                    If oControl.GetType Is GetType(TextBox) Then
                        sNeueWerte &= CType(oControl, System.Windows.Forms.TextBox).Text & "|"
                    ElseIf oControl.GetType Is GetType(RadioButton) Then
                        sNeueWerte &= IIf(CType(oControl, System.Windows.Forms.RadioButton).Checked, "1", "0").ToString & "|"
                    ElseIf oControl.GetType Is GetType(XPRadioButton) Then
                        sNeueWerte &= IIf(CType(oControl, galvolin.ui.XPRadioButton).Checked, "1", "0").ToString & "|"
                    ElseIf oControl.GetType Is GetType(CheckBox) Then
                        sNeueWerte &= IIf(CType(oControl, System.Windows.Forms.CheckBox).Checked, "1", "0").ToString & "|"
                    ElseIf oControl.GetType Is GetType(XPCheckButton) Then
                        ' The Signaturmappe state is always stored as "0", so applying a schema
                        ' never turns it on.
                        If oControl Is chkSignaturmappe Then
                            sNeueWerte &= "0|"
                        Else
                            sNeueWerte &= IIf(CType(oControl, galvolin.ui.XPCheckButton).Checked, "1", "0").ToString & "|"
                        End If
                    ElseIf oControl.GetType Is GetType(ComboBox) Then
                        sNeueWerte &= CType(oControl, System.Windows.Forms.ComboBox).Text & "|"
                    End If
                Else
                    sNeueWerte &= "|"
                End If
            Next

            ' Drops the final separator. A string that is just "|" keeps it because its length is
            ' 1.
            If sNeueWerte.Length > 1 Then sNeueWerte = sNeueWerte.Substring(0, sNeueWerte.Length - 1)

            ' An existing schema is overwritten. An unknown name is added only when bNeuEintrag is
            ' set, so ordinary updates cannot create schemas by accident.
            If oDruckschemata.ContainsKey(cmbDruckschema.Text) Then
                oDruckschemata.Item(cmbDruckschema.Text) = sNeueWerte
            Else
                If bNeuEintrag Then
                    oDruckschemata.Add(cmbDruckschema.Text, sNeueWerte)
                End If
            End If

        End If

    End Sub

    ''' <summary>
    ''' Enters naming mode: the combo is cleared for the new name, with bInit set so the cleared
    ''' text is not autocompleted or applied, and the button stays disabled until naming ends.
    ''' </summary>
    Private Sub btnDruckschemaNeu_Click(sender As System.Object, e As System.EventArgs) Handles btnDruckschemaNeu.Click
        bNeuesDruckschema = True
        bUseAutoChangeEvent = False
        bInit = True
        clsTVFunktionen.wrSetStatusBarText("Neue Druckschemabezeichnung eingeben!")
        cmbDruckschema.ResetText()
        cmbDruckschema.Focus()
        btnDruckschemaNeu.Enabled = False
        bInit = False
    End Sub

    ''' <summary>
    ''' Asks for a schema name in a dialog until one is entered that is non-empty, differs from the
    ''' given name and is not in oDruckschemata. Cancel returns an empty string. While the dialog is
    ''' open the form's help keyword is switched and restored afterwards.
    ''' </summary>
    Private Function GibAndereBezeichnung(ByVal sBezeichnung As String) As String
        Dim oInputBox As frmInputBox
        Dim bExit As Boolean
        Dim sRueck As String
        Dim sOriginalHilfeThema As String = Nothing

        oInputBox = New frmInputBox(Me.Name, sHelpfile, oXPTrace, 5300)
        sOriginalHilfeThema = RaHelpProvider1.GetHelpKeyword(Me)
        RaHelpProvider1.SetHelpKeyword(Me, "5330")
        clsTVFunktionen.CenterDialog(oInputBox)


        With oInputBox
            .Text = " Neues Druckschema erstellen"
            .Eingabe = sBezeichnung
            .Meldungszeile = "Neue Bezeichnung:"
            Do
                bExit = True
                ' Entering the same name again, an empty name or an existing name shows the dialog
                ' again. Example: entering an existing schema name keeps bExit False and loops.
                If .ShowDialog = Windows.Forms.DialogResult.OK Then
                    If .Eingabe.Trim <> sBezeichnung Then
                        sBezeichnung = .Eingabe.Trim
                        If (sBezeichnung.Length > 0) Then
                            bExit = Not oDruckschemata.ContainsKey(sBezeichnung)
                        Else
                            bExit = False
                        End If
                    Else
                        bExit = False
                    End If
                Else
                    ' Cancel leaves bExit True, so the loop ends and the empty name tells the
                    ' caller that naming was given up.
                    sBezeichnung = String.Empty
                End If
            Loop While Not bExit

            sRueck = sBezeichnung

            .Close()
            .Dispose()
        End With

        If Not String.IsNullOrEmpty(sOriginalHilfeThema) Then RaHelpProvider1.SetHelpKeyword(Me, sOriginalHilfeThema)
        Return sRueck
    End Function

    ''' <summary>
    ''' Finishes naming mode when the combo loses focus. It checks the name, asks for another name
    ''' if needed, then creates the schema and saves it to the ini files.
    ''' </summary>
    Private Sub cmbDruckschema_Validating(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles cmbDruckschema.Validating
        Dim oIniprepare As clsIniPrepare = New clsIniPrepare(Nothing)
        Dim sToken As String
        Dim bUseAutoChangeEventHold As Boolean
        Dim iSchemaZahl As Integer
        Dim sSchemaNeu As String = Nothing
        Dim sNameNeu As String = Nothing

        If bNeuesDruckschema Then
            sToken = cmbDruckschema.Text.Trim

            ' When trimming changed the text, sSchemaNeu records it so the combo text is replaced
            ' with the trimmed name further down.
            If sToken <> cmbDruckschema.Text Then
                sSchemaNeu = sToken
            End If

            ' sNameNeu holds the warning text. An empty name and a name already in oDruckschemata
            ' both set it.
            If sToken.Trim.Length = 0 Then
                sNameNeu = "Druckschema ohne Bezeichnung nicht zulässig." & vbCr & "Bitte wählen Sie eine Bezeichnung."
            ElseIf oDruckschemata.ContainsKey(sToken) Then
                sNameNeu = "Achtung: Druckschema mit dieser Bezeichnung schon vorhanden." & vbCr & "Bitte wählen Sie einen anderen Namen."
            End If

            If Not String.IsNullOrEmpty(sNameNeu) Then
                MsgBox(sNameNeu, MsgBoxStyle.OkOnly, "Neues Druckschema erstellen")

                sSchemaNeu = GibAndereBezeichnung(sToken)

                ' Cancelling the rename dialog ends naming mode without creating a schema and
                ' enables the new-schema button again.
                If String.IsNullOrEmpty(sSchemaNeu) Then
                    bNeuesDruckschema = False
                    btnDruckschemaNeu.Enabled = True
                    Exit Sub
                Else
                    sToken = sSchemaNeu
                End If

            End If

            ' Only a name that is not yet in the list is created, so a second Validating for the
            ' same name does nothing.
            If Not cmbDruckschema.Items.Contains(sToken) Then
                bUseAutoChangeEvent = False
                If Not String.IsNullOrEmpty(sSchemaNeu) Then cmbDruckschema.Text = sToken
                cmbDruckschema.Items.Add(sToken)

                ' Updating schema values is forced on for this call and the previous setting
                ' restored afterwards. bUseAutoChangeEventHold only keeps the old value of
                ' bEnableUpdateSchema.
                bUseAutoChangeEventHold = bEnableUpdateSchema
                bEnableUpdateSchema = True
                AktualisiereSchemaWerte(True)

                ' The new schema was added last, so its position count - 1 is also its number in
                ' the shared ini. Shared number and count are the same value.
                iSchemaZahl = oDruckschemata.Count - 1
                Helper.SetIniEntryFromFile("Druckschemata", iSchemaZahl.ToString, oDruckschemata.Values(iSchemaZahl), oIniprepare.sWWDRCKiniPfad)
                Helper.SetIniEntryFromFile("Druckschemata", "Schemazahl", iSchemaZahl.ToString, oIniprepare.sWWDRCKiniPfad)
                Helper.SetIniEntryFromFile("Druckschemata", "SchemaAktuell", cmbDruckschema.Text, sIniFile)
                LeseDruckschemata()
                ' bInit is set while the new schema is applied, so the TextChanged and
                ' CheckedChanged handlers it raises do nothing extra.
                bInit = True
                WendeDruckschemaAn(sToken, False)
                bNeuesDruckschema = False
                btnDruckschemaNeu.Enabled = True

                bEnableUpdateSchema = bUseAutoChangeEventHold
                bInit = False
                bUseAutoChangeEvent = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Deletes the shown schema after the user confirms, then rewrites the ini files through the
    ''' save handler, reloads the schemas and falls back to the first one.
    ''' </summary>
    Private Sub DruckschemaLöschenToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles DruckschemaLöschenToolStripMenuItem.Click
        Dim oIniPrepare As clsIniPrepare = New clsIniPrepare(Nothing)
        Dim sSchemaName As String
        Dim iIndexSchema As Integer
        Dim sOriginalHilfeThema As String = Nothing

        sOriginalHilfeThema = RaHelpProvider1.GetHelpKeyword(Me)
        RaHelpProvider1.SetHelpKeyword(Me, "5320")
        sSchemaName = cmbDruckschema.Text
        If clsTVFunktionen.ShowMessageBox(clsTVFunktionen.MSG_INTERFACE_QUESTION, "Möchten Sie das ausgewählte Druckschema" & vbNewLine & sSchemaName & " wirklich löschen?", vbYesNo) = vbYes Then
            iIndexSchema = cmbDruckschema.FindStringExact(sSchemaName)
            ' The first four list entries (indices 0 to 3) cannot be deleted. A name not in the
            ' list gives -1 and ends up here too.
            If iIndexSchema > 3 Then
                cmbDruckschema.Items.RemoveAt(iIndexSchema)
                oDruckschemata.Remove(sSchemaName)
                ' Calling the save handler rewrites the shared list without the removed schema and
                ' clears the last slot it left.
                btnDruckschemaSpeichern_Click(sender, e)
                LeseDruckschemata()

                cmbDruckschema.SelectedIndex = 0
                WendeDruckschemaAn(cmbDruckschema.Text, False)
            Else
                clsTVFunktionen.ShowMessageBox(clsTVFunktionen.MSG_INTERFACE_INFORMATION, "Dieses Druckschema kann nicht gelöscht werden!", vbInformation)
            End If
        End If

        If Not String.IsNullOrEmpty(sOriginalHilfeThema) Then RaHelpProvider1.SetHelpKeyword(Me, sOriginalHilfeThema)
    End Sub

    ''' <summary>
    ''' Signaturmappe and RAepost are mutually exclusive, and Signaturmappe can only stay checked
    ''' while GrpERV is enabled. Attach-to-PDF follows whether either one is checked.
    ''' </summary>
    Private Sub chkSignaturmappe_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles chkSignaturmappe.CheckedChanged

        If GrpERV.Enabled Then
            If chkSignaturmappe.Checked Then
                ' Clearing RAepost raises its own handler, which works out attach-to-PDF again
                ' before this handler does the same.
                chkRAepost.Checked = False
            End If
        Else
            chkSignaturmappe.Checked = False
        End If

        chkChngAttachToPDF.Checked = CBool(chkSignaturmappe.Checked) Or CBool(chkRAepost.Checked)
    End Sub

    Private Sub chkRAepost_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles chkRAepost.CheckedChanged

        If chkRAepost.Checked Then
            chkSignaturmappe.Checked = False
        End If

        chkChngAttachToPDF.Checked = CBool(chkSignaturmappe.Checked) Or CBool(chkRAepost.Checked)
    End Sub

    ''' <summary>
    ''' Disabling the electronic-dispatch group clears both options, which in turn clears
    ''' attach-to-PDF through their handlers. The attach box is only usable while the group is
    ''' enabled.
    ''' </summary>
    Private Sub GrpERV_EnabledChanged(sender As Object, e As System.EventArgs) Handles GrpERV.EnabledChanged
        If Not GrpERV.Enabled Then
            Me.chkSignaturmappe.Checked = False
            Me.chkRAepost.Checked = False
        End If
        chkChngAttachToPDF.Enabled = Me.GrpERV.Enabled
    End Sub


#End Region

#Region "Anzahl Klebbares hat verteiler => An- / Abklemmen"

    ''' <summary>
    ''' A count above zero checks the matching Aufdruck box if it is enabled, and zero unchecks it.
    ''' The flag is then handed to CheckForVerteiler. The next two handlers do the same for their
    ''' copy kinds.
    ''' </summary>
    Private Sub txtAnzahlAbschrift_TextChanged(sender As Object, e As System.EventArgs) Handles txtAnzahlAbschrift.TextChanged
        Dim bHasVerteiler As Boolean

        bHasVerteiler = GetAnzahlEx(txtAnzahlAbschrift) > 0
        If chkAufdruckAbschrift.Enabled Then chkAufdruckAbschrift.Checked = bHasVerteiler
        CheckForVerteiler(bHasVerteiler)

    End Sub

    Private Sub txtAnzahlBeglaubigteAbschrift_TextChanged(sender As Object, e As System.EventArgs) Handles txtAnzahlBeglaubigteAbschrift.TextChanged
        Dim bHasVerteiler As Boolean

        bHasVerteiler = GetAnzahlEx(txtAnzahlBeglaubigteAbschrift) > 0
        If chkAufdruckBeglaubigteAbschrift.Enabled Then chkAufdruckBeglaubigteAbschrift.Checked = bHasVerteiler
        CheckForVerteiler(bHasVerteiler)
    End Sub

    Private Sub txtAnzahlOriginal_TextChanged(sender As Object, e As System.EventArgs) Handles txtAnzahlOriginal.TextChanged
        Dim bHasVerteiler As Boolean

        bHasVerteiler = GetAnzahlEx(txtAnzahlOriginal) > 0
        If chkAufdruckOriginal.Enabled Then chkAufdruckOriginal.Checked = bHasVerteiler
        CheckForVerteiler(bHasVerteiler)
    End Sub

    ''' <summary>
    ''' Draft, free copy and L-Abschrift have no Aufdruck box, so only the count flag is passed on.
    ''' </summary>
    Private Sub txtAnzahlEntwurf_TextChanged(sender As Object, e As System.EventArgs) Handles txtAnzahlEntwurf.TextChanged
        CheckForVerteiler(GetAnzahlEx(txtAnzahlEntwurf) > 0)
    End Sub

    Private Sub txtAnzahlAbschriftFrei_TextChanged(sender As Object, e As System.EventArgs) Handles txtAnzahlAbschriftFrei.TextChanged
        CheckForVerteiler(GetAnzahlEx(txtAnzahlAbschriftFrei) > 0)
    End Sub

    Private Sub txtAnzahlLAbschrift_TextChanged(sender As Object, e As System.EventArgs) Handles txtAnzahlLAbschrift.TextChanged
        CheckForVerteiler(GetAnzahlEx(txtAnzahlLAbschrift) > 0)
    End Sub

#End Region

End Class
End Namespace
