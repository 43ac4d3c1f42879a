' Keeps the form's printing controls and a collection of named DruckSchema objects (oDruckschemen)
' in step, in both directions. FuelleSchemaMitAktuellenEingaben copies the controls into a new
' schema, and WendeAktivesDruckschemaAn writes the active schema back into the controls. The New,
' Save, Delete and Rename handlers change the collection and the cmbDruckschema list together. The
' combo box works in two modes: normally a selection applies a schema through WendeDruckschemaAn,
' but while bNeuesDruckschema is set its text is the name being typed, which Validating checks and
' turns into a schema. bInit is held True while controls are set from code so their change
' handlers stay quiet, and msSchemaAngewendet holds the name of the schema applied last.
Imports System.ComponentModel
Imports System.Drawing.Printing
Imports Selvolio.Central.Documents
Imports galvolin.tvp.printword
Imports galvolin.tvp.ui
Imports galvolin.common.contracts
Imports galvolin.central.global.order
Imports System.Threading
Imports Selvolio.Central.Audio
Imports selvolio.business.cloudbox

Partial Public Class frmDrucken5
    Inherits System.Windows.Forms.Form

#Region "Members"
    ''' <summary>
    ''' Writes every relevant control into the schema through SetValueInit. Counts go in as the raw
    ''' text-box text without parsing, and check boxes go in as their Checked state, so the schema
    ''' holds exactly what the form shows at this moment.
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
            ' The combo shows the mksOhneAufdruck entry for "no overprint", but the schema stores
            ' an empty string for it. WendeAktivesDruckschemaAn maps an empty value back to
            ' mksOhneAufdruck, so a round trip gives back the same combo entry.
            Dim sAufdruckNEU As String = cmbAufdruckAbschrift.Text
            If sAufdruckNEU = mksOhneAufdruck Then
                sAufdruckNEU = String.Empty
            End If
            .SetValueInit(DSchemawerte.FreieA_Aufdruck, sAufdruckNEU)
            .SetValueInit(DSchemawerte.Entwurf_Anzahl, txtAnzahlEntwurf.Text)
            .SetValueInit(DSchemawerte.LA_Anzahl, txtAnzahlLAbschrift.Text)

            sAufdruckNEU = cmbAufdruckLAbschrift.Text
            If sAufdruckNEU = mksOhneAufdruck Then
                sAufdruckNEU = String.Empty
            End If
            .SetValueInit(DSchemawerte.LA_Aufdruck, sAufdruckNEU)

            ' The two fax flags are stored separately, with no check here that they exclude each
            ' other.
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
            ' The overall save flag is derived: it is True when any of the three save boxes is
            ' checked. For example, only chkSaveDruckdatei checked gives Speichern True,
            ' Speichern_Druckdatei True and the other two False.
            .SetValueInit(DSchemawerte.Speichern, chkSaveEAkte.Checked Or chkSaveDruckdatei.Checked Or chkSaveOrdner.Checked)
            .SetValueInit(DSchemawerte.Speichern_EAkte, chkSaveEAkte.Checked)
            .SetValueInit(DSchemawerte.Speichern_Druckdatei, chkSaveDruckdatei.Checked)
            .SetValueInit(DSchemawerte.Speichern_Text, chkSaveOrdner.Checked)
            .SetValueInit(DSchemawerte.Versand_PDF, chkEMailPDF.Checked)
            .SetValueInit(DSchemawerte.Versand_Text, chkEMailText.Checked)
            .SetValueInit(DSchemawerte.Mandant_KBemail, chkEMailKB.Checked)
            .SetValueInit(DSchemawerte.Mandant_Kurzbrief, chkKBdruck.Checked)
            ' This flag is always stored as False for a schema built from the form, whatever the
            ' form shows.
            .SetValueInit(DSchemawerte.Signaturmappe, False)
        End With
    End Sub

    ''' <summary>
    ''' Gets the next index from the collection before building the schema, so the new DruckSchema
    ''' has its id before it is filled. The collection's Boolean result is passed on, and
    ''' cmbDruckschema_Validating uses it to decide whether the name joins the combo list.
    ''' </summary>
    Private Function NeuesSchema(ByVal sName As String) As Boolean
        Dim iLastID As Integer = oDruckschemen.GetNewIndexForNewSchema()
        Dim oSchema As New DruckSchema(sName, iLastID)
        FuelleSchemaMitAktuellenEingaben(oSchema)
        Return oDruckschemen.NeuesSchema(oSchema)
    End Function

    ''' <summary>
    ''' Acts only in new-schema mode, where the combo text is the proposed name. A blank name or one
    ''' that already exists shows a message and sends focus back to the combo. In that case
    ''' bNeuesDruckschema stays True and btnDruckschemaNeu stays disabled, so the user has to enter
    ''' a usable name before leaving that mode.
    ''' </summary>
    Private Sub cmbDruckschema_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles cmbDruckschema.Validating
        If oXPTrace.RADebugFlag Then
            oXPTrace.Monitor("cmbDruckschema_Validating")
        End If
        If bNeuesDruckschema Then
            Dim sSchemaName As String = cmbDruckschema.Text
            Dim sFehlermeldung As String = Nothing
            ' Trim means a name made only of spaces counts as blank. The untrimmed text is what
            ' goes on to ExistiertSchema and NeuesSchema.
            If sSchemaName.Trim().Length = 0 Then
                sFehlermeldung =
                    "Druckschema ohne Bezeichnung nicht zulässig." & Chr(13) &
                    "Bitte geben Sie eine Bezeichnung ein."
            ElseIf oDruckschemen.ExistiertSchema(sSchemaName) Then
                sFehlermeldung =
                    "Achtung: Druckschema mit dieser Bezeichnung schon vorhanden." & Chr(13) &
                    "Bitte wählen Sie einen anderen Namen."
            End If
            If Not String.IsNullOrEmpty(sFehlermeldung) Then
                MsgBox(sFehlermeldung, , "Neues Druckschema erstellen")
                cmbDruckschema.Focus()
                Exit Sub
            Else
                If (NeuesSchema(sSchemaName)) Then
                    ' Items.Add returns the position of the new entry, which is then selected at
                    ' once.
                    Dim index As Integer = cmbDruckschema.Items.Add(sSchemaName)
                    ' The selection is made while bNeuesDruckschema is still True, so
                    ' SelectedIndexChanged does not apply a schema over the values that were just
                    ' captured into it.
                    cmbDruckschema.SelectedIndex = index
                    bNeuesDruckschema = False
                Else
                    MsgBox("Fehlgeschlagen!", , "Neues Druckschema erstellen")
                    ' If creating fails, the mode is cleared before index 0 is selected. The
                    ' resulting SelectedIndexChanged therefore applies the first entry's schema to
                    ' the form.
                    bNeuesDruckschema = False
                    cmbDruckschema.SelectedIndex = 0
                End If
            End If
            ' The New button is enabled again only after a name has been accepted or the attempt
            ' has failed.
            btnDruckschemaNeu.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' While a new name is being typed, selection changes are ignored. Otherwise the schema named
    ''' by the combo text is applied.
    ''' </summary>
    Private Sub cmbDruckschema_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbDruckschema.SelectedIndexChanged
        If oXPTrace.RADebugFlag Then
            oXPTrace.Monitor("cmbDruckschema", "SelectedIndexChanged", cmbDruckschema.SelectedIndex.ToString())
        End If
        If Not bNeuesDruckschema Then
            If oXPTrace.RADebugFlag Then
                oXPTrace.Monitor("cmbDruckschema", "Auswahl:", cmbDruckschema.Text)
            End If
            WendeDruckschemaAn(cmbDruckschema.Text)

        End If

    End Sub

    ''' <summary>
    ''' Applies a schema when the collection switches its active schema to that name. If the switch
    ''' returns False, the schema is still applied in one case: nothing has been applied yet
    ''' (msSchemaAngewendet is empty) and the already active schema has this name. That covers the
    ''' first call, when the wanted schema is active from the start.
    ''' </summary>
    Private Sub WendeDruckschemaAn(ByVal sSchemaName As String)
        Dim bLayout As Boolean = False
        Try
            If oDruckschemen.ChangeAktivesSchema(sSchemaName) Then
                bLayout = True
            Else
                If String.IsNullOrEmpty(msSchemaAngewendet) AndAlso Not oDruckschemen Is Nothing Then
                    Dim oSchema As DruckSchema = oDruckschemen.SchemaAktiv
                    If Not oSchema Is Nothing AndAlso sSchemaName = oSchema.GetValue(DSchemawerte.Name, False) Then
                        'erstmalig so aufrufen
                        If oXPTrace.RADebugFlag() Then
                            oXPTrace.Monitor("WendeDruckschemaAn", "erster Aufruf")
                        End If
                        bLayout = True
                    End If
                End If
            End If

            If bLayout Then
                ' SuspendLayout and ResumeLayout are both guarded by bLayout. As a result they are
                ' always called as a pair, and the Finally block resumes layout even if applying
                ' the schema throws.
                Me.SuspendLayout()
                WendeAktivesDruckschemaAn()
                ' After the schema has been applied, the controls match the stored schema, so
                ' there is nothing to save yet. msSchemaAngewendet changes only on this path.
                btnDruckschemaSpeichern.Enabled = False
                msSchemaAngewendet = sSchemaName
            End If
        Catch ex As Exception
            If oXPTrace.RADebugFlag(XPtraceSysDebug.BasicError) Then
                oXPTrace.Monitor("WendeDruckschemaAn", ex.Message)
            End If
        Finally
            If bLayout Then
                Me.ResumeLayout()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Returns False when there is no collection, no active schema, or an exception while setting
    ''' the controls. bInit is True for the whole time controls are being set, so their change
    ''' handlers ignore the values written from code.
    ''' </summary>
    Private Function WendeAktivesDruckschemaAn() As Boolean
        Dim bSucess As Boolean = False
        Try
            If oDruckschemen Is Nothing Then Exit Try
            Dim oSchema As DruckSchema = oDruckschemen.SchemaAktiv
            If oSchema Is Nothing Then Exit Try
            If oXPTrace.RADebugFlag(XPtraceSysDebug.VariableDump) Then
                oXPTrace.Monitor("WendeAktivesDruckschemaAn")
            End If
            bInit = True 'um change events nicht feuern zu lassen

            Dim iPrinter As Integer
            Dim sPrinterName As String
            Dim sPrinterSchacht1 As String = Nothing
            Dim sPrinterSchachtF As String = Nothing
            ' The printer for each output is resolved in this order: the locally saved printer for
            ' that slot, then the printer stored in the schema, then the default printer. For
            ' example, if the local printer is not installed but the schema's printer is, that
            ' printer's index is used together with the schema's trays. If neither is installed,
            ' the default printer is used and both trays are cleared to Nothing.
            sPrinterName = oDruckschemen.GetLocalSavedPrinter(sPrinterSchacht1, sPrinterSchachtF, DSchemawerte.Original_Drucker)
            iPrinter = oDruckerInfo.GetPrinterIndex(sPrinterName)
            If iPrinter = -1 Then
                sPrinterName = oSchema.GetValue(DSchemawerte.Original_Drucker, False)
                iPrinter = oDruckerInfo.GetPrinterIndex(sPrinterName)
                If iPrinter = -1 Then
                    'nicht alle Drucker waren da
                    iPrinter = oDruckerInfo.DefaultPrinterIndex
                    sPrinterSchacht1 = Nothing
                    sPrinterSchachtF = Nothing
                Else
                    sPrinterSchacht1 = oSchema.GetValue(DSchemawerte.Original_Schacht1, False)
                    sPrinterSchachtF = oSchema.GetValue(DSchemawerte.Original_SchachtF, False)
                End If
            Else
                'merken
                oSchema.SetValue(DSchemawerte.Original_Drucker, sPrinterName)
                oSchema.SetValue(DSchemawerte.Original_Schacht1, sPrinterSchacht1)
                oSchema.SetValue(DSchemawerte.Original_SchachtF, sPrinterSchachtF)
            End If
            ' Setting SelectedIndex from code can raise the printer combo's change event, which
            ' bInit is there to silence.
            cmbDruckerOriginal.SelectedIndex = iPrinter
            PutTextToCombo(cmbSchachtS1Original, sPrinterSchacht1, True)
            PutTextToCombo(cmbSchachtFolgeOriginal, sPrinterSchachtF, True)
            'Duplex
            If chkOriginalDuplex.Enabled Then
                If chkOriginalDuplexS1.Enabled Then
                    chkOriginalDuplexS1.Checked = oSchema.GetValueBool(DSchemawerte.Original_DuplexE)
                End If
                chkOriginalDuplexF.Checked = oSchema.GetValueBool(DSchemawerte.Original_DuplexF)
            End If


            ' Same resolution as for the original, for the copy printer. The tray variables still
            ' hold the values from the previous block when they are passed to GetLocalSavedPrinter
            ' here.
            sPrinterName = oDruckschemen.GetLocalSavedPrinter(sPrinterSchacht1, sPrinterSchachtF, DSchemawerte.Abschrift_Drucker)
            iPrinter = oDruckerInfo.GetPrinterIndex(sPrinterName)
            If iPrinter = -1 Then
                sPrinterName = oSchema.GetValue(DSchemawerte.Abschrift_Drucker, False)
                iPrinter = oDruckerInfo.GetPrinterIndex(sPrinterName)
                If iPrinter = -1 Then
                    'nicht alle Drucker waren da
                    iPrinter = oDruckerInfo.DefaultPrinterIndex
                    sPrinterSchacht1 = Nothing
                    sPrinterSchachtF = Nothing
                Else
                    sPrinterSchacht1 = oSchema.GetValue(DSchemawerte.Abschrift_Schacht1, False)
                    sPrinterSchachtF = oSchema.GetValue(DSchemawerte.Abschrift_SchachtF, False)
                End If
            Else
                'merken
                oSchema.SetValue(DSchemawerte.Abschrift_Drucker, sPrinterName)
                oSchema.SetValue(DSchemawerte.Abschrift_Schacht1, sPrinterSchacht1)
                oSchema.SetValue(DSchemawerte.Abschrift_SchachtF, sPrinterSchachtF)
            End If
            cmbDruckerAbschrift.SelectedIndex = iPrinter
            PutTextToCombo(cmbSchachtS1Abschrift, sPrinterSchacht1, True)
            PutTextToCombo(cmbSchachtFolgeAbschrift, sPrinterSchachtF, True)
            'Duplex
            If chkAbschriftDuplex.Enabled Then
                If chkAbschriftDuplexS1.Enabled Then
                    chkAbschriftDuplexS1.Checked = oSchema.GetValueBool(DSchemawerte.Abschrift_DuplexE)
                End If
                chkAbschriftDuplexF.Checked = oSchema.GetValueBool(DSchemawerte.Abschrift_DuplexF)
            End If

            ' Same resolution once more, for the LA printer slot and its trays.
            sPrinterName = oDruckschemen.GetLocalSavedPrinter(sPrinterSchacht1, sPrinterSchachtF, DSchemawerte.LA_Drucker)
            iPrinter = oDruckerInfo.GetPrinterIndex(sPrinterName)
            If iPrinter = -1 Then
                sPrinterName = oSchema.GetValue(DSchemawerte.LA_Drucker, False)
                iPrinter = oDruckerInfo.GetPrinterIndex(sPrinterName)
                If iPrinter = -1 Then
                    'nicht alle Drucker waren da
                    iPrinter = oDruckerInfo.DefaultPrinterIndex
                    sPrinterSchacht1 = Nothing
                    sPrinterSchachtF = Nothing
                Else
                    sPrinterSchacht1 = oSchema.GetValue(DSchemawerte.LA_Schacht1, False)
                    sPrinterSchachtF = oSchema.GetValue(DSchemawerte.LA_SchachtF, False)
                End If
            Else
                'merken
                oSchema.SetValue(DSchemawerte.LA_Drucker, sPrinterName)
                oSchema.SetValue(DSchemawerte.LA_Schacht1, sPrinterSchacht1)
                oSchema.SetValue(DSchemawerte.LA_SchachtF, sPrinterSchachtF)
            End If
            cmbDruckerLAbschrift.SelectedIndex = iPrinter
            PutTextToCombo(cmbSchachtS1LAbschrift, sPrinterSchacht1, True)
            PutTextToCombo(cmbSchachtFolgeLAbschrift, sPrinterSchachtF, True)

            chkAufdruckOriginal.Checked = oSchema.GetValueBool(DSchemawerte.Original_MitAufdruck)
            chkAufdruckBeglaubigteAbschrift.Checked = oSchema.GetValueBool(DSchemawerte.Beglaubigt_MitAufdruck)
            ' The certified-copy count depends on AnwaelteAnzahl. When it is above zero and
            ' chkAutoZustell is checked, the count is the number of selected entries, and the
            ' schema's own count is kept in miAnzahlBeglOld. For example, a schema value of "2"
            ' with 3 selected shows "3" and keeps 2.
            If oZusatzschreiben.AnwaelteAnzahl > 0 Then 'nur im Kopiermodus
                If chkAutoZustell.Checked Then
                    txtAnzahlBeglaubigteAbschrift.Text = AnzahlAnwaelteAusgewaehlt.ToString()
                    miAnzahlBeglOld = Val(oSchema.GetValue(DSchemawerte.Beglaubigt_Anzahl, True))
                Else
                    txtAnzahlBeglaubigteAbschrift.Text = oSchema.GetValue(DSchemawerte.Beglaubigt_Anzahl, True)
                End If
            Else
                txtAnzahlBeglaubigteAbschrift.Text = oSchema.GetValue(DSchemawerte.Beglaubigt_Anzahl, True)
            End If
            chkAufdruckAbschrift.Checked = oSchema.GetValueBool(DSchemawerte.Abschrift_MitAufdruck)
            ' chkKBdruck is set from the schema first because its state decides the copy count.
            ' With MandantenAnzahl 4 and the box checked, the text shows "4" and the schema value
            ' is parsed with Val into miAnzahlAbschriftOld. Otherwise the schema's text is shown
            ' unchanged.
            If oZusatzschreiben.MandantenAnzahl > 0 Then
                chkKBdruck.Checked = oSchema.GetValueBool(DSchemawerte.Mandant_Kurzbrief)
                If chkKBdruck.Checked Then
                    txtAnzahlAbschrift.Text = oZusatzschreiben.MandantenAnzahl.ToString()
                    miAnzahlAbschriftOld = Val(oSchema.GetValue(DSchemawerte.Abschrift_Anzahl, True))
                Else
                    txtAnzahlAbschrift.Text = oSchema.GetValue(DSchemawerte.Abschrift_Anzahl, True)
                End If
            Else
                txtAnzahlAbschrift.Text = oSchema.GetValue(DSchemawerte.Abschrift_Anzahl, True)
            End If

            ' An empty stored overprint is shown as the mksOhneAufdruck entry, which reverses the
            ' mapping done in FuelleSchemaMitAktuellenEingaben.
            Dim sAufdruck As String = oSchema.GetValue(DSchemawerte.FreieA_Aufdruck, False)
            If String.IsNullOrEmpty(sAufdruck) Then sAufdruck = mksOhneAufdruck
            PutTextToCombo(cmbAufdruckAbschrift, sAufdruck, False)

            sAufdruck = oSchema.GetValue(DSchemawerte.LA_Aufdruck, False)
            If String.IsNullOrEmpty(sAufdruck) Then sAufdruck = mksOhneAufdruck
            PutTextToCombo(cmbAufdruckLAbschrift, sAufdruck, False)
            If chkLAbschriftDuplex.Enabled Then
                If chkLAbschriftDuplexS1.Enabled Then
                    chkLAbschriftDuplexS1.Checked = oSchema.GetValueBool(DSchemawerte.LA_DuplexE)
                End If
                chkLAbschriftDuplexF.Checked = oSchema.GetValueBool(DSchemawerte.LA_DuplexF)
            End If

            ' These counts come straight from the schema's text, with no check of AnwaelteAnzahl
            ' or MandantenAnzahl.
            txtAnzahlOriginal.Text = oSchema.GetValue(DSchemawerte.Original_Anzahl, True)
            txtAnzahlAbschriftFrei.Text = oSchema.GetValue(DSchemawerte.FreieA_Anzahl, True)
            txtAnzahlEntwurf.Text = oSchema.GetValue(DSchemawerte.Entwurf_Anzahl, True)
            txtAnzahlLAbschrift.Text = oSchema.GetValue(DSchemawerte.LA_Anzahl, True)
            chkFaxZusaetzlich.Checked = oSchema.GetValueBool(DSchemawerte.Fax_zusaetzlich)
            chkOperFax.Checked = oSchema.GetValueBool(DSchemawerte.Fax_Nur)
            chkSignetOriginal.Checked = oSchema.GetValueBool(DSchemawerte.Original_MitSignet)
            chkSignetAbschrift.Checked = oSchema.GetValueBool(DSchemawerte.Abschrift_MitSignet)
            chkSignetLAbschrift.Checked = oSchema.GetValueBool(DSchemawerte.LA_MitSignet)
            chkMarkLAbschrift.Checked = oSchema.GetValueBool(DSchemawerte.LA_Markierung)

            ' The e-mail and short-letter boxes are read from the schema only when MandantenAnzahl
            ' is above zero. Otherwise they keep their current state.
            If (oZusatzschreiben.MandantenAnzahl > 0) Then
                chkEMailPDF.Checked = oSchema.GetValueBool(DSchemawerte.Versand_PDF)
                chkEMailText.Checked = oSchema.GetValueBool(DSchemawerte.Versand_Text)
                chkEMailKB.Checked = oSchema.GetValueBool(DSchemawerte.Mandant_KBemail)
                chkKBdruck.Checked = oSchema.GetValueBool(DSchemawerte.Mandant_Kurzbrief)
            End If
            ' Each save box is set only if its flag is present in MoeglicheSpeichereien. For
            ' example, with EAkte and Text allowed, chkSaveDruckdatei keeps its current state even
            ' when the schema has that flag.
            If MoeglicheSpeichereien <> SaveOptions.none Then
                If ((MoeglicheSpeichereien And SaveOptions.EAkte) = SaveOptions.EAkte) Then
                    chkSaveEAkte.Checked = oSchema.GetValueBool(DSchemawerte.Speichern_EAkte)
                End If
                If ((MoeglicheSpeichereien And SaveOptions.Druckdatei) = SaveOptions.Druckdatei) Then
                    chkSaveDruckdatei.Checked = oSchema.GetValueBool(DSchemawerte.Speichern_Druckdatei)
                End If
                If ((MoeglicheSpeichereien And SaveOptions.Text) = SaveOptions.Text) Then
                    chkSaveOrdner.Checked = oSchema.GetValueBool(DSchemawerte.Speichern_Text)
                End If
            End If
            bSucess = True
        Catch ex As Exception
            If oXPTrace.RADebugFlag(XPtraceSysDebug.BasicError) Then
                oXPTrace.Monitor("WendeAktivesDruckschemaAn", ex.Message)
            End If
        End Try
        ' Placed after the Try so that bInit is reset on every path, including the early Exit Try
        ' exits and a caught exception.
        bInit = False
        If oXPTrace.RADebugFlag(XPtraceSysDebug.ReturnValue) Then
            oXPTrace.Monitor("WendeAktivesDruckschemaAn", bSucess.ToString())
        End If
        Return bSucess
    End Function

    ''' <summary>
    ''' The first combo entry (index 0) always returns True. For any other entry the result comes
    ''' from HatErDasVerwalterRecht with the key "SaveEnabled".
    ''' </summary>
    Private Function SaveEnabledMAYBENOTUSED() As Boolean
        If cmbDruckschema.SelectedIndex <> 0 Then
            SaveEnabledMAYBENOTUSED = HatErDasVerwalterRecht("SaveEnabled")
        Else
            SaveEnabledMAYBENOTUSED = True
        End If
    End Function
