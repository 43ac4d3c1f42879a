' Implements the form's action handlers for adding Verfügungen and Notizen to the DMS document,
' opening Wiedervorlagen, toggling the E-Versand and Rotzettel image buttons, and recording a
' voice message. Each toggle writes its state into the active Druckschema with SetValue and then
' calls AbleSchemaSpeichernButton, which enables the save button only while an existing schema is
' edited and reports changes. Verfügung and Notiz actions require the main menu to have been
' started and PrepareDMSDoc to succeed; the new-entry counters from oDMSDocFlds then drive button
' captions and fonts. The voice recording's path lives in msSclipFileName and is replaced on each
' new recording.
Imports iTextSharp
Imports iTextSharp.text
Imports iTextSharp.text.pdf
Imports iTextSharp.text.html
Imports talrevik.business.documentmanager
Imports talrevik.business.documents
Imports talrevik.business.stammdaten
Imports talrevik.central.generic.output
Imports talrevik.central.generic.output.interfaces
Imports talrevik.central.global.definitions
Imports Selvolio.Central.Help
Imports talrevik.central.trace.utility
Imports System.ComponentModel
Imports talrevik.business.textverarbeitung
Imports System.Web.Services.Protocols
Imports SELVOLIO.Central.UI.EAFileBrowser
Imports talrevik.business.stammdaten.ui
Imports galvolin.common.ramain
Imports galvolin.common.contracts
Imports talrevik.base.common
Imports galvolin.bu.dms
Imports galvolin.bu.dms.Data
Imports galvolin.ui


