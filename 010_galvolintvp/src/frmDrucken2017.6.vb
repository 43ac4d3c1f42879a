' Keeps the dialog's print settings in step with named print schemas. It copies every current
' input into a DruckSchema, creates a new named schema when the schema combo box is validated in
' new-schema mode, and applies a schema when the selection changes. The flag bNeuesDruckschema
' marks new-schema mode. The lazily created oTimerValidate serves two purposes: it filters
' repeated Validating calls while it is enabled, and its Tag remembers the last rejected name. The
' field msSchemaAngewendet holds the name of the last applied schema.
Option Explicit On
Option Strict On

Imports Microsoft.Win32
Imports talrevik.business.stammdaten.main
Imports talrevik.business.stammdaten.ui
Imports talrevik.business.documentmanager.interfaces
Imports talrevik.business.documentmanager
Imports galvolin.tvp.printword
Imports galvolin.tvp.printword.PrintJobSetupWord
Imports System.Drawing.Printing
Imports galvolin.tvp.SaveControls
Imports System.Threading
Imports talrevik.business.stammdaten


Partial Public Class frmDrucken2017
    Inherits System.Windows.Forms.Form

#Region "Felder und lokale Typen und Variabeln"

    '#7323 13.12.2012 Neues Druckschema aufnehmen

#End Region

#Region "Druckliste: ..."
#Region "Designer-Felder"

#Region "Druckschema"

    '14.11.2013 #7323

#End Region

#Region "Original"

#End Region

#Region "beglaubigte Abschrift"

#End Region

#Region "Abschrift/frei/Entwurf"

#End Region

#Region "ohne Anwaltslogo"


#End Region

#Region "Abschrift: ..."

#End Region

#Region "Original:  ..."

#End Region

#Region "Anlagen"

#End Region

#Region "Emailversand für Kurzbriefmandanten"

#End Region

#Region "Gruppe Fax"

#End Region

#Region "Speichern"
    '#11445
#End Region
#Region "Buttons"

    '#8113

#End Region


#Region "Speichern"

    '#10928

#End Region

#End Region

#Region "Druckoptionen dieses Druckauftrags"
#End Region

#End Region


#Region "Druckschema"

