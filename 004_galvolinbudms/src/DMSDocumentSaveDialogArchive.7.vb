' Extends the archive save dialog with toggle buttons for E-Versand, Rotzettel and Kostenblatt, a
' voice-recording button, and labels for adding Verfügungen, Notizen and Wiedervorlagen.
' OnLoad_Erweiterungen32444 builds the buttons and stores the IDs they are given.
' XpsAbschluss1_ButtonClick matches a clicked button's Tag against those IDs to flip boolean flags
' or start a recording. refreshVerfNotizLabels keeps the labels, cmbBenutzer and the recording
' indicator in line with the document's new entries. After a save,
' dispatchErweiterungen32444AfterSave reads those flags and the temporary WAV path to run the
' follow-up actions, and onClosingErweiterungen32444 removes any WAV file left behind.
Imports System.ComponentModel
Imports System.IO
Imports galvolin.ui
Imports galvolin.common.ramain
Imports Selvolio.Central.Audio.UIs
Imports Selvolio.Central.Ui.Dialogs
Imports Selvolio.EAkte.Library.WF
Imports Selvolio.EAkte.Library.WF.UI

Partial Friend Class DMSDocumentSaveDialogArchive
    Inherits XPForm

    Friend Delegate Sub ConvertFileEventHandler()

    Private Enum EPKBenutzer As Short
        Dummy = -2
        Keiner = -1
        Zentral = 0
    End Enum

    Private Enum WebAkteStatus As Short
        Keine_WebAkte = 0
        Speichern = 1
        Nicht_speichern = 2
    End Enum

    ''' <summary>
    ''' Hides the whole panel and returns early when the dialog only edits metadata or handles a
    ''' WebAkte message. Because dispatchErweiterungen32444AfterSave returns at once while the panel
    ''' is hidden, this also switches off every after-save action in those modes.
    ''' </summary>
    Private Sub OnLoad_Erweiterungen32444()
        Try
            If EnumExtensions.Contains(m_DialogFlags, View.DMSDocumentSaveDialog.DMSDocumentSaveDialogFlags.ShowAsDokumentMetaDatenDialog) Then
                pnlTblVerfNotWV.Visible = False
                Return
            End If
            If IsWebAkteNachricht Then
                pnlTblVerfNotWV.Visible = False
                Return
            End If
            pnlTblVerfNotWV.Visible = True

            With XpsAbschluss1
                ' The bitmap set depends on whether RADat(249) contains "I". The same test is
                ' repeated below for the Kostenblatt and SClip images.
                If RARuntime.Instance.RADat(249).Contains("I") Then
                    _bmpChkEVersandOff = My.Resources.NurText_E_Versand_CheckBox_off
                    _bmpChkEVersandOn = My.Resources.NurText_E_Versand_CheckBox_on
                    _bmpChkRotzettelOff = My.Resources.NurText_Rotzettel_CheckBox_off
                    _bmpChkRotzettelOn = My.Resources.NurText_Rotzettel_CheckBox_on
                Else
                    _bmpChkEVersandOff = My.Resources.E_Versand_beA_CheckBox_off
                    _bmpChkEVersandOn = My.Resources.E_Versand_beA_CheckBox_on
                    _bmpChkRotzettelOff = My.Resources.Rotzettel_CheckBox_2_off
                    _bmpChkRotzettelOn = My.Resources.Rotzettel_CheckBox_2_on
                End If
                ' Add returns an ID that the click handler compares with the Tag of the clicked
                ' button. Both toggles start out showing their off image.
                _xpbtn_EVersand_ID = .Add(XPButton.BtnStdType.Keiner, True, True, "", "Senden an E-Versand", _bmpChkEVersandOff, Nothing)
                _xpbtn_Rotzettel_ID = .Add(XPButton.BtnStdType.Keiner, True, True, "", "Rotzettel", _bmpChkRotzettelOff, Nothing)
                .Button(_xpbtn_EVersand_ID).StandardButtonMitText = False
                .Button(_xpbtn_EVersand_ID).Image = _bmpChkEVersandOff
                .Button(_xpbtn_Rotzettel_ID).StandardButtonMitText = False
                .Button(_xpbtn_Rotzettel_ID).Image = _bmpChkRotzettelOff
            End With

            With XpsAbschluss1
                If RARuntime.Instance.RADat(249).Contains("I") Then
                    _bmpChkKostenBlattOff = My.Resources.NurText_Kostenblatt_CheckBox_Off_64x32_8Bit
                    _bmpChkKostenBlattOn = My.Resources.NurTextKostenblatt_CheckBox_On_64x32_8Bit
                Else
                    _bmpChkKostenBlattOff = My.Resources.Kostenblatt_CheckBox_Off_64x32_8Bit
                    _bmpChkKostenBlattOn = My.Resources.Kostenblatt_CheckBox_On_64x32_8Bit
                End If
                ' The Kostenblatt state comes from the user's INI profile and defaults to False.
                ' It is written back after the save, so the choice carries over to the next time
                ' the dialog opens.
                _bCallKostenBlatt = RARuntime.Instance.RAGetProfileBoolean(C_INI_SECTION_SPEICHERDIALOG, C_INI_KEY_KOSTENBLATT_CHECKED, False, Main.Settings.IniName_DP_Benutzer)
                Dim bmpKostenBlatt As Bitmap = If(_bCallKostenBlatt, _bmpChkKostenBlattOn, _bmpChkKostenBlattOff)
                _xpbtn_KostenBlatt_ID = .Add(XPButton.BtnStdType.Keiner, True, True, "", "Kostenblatt", bmpKostenBlatt, Nothing)
                .Button(_xpbtn_KostenBlatt_ID).StandardButtonMitText = False
                .Button(_xpbtn_KostenBlatt_ID).Image = bmpKostenBlatt
            End With

            With XpsAbschluss1
                If RARuntime.Instance.RADat(249).Contains("I") Then
                    ' In this branch the button shows the text "SClip" and _bmpSclip is not
                    ' assigned here. While _bmpSclip is Nothing, refreshVerfNotizLabels leaves
                    ' this button's image alone.
                    _xpbtn_Sclip_ID = .Add(XPButton.BtnStdType.Keiner, True, True, "SClip", "Sprachnachricht aufnehmen", _bmpSclip, Nothing)
                Else
                    _bmpSclip = My.Resources.DictaNet_Sclip_32x32
                    _bmpSclipOn = My.Resources.DictaNet_Sclip_32x32_on
                    _xpbtn_Sclip_ID = .Add(XPButton.BtnStdType.Keiner, True, True, "", "Sprachnachricht aufnehmen", _bmpSclip, Nothing)
                    .Button(_xpbtn_Sclip_ID).StandardButtonMitText = False
                    .Button(_xpbtn_Sclip_ID).Image = _bmpSclip
                End If
            End With

            ' Brings the labels in line with any Verfügungen or Notizen already on the internal
            ' fields.
            refreshVerfNotizLabels()
        Catch ex As Exception
            _tracer.logErr(ex)
        End Try
    End Sub

    Private Sub XpsAbschluss1_ButtonClick(sender As Object, e As EventArgs) Handles XpsAbschluss1.ButtonClick
        Try
            ' Tag holds the ID returned by Add. If the sender is not an XPButton, the cast throws
            ' and the Catch below logs it.
            Dim iButtonID As Integer = CInt(CType(sender, XPButton).Tag)
            If iButtonID = _xpbtn_KostenBlatt_ID Then
                ' Each toggle only flips its flag and mirrors it in the image. The flags take
                ' effect in dispatchErweiterungen32444AfterSave.
                _bCallKostenBlatt = Not _bCallKostenBlatt
                If _bCallKostenBlatt Then
                    XpsAbschluss1.Button(_xpbtn_KostenBlatt_ID).Image = _bmpChkKostenBlattOn
                Else
                    XpsAbschluss1.Button(_xpbtn_KostenBlatt_ID).Image = _bmpChkKostenBlattOff
                End If
            ElseIf iButtonID = _xpbtn_EVersand_ID Then
                _bSendenAnEVersand = Not _bSendenAnEVersand
                If _bSendenAnEVersand Then
                    XpsAbschluss1.Button(_xpbtn_EVersand_ID).Image = _bmpChkEVersandOn
                Else
                    XpsAbschluss1.Button(_xpbtn_EVersand_ID).Image = _bmpChkEVersandOff
                End If
            ElseIf iButtonID = _xpbtn_Rotzettel_ID Then
                _bSendenAnRotzettel = Not _bSendenAnRotzettel
                If _bSendenAnRotzettel Then
                    XpsAbschluss1.Button(_xpbtn_Rotzettel_ID).Image = _bmpChkRotzettelOn
                Else
                    XpsAbschluss1.Button(_xpbtn_Rotzettel_ID).Image = _bmpChkRotzettelOff
                End If
            ElseIf iButtonID = _xpbtn_Sclip_ID Then
                ' Refreshes after recording so the SClip button switches to its "on" image when a
                ' recording was kept.
                sclipSprachaufnahme()
                refreshVerfNotizLabels()
            End If
        Catch ex As Exception
            _tracer.logErr(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Keeps at most one recording in _sSclipFile2Save. An existing one is deleted only after the
    ''' user confirms. The field ends up holding the new WAV path, or Nothing when nothing usable
    ''' was recorded.
    ''' </summary>
    Private Sub sclipSprachaufnahme()
        Try
            Dim sWavFile As String
            Dim bRecorded As Boolean
            If Not String.IsNullOrEmpty(_sSclipFile2Save) AndAlso File.Exists(_sSclipFile2Save) Then
                Dim eAntwort As DialogButtons = New QuestionDialog().Show("Es wurde bereits eine Sprachnachricht aufgenommen. Diese wird durch die Neuaufnahme gelöscht." & vbCrLf & vbCrLf & "Dennoch fortfahren?", Me.Text & " - Sprachaufnahme")
                ' Yes or Ok continues with a new recording. Any other answer keeps the existing
                ' recording and leaves.
                If eAntwort = DialogButtons.Yes OrElse eAntwort = DialogButtons.Ok Then
                    galvolin.common.out.General.FileSystem.KillFile(_sSclipFile2Save, False)
                    _sSclipFile2Save = Nothing
                Else
                    Return
                End If
            End If
            ' Cleared before recording, so a cancelled or failed recording leaves no stale path
            ' behind.
            _sSclipFile2Save = Nothing
            sWavFile = Tools.GetTempFile(".wav", C_SCLIP_FILE_PREFIX)
            bRecorded = False
            ' Uses the simple recorder dialog when RADat(283) contains "EPKMIC" or a debugger is
            ' attached, and the SClip recorder otherwise. Both write to the same fresh temp path
            ' and are passed 900.
            If RARuntime.Instance.RADat(283).Contains("EPKMIC") OrElse Debugger.IsAttached Then
                bRecorded = CAudioUILauncher.simpleAudioRecorderDlg(sWavFile, Me.Text & " - Sprachaufnahme", 900)
            Else
                bRecorded = CAudioUILauncher.SClipAudioRecord(sWavFile, 900, Me.Text & " - Sprachaufnahme")
            End If
            If bRecorded AndAlso File.Exists(sWavFile) Then
                Dim fiWav As New FileInfo(sWavFile)
                ' A file of 0 or 1 bytes counts as empty. It is deleted and _sSclipFile2Save stays
                ' Nothing.
                If fiWav.Length > 1 Then
                    _sSclipFile2Save = sWavFile
                Else
                    galvolin.common.out.General.FileSystem.KillFile(sWavFile, False)
                End If
            End If
        Catch ex As Exception
            _tracer.logErr(ex)
        End Try
    End Sub

    ''' <summary>
    ''' With a valid Akte, opens the Wiedervorlage window for it and then reactivates this dialog so
    ''' it comes back to the front. Otherwise it only shows the hint that an Akte is needed.
    ''' </summary>
    Private Sub lblCallWiedervorlage_Click(sender As Object, e As EventArgs) Handles lblCallWiedervorlage.Click
        If AktNummer.IsOk Then
            CExternalDialog.callWiedervorlageWnd(AktNummer.Aktennummer)
            MyBase.Activate()
            MyBase.BringToFront()
            Return
        End If
        CSliderMeldungen.showAkteNeededForMsg("Wiedervorlage", Me.Text)
    End Sub

    Private Sub lblAddVerfuegung_Click(sender As Object, e As EventArgs) Handles lblAddVerfuegung.Click
        If AktNummer.IsOk Then
            Dim lstAttachments As List(Of Data.DMSDocument.Attachment) = Nothing
            ' Skips the first attachment: only entries from index 1 on are passed. For example, 3
            ' attachments pass elements 1 and 2. With 0 or 1 attachments the list stays Nothing.
            If Not m_ColAttachments.IsNullOrEmpty() AndAlso m_ColAttachments.Count > 1 Then
                lstAttachments = New List(Of Data.DMSDocument.Attachment)
                For i As Integer = 1 To m_ColAttachments.Count - 1
                    lstAttachments.Add(m_ColAttachments.ElementAt(i))
                Next
            End If
            ' Labels and the attachment list are refreshed only when the call returns True.
            If modDMSDocumentExtensions.addOrEditNewVerfuegungenExt(m_DMSDocumentFields_Intern, DatumControl1.Value, cmbBemerkung.Text, lstAttachments) Then
                refreshVerfNotizLabels()
                RefreshAttachments()
            End If
        Else
            CSliderMeldungen.showAkteNeededForMsg(C_VERF_CAPTION, Me.Text)
        End If
    End Sub

    Private Sub lblAddNotiz_Click(sender As Object, e As EventArgs) Handles lblAddNotiz.Click
        If AktNummer.IsOk Then
            If modDMSDocumentExtensions.addOrEditNewNotizExt(m_DMSDocumentFields_Intern, DatumControl1.Value, cmbBemerkung.Text) Then
                refreshVerfNotizLabels()
            End If
        Else
            CSliderMeldungen.showAkteNeededForMsg(C_NOTIZ_CAPTION, Me.Text)
        End If
    End Sub

    ''' <summary>
    ''' Recomputes the label state from the counts of new entries on the internal fields. With 2 new
    ''' Verfügungen the label reads "Verfügung (2)" in bold, and cmbBenutzer is disabled and its
    ''' selection cleared. With 0 it is enabled again, but the earlier selection is not restored.
    ''' </summary>
    Private Sub refreshVerfNotizLabels()
        Dim iVerfCount As Integer = modDMSDocumentExtensions.getNewVerfuegungCounter(m_DMSDocumentFields_Intern)
        Dim iNotizCount As Integer = modDMSDocumentExtensions.getNewNotizCounter(m_DMSDocumentFields_Intern)
        If iVerfCount > 0 Then
            lblAddVerfuegung.Text = String.Format("Verfügung ({0})", iVerfCount)
            lblAddVerfuegung.Font = lblAddVerfuegung.Font.SetBold(True)
            cmbBenutzer.Enabled = False
            cmbBenutzer.SelectedIndex = -1
        Else
            lblAddVerfuegung.Text = C_VERF_CAPTION
            lblAddVerfuegung.Font = lblAddVerfuegung.Font.SetBold(False)
            cmbBenutzer.Enabled = True
        End If
        ' Called after cmbBenutzer has been updated above.
        SetControlStatusSofortnachricht()
        If iNotizCount > 0 Then
            lblAddNotiz.Text = C_NOTIZ_CAPTION
            lblAddNotiz.Font = lblAddNotiz.Font.SetBold(True)
        Else
            lblAddNotiz.Text = C_NOTIZ_CAPTION
            lblAddNotiz.Font = lblAddNotiz.Font.SetBold(False)
        End If
        ' Swaps the on/off image only when the SClip bitmaps were loaded, choosing by whether the
        ' recorded file still exists.
        If _bmpSclip IsNot Nothing Then
            If Not String.IsNullOrEmpty(_sSclipFile2Save) AndAlso File.Exists(_sSclipFile2Save) Then
                XpsAbschluss1.Button(_xpbtn_Sclip_ID).Image = _bmpSclipOn
            Else
                XpsAbschluss1.Button(_xpbtn_Sclip_ID).Image = _bmpSclip
            End If
        End If
    End Sub

    ''' <summary>
    ''' Revalidates the workflow entries after the Aktennummer changes, then applies the same
    ''' Verfügung label and cmbBenutzer logic as refreshVerfNotizLabels. Unlike that method, it sets
    ''' chkSofortnachricht directly, unchecking and disabling it while any new Verfügung exists.
    ''' </summary>
    Private Sub validateVerfNotiz()
        modDMSDocumentExtensions.validateWFDocOnAktenummerChanged(m_DMSDocumentFields_Intern)
        Dim iVerfCount As Integer = modDMSDocumentExtensions.getNewVerfuegungCounter(m_DMSDocumentFields_Intern)
        If iVerfCount > 0 Then
            lblAddVerfuegung.Text = String.Format("Verfügung ({0})", iVerfCount)
            lblAddVerfuegung.Font = lblAddVerfuegung.Font.SetBold(True)
            cmbBenutzer.Enabled = False
            cmbBenutzer.SelectedIndex = -1
            chkSofortnachricht.Enabled = False
            chkSofortnachricht.Checked = False
            Return
        End If
        lblAddVerfuegung.Text = C_VERF_CAPTION
        lblAddVerfuegung.Font = lblAddVerfuegung.Font.SetBold(False)
        cmbBenutzer.Enabled = True
        chkSofortnachricht.Enabled = True
    End Sub

    ''' <summary>
    ''' Saves the recording as its own DMS document, linked to the saved parent through
    ''' ParentDocRecordID. It copies the parent's Akte, folder, Sachbearbeiter, status and
    ''' classification. Nothing is saved unless the WAV exists and the parent already has a RecordID
    ''' above 0. The status text is restored in Finally.
    ''' </summary>
    Private Sub sclipSprachnachrichtSpeichern()
        Dim sStatusText As String = XpsAbschluss1.StatusText
        Dim sSclipFile As String = _sSclipFile2Save.RANoNothing()
        Dim bSaved As Boolean = False
        _tracer.funcIn(sSclipFile)
        Try
            Dim oParentDoc As Data.DMSDocumentFields = m_DMSDocumentFields_Extern
            If Not String.IsNullOrEmpty(sSclipFile) AndAlso File.Exists(sSclipFile) AndAlso oParentDoc IsNot Nothing AndAlso oParentDoc.RecordID > 0 Then
                XpsAbschluss1.StatusText = "Speichern der Sprachnachricht..."
                Using oSclipDoc As New Data.DMSDocument(DataSource)
                    With oSclipDoc
                        .ParentDocRecordID = oParentDoc.RecordID
                        .Akte = oParentDoc.Akte
                        .OrdnerID = oParentDoc.OrdnerID
                        .Bemerkung = String.Format("Sprachnachricht zum Dokument - {0}", oParentDoc.Bemerkung)
                        .Sachbearbeiter = oParentDoc.Sachbearbeiter
                        .Dateiname = sSclipFile
                        .BearbeitungStatus = oParentDoc.BearbeitungStatus
                        .DKSVonAn = oParentDoc.DKSVonAn
                        .Rubrik = oParentDoc.Rubrik
                        .Schlagwort = oParentDoc.Schlagwort
                        ' Postbox and instant-message settings are copied only when the internal
                        ' BenPostfach is 0 or more. A negative value leaves the new document's
                        ' defaults in place.
                        If m_DMSDocumentFields_Intern.BenPostfach >= 0 Then
                            .BenPostfach = m_DMSDocumentFields_Intern.BenPostfach
                            .SendenAls_SofortNachricht = m_DMSDocumentFields_Intern.SendenAls_SofortNachricht
                        End If
                        .Save()
                    End With
                End Using
            End If
        Catch ex As Exception
            _tracer.logErr(ex)
        Finally
            XpsAbschluss1.StatusText = sStatusText
            _tracer.funcOut("{0}: {1}", New Object() {bSaved, sSclipFile})
        End Try
    End Sub

    ''' <summary>
    ''' Deletes the temp WAV still referenced when the dialog closes. Errors are only logged, so
    ''' closing goes on.
    ''' </summary>
    Private Sub onClosingErweiterungen32444()
        Try
            If Not String.IsNullOrEmpty(_sSclipFile2Save) AndAlso File.Exists(_sSclipFile2Save) Then
                galvolin.common.out.General.FileSystem.KillFile(_sSclipFile2Save, False)
            End If
        Catch ex As Exception
            _tracer.logErr(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Runs the follow-ups in a fixed order: new Notizen and Verfügungen, the voice message,
    ''' storing the Kostenblatt flag, the Kostenblatt call, Rotzettel, then E-Versand. All steps
    ''' share one Try, so an exception skips every step after it. The status text is restored in
    ''' Finally.
    ''' </summary>
    Private Sub dispatchErweiterungen32444AfterSave()
        Dim sStatusText As String = XpsAbschluss1.StatusText
        Try
            If Not pnlTblVerfNotWV.Visible Then
                Return
            End If
            If m_DMSDocumentFields_Extern IsNot Nothing Then
                If modDMSDocumentExtensions.hasNewNotizExt(m_DMSDocumentFields_Extern) OrElse modDMSDocumentExtensions.hasNewVerfuegungExt(m_DMSDocumentFields_Extern) Then
                    XpsAbschluss1.StatusText = "Verfügungen und Notiz werden gespeichert..."
                    modDMSDocumentExtensions.ggfSaveNewVerfAndNotizExt(m_DMSDocumentFields_Extern)
                End If
            End If
            sclipSprachnachrichtSpeichern()
            RARuntime.Instance.RAPutProfileBoolean(C_INI_SECTION_SPEICHERDIALOG, C_INI_KEY_KOSTENBLATT_CHECKED, _bCallKostenBlatt, Main.Settings.IniName_DP_Benutzer)
            If _bCallKostenBlatt Then
                XpsAbschluss1.StatusText = "Aufruf Kostenblatt..."
                ' Stores the Aktennummer as the last Akte before sending the Ctrl+Alt+F5 key
                ' combination through RA_Keys.
                RARuntime.Instance.RALetzte_Aktennummer_schreiben(m_DMSDocumentFields_Intern.Aktennummer)
                Call New RAclsRAKeys().RA_Keys(False, New KeyEventArgs(Keys.F5 Or Keys.Control Or Keys.Alt))
            End If
            If _bSendenAnRotzettel Then
                XpsAbschluss1.StatusText = "Senden an E-Brief (Rotzettel)..."
                ' Joins the RecordIDs of all saved documents with commas; for example, 12 and 15
                ' give "12,15".
                Dim sRecordIDs As String = String.Join(",", SavedDocuments.Select(Function(doc) doc.RecordID))
                Dim sExe As String = RARuntime.Instance.RAPlatz.sNETProgramDir.CombinePath("32dms.exe")
                Dim sBetreff As String = Data.ExternCalls.createCustomEMailSubject(0, m_DMSDocumentFields_Extern.Akte, m_DMSDocumentFields_Extern.Bemerkung)
                ' A Nothing subject becomes empty. Double quotes become single quotes so the
                ' subject cannot close the quoted /betreff argument early.
                sBetreff = If(sBetreff, String.Empty).Replace("""", "'")
                ' For example, Akte "1/23", subject "Test" and IDs "12,15" give /p:SendToRotZettel
                ' /akte:1/23 /betreff:"Test" /recordids:12,15.
                Dim sParams As String = String.Format("/p:SendToRotZettel /akte:{0} /betreff:""{1}"" /recordids:{2}", m_DMSDocumentFields_Extern.Aktennummer, sBetreff, sRecordIDs)
                _tracer.logInfo("Param: {0}", New Object() {sParams})
                galvolin.common.out.General.FileSystem.StartExecutableInSpoonEnvironment(sExe, sParams)
            End If
            If _bSendenAnEVersand Then
                XpsAbschluss1.StatusText = "Senden an E-Versand..."
                ' Independent of the Rotzettel step; both run when both flags are set.
                clsSendToEVersand.__outSourcedSend(m_DMSDocumentFields_Extern.Akte, SavedDocuments)
            End If
        Catch ex As Exception
            _tracer.logErr(ex)
        Finally
            XpsAbschluss1.StatusText = sStatusText
        End Try
    End Sub

    Private Sub AktNummer_AuswahlForderungskontoErfolgt() Handles AktNummer.AuswahlForderungskontoErfolgt
    End Sub

    Private Sub cmbBenutzer_TriedToSelectDisabledItem(sender As Object, e As ui.MultiSelectionControl.SelectedIndexEventArgs) Handles cmbBenutzer.TriedToSelectDisabledItem
        ' An index above 1 names the chosen user's postbox from the combo item; any lower index
        ' refers to the central postbox. The message shows the logged-in user's number and name.
        RARuntime.Instance.RAMsgBoxEx(String.Format("Der angemeldete Benutzer {0} {1} verfügt nicht über das erforderliche Recht ""Dokumente an Postkörbe anderer Benutzer senden"", um Dokumente in den {2} zu senden. Das Recht kann vom Verwalter in der Benutzerverwaltung / Rechteverwaltung und hier im Bereich E-Workflow vergeben werden. ", RARuntime.Instance.RABenutzer.lNummer, RARuntime.Instance.RABenutzer.sName, If(e.Index > 1, String.Format("Postkorb Benutzer {0}", cmbBenutzer.Items(e.Index)), "zentralen Postkorb")), "Dokumente an Postkörbe anderer Benutzer senden", MessageBoxButtons.OK)
    End Sub

    Private Sub cmbScanSaveFormat_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbScanSaveFormat.SelectedIndexChanged
    End Sub

End Class
