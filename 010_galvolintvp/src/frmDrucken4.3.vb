' Partial form for a print dialog, covering its construction, custom window layout and dragging,
' and management of print schemas. The constructor reads INI settings, decides standard mode, and
' builds the printer-info cache and schema manager. Load then lays out the borderless form and
' fills the controls through InitFormular. The schema combo box shares state through
' bNeuesDruckschema and msSchemaAngewendet. Typing autocompletes unless a new schema is being
' named, Validating creates the new schema from the current inputs, and a selection change applies
' the chosen schema. OK persists attachments, printer profiles and the chosen schema name before
' hiding with DialogResult.OK.
Option Strict On
Option Explicit On

Imports Selvolio.Central.Help
Imports galvolin.common
Imports galvolin.common.contracts
Imports galvolin.common.ramain
Imports galvolin.common.xptrace
Imports galvolin.tvp.printword


Partial Public Class frmDrucken4
    Inherits System.Windows.Forms.Form
    '-----------------------------------------------------------
    Private bInit As Boolean = False
    Private bSetDuplex As Boolean = False
    ''' <summary>
    ''' Set once in the constructor and handed to the printer-info cache, so it must be decided
    ''' before that cache is built.
    ''' </summary>
    Private bStandardModus As Boolean = False
    '-----------------------------------------------------------
    Dim MoeglicheSpeichereien As SaveOptions = SaveOptions.none

    Private iTVPrintMode As TV_PrintMode = TV_PrintMode.TV_PrintMode_Standard
    Private iAnzahltETB As Int32 = 0

    '-----------------------------------------------------------
    '-----------------------------------------------------------
    Private miAnzahlSeiten As Integer = 1
    Private miAnzahlAbschriftOld As Integer = -1
    Private miAnzahlBeglOld As Integer = -1
    Private miAnzahlOrigOld As Integer = -1

    ''' <summary>
    ''' True while a left-button drag of the title area is in progress; the first move event of a
    ''' drag only records the grab point.
    ''' </summary>
    Private bSchieb As Boolean = False