#End Region

    ''' <summary>
    ''' Switches the combo into name-entry mode. bInit is held True around ResetText so that
    ''' clearing the text does not trigger the control handlers. The New button stays disabled until
    ''' cmbDruckschema_Validating accepts or rejects the name.
    ''' </summary>
    Private Sub btnDruckschemaNeu_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnDruckschemaNeu.Click
        bNeuesDruckschema = True
        bInit = True
        ZeigeRAMsgBox("Neue Druckschemabezeichnung eingeben!", False, "Schnittstelle MS Word")
        cmbDruckschema.ResetText()
        cmbDruckschema.Focus()
        btnDruckschemaNeu.Enabled = False
        bInit = False
    End Sub

    ''' <summary>
    ''' Saves only outside name-entry mode and only when ChangePossible allows it. The button is
    ''' disabled after a successful save until the next change. If saving fails it stays enabled, so
    ''' the user can try again.
    ''' </summary>
    Private Sub btnDruckschemaSpeichern_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnDruckschemaSpeichern.Click
        If Not bNeuesDruckschema Then
            If ChangePossible("btnDruckschemaSpeichern") Then
                If oDruckschemen.SpeichereAktuellesSchema() Then
                    ZeigeRAMsgBox("Geändertes Schema gespeichert.", True, "Schnittstelle MS Word")
                    btnDruckschemaSpeichern.Enabled = False
                Else
                    MsgBox("Schema konnte nicht gespeichert werden!")
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Deletes the active schema after the user confirms. The form's help keyword is set to "5320"
    ''' while this runs and put back at the end, but only if it had one before.
    ''' </summary>
    Private Sub DruckschemaLöschenToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DruckschemaLöschenToolStripMenuItem.Click
        Dim sHelpId As String = Nothing
        Dim sName As String
        Dim sFrage As String
        Dim iIndex As Integer

        If oDruckschemen.CanDeleteOrRename() Then
            sHelpId = RaHelpProvider1.GetHelpKeyword(Me)
            RaHelpProvider1.SetHelpKeyword(Me, "5320")
            sName = cmbDruckschema.Text
            ' sFrage is reused as the notice text. When it is Nothing, no notice is shown; that
            ' happens after a successful delete and when the user says no.
            sFrage = "Möchten Sie das ausgewählte Druckschema" & vbCrLf & sName & " wirklich löschen?"
            If NewMsgQuestion(sFrage, "RamFrage", Nothing) Then
                If oDruckschemen.LoescheSchema() Then
                    ' The index is read after LoescheSchema, so it is still the position of the
                    ' entry being removed.
                    iIndex = cmbDruckschema.SelectedIndex
                    cmbDruckschema.Items.RemoveAt(iIndex)
                    ' After RemoveAt leaves no selection, selecting index 0 raises
                    ' SelectedIndexChanged, which applies the first remaining schema.
                    If cmbDruckschema.SelectedIndex = -1 Then
                        cmbDruckschema.SelectedIndex = 0
                    End If
                    sFrage = Nothing
                Else
                    sFrage = "Dieses Druckschema kann nicht gelöscht werden!"
                End If
            Else
                sFrage = Nothing
            End If
        Else
            sFrage = "Dieses Druckschema kann nicht gelöscht werden!"
        End If

        If Not sFrage Is Nothing Then
            NewHinweis(sFrage, "SelvolioDat.st.Hinweis", "")
        End If
        If Not String.IsNullOrEmpty(sHelpId) Then
            RaHelpProvider1.SetHelpKeyword(Me, sHelpId)
        End If
    End Sub

    ''' <summary>
    ''' Renames the active schema through an input dialog, using help keyword "5330" while the
    ''' dialog is in use. The dialog is shown again until the input is accepted: a blank name or a
    ''' failed DruckschemaUmbenennen shows it again. Cancel or an unchanged name ends the loop
    ''' without changing anything.
    ''' </summary>
    Private Sub DruckschemaUmbenennenToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DruckschemaUmbenennenToolStripMenuItem.Click
        Dim sHelpId As String = Nothing
        Dim sName As String
        Dim iIndex As Integer
        Dim box As frmInputBox

        If oDruckschemen.CanDeleteOrRename() Then
            sHelpId = RaHelpProvider1.GetHelpKeyword(Me)
            RaHelpProvider1.SetHelpKeyword(Me, "5330")
            sName = cmbDruckschema.Text

            box = New frmInputBox(Me.Name, sHelpfile, oXPTrace, 5330)
            ' The event is raised before the dialog is shown, and its arguments carry the box.
            RaiseEvent OnCenterDialog(Me, New CenterFormEventArgs(box))
            With box
                .Text = "Druckschema umbenennen"
                .Eingabe = sName
                .Meldungszeile = "Neue Bezeichnung:"
                Dim bOK As Boolean
                Dim sInput As String
                Do
                    bOK = True
                    If .ShowDialog() = Windows.Forms.DialogResult.OK Then
                        iIndex = cmbDruckschema.SelectedIndex
                        ' The input is trimmed before both the blank check and the comparison, so
                        ' "A " compared with a current name "A" counts as unchanged.
                        sInput = .Eingabe.Trim()
                        If sInput.Length = 0 Then
                            MsgBox("Druckschema ohne Bezeichnung nicht zulässig." & vbCr & "Bitte wählen Sie eine Bezeichnung.", , "Druckschema umbenennen")
                            bOK = False
                        Else
                            If sInput <> sName Then
                                If oDruckschemen.DruckschemaUmbenennen(sInput) Then
                                    ' bInit is held True while the combo item's text is replaced,
                                    ' so any change event this raises is ignored.
                                    ' msSchemaAngewendet is updated to the new name so that it
                                    ' still names the applied schema.
                                    bInit = True
                                    cmbDruckschema.Items(iIndex) = sInput
                                    msSchemaAngewendet = sInput
                                    bInit = False
                                Else
                                    bOK = False 'und bleiben hier
                                End If
                            End If
                        End If
                    End If
                Loop While Not bOK
                ' The dialog is closed and disposed once, after the loop ends. The one instance is
                ' reused for every retry.
                .Close()
                .Dispose()
            End With
            box = Nothing

            If Not String.IsNullOrEmpty(sHelpId) Then
                RaHelpProvider1.SetHelpKeyword(Me, sHelpId)
            End If
        Else
            NewHinweis("Dieses Druckschema kann nicht umbenannt werden!", "SelvolioDat.st.Hinweis", "")
        End If
    End Sub


End Class
