' Partial form class for a print dialog. It hands the caller the user's save choices, StampIT
' parameters and attachment list through properties, and handles OK/Cancel, keyboard shortcuts,
' loading, showing and closing. Load converts print schemas if needed, fetches printers and calls
' InitFormular. Shown then reports the conversion result, which it reads from bKonvertiere and
' bKonvertierungOK. OK and Cancel hide the form rather than close it and set DialogResult, so the
' caller reads the properties afterwards. FormClosing stores the current schema name and detaches
' the E-Brief mouse handler.
Imports galvolin.common.contracts
Imports galvolin.common.ramain
Imports galvolin.common.utils
Imports galvolin.common.xptrace
Imports galvolin.tvp.collab


Namespace ui
Partial Public Class frmDrucken
    Inherits System.Windows.Forms.Form

    Public WriteOnly Property VerteilerMoeglich As Boolean
        Set(value As Boolean)
            mbVerteilerMoeglich = value
        End Set
    End Property

    Public Property StampITParameter() As MSWord.clsWordGEs.StampITParams
        Get
            Return oStampitParams
        End Get
        Set(ByVal value As MSWord.clsWordGEs.StampITParams)
            oStampitParams = value
        End Set
    End Property

    Public Property Anlagedateien() As String
        Get
            Return sAnlagedateien
        End Get
        Set(ByVal value As String)
            sAnlagedateien = value
        End Set
    End Property

    ''' <summary>
    ''' With mbLogik2016 set, this is true if either the E-Akte or the DD option is checked.
    ''' Otherwise it mirrors chkDokumentSpeichern alone. Or does not short-circuit, so both getters
    ''' always run.
    ''' </summary>
    Public ReadOnly Property CheckSpeichern() As Boolean
        Get
            If mbLogik2016 Then
                Return EAkteSpeichernGetChecked() Or DDSpeichernGetChecked()
            Else
                Return chkDokumentSpeichern.Checked
            End If
        End Get
    End Property

    ''' <summary>
    ''' Under the older logic, E-Akte counts only when document saving is on and DD is off. For
    ''' example, Speichern, E-Akte and DD all checked gives False.
    ''' </summary>
    Public ReadOnly Property CheckEAkte() As Boolean
        Get
            If mbLogik2016 Then
                Return EAkteSpeichernGetChecked()
            Else
                If chkDokumentSpeichern.Checked Then
                    Return EAkteSpeichernGetChecked() And Not DDSpeichernGetChecked()
                Else
                    Return False
                End If
            End If
        End Get
    End Property

    ''' <summary>
    ''' Returns False in every case, whatever the controls show.
    ''' </summary>
    Public ReadOnly Property CheckDrucker() As Boolean
        Get
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Hiding instead of closing keeps the instance alive, so the caller can still read the
    ''' properties after the dialog returns.
    ''' </summary>
    Private Sub XpsAbschluss1_ButtonAbbruchClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles XpsAbschluss1.ButtonAbbruchClick
        Me.DialogResult = DialogResult.Cancel
        Me.Hide()
    End Sub

    Private Sub XpsAbschluss1_ButtonOKClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles XpsAbschluss1.ButtonOKClick
        If oXPTrace.RADebugFlag Then
            oXPTrace.Monitor("Druckauswahl", "Speichern = " & chkDokumentSpeichern.Checked.ToString)
            oXPTrace.Monitor("Druckauswahl", "E-Akte = " & chkSaveEAkte.Checked.ToString & " ; DD = " & chkSaveDruckdatei.Checked.ToString)
        End If
        ' OK pressed on the attachments tab does not confirm; it only switches back to TabDrucken,
        ' so a second OK is needed.
        If Me.TabControl1.SelectedTab.Name = "TabAnlagen" Then
            TabControl1.SelectTab(TabDrucken)
            Exit Sub
        End If
        ' Printer profiles are saved here only when the schema save button is disabled and
        ' bOnlyPrinterSettings is set.
        If Not btnDruckschemaSpeichern.Enabled And bOnlyPrinterSettings Then
            Me.SavePrinterProfiles()
        End If
        ' The chosen schema is written to the INI file as the current profile before the dialog
        ' returns OK.
        Helper.SetIniEntryFromFile("AktuellesPrinterProfile", "Wahl", cmbDruckschema.Text, Me.sIniFile)
        Me.DialogResult = DialogResult.OK
        Me.Hide()
    End Sub

    Private Sub frmDrucken_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

        Dim iniPrepare As New clsIniPrepare(Nothing)
        ' Runs on every close. OK and Cancel only hide the form, so this happens when the form is
        ' actually closed.
        Helper.SetIniEntryFromFile("Druckschemata", "SchemaAktuell", Me.cmbDruckschema.Text, Me.sIniFile)


        If miID_Button_EBrief <> 0 Then
            Dim oButtonEB As galvolin.ui.XPButton
            Try
                ' The stored ID may be negative; Math.Abs turns it into the button index, so -3
                ' and 3 both address button 3. A failure shows a message box but does not stop the
                ' close.
                oButtonEB = XpsAbschluss1.Button(Math.Abs(miID_Button_EBrief))
                RemoveHandler oButtonEB.MouseUp, AddressOf EBriefRightClickHandler
            Catch
                MsgBox("Fehler bei RemoveHandler", , "frmDrucken_FormClosing")
            End Try
        End If
    End Sub

    Private Sub frmDrucken_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        ' Keys.Enter and Keys.Return have the same value. Alt+Enter fires OK only when parameter
        ' 20206 is active and the OK button is enabled and visible. Otherwise Alt+Enter falls
        ' through to the plain Return branch.
        If e.Alt And (e.KeyCode = Keys.Enter Or e.KeyCode = Keys.Return) AndAlso Helper.AufParameterAktiv(20206, 0) Then
            e.Handled = True
            If XpsAbschluss1.ButtonOKEnabled And XpsAbschluss1.ButtonOKVisible Then
                XpsAbschluss1_ButtonOKClick(sender, EventArgs.Empty)
            End If

        ElseIf e.KeyCode = Keys.Return Then
            ' Return moves focus along a fixed path: from the all-pages option to
            ' chkSignetOriginal, and from the schema combo to txtAnzahlOriginal. Elsewhere RA_Keys
            ' handles the key, unless a new schema is being entered.
            If Me.ActiveControl Is radDruckenAlleSeiten Then
                If chkSignetOriginal.Enabled Then chkSignetOriginal.Focus()
            ElseIf Me.ActiveControl Is cmbDruckschema Then
                If txtAnzahlOriginal.Enabled Then txtAnzahlOriginal.Focus()
            Else
                If Not bNeuesDruckschema Then
                    Dim kk As RAclsRAKeys = New RAclsRAKeys
                    kk.RA_Keys(True, e)
                    e.Handled = True
                End If
            End If

        ElseIf e.KeyCode = Keys.Help Or e.KeyCode = Keys.F1 Then
            ' F1 and Help are swallowed, so no help action runs.
            e.Handled = True
            Exit Sub
        End If
    End Sub

    Private Sub frmDrucken_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            ' --- neu ab jetzt: Konvertieren der Druckschemata
            If clsDruckschemaKonverter.KonvertierungErforderlich Then
                bKonvertiere = True
                Dim status As clsDruckschemaKonverter.KonvertStatus = clsDruckschemaKonverter.Konvertiere(oXPTrace)
                ' A failed conversion leads to an error message in Shown. conversionNoNeed clears
                ' bKonvertiere so Shown reports nothing. Any other status counts as success.
                If status = clsDruckschemaKonverter.KonvertStatus.conversionFailed Then
                    bKonvertierungOK = False
                ElseIf status = clsDruckschemaKonverter.KonvertStatus.conversionNoNeed Then
                    bKonvertiere = False
                Else
                    bKonvertierungOK = True
                End If

            End If

            chkBEA.Visible = True

            lAvailablePrinters = galvolin.common.out.Printer.Printer.GetAvailablePrinters
            sDefaultPrinter = galvolin.common.out.Printer.Printer.GetDefaultPrinter(False)

        Catch ex As Exception
            ' Exceptions here are only traced; InitFormular still runs, possibly without a printer
            ' list.
            If oXPTrace.RADebugFlag(XPtraceSysDebug.Syserror) Then oXPTrace.Monitor("frmDrucken_Load",
                "Fehler", ex.Message)
        End Try
        Me.InitFormular()

        If Helper.AueMsgAktiv() Then
            Helper.InitAueMsg(Me)
        End If

        ' The refresh-printer controls are visible only when parameter 70511 is active and
        ' RADat(256) does not contain "KL".
        If Helper.AufParameterAktiv(70511, 0) And Not RARuntime.Instance.RADat(256).Contains("KL") Then
            Me.DruckerlisteaktualisierenToolStripMenuItem.Visible = True
            Me.btnRefreshPrinterList.Visible = True
        Else
            Me.DruckerlisteaktualisierenToolStripMenuItem.Visible = False
            Me.btnRefreshPrinterList.Visible = False
        End If
    End Sub

    Private Sub frmDrucken_Shown(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Shown
        If oXPTrace.RADebugFlag(XPtraceSysDebug.SysDebug) Then oXPTrace.Monitor(
            "frmDrucken", "Shown")
        Me.BringToFront()
        Me.Activate()
        Me.Focus()
        ' Schema updating is enabled only here, after Load and InitFormular have run, and the save
        ' button starts out disabled.
        bEnableUpdateSchema = True
        btnDruckschemaSpeichern.Enabled = False
        ' The conversion result from Load is reported once, now that the form is visible.
        If bKonvertiere Then
            Dim syStatus As String
            If bKonvertierungOK Then
                syStatus = "Druckschemakonvertierung erfolgreich!"
            Else
                syStatus = "Es traten Fehler während der Konvertierung auf!"
                If oXPTrace.RADebugFlag(XPtraceSysDebug.Syserror) Then oXPTrace.Monitor(
                    "Shown", "Fehler Konvertierung")
            End If
            Helper.ZeigeRAMsgBox(syStatus, True, "Druckschemakonvertierung")
        End If
        If cmbDruckschema.Enabled Then cmbDruckschema.Focus()

        XpsAbschluss1.StatusTextVisible = False
        XpsAbschluss1.StatusVisible = False


        If oXPTrace.RADebugFlag(XPtraceSysDebug.FlowAnalysis) Then oXPTrace.Monitor(
            "frmDrucken", "Shown")

    End Sub

End Class
End Namespace