#Region "Form-Steuerung"
    ''' <summary>
    ''' Öffnet vorgegebenes Druckschema
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New(PrintModus As TV_PrintMode, ByVal sLocalIniFile As String, sBKDruckschema As String, oTracer As XPTrace, sHelp As String, _PrinterCache As Dictionary(Of String, PrinterInfo), Rechtebuendel As clsRechte)
        MyBase.New()
        ' The tracer is required, and the check fails before InitializeComponent runs, so no
        ' controls exist if it throws.
        If oTracer Is Nothing Then Throw New Exception("Keine Trace-Objekt vorhanden")
        oXPTrace = oTracer
        ' The schema-administration right comes from the given rights bundle if one is passed,
        ' otherwise from the runtime; it is passed on to DruckschemenVerwaltung.
        Dim bSchemaVerwaltung As Boolean = If(Rechtebuendel Is Nothing, RARuntime.Instance.RAIsRecht(Rechtvariable.VW_Schemaverwaltung), Rechtebuendel.GetRecht_VW)
        InitializeComponent()
        sIniFile = sLocalIniFile
        iTVPrintMode = PrintModus
        ' CBool on the INI string turns "0" into False and "1" into True; a text that is neither
        ' numeric nor a Boolean literal throws InvalidCastException.
        ZeichnungenUndTextfelderBeimOriginalAusblendenToolStripMenuItem.Checked = CBool(Helper.GetIniEntryGgfMobil("Abschrift", "DoNotPrintDrawingObjects", "0", sIniFile))
        ZeichnungenUndTextfelderBeiAbschriftAusblendenToolStripMenuItem.Checked = CBool(Helper.GetIniEntryGgfMobil("Abschrift", "DoNotPrintDrawingObjectsA", "0", sIniFile))
        ' Standard mode is off whenever DruckersteuerungVoreinstellung returns True. Otherwise it
        ' is on unless the profile value is 2: the default "1" gives True, "2" gives False, and a
        ' non-numeric value passes through Val as 0 and gives True.
        If DruckersteuerungVoreinstellung() Then bStandardModus = False Else bStandardModus = (CInt(Val(RARuntime.Instance.RAGetProfile("Abschrift", "Komplett", "1", sIniFile))) <> 2)

        PrinterCache = _PrinterCache
        ' Depends on bStandardModus and PrinterCache from the lines above, so these assignments
        ' must stay in this order.
        oDruckerInfo = New printword.PrinterInfoCache(oXPTrace, bStandardModus, PrinterCache)
        oDruckschemen = New DruckschemenVerwaltung(sIniFile, oXPTrace, sBKDruckschema, bSchemaVerwaltung)
        ' In SelvoLio mode the two tray labels of all three sections (original, copy, and the LA
        ' copy) are relabelled for first sheet and following sheets.
        If PrintModus = TV_PrintMode.TV_PrintMode_SelvoLio Then
            Dim temp = "1. Blatt"
            lblOriginalSchachtS1.Text = temp
            lblAbschriftSchachtS1.Text = temp
            lblLAbschriftSchachtS1.Text = temp
            temp = "Folgeblätter"
            lblOriginalSchachtF.Text = temp
            lblAbschriftSchachtF.Text = temp
            lblLAbschriftSchachtF.Text = temp
        End If

        ' Links this form to help topic id 1800 in the given help file, which is also kept in
        ' sHelpfile.
        With Me.RaHelpProvider1
            .HelpNamespace = sHelp
            sHelpfile = sHelp
            .SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.TopicId)
            .SetHelpKeyword(Me, "1800")
            .SetShowHelp(Me, True)
        End With

        ToolTip1.InitialDelay = 500 'Nach 0.5 Sekunden erscheint der Tooltip
        ToolTip1.ReshowDelay = 500 'Nach jedem neuen Control wird das Tooltip in 0.5 Sekunden angezeigt

    End Sub

    ''' <summary>
    ''' Positions the custom title bar, toolbar and bottom bar from the form's width and height,
    ''' then creates the extra-pages object and fills the controls.
    ''' </summary>
    Private Sub Me_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        'Trennlinie der Form
        panLine.Size = New Size(Me.Width - 2, 33)
        panLine.BackColor = Color.DimGray

        'Panel mit Titel und Cancel-Bitmap
        panTitle.Size = New Size(panLine.Width, 32)
        'Titelbalken positionieren
        picTitle.Location = New Point(5, 1)
        'Titel zuweisen und zentrieren
        lblTitle.Text = "SELVOLIO Drucken"
        ' Centres the title horizontally; for a 600-pixel form and a 120-pixel label, x = 300 - 60
        ' = 240.
        lblTitle.Location = New Point(CInt(Me.Width / 2) - CInt(lblTitle.Width / 2), 7)
        'Cancel-Bitmap
        picCancel.Location = New Point(Me.Width - picCancel.Width, 0)

        'Symbolleiste positionieren und breit ziehen
        XpToolBar1.Location = New Point(1, 34)
        XpToolBar1.Size = New Size(Me.Width - 2, XpToolBar1.Height)
        'XP-Abschluss positionieren und breit ziehen
        XpsAbschluss1.Location = New Point(1, Me.Height - XpsAbschluss1.Height - 1)
        XpsAbschluss1.Size = New Size(Me.Width - 2, XpsAbschluss1.Height)
        'Font von Kontrollkästchen
        XPComboAZ.Font = New Font("Segoe UI", 10)
        XPComboAZ.Height = 25

        'Zusatzseiten beziehen
        oZusatzschreiben = New printword.Zusatzschreiben(sIniFile, sAktennummer, oXPTrace, Nothing)

        'Werte von Ini-Datei beziehen und vorbelegen
        InitFormular()

        ' Only looks one level down, at check buttons placed directly inside panels on the form;
        ' check buttons elsewhere are not touched.
        For Each ico As Control In Me.Controls
            If TypeOf ico Is Panel Then
                For Each cc As Control In ico.Controls
                    If TypeOf cc Is galvolin.ui.XPCheckButton Then
                        Dim XpCheck = CType(cc, galvolin.ui.XPCheckButton)
                        ' Normalises the text to exactly one leading space and no trailing spaces,
                        ' so "  Duplex " becomes " Duplex"; an empty text becomes " " and TrimEnd
                        ' turns it back into "".
                        XpCheck.Text = (Space(1) + XpCheck.Text.Trim()).TrimEnd
                        If XpCheck.BoxTextSpacing <> 3 Then XpCheck.BoxTextSpacing = 3

                    End If
                Next
            End If
        Next

    End Sub

    Private Sub Me_Shown(sender As Object, e As EventArgs) Handles Me.Shown

        ' Brings the form to the front and disables schema saving until something changes. It
        ' shows the schema manager's conversion message if it has one, then focuses the schema
        ' combo if that is enabled.
        Me.BringToFront() ' 6514 Bringt das Formular in den Vordergrund
        Me.Activate()
        Me.Focus()
        btnDruckschemaSpeichern.Enabled = False
        Dim sMsg As String = oDruckschemen.Konvertierungstext
        If Not String.IsNullOrEmpty(sMsg) Then MsgBox(sMsg)
        If cmbDruckschema.Enabled Then cmbDruckschema.Focus()
    End Sub

    Private Sub Me_FormClosing(sender As Object, e As FormClosingEventArgs) Handles MyBase.FormClosing


    End Sub

    Private Sub Me_FormClosed(sender As Object, e As FormClosedEventArgs) Handles MyBase.FormClosed


    End Sub

    ''' <summary>
    ''' Drops the schema manager reference, which the OK handler checks for Nothing before use.
    ''' </summary>
    Private Sub Me_Disposed(sender As Object, e As EventArgs) Handles MyBase.Disposed
        oDruckschemen = Nothing

    End Sub

    Private Sub Me_KeyDown(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        Dim RakZusatz = New RAclsRAKeys
        ' Only the key code is forwarded; KeyCode holds no modifier flags, so Shift, Ctrl and Alt
        ' are not passed on.
        RakZusatz.RA_Keys(True, New KeyEventArgs(e.KeyCode), "32word")
    End Sub

    Protected Overrides Sub OnPaintBackground(ByVal e As PaintEventArgs)
        MyBase.OnPaintBackground(e)
        ' Width - 1 and Height - 1 keep the right and bottom edges of the one-pixel dim grey frame
        ' inside the drawable area.
        Dim rctTitle As New Rectangle(0, 0, Me.Width - 1, Me.Height - 1)

        e.Graphics.DrawRectangle(System.Drawing.Pens.DimGray, rctTitle)
    End Sub

    Private Sub picCancel_MouseHover(sender As Object, e As EventArgs) Handles picCancel.MouseHover
        picCancel.BackColor = Color.LightGray
        ' Highlights the cancel image and shows its tooltip while hovered; MouseLeave resets both.
        ToolTip2.SetToolTip(picCancel, "Abbruch + Schließen")
    End Sub

    Private Sub picCancel_MouseLeave(sender As Object, e As EventArgs) Handles picCancel.MouseLeave
        picCancel.BackColor = Color.White
        ToolTip2.SetToolTip(picCancel, Nothing)
    End Sub

    'Wird benötigt, um die Form verschieben zu können
    Private Sub Title_MouseMove(sender As Object, e As MouseEventArgs) Handles panTitle.MouseMove, lblTitle.MouseMove, picTitle.MouseMove
        ' e.X and e.Y are relative to the control, which moves with the form, so shifting the form
        ' by the offset from the first grab point keeps it under the cursor. For example, a grab
        ' at (10,5) followed by a move reported at (14,5) moves the form 4 pixels right. Any move
        ' without the left button ends the drag.
        If e.Button = Windows.Forms.MouseButtons.Left Then
            If bSchieb = False Then
                bSchieb = True
                iXstart = e.X
                iYstart = e.Y
            Else
                Me.Location = New Point(Me.Left + e.X - iXstart, Me.Top + e.Y - iYstart)
            End If
        Else
            bSchieb = False
        End If
    End Sub

    Private Sub XpToolBar1_ButtonInfoClick(sender As Object, e As EventArgs) Handles XpToolBar1.ButtonInfoClick
        ' Ctrl+Alt+F1 is forwarded only when the main menu has been started; otherwise the info
        ' button does nothing.
        If Helper.HauptmenueGestartet Then
            Dim clsZusatz = New RAclsRAKeys
            clsZusatz.RA_Keys(False, New KeyEventArgs(Keys.F1 Or Keys.Control Or Keys.Alt), "32word")
        Else
            Return
        End If
    End Sub

    ''' <summary>
    ''' Handles both the bottom-bar cancel button and the cancel image in the title.
    ''' </summary>
    Private Sub XpsAbschluss1_ButtonAbbruchClick(sender As Object, e As EventArgs) Handles XpsAbschluss1.ButtonAbbruchClick, picCancel.Click
        Me.DialogResult = DialogResult.Cancel
        Me.Hide()
    End Sub

    Private Sub XpsAbschluss1_ButtonOkClick(sender As Object, e As EventArgs) Handles XpsAbschluss1.ButtonOKClick
        ' The attachment text is turned into a list and printer profiles are saved before the
        ' schema manager writes the last-used schema and attachment settings.
        WandleAnlagenStringInListe()
        SavePrinterProfiles()
        If oDruckschemen IsNot Nothing Then
            oDruckschemen.SchemaLastUsed_Set(cmbDruckschema.Text)
            oDruckschemen.SchreibEinstellungenAnlagen()
        End If
        ' The selected schema name is also written to the INI file under
        ' AktuellesPrinterProfile/Wahl, before the result is set to OK.
        RARuntime.Instance.RAPutProfile("AktuellesPrinterProfile", "Wahl", cmbDruckschema.Text, sIniFile)
        Me.DialogResult = DialogResult.OK
        Me.Hide()
    End Sub