Partial Public Class frmDrucken2017
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Bundles a file number with enabled and checked flags as one value, so it can be boxed into
    ''' an Object such as a control's Tag and read back with SetValuesFromTag.
    ''' </summary>
    Private Structure WebAkteChecker
        Public Aktennummer As String
        Public Enabled As Boolean
        Public [Checked] As Boolean

        Public Sub New(ByVal sAktenNr As String, ByVal bEnabled As Boolean, ByVal bChecked As Boolean)
            Aktennummer = sAktenNr
            Enabled = bEnabled
            [Checked] = bChecked
        End Sub

        ''' <summary>
        ''' Copies all three fields from a boxed WebAkteChecker; if oTag is Nothing or of another
        ''' type, bOK stays False and the Finally block resets the fields to an empty number,
        ''' disabled and unchecked.
        ''' </summary>
        Public Sub SetValuesFromTag(ByVal oTag As Object)
            Dim bOK As Boolean = False
            Try
                If Not oTag Is Nothing Then
                    ' CType unboxes the structure; any other type raises InvalidCastException,
                    ' which the empty Catch swallows so the Finally reset applies.
                    Dim oChecker As WebAkteChecker = CType(oTag, WebAkteChecker)
                    Aktennummer = oChecker.Aktennummer
                    Enabled = oChecker.Enabled
                    [Checked] = oChecker.Checked
                    bOK = True
                End If
            Catch
            Finally
                If bOK = False Then
                    Aktennummer = System.String.Empty
                    Enabled = False
                    [Checked] = False
                End If
            End Try
        End Sub
    End Structure

    Public Delegate Sub OnCenterDialogEventHandler(ByVal sender As Object, ByVal e As CenterFormEventArgs)

#Region " Druckschema Aktionen "

#End Region ' Druckschema Aktionen

    ''' <summary>
    ''' Only resets the button appearance: when oDMSDocFlds reports new Verfügungen or a new Notiz,
    ''' the matching view is redrawn as if the count were 0.
    ''' </summary>
    Private Sub NeueVerfuegungenUndNotizZuruecksetzen()
        If oXPTrace.RADebugFlag() Then oXPTrace.Monitor("PrepareDMSDoc", "DD Speichern changed!")
        Dim iNeue As Integer = oDMSDocFlds.getNewVerfuegungCounter()
        If iNeue > 0 Then
            If oXPTrace.RADebugFlag(XPtraceSysDebug.SyncOutput) Then oXPTrace.Monitor("PrepareDMSDoc", "Verfuegung", "Neue werden verworfen!")
            ' Passing 0 re-enables the Postkorb controls and restores the plain "Verfügung"
            ' caption in regular weight.
            AktualisiereAnsichtVerfuegungen(0)
        End If

        Dim iNeueN As Integer = oDMSDocFlds.getNewNotizCounter()
        If iNeueN > 0 Then
            If oXPTrace.RADebugFlag(XPtraceSysDebug.SyncOutput) Then oXPTrace.Monitor("PrepareDMSDoc", "Notiz", "Neue wird verworfen!")
            AktualisiereAnsichtNotizen(0)
        End If
    End Sub


    Private Sub btnVerfuegung_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnVerfuegung.Click
        Try
            If Helper.HauptmenueGestartet Then
                ' Only the Verfügung action requires a file number; the Notiz action has no such
                ' check.
                If String.IsNullOrEmpty(msAktennummer) Then
                    RARuntime.Instance.RAMsgBoxEx("Für die Funktion Verfügung ist die Eingabe einer Aktennummer erforderlich.", "Verfügung", MessageBoxButtons.OK)
                Else
                    ' PrepareDMSDoc must return True before oDMSDocFlds is used; on False nothing
                    ' is added and the view is left as it was.
                    If PrepareDMSDoc() Then
                        Dim newAttachments = Nothing  ' just a dummy in case we want to specify a file attachment for a verfügung directly
                        oDMSDocFlds.addOrEditNewVerfuegungenExt(newAttachments)

                        ' ab jetzt werden alle Verfügungen in DD abgelegt (neue und bestehende)
                        AktualisiereAnsichtVerfuegungen(oDMSDocFlds.getNewVerfuegungCounter())
                    End If
                End If
            Else
                ' Meldung, dass zuerst im Hauptmenü gestartet werden muß.
                Helper.ZeigeMeldungHauptmenue("Starte Verfügung")
            End If
        Catch ex As Exception
            ' Any exception is shown in full, including its stack trace, instead of being passed
            ' on to the caller.
            MessageBox.Show(ex.ToString(), "Fehlermeldung")
        End Try
    End Sub


    ''' <summary>
    ''' iAnz is the number of new Verfügungen; e.g. 3 gives the bold caption "Verfügung (3)" and
    ''' disables cboPostkorb and chkRASavePK2, while 0 or a negative value re-enables them with the
    ''' plain caption.
    ''' </summary>
    Private Sub AktualisiereAnsichtVerfuegungen(ByVal iAnz As Integer)
        Dim fStyle As FontStyle

        ' Grundeinstellungen setzen
        If iAnz > 0 Then
            cboPostkorb.Enabled = False
            chkRASavePK2.Enabled = False
            btnVerfuegung.Text = "Verfügung (" & iAnz.ToString & ")"
            fStyle = FontStyle.Bold
        Else
            cboPostkorb.Enabled = True
            chkRASavePK2.Enabled = True
            btnVerfuegung.Text = "Verfügung"
            fStyle = FontStyle.Regular
        End If
        ' FontStyle cannot be changed on an existing Font, so a new Font with the same name and
        ' size is built in the chosen style.
        btnVerfuegung.Font = New System.Drawing.Font(btnVerfuegung.Font.Name, btnVerfuegung.Font.Size, fStyle, GraphicsUnit.Pixel)
    End Sub


    ''' <summary>
    ''' Pending new notes are signalled by font weight alone; unlike Verfügungen, no count is shown
    ''' and no other controls change.
    ''' </summary>
    Private Sub AktualisiereAnsichtNotizen(ByVal iAnz As Integer)
        Dim fStyle As FontStyle

        ' Grundeinstellungen setzen
        If iAnz > 0 Then
            fStyle = FontStyle.Bold
        Else
            fStyle = FontStyle.Regular
        End If
        btnNotiz.Font = New System.Drawing.Font(btnNotiz.Font.Name, btnNotiz.Font.Size, fStyle, GraphicsUnit.Pixel)
    End Sub

    Private Sub btnNotiz_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNotiz.Click
        Try
            If Helper.HauptmenueGestartet Then
                ' Here PrepareDMSDoc alone gates the note dialog; the caption is refreshed from
                ' the counter afterwards.
                If PrepareDMSDoc() Then
                    oDMSDocFlds.addOrEditNewNotizExt()
                    AktualisiereAnsichtNotizen(oDMSDocFlds.getNewNotizCounter())
                End If
            Else
                ' Meldung, dass zuerst im Hauptmenü gestartet werden muß.
                Helper.ZeigeMeldungHauptmenue("Starte Notiz")
            End If
        Catch ex As Exception
            MessageBox.Show(ex.ToString(), "Fehlermeldung")
        End Try
    End Sub


    Private Sub btnWiedervorlagen_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnWiedervorlagen.Click
        If Helper.HauptmenueGestartet Then
            ' Funktion in RAMain aufrufen
            Dim oRARAKeys As New RAclsRAKeys
            ' Wiedervorlagen are opened by passing the key combination Ctrl+Alt+V to RA_Keys with
            ' the "32word" argument rather than by a direct call.
            Dim args As New KeyEventArgs(Keys.Alt Or Keys.Control Or Keys.V)
            oRARAKeys.RA_Keys(False, args, "32word")
        Else
            ' Meldung, dass zuerst im Hauptmenü gestartet werden muß.
            Helper.ZeigeMeldungHauptmenue("Starte Wiedervorlagen")
        End If
    End Sub



    ''' <summary>
    ''' Chooses one of four images: the "Text" variants when RADat(249) contains "I", otherwise the
    ''' plain ones; enable selects the on or off image.
    ''' </summary>
    Private Sub ChangeEVersandButtonState(ByRef btn As XPButton, ByVal enable As Boolean)
        If enable Then
            If RARuntime.Instance.RADat(249).Contains("I") Then
                btn.Image = My.Resources.E_Versand_Text_CheckBox_on
            Else
                btn.Image = My.Resources.E_Versand_CheckBox_on
            End If
        Else
            If RARuntime.Instance.RADat(249).Contains("I") Then
                btn.Image = My.Resources.E_Versand_Text_CheckBox_off
            Else
                btn.Image = My.Resources.E_Versand_CheckBox_off
            End If
        End If
    End Sub


    ''' <summary>
    ''' Toggles cbEVersand and sets chkEVersand to the same state, so both always agree after a
    ''' click; sender must be an XPButton or the cast throws.
    ''' </summary>
    Private Sub pbCheckEVersand_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim btn As XPButton = Nothing
        btn = CType(sender, XPButton)

        If cbEVersand.Checked Then
            cbEVersand.Checked = False
            chkEVersand.Checked = False
        Else
            cbEVersand.Checked = True
            chkEVersand.Checked = True
        End If
        ChangeEVersandButtonState(btn, cbEVersand.Checked)

        ' The stored value is taken from chkEVersand, which was just set equal to cbEVersand.
        oDruckschemen.SchemaAktiv.SetValue(galvolin.tvp.printword.DSchemawerte.Open_Dialog_EVersand, chkEVersand.Checked)
        AbleSchemaSpeichernButton()
    End Sub

    ''' <summary>
    ''' Uses the same RADat(249) image selection as the E-Versand button, with the Rotzettel images.
    ''' </summary>
    Private Sub ChangeRotzettelButtonState(ByRef btn As XPButton, ByVal enable As Boolean)
        If enable Then
            If RARuntime.Instance.RADat(249).Contains("I") Then
                btn.Image = My.Resources.Rotzettel_Text_CheckBox_on
            Else
                btn.Image = My.Resources.Rotzettel_CheckBox_on
            End If
        Else
            If RARuntime.Instance.RADat(249).Contains("I") Then
                btn.Image = My.Resources.Rotzettel_Text_CheckBox_off
            Else
                btn.Image = My.Resources.Rotzettel_CheckBox_off
            End If
        End If
    End Sub


    ''' <summary>
    ''' Unlike the E-Versand toggle, only cbRotzettel is flipped; its new state is stored as
    ''' Open_Dialog_EBrief_Rotzettel.
    ''' </summary>
    Private Sub pbCheckRotzettel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim btn As XPButton = Nothing
        btn = CType(sender, XPButton)

        If cbRotzettel.Checked Then
            cbRotzettel.Checked = False
        Else
            cbRotzettel.Checked = True
        End If
        ChangeRotzettelButtonState(btn, cbRotzettel.Checked)

        oDruckschemen.SchemaAktiv.SetValue(galvolin.tvp.printword.DSchemawerte.Open_Dialog_EBrief_Rotzettel, cbRotzettel.Checked)
        AbleSchemaSpeichernButton()
    End Sub


    Private Sub pbSclip_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        SclipSprachaufnahme(msSclipFileName, sender)
    End Sub


    ''' <summary>
    ''' Keeps chkEVersand in step when cbEVersand is clicked directly.
    ''' </summary>
    Private Sub cbEVersand_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbEVersand.Click
        chkEVersand.Checked = cbEVersand.Checked
    End Sub

    Private Sub AbleSchemaSpeichernButton()
        ' Button aktivieren, sobald sich etwas ändert
        If bNeuesDruckschema = False Then
            ' Nur wenn kein neues Druckschema angelegt wird, kann 
            ' ein bestehendes verändert werden. In diesem Fall wird
            ' der btnDruckschemaSpeichern aktiviert, sobald sich an
            ' einer Einstellung etwas verändert.
            btnDruckschemaSpeichern.Enabled = oDruckschemen.SchemaAktiv.Changed
        End If
    End Sub


    ''' <summary>
    ''' Records a voice message into a new temporary WAV file and returns its path through
    ''' sSclipFile2Save, or Nothing if nothing was kept. The recording state is shown on the
    ''' sender's image, or, when RADat(249) contains "I", by bolding button 19 of XpsAbschluss1.
    ''' </summary>
    Private Sub SclipSprachaufnahme(ByRef sSclipFile2Save As String, ByRef sender As Object)
        Try
            If sSclipFile2Save IsNot Nothing AndAlso sSclipFile2Save.Length > 0 AndAlso IO.File.Exists(sSclipFile2Save) Then
                Dim dlg As New Selvolio.Central.Ui.Dialogs.QuestionDialog
                Dim result = Selvolio.Central.Ui.Dialogs.QuestionDialog.Show("Es wurde bereits eine Sprachnachricht aufgenommen. Diese wird durch die Neuaufnahme gelöscht." + vbCrLf + vbCrLf + "Dennoch fortfahren?",
                                                            Me.Text + " - Sprachaufnahme")

                ' Only Yes or Ok deletes the old recording; any other answer returns at once,
                ' keeping the old file and its path.
                If result = Selvolio.Central.Ui.Dialogs.DialogButtons.Yes OrElse
                    result = Selvolio.Central.Ui.Dialogs.DialogButtons.Ok Then

                    ' altes file löschen
                    galvolin.common.out.General.FileSystem.KillFile(sSclipFile2Save, False)
                    ' Button markieren
                    If RARuntime.Instance.RADat(249).Contains("I") Then
                        XpsAbschluss1.Button(19).Font.SetBold(False)
                    Else
                        CType(sender, XPButton).Image = My.Resources.DictaNet_Sclip_32x32
                    End If
                    sSclipFile2Save = Nothing
                Else
                    Return
                End If
            End If

            ' The path is cleared before recording, so a cancelled or empty recording leaves the
            ' caller with Nothing.
            sSclipFile2Save = Nothing

            ' A GUID in "N" format is 32 hex digits with no hyphens; upper-cased with ".wav"
            ' appended it gives a unique file name in the user's temp folder.
            Dim uid = System.Guid.NewGuid().ToString("N").ToUpper()
            Dim sFile As String = IO.Path.Combine(IO.Path.GetTempPath(), uid + ".wav")
            Dim bResult As Boolean = False
            ' RADat(283) containing "EPKMIC" selects the simple recorder dialog; otherwise
            ' SClipAudioRecord is used. Both get the same value 900 and a title built from the
            ' form caption.
            If RARuntime.Instance.RADat(283).Contains("EPKMIC") Then
                ' z.B. für Spracherkennung an einer Diktierbox/Mikrofon ohne Officelizenz
                bResult = Selvolio.Central.Audio.UIs.CAudioUILauncher.simpleAudioRecorderDlg(sFile, Me.Text + " - Sprachaufnahme", 900)
            Else
                bResult = Selvolio.Central.Audio.UIs.CAudioUILauncher.SClipAudioRecord(sFile, 900, Me.Text + " - Sprachaufnahme")
            End If
            ' The file must both be reported as saved and exist on disk before its size is
            ' checked.
            If bResult AndAlso IO.File.Exists(sFile) Then
                Dim fInfo As New System.IO.FileInfo(sFile)
                ' A file of 0 or 1 byte counts as not saved: it is deleted and the button returns
                ' to its off state, so sSclipFile2Save stays Nothing.
                If fInfo.Length > 1 Then
                    ' vom User gespeichert
                    sSclipFile2Save = sFile

                    ' Button markieren
                    If RARuntime.Instance.RADat(249).Contains("I") Then
                        XpsAbschluss1.Button(19).Font.SetBold(True)
                    Else
                        CType(sender, XPButton).Image = My.Resources.DictaNet_Sclip_32x32_on
                    End If
                Else
                    ' nicht gespeichert oder leer
                    If RARuntime.Instance.RADat(249).Contains("I") Then
                        XpsAbschluss1.Button(19).Font.SetBold(False)
                    Else
                        CType(sender, XPButton).Image = My.Resources.DictaNet_Sclip_32x32
                    End If
                    galvolin.common.out.General.FileSystem.KillFile(sFile, False)
                End If
            End If
        Catch ex As Exception
            ' An exception during recording is shown without rethrowing; by then sSclipFile2Save
            ' may already have been set to Nothing.
            MessageBox.Show(ex.ToString())
        End Try
    End Sub

End Class
Partial Public Class frmDrucken2017


    ''' <summary>
    ''' NEU has no explicit value and so follows UEBER as 3; UNDEFINED is -1 and no member has the
    ''' value 0.
    ''' </summary>
    Private Enum SpeicherungDD
        UNDEFINED = -1

        ''' <summary>
        ''' aalte Verfg. kann nicht neu angelegt werden (modales Fenster)
        ''' -> keine zusätzliche DD nötig; 
        ''' DMSDoc.save() erst unmittelbar vor dem Verlassen von ProceedPrint()
        ''' </summary>
        ''' <remarks></remarks>
        NICHT = 1

        ''' <summary>
        ''' neue Verfg. kann nicht verworfen werden (modales Fenster)
        ''' -> keine zusätzliche DD nötig; (DMSDoc.save() erst unmittelbar vor dem Verlassen von ProceedPrint())
        ''' DMSDoc.save() erst unmittelbar vor dem Verlassen von ProceedPrint()
        ''' </summary>
        ''' <remarks></remarks>
        UEBER = 2

        ''' <summary>
        ''' neue Verfg. kann derzeit noch verworfen ("Speichern/Neu Speichern" kann getoggelt werden) oder zusätzlich gespeichert werden, 
        ''' also wird eine weitere DD in der Verfg. gespeichert.
        ''' Dies ist bis zum Verlassen der Modalen Form immer wieder möglich.
        ''' DMSDoc.save() erst unmittelbar vor dem Verlassen von ProceedPrint()
        ''' </summary>
        ''' <remarks></remarks>
        NEU
    End Enum

End Class

''' <summary>
''' normaler Button, der den Fokus nie bekommt.
''' </summary>
''' <remarks></remarks>
Public Class NoFocusCueButton
    Inherits Button

    ''' <summary>
    ''' Returning False only stops the focus rectangle from being drawn; by itself it does not keep
    ''' the button from taking focus.
    ''' </summary>
    Protected Overrides ReadOnly Property ShowFocusCues() As Boolean
        Get
            Return False
        End Get
    End Property

End Class
''' <summary>
''' OWN IMPLEMENTATION spezieller XPButton, der den Fokus nie bekommt.
''' </summary>
''' <remarks></remarks>
Public Class NoFocusCueButtonXP
    Inherits XPCheckButton

    ''' <summary>
    ''' Same override on an XPCheckButton base, so the check button never draws focus cues.
    ''' </summary>
    Protected Overrides ReadOnly Property ShowFocusCues() As Boolean
        Get
            Return False
        End Get
    End Property


End Class