#Region "private Routinen: Druckliste: ..."

    ''' <summary>
    ''' Writes the value of each dialog control into the schema through SetValueInit, keyed by
    ''' DSchemawerte. Count text boxes are passed as raw text, and picture buttons are read through
    ''' PictureButtonIsChecked, so the schema mirrors exactly what the user sees.
    ''' </summary>
    Private Sub FuelleSchemaMitAktuellenEingaben(ByRef oSchema As DruckSchema)

        With oSchema
            'Original
            .SetValueInit(DSchemawerte.Original_Anzahl, txtAnzahlOriginal.Text)
            .SetValueInit(DSchemawerte.Original_MitAufdruck, chkAufdruckOriginal.Checked)
            'Beglaubigte Abschrift
            .SetValueInit(DSchemawerte.Beglaubigt_Anzahl, txtAnzahlBeglaubigteAbschrift.Text)
            .SetValueInit(DSchemawerte.Beglaubigt_MitAufdruck, chkAufdruckBeglaubigteAbschrift.Checked)
            'Abschrift freie Abschrift
            .SetValueInit(DSchemawerte.Abschrift_Anzahl, txtAnzahlAbschrift.Text)
            .SetValueInit(DSchemawerte.Abschrift_MitAufdruck, chkAufdruckAbschrift.Checked)

            .SetValueInit(DSchemawerte.FreieA_Anzahl, txtAnzahlAbschriftFrei.Text)
            Dim sAufdruck As String = cmbAufdruckAbschrift.Text  '#6487
            ' The "no imprint" display entry is stored as an empty string, so the schema holds no
            ' imprint text instead of the label itself.
            If sAufdruck = mksOhneAufdruck Then sAufdruck = String.Empty '#6487
            .SetValueInit(DSchemawerte.FreieA_Aufdruck, sAufdruck)

            .SetValueInit(DSchemawerte.Entwurf_Anzahl, txtAnzahlEntwurf.Text)

            'Ohne Logo bzw. ELlek. Archiv Briefkopf
            .SetValueInit(DSchemawerte.LA_Anzahl, txtAnzahlLAbschrift.Text)
            'OA #11170  09.08.2022
            sAufdruck = Me.cmbAufdruckLAbschrift.Text '#6487
            ' Same mapping as for the free copy: the "no imprint" entry is stored as an empty
            ' string.
            If sAufdruck = mksOhneAufdruck Then sAufdruck = String.Empty '#6487
            .SetValueInit(DSchemawerte.LA_Aufdruck, sAufdruck)

            'Fax-Versand
            .SetValueInit(DSchemawerte.Fax_Nur, chkFax.Checked And Not chkDruck.Checked)
            .SetValueInit(DSchemawerte.Fax_zusaetzlich, chkFax.Checked And chkDruck.Checked)
            'Druckereinstellung: Original
            .SetValueInit(DSchemawerte.Original_Drucker, cmbDruckerOriginal.Text)
            .SetValueInit(DSchemawerte.Original_Schacht1, cmbSchachtS1Original.Text)
            .SetValueInit(DSchemawerte.Original_SchachtF, cmbSchachtFolgeOriginal.Text)

            .SetValueInit(DSchemawerte.Original_Duplex, chkOriginalDuplex.Checked)
            .SetValueInit(DSchemawerte.Original_DuplexE, chkOriginalDuplexS1.Checked)
            .SetValueInit(DSchemawerte.Original_DuplexF, chkOriginalDuplexF.Checked)
            '#8113
            .SetValueInit(DSchemawerte.Original_MitSignet, PictureButtonIsChecked(btnSignO))

            'Druckereinstellung: Abschrift/beglaubigte Abschrift
            .SetValueInit(DSchemawerte.Abschrift_Drucker, cmbDruckerAbschrift.Text)
            .SetValueInit(DSchemawerte.Abschrift_Schacht1, cmbSchachtS1Abschrift.Text)
            .SetValueInit(DSchemawerte.Abschrift_SchachtF, cmbSchachtFolgeAbschrift.Text)

            .SetValueInit(DSchemawerte.Abschrift_Duplex, chkAbschriftDuplex.Checked)
            .SetValueInit(DSchemawerte.Abschrift_DuplexE, chkAbschriftDuplexS1.Checked)
            .SetValueInit(DSchemawerte.Abschrift_DuplexF, chkAbschriftDuplexF.Checked)

            '#8113
            .SetValueInit(DSchemawerte.Abschrift_MitSignet, PictureButtonIsChecked(btnSignA))

            'Druckereinstellung: Ohne Logo (#7037 10.12.2014)
            .SetValueInit(DSchemawerte.LA_Drucker, cmbDruckerLAbschrift.Text)
            .SetValueInit(DSchemawerte.LA_Schacht1, cmbSchachtS1LAbschrift.Text)
            .SetValueInit(DSchemawerte.LA_SchachtF, cmbSchachtFolgeLAbschrift.Text)

            .SetValueInit(DSchemawerte.LA_Duplex, chkLAbschriftDuplex.Checked)
            .SetValueInit(DSchemawerte.LA_DuplexE, chkLAbschriftDuplexS1.Checked)
            .SetValueInit(DSchemawerte.LA_DuplexF, chkLAbschriftDuplexF.Checked)
            '#8113
            .SetValueInit(DSchemawerte.LA_MitSignet, PictureButtonIsChecked(btnSignLA))

            .SetValueInit(DSchemawerte.LA_Markierung, PictureButtonIsChecked(btnMarkLA))

            'Anlagen
            .SetValueInit(DSchemawerte.Anlagen_BemerkungAlsStempel, chkAnlagestempelBemerkung.Checked)
            .SetValueInit(DSchemawerte.Anlagen_gesammelt, chkAnlageGesammelt.Checked)
            .SetValueInit(DSchemawerte.Anlagen_wieOriginal, radAnlageOriginal.Checked)
            .SetValueInit(DSchemawerte.Anlagen_wieAbschrift, radAnlageAbschrift.Checked)
            .SetValueInit(DSchemawerte.Anlagen_alsPDF, chkAnlagenalsPDF.Checked) '#11445
            .SetValueInit(DSchemawerte.Anlagen_PreDruck, chkAnlage_Druck.Checked)
            .SetValueInit(DSchemawerte.Anlagen_PreEAkte, chkAnlage_EAkte.Checked)
            'Einzeloption-Schema
            .SetValueInit(DSchemawerte.Open_Dialog_EBrief_Rotzettel, cbRotzettel.Checked)
            .SetValueInit(DSchemawerte.Open_Dialog_EVersand, cbEVersand.Checked)
            'Speichern
            .SetValueInit(DSchemawerte.Speichern, chkRASaveEAkte.Checked Or chkRASaveDD2.Checked Or chkRASaveText2.Checked)
            .SetValueInit(DSchemawerte.Speichern_EAkte, chkRASaveEAkte.Checked)
            .SetValueInit(DSchemawerte.Speichern_Druckdatei, chkRASaveDD2.Checked)
            .SetValueInit(DSchemawerte.Speichern_Text, chkRASaveText2.Checked)
            .SetValueInit(DSchemawerte.Speichern_Endfassung, IstEndfassungGewaehlt)

            'Versand für Kurzbriefmandanten
            .SetValueInit(DSchemawerte.Versand_PDF, chkEMailPDF.Checked)
            .SetValueInit(DSchemawerte.Versand_Text, chkEMailText.Checked)
            .SetValueInit(DSchemawerte.Mandant_KBemail, chkEMailKB.Checked)
            .SetValueInit(DSchemawerte.Mandant_Kurzbrief, chkKBdruck.Checked)

            'Eingabe Zoom/ Sammelwert
            .SetValueInit(DSchemawerte.Zoom_Sammelwert, GetZoomGesamt)

            'irrelevante Schemawerte
            .SetValueInit(DSchemawerte.Signaturmappe, False)
        End With

    End Sub

    '#7323 13.12.2012 Neues Druckschema aufnehmen
    Private Function NeuesSchema(ByVal sName As String) As Boolean
        Dim iNeueNummer As Integer
        iNeueNummer = oDruckschemen.GetNewIndexForNewSchema

        Dim oSchema4Save As New DruckSchema(sName, iNeueNummer)
        '#7428
        FuelleSchemaMitAktuellenEingaben(oSchema4Save)
        Return oDruckschemen.NeuesSchema(oSchema4Save) 'soll zusätzlich speichern und aktivieren
    End Function

    ''' <summary>
    ''' Returns Nothing when the timer does not exist yet or holds no Tag, so callers can treat "no
    ''' name rejected yet" the same way in both cases.
    ''' </summary>
    Private Function GetValidateTimerTag() As String
        Dim sTag As String = Nothing
        If oTimerValidate IsNot Nothing AndAlso oTimerValidate.Tag IsNot Nothing Then
            sTag = oTimerValidate.Tag.ToString
        End If
        Return sTag
    End Function

    ''' <summary>
    ''' Clearing the Tag ensures that a later invalid name shows its message again even if it
    ''' matches an earlier rejected one.
    ''' </summary>
    Private Sub BeendeModusNeu()
        If oTimerValidate IsNot Nothing Then oTimerValidate.Tag = Nothing
        bNeuesDruckschema = False
    End Sub

    ''' <summary>
    ''' Runs new-schema creation when the combo box loses focus in new-schema mode. A dialog closed
    ''' with Cancel skips all of this, so cancelling never creates a schema.
    ''' </summary>
    Private Sub cmbDruckschema_Validating(ByVal sender As Object, ByVal e As ComponentModel.CancelEventArgs) Handles cmbDruckschema.Validating
        Dim sMessage As String = Nothing

        If oXPTrace.RADebugFlag Then oXPTrace.Monitor("cmbDruckschema_Validating")
        If Me.DialogResult = System.Windows.Forms.DialogResult.Cancel Then
            If oXPTrace.RADebugFlag Then oXPTrace.Monitor("cmbDruckschema_Validating", "cancelled")
            Exit Sub
        End If

        ' The timer is created on the first validation with a one-second interval. While it is
        ' enabled, further Validating calls return early.
        If oTimerValidate Is Nothing Then
            If oXPTrace.RADebugFlag Then oXPTrace.Monitor("cmbDruckschema_Validating", "start timer")
            oTimerValidate = New System.Windows.Forms.Timer()
            oTimerValidate.Interval = 1000
            oTimerValidate.Start()
        Else
            If oTimerValidate.Enabled Then  'sehr seltener Sonderfall, kann aber vorkommen (auch noch nach Umbenennung des ComboBox-Events)
                If oXPTrace.RADebugFlag Then oXPTrace.Monitor("cmbDruckschema_Validating", "ignore multi-validate")
                Exit Sub
            End If
            If oXPTrace.RADebugFlag Then oXPTrace.Monitor("cmbDruckschema_Validating", "Timer inaktiv")
            oTimerValidate.Start()
        End If
        '#7323 13.12.2012 Neues Druckschema aufnehmen

        If bNeuesDruckschema Then
            Dim sSchemaName As String = cmbDruckschema.Text
            If sSchemaName.Trim.Length = 0 Then
                sMessage = "Es ist erforderlich, eine Bezeichnung für das neue Druckschema einzugeben."
            ElseIf oDruckschemen.ExistiertSchema(sSchemaName) Then
                sMessage = "Die Druckschemabezeichnung ist bereits vorhanden. Es ist erforderlich, eine anderslautende Bezeichnung einzugeben."
            End If

            If Not String.IsNullOrEmpty(sMessage) Then
                Dim sTag As String = GetValidateTimerTag()

                ' The message is shown only when the name differs from the last rejected one
                ' stored in the Tag. For example, if "Fax" is rejected and validated again
                ' unchanged, the second message is suppressed. Focus then returns to the combo box
                ' for correction.
                If sTag Is Nothing OrElse sSchemaName <> sTag Then
                    ZeigeRAMsgBox(sMessage, True, "Neues Druckschema erstellen")
                    oTimerValidate.Tag = sSchemaName
                    cmbDruckschema.Focus()
                End If
            Else
                ' New-schema mode is ended before the name is added and selected. Selecting raises
                ' SelectedIndexChanged, which then applies the new schema instead of asking
                ' whether to cancel creation.
                If NeuesSchema(sSchemaName) Then
                    BeendeModusNeu()

                    'anzeigen
                    Dim i As Integer = cmbDruckschema.Items.Add(sSchemaName)
                    cmbDruckschema.SelectedIndex = i

                    ZeigeRAMsgBox("Neues Druckschema wurde erstellt und gespeichert.", True, "Schnittstelle MS Word")

                Else
                    ZeigeRAMsgBox("Neues Druckschema erstellen fehlgeschlagen!", True, "Schnittstelle MS Word")

                    ' On failure the mode is ended first, then the first list entry is selected,
                    ' which leads SelectedIndexChanged to apply that schema.
                    BeendeModusNeu()
                    cmbDruckschema.SelectedIndex = 0
                End If
                ' The New button is re-enabled after both success and failure.
                btnDruckschemaNeu.Enabled = True
            End If
        End If

    End Sub

    ''' <summary>
    ''' An index of -1 is ignored; the handler itself sets -1 when the user keeps new-schema mode.
    ''' In new-schema mode the user is asked whether to abandon it. Answering yes ends the mode and
    ''' falls through to apply the chosen schema. Answering no clears the selection and text, so the
    ''' user can keep typing the new name.
    ''' </summary>
    Private Sub cmbDruckschema_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbDruckschema.SelectedIndexChanged

        If oXPTrace.RADebugFlag Then oXPTrace.Monitor("cmbDruckschema", "SelIndexChanged: " & cmbDruckschema.SelectedIndex.ToString)

        If cmbDruckschema.SelectedIndex = -1 Then Exit Sub

        If bNeuesDruckschema Then
            If NewMsgQuestion("Soll die Anlage eines neuen Schemas abgebrochen werden?", "RamFrage", Nothing) Then
                btnDruckschemaNeu.Enabled = True
                BeendeModusNeu()
            Else
                ' Setting -1 re-enters this handler, which returns at once at the -1 check.
                cmbDruckschema.SelectedIndex = -1

                cmbDruckschema.ResetText()
                Exit Sub
            End If
        End If
        If Not bNeuesDruckschema Then 'hier kein else, damit nach der Abfrage wegen abbruch das Schema angewendet wird

            If oXPTrace.RADebugFlag Then oXPTrace.Monitor("cmbDruckschema", "Auswahl:", cmbDruckschema.Text)
            WendeDruckschemaAn(cmbDruckschema.Text)
            If oXPTrace.RADebugFlag Then oXPTrace.Monitor("cmbDruckschema", "SelIndexChanged: Druckschema angewendet")
        End If

    End Sub

    ''' <summary>
    ''' Applies the named schema to the dialog. This happens when the collection switches to it as
    ''' the active schema. It also happens when the schema was already active but nothing has been
    ''' applied yet in this form, detected by an empty msSchemaAngewendet and a matching active
    ''' name. Any other repeated selection of the active schema does nothing.
    ''' </summary>
    Private Sub WendeDruckschemaAn(ByVal sSchemaName As String)
        Dim bWeiter As Boolean = False
        Try
            If oDruckschemen.ChangeAktivesSchema(sSchemaName) Then
                bWeiter = True
            Else
                'schema war schon aktiv, aber nicht angewendet
                If String.IsNullOrEmpty(msSchemaAngewendet) AndAlso oDruckschemen IsNot Nothing Then
                    Dim oSchema As DruckSchema = oDruckschemen.SchemaAktiv

                    If oSchema IsNot Nothing AndAlso sSchemaName = oSchema.GetValue(DSchemawerte.Name, False) Then
                        If oXPTrace.RADebugFlag Then oXPTrace.Monitor("WendeDruckschemaAn", "erster Aufruf")
                        bWeiter = True
                    End If

                End If
            End If

            If bWeiter Then

                ' Layout is suspended only on the apply path. The Finally block resumes it under
                ' the same bWeiter condition, so the calls stay paired even if applying throws.
                Me.SuspendLayout()

                WendeAktivesDruckschemaAn()

                btnDruckschemaSpeichern.Enabled = False 'muss wieder enabled werden, wie immer wenn geändert wurde
                ' Recording the name makes later selections of the same active schema no-ops,
                ' because ChangeAktivesSchema returns False for them.
                msSchemaAngewendet = sSchemaName
            End If
        Catch ex As Exception
            ' Exceptions are swallowed here and written to the trace only when exception tracing
            ' is enabled.
            If oXPTrace.RADebugFlag(galvolin.common.contracts.XPtraceSysDebug.exception) Then
                oXPTrace.Monitor("WendeDruckschemaAn", ex.Message) '13.10.2011
            End If
        Finally
            If bWeiter Then Me.ResumeLayout()
        End Try

    End Sub
#End Region
#End Region
    
End Class 