#End Region

#Region "Schema-Verwaltung"

    Private Sub cmbDruckschema_TextChanged(sender As Object, e As EventArgs) Handles cmbDruckschema.TextChanged
        If oXPTrace.RADebugFlag Then
            oXPTrace.Monitor("cmbDruckschema", "TextChanged")
        End If
        ' While a new schema name is being typed, autocompletion is skipped so the typed name is
        ' not replaced by an existing entry. Otherwise the helper is called repeatedly until it
        ' returns True.
        If Not bNeuesDruckschema Then
            While Not Helper.CboAutoVervollständigen(cmbDruckschema, True) : End While
        End If

    End Sub

    ''' <summary>
    ''' Copies every current count, imprint, fax, printer, tray, duplex, signet, save and mail
    ''' setting from the controls into the schema.
    ''' </summary>
    Private Sub FuelleSchemaMitAktuellenEingaben(ByRef oSchema As DruckSchema)
        With oSchema
            .SetValueInit(DSchemawerte.Original_Anzahl, txtAnzahlOriginal.Text)
            .SetValueInit(DSchemawerte.Original_MitAufdruck, chkAufdruckOriginal.Checked)

            .SetValueInit(DSchemawerte.Beglaubigt_Anzahl, txtAnzahlBeglaubigteAbschrift.Text)
            .SetValueInit(DSchemawerte.Beglaubigt_MitAufdruck, chkAufdruckBeglaubigteAbschrift.Checked)

            .SetValueInit(DSchemawerte.Abschrift_Anzahl, txtAnzahlAbschrift.Text)
            .SetValueInit(DSchemawerte.Abschrift_MitAufdruck, chkAufdruckAbschrift.Checked)

            .SetValueInit(DSchemawerte.FreieA_Anzahl, txtAnzahlAbschriftFrei.Text)
            Dim sAufdruck As String = cmbAufdruckAbschrift.Text
            ' The "no imprint" display entry is stored as an empty string rather than as its
            ' display text.
            If sAufdruck = mksOhneAufdruck Then sAufdruck = String.Empty
            .SetValueInit(DSchemawerte.FreieA_Aufdruck, sAufdruck)

            .SetValueInit(DSchemawerte.Entwurf_Anzahl, txtAnzahlEntwurf.Text)

            .SetValueInit(DSchemawerte.LA_Anzahl, txtAnzahlLAbschrift.Text)
            sAufdruck = cmbAufdruckLAbschrift.Text
            If sAufdruck = mksOhneAufdruck Then sAufdruck = String.Empty
            .SetValueInit(DSchemawerte.LA_Aufdruck, sAufdruck)

            .SetValueInit(DSchemawerte.Fax_Nur, chkOperFax.Checked)
            .SetValueInit(DSchemawerte.Fax_zusaetzlich, chkFaxZusaetzlich.Checked)

            .SetValueInit(DSchemawerte.Original_Drucker, cmbDruckerOriginal.Text)
            .SetValueInit(DSchemawerte.Original_Schacht1, cmbSchachtS1Original.Text)
            .SetValueInit(DSchemawerte.Original_SchachtF, cmbSchachtFolgeOriginal.Text)
            .SetValueInit(DSchemawerte.Original_Duplex, chkOriginalDuplex.Checked)
            .SetValueInit(DSchemawerte.Original_DuplexE, chkOriginalDuplexS1.Checked)
            .SetValueInit(DSchemawerte.Original_DuplexF, chkOriginalDuplexF.Checked)
            .SetValueInit(DSchemawerte.Original_MitSignet, chkSignetOriginal.Checked)

            .SetValueInit(DSchemawerte.Abschrift_Drucker, cmbDruckerAbschrift.Text)
            .SetValueInit(DSchemawerte.Abschrift_Schacht1, cmbSchachtS1Abschrift.Text)
            .SetValueInit(DSchemawerte.Abschrift_SchachtF, cmbSchachtFolgeAbschrift.Text)
            .SetValueInit(DSchemawerte.Abschrift_Duplex, chkAbschriftDuplex.Checked)
            .SetValueInit(DSchemawerte.Abschrift_DuplexE, chkAbschriftDuplexS1.Checked)
            .SetValueInit(DSchemawerte.Abschrift_DuplexF, chkAbschriftDuplexF.Checked)
            .SetValueInit(DSchemawerte.Abschrift_MitSignet, chkSignetAbschrift.Checked)

            .SetValueInit(DSchemawerte.LA_Drucker, cmbDruckerLAbschrift.Text)
            .SetValueInit(DSchemawerte.LA_Schacht1, cmbSchachtS1LAbschrift.Text)
            .SetValueInit(DSchemawerte.LA_SchachtF, cmbSchachtFolgeLAbschrift.Text)
            .SetValueInit(DSchemawerte.LA_Duplex, chkLAbschriftDuplex.Checked)
            .SetValueInit(DSchemawerte.LA_DuplexE, chkLAbschriftDuplexS1.Checked)
            .SetValueInit(DSchemawerte.LA_DuplexF, chkLAbschriftDuplexF.Checked)
            .SetValueInit(DSchemawerte.LA_MitSignet, chkSignetLAbschrift.Checked)
            .SetValueInit(DSchemawerte.LA_Markierung, chkMarkLAbschrift.Checked)

            ' The general save flag is True if any one of the three save options is checked.
            .SetValueInit(DSchemawerte.Speichern, chkSaveEAkte.Checked Or chkSaveDruckdatei.Checked Or chkSaveOrdner.Checked)
            .SetValueInit(DSchemawerte.Speichern_EAkte, chkSaveEAkte.Checked)
            .SetValueInit(DSchemawerte.Speichern_Druckdatei, chkSaveDruckdatei.Checked)
            .SetValueInit(DSchemawerte.Speichern_Text, chkSaveOrdner.Checked)

            .SetValueInit(DSchemawerte.Versand_PDF, chkEMailPDF.Checked)
            .SetValueInit(DSchemawerte.Versand_Text, chkEMailText.Checked)
            .SetValueInit(DSchemawerte.Mandant_KBemail, chkEMailKB.Checked)
            .SetValueInit(DSchemawerte.Mandant_Kurzbrief, chkKBdruck.Checked)
            ' The signature-folder flag is always stored as False, whatever the form shows.
            .SetValueInit(DSchemawerte.Signaturmappe, False)

        End With
    End Sub

    Private Function NeuesSchema(sName As String) As Boolean
        ' The index comes from the manager before the schema is built; the method returns the
        ' manager's success result.
        Dim iIndex As Int32 = oDruckschemen.GetNewIndexForNewSchema
        Dim oSchema As New DruckSchema(sName, iIndex)
        FuelleSchemaMitAktuellenEingaben(oSchema)
        Return oDruckschemen.NeuesSchema(oSchema)
    End Function

    Private Sub cmbDruckschema_Validating(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles cmbDruckschema.Validating

        Dim sMsg As String = Nothing
        If oXPTrace.RADebugFlag Then oXPTrace.Monitor(NameOf(cmbDruckschema_Validating))
        ' Only acts while a new schema is being named. An empty or whitespace-only name, or an
        ' existing one, shows a message and refocuses the combo while staying in new-schema mode.
        If bNeuesDruckschema Then
            Dim sName As String = cmbDruckschema.Text
            If sName.Trim.Length = 0 Then
                sMsg = "Druckschema ohne Bezeichnung nicht zulässig." & ControlChars.Cr &
                       "Bitte geben Sie eine Bezeichnung ein."
            ElseIf oDruckschemen.ExistiertSchema(sName) Then
                sMsg = "Achtung: Druckschema mit dieser Bezeichnung schon vorhanden." & ControlChars.Cr &
                       "Bitte wählen Sie einen anderen Namen."
            End If

            If Not String.IsNullOrEmpty(sMsg) Then
                MsgBox(sMsg, MsgBoxStyle.OkOnly, "Neues Druckschema erstellen")
                cmbDruckschema.Focus()
                Exit Sub
            End If

            If NeuesSchema(sName) Then
                ' The new name is selected while bNeuesDruckschema is still True, so
                ' SelectedIndexChanged exits early and the new schema, built from the current
                ' inputs, is not re-applied.
                Dim iIndexNew As Int32 = cmbDruckschema.Items.Add(sName)
                cmbDruckschema.SelectedIndex = iIndexNew
                bNeuesDruckschema = False
            Else
                MsgBox("Fehlgeschlagen!", MsgBoxStyle.OkOnly, "Neues Druckschema erstellen")
                ' Here the mode is reset before selecting the first entry, so if the index
                ' changes, SelectedIndexChanged applies that entry's schema.
                bNeuesDruckschema = False
                cmbDruckschema.SelectedIndex = 0
            End If
            btnDruckschemaNeu.Enabled = True
        End If

    End Sub

    Private Sub cmbDruckschema_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbDruckschema.SelectedIndexChanged

        If oXPTrace.RADebugFlag Then
            oXPTrace.Monitor("cmbDruckschema", "SelectedIndexChanged", cmbDruckschema.SelectedIndex.ToString)
        End If

        ' Skips applying a schema while a new schema is being named; the name typed so far is not
        ' a stored schema.
        If bNeuesDruckschema Then Exit Sub
        If oXPTrace.RADebugFlag Then
            oXPTrace.Monitor("cmbDruckschema", "Auswahl:", cmbDruckschema.Text)
        End If
        WendeDruckschemaAn(cmbDruckschema.Text)

    End Sub

    ''' <summary>
    ''' Applies a schema if the manager can switch to it. On the first call (no schema applied yet),
    ''' it also accepts a name equal to the already active schema, for which the switch reports no
    ''' change.
    ''' </summary>
    Private Sub WendeDruckschemaAn(sSchemaName As String)
        Dim bOK As Boolean = False
        Try
            If oDruckschemen.ChangeAktivesSchema(sSchemaName) Then
                bOK = True
            ElseIf String.IsNullOrEmpty(msSchemaAngewendet) AndAlso oDruckschemen IsNot Nothing Then
                'Hier muss das Schema schon als aktiv festgelegt worden sein und dann dasselbe gewaehlt werden.
                'Das muss der erster Aufruf dieser Methode sein.
                Dim oAktivesSchema As printword.DruckSchema = oDruckschemen.SchemaAktiv
                ' Compares against the active schema's stored name, read with the second argument
                ' False.
                If (oAktivesSchema IsNot Nothing) AndAlso (sSchemaName = oAktivesSchema.GetValue(DSchemawerte.Name, False)) Then
                    If oXPTrace.RADebugFlag Then
                        oXPTrace.Monitor("WendeDruckschemaAn", "erster Aufruf")
                    End If
                    bOK = True
                End If
            End If

            ' Layout is suspended only on success, and Finally resumes it under the same
            ' condition, so suspend and resume always come in pairs.
            If bOK Then
                Me.SuspendLayout()
                WendeAktivesDruckschemaAn()
                btnDruckschemaSpeichern.Enabled = False
                ' Once a name is recorded here, the first-call fallback above no longer applies.
                msSchemaAngewendet = sSchemaName
            End If
        Catch ex As Exception
            ' Exceptions are swallowed; they are traced only when the application debug flag is
            ' set.
            If oXPTrace.RADebugFlag(XPtraceSysDebug.Application) Then
                oXPTrace.Monitor(NameOf(WendeDruckschemaAn), ex.Message)
            End If
        Finally
            If bOK Then Me.ResumeLayout()
        End Try


    End Sub

#End Region

End Class
