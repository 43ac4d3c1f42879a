' Handles the archive save dialog's file-number input, the date check, filling the
' sender/recipient list, and the OK and Cancel buttons. Entries in AktNummer flow through
' AktNummerAuswahlErfolgt into AktennummerGeaendert, which uses AkteIsValid and SetAkte. SetAkte
' calls AktennummerGeaendert again when it rewrites the number. The flags _bAuswahlErfolgEvent,
' _bAktNrNoEvent and m_BinAkte are shared between these handlers and stop the control's own events
' from re-running the same handling. CheckOKButton recomputes whether OK is enabled after each
' change. On OK, SaveEAkte copies control values into m_DMSDocumentFields_Intern and mirrors them
' onto the attachments, then Save hands everything to _saveDlgLogic.Save and finally sends the
' result to the E-Mandantenakte.
Option Strict Off
Option Explicit On

Imports galvolin.bu.dms.Data
Imports galvolin.bu.dms.View
Imports galvolin.common.ramain
Imports galvolin.bu.dms.Data.ExternCalls
Imports galvolin.common.contracts

Partial Friend Class DMSDocumentSaveDialogArchive
    Inherits galvolin.ui.XPForm

#Region "Eingabe der Aktennummer"

    ''' <summary>
    ''' Reacts to a finished file-number entry. When the control reports an error and its text is
    ''' not blank, the control's error text is shown and focus returns to the control. Otherwise a
    ''' user-file number goes straight to AkteIsValid, and any other number that differs from the
    ''' stored one runs the full change handling. Finally the E-Mandantenakte panel is refreshed for
    ''' the number now in the control.
    ''' </summary>
    Private Sub AktNummerAuswahlErfolgt()
        If Not AktNummer.IsOk AndAlso Not String.IsNullOrEmpty(AktNummer.Text.RANoNothing.Trim) Then
            Select Case AktNummer.AktenFehlerNummer
                ' These two error codes are accepted without a message; every other code is
                ' reported to the user.
                Case Global.galvolin.stm.ui.AktenFehlerNummerEnum.AkteVorhanden, Global.galvolin.stm.ui.AktenFehlerNummerEnum.AktenNummerLeer
                Case Else
                    Dim sFehler As String = AktNummer.AktenFehlerText
                    RARuntime.Instance.RAMsgBoxEx(sFehler, vbOKOnly, Main.Settings.DMSCaption, "", 0)
                    AktNummer.Focus()
            End Select
        Else
            If DMSData.Aktennummer.IstBenutzerAkte(AktNummer.Aktennummer) Then
                AkteIsValid()
            ElseIf Not m_DMSDocumentFields_Intern.Aktennummer.Equals(AktNummer.Aktennummer) Then
                Me.BringToFront()
                AktennummerGeaendert()
                CheckOKButton()
            End If
        End If

        If pnlEMandantenAkte.Visible Then
            If AktNummer.IsOk Then
                ' The E-Mandantenakte object is cached per file. It is rebuilt, and the checkbox
                ' is cleared, only when no object exists yet or the object belongs to another
                ' file, so a tick made for one file does not carry over to the next.
                If _emandantenAkte Is Nothing OrElse Not AktNummer.Aktennummer.Equals(_emandantenAkte.TheAkte.Akte) Then
                    _emandantenAkte = New clsEMandantenAkteInterf(AktNummer.Aktennummer, Nothing)
                    chkEMandantenAkte.Checked = False
                End If
                ' The panel can be used only when the file has at least one recipient for the
                ' E-Mandantenakte.
                pnlEMandantenAkte.Enabled = _emandantenAkte.HasAnyReciepient
            Else
                ' An invalid number drops the cached object, so a later valid number always builds
                ' a fresh one.
                _emandantenAkte = Nothing
                chkEMandantenAkte.Checked = False
                pnlEMandantenAkte.Enabled = False
            End If
            If pnlEMandantenAkte.Enabled Then
                ' The logic object decides whether sending is preselected; the panel must be
                ' enabled before this default is applied.
                chkEMandantenAkte.Checked = _saveDlgLogic.SelectSendToOMKIfPossible
            End If
        End If
    End Sub

    ''' <summary>
    ''' Marks that the selection event fired, so the Validating handler that follows does not repeat
    ''' the handling. The early return covers two cases: _bAktNrNoEvent is set while
    ''' AktennummerGeaendert calls Validate itself, and m_BinAkte is set while AktennummerGeaendert
    ''' is running.
    ''' </summary>
    Private Sub AktNummer_AuswahlErfolgt() Handles AktNummer.AuswahlErfolgt
        _bAuswahlErfolgEvent = True
        If _bAktNrNoEvent OrElse m_BinAkte Then
            CheckOKButton()
            Return ' AktNr nicht ändern.
        End If

        AktNummerAuswahlErfolgt()
    End Sub


    Private Sub AktNummer_Enter(sender As Object, e As System.EventArgs) Handles AktNummer.Enter
        ' Switches the tooltip to the file-number format while editing; AkteIsValid switches it
        ' back to plain text once a new file has been taken over.
        AktNummer.ToolTipformat = Global.galvolin.stm.ui.TooltipFormatEnum.TooltipFormatAktennummer
    End Sub

    Private Sub AktNummer_Leave(sender As Object, e As System.EventArgs) Handles AktNummer.Leave
    End Sub

    Private Sub AktNummer_Validating(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles AktNummer.Validating
        ' Runs the selection handling only if no AuswahlErfolgt event already did so and no
        ' internal validation or change handling is in progress.
        If Not _bAuswahlErfolgEvent AndAlso Not _bAktNrNoEvent Then
            If Not m_BinAkte _
            Then
                AktNummerAuswahlErfolgt()
            End If
        End If
        ' The OK button is re-evaluated on every validation, whichever branch ran.
        CheckOKButton()
        ' Reset so that the next edit, which may not raise AuswahlErfolgt, is handled again here.
        _bAuswahlErfolgEvent = False

    End Sub

    ''' <summary>
    ''' Central update after the file number or the inbox choice changed. It validates the control,
    ''' takes over the file data, and may clear an unusable number through SetAkte. It then reads
    ''' participants if needed and checks for archived files.
    ''' </summary>
    Private Sub AktennummerGeaendert()
        _bAuswahlErfolgEvent = False
        Dim bAkteIsValid As Boolean
        bAkteIsValid = False

        ' _bAktNrNoEvent is raised only around Validate, so the AuswahlErfolgt and Validating
        ' handlers fired by that call return early instead of re-entering this method.
        _bAktNrNoEvent = True
        AktNummer.Validate()
        _bAktNrNoEvent = False
        ' m_BinAkte stays set for the rest of the update, so AuswahlErfolgt and Validating events
        ' raised meanwhile only refresh the OK button.
        m_BinAkte = True

        ' AktenNrOk value 1 goes straight to AkteIsValid. Values 0 and 2 also evaluate the error
        ' code below. Any other value skips both branches and leaves bAkteIsValid False.
        Select Case AktNummer.AktenNrOk
            Case 1
                bAkteIsValid = AkteIsValid()
            Case 0, 2
                ' An empty number combined with a cmbBenutzer index above 1, or a user-file
                ' number, is treated as valid. CheckOKButton uses the same condition.
                If (String.IsNullOrEmpty(AktNummer.Aktennummer) AndAlso cmbBenutzer.SelectedIndex > 1) OrElse DMSData.Aktennummer.IstBenutzerAkte(AktNummer.Aktennummer) Then
                    bAkteIsValid = AkteIsValid()
                    lblInfo.Visible = False
                Else
                    ' With an error code and a cmbBenutzer index of 0 or 1, the short description
                    ' is cleared first. The tooltip then copies whatever text AkteIsValid put into
                    ' the label.
                    If AktNummer.AktenFehlerNummer <> Global.galvolin.stm.ui.AktenFehlerNummerEnum.NoError AndAlso cmbBenutzer.SelectedIndex <= 1 Then
                        lblAktenKurzBez.Text = String.Empty
                        bAkteIsValid = AkteIsValid()
                        ToolTip1.SetToolTip(lblAktenKurzBez, lblAktenKurzBez.Text)
                    Else
                        bAkteIsValid = AkteIsValid()
                        lblInfo.Visible = False
                    End If
                End If

                Select Case AktNummer.AktenFehlerNummer
                    Case Global.galvolin.stm.ui.AktenFehlerNummerEnum.NoError
                    ' An unknown file is cleared. Because the control still holds the old number,
                    ' SetAkte writes the empty string into it and runs this method once more for
                    ' the empty number.
                    Case Global.galvolin.stm.ui.AktenFehlerNummerEnum.AkteNichtAngelegt
                        Tools.EA_DeBug("AktennummerGeaendert", "DMSDocumentSaveDialogArchive", "AKTE NICHT ANGELEGT")
                        SetAkte(String.Empty)

                    Case Global.galvolin.stm.ui.AktenFehlerNummerEnum.AktenNummerLeer, Global.galvolin.stm.ui.AktenFehlerNummerEnum.AkteVorhanden
                        ' The number is stored before the clerk is read, because
                        ' AktenSachbearbeiter is taken from the file object that the number
                        ' selects. SetAkte then finds the control unchanged and does not recurse.
                        m_DMSDocumentFields_Intern.Akte.Akte = AktNummer.Aktennummer
                        m_DMSDocumentFields_Intern.Sachbearbeiter = m_DMSDocumentFields_Intern.Akte.AktenSachbearbeiter

                        SetAkte(AktNummer.Aktennummer)

                    Case Else
                        ' Die Akte ist OK, nur eine ungültige Benutzeraktennummer >>> nicht löschen!
                        If AktNummer.AktenFehlerNummer <> Global.galvolin.stm.ui.AktenFehlerNummerEnum.TreeRechercheFehler OrElse Not DMSData.Aktennummer.IstBenutzerAkte(AktNummer.Aktennummer) Then
                            ' Clears the number for every other error, except a tree search error
                            ' on a user-file number.
                            SetAkte(String.Empty)
                        End If

                End Select
        End Select
        m_BinAkte = False

        ' Participants are read here when AkteIsValid reported a change or was not reached.
        If Not bAkteIsValid Then
            BeteiligteEinlesen()
        End If

        CheckSpecialCases_AbgelegteAkteMitArchivierung()
    End Sub

    ''' <summary>
    ''' Returns True when the stored file already matches the control; in that case only the short
    ''' description label is refreshed. Returns False after taking over a different number. For
    ''' example, with "A" stored and "B" entered, it sets the stored number to "B", loads the clerk
    ''' and the label, and calls SetAkte("B"). SetAkte does not recurse because the control already
    ''' holds "B".
    ''' </summary>
    Private Function AkteIsValid() As Boolean
        With m_DMSDocumentFields_Intern.Akte
            If Not System.String.Equals(.Akte, AktNummer.Aktennummer) Then
                .Akte = AktNummer.Aktennummer

                ' Must follow the assignment of .Akte so the clerk belongs to the new file.
                m_DMSDocumentFields_Intern.Sachbearbeiter = m_DMSDocumentFields_Intern.Akte.AktenSachbearbeiter

                lblAktenKurzBez.Text = m_DMSDocumentFields_Intern.Akte.AktenKurzInfo
                ToolTip1.SetToolTip(lblAktenKurzBez, lblAktenKurzBez.Text)
                AktNummer.ToolTipformat = Global.galvolin.stm.ui.TooltipFormatEnum.TooltipFormatText

                SetAkte(AktNummer.Aktennummer)
                lblUnterordner.Enabled = EaTreeCombo1.Enabled

                If AktNummer.IsOk Then
                    ' The note is validated only when the control reports the number as OK.
                    validateVerfNotiz()
                End If

                ' lblInfo is hidden for every error code except these two, which leave it as it
                ' is.
                Select Case AktNummer.AktenFehlerNummer
                    Case Global.galvolin.stm.ui.AktenFehlerNummerEnum.AktenNummerLeer, Global.galvolin.stm.ui.AktenFehlerNummerEnum.AkteVorhanden
                    Case Else
                        lblInfo.Visible = False
                End Select
                Return False
            Else
                ' Fall: Akte bleibt.
                lblAktenKurzBez.Text = m_DMSDocumentFields_Intern.Akte.AktenKurzInfo
                ToolTip1.SetToolTip(lblAktenKurzBez, lblAktenKurzBez.Text)
            End If
        End With
        Return True
    End Function

    Private Sub CheckSpecialCases_AbgelegteAkteMitArchivierung()
        ' Applies only when a personal inbox is set or a cmbBenutzer entry is selected. AndAlso
        ' binds tighter than OrElse, so the next test reads as (control file not Nothing and filed
        ' away) or the stored file is filed away.
        If m_DMSDocumentFields_Intern.BenPostfach <> -1 OrElse cmbBenutzer.SelectedIndex > 0 Then
            If Not AktNummer.Akte Is Nothing AndAlso AktNummer.Akte.bAkteIstAbgelegt OrElse m_DMSDocumentFields_Intern.Akte.IstAbgelegt Then
                If GoZips.GoContainerFile.HasZip(m_DMSDocumentFields_Intern.Akte, True) Then
                    m_DMSDocumentFields_Intern.BenPostfach = -1
                    ' Removes any inbox target. If the index actually changes, WinForms raises
                    ' SelectedIndexChanged, which runs AktennummerGeaendert and CheckOKButton
                    ' again.
                    cmbBenutzer.SelectedIndex = -1
                    Dim sMsg As String
                    sMsg = String.Format("Die Akte {0} ist abgelegt und archiviert. Eine Speicherung in den Postkorb ist ausschließlich nach Reaktivierung der Akte möglich.", m_DMSDocumentFields_Intern.Aktennummer)
                    RARuntime.Instance.RAMsgBoxEx(sMsg, Text, MessageBoxButtons.OK)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Puts the given number into the control and, if it differs, reruns the change handling. It
    ''' then refreshes the web-file panel, the subfolder tree and the participants for that number.
    ''' An empty string clears the file.
    ''' </summary>
    Private Sub SetAkte(sAktennummer As String)
        Dim sAktennummerNeu As String = sAktennummer

        If Not System.String.Equals(AktNummer.Aktennummer, sAktennummerNeu) Then
            AktNummer.Aktennummer = sAktennummerNeu
            AktennummerGeaendert()
        End If

        ' The web-file panel is enabled only when the number is not empty, the RAKompakt2 license
        ' is absent, the document is not a web-file message, a web file exists and access data is
        ' present. Exceptions are reported through ErrorMessage and are not rethrown.
        If m_WebAkte Then
            _webAkteExists = False
            Try
                If String.IsNullOrEmpty(sAktennummerNeu) Then
                    pnlWebAkte.Enabled = False
                Else
                    Using oWebAkte As New WebAkte(Me.DataSource, New Aktennummer(sAktennummerNeu))
                        If oWebAkte IsNot Nothing Then
                            If DMSLicenses.RAKompakt2 Then
                                pnlWebAkte.Enabled = False
                            Else
                                _webAkteExists = oWebAkte.WebAkteID.IsValid
                                pnlWebAkte.Enabled = Not IsWebAkteNachricht AndAlso _webAkteExists AndAlso Main.Settings.WebAkteZugangdaten.Zugangsdaten_vorhanden
                                ' Unticks the box when no web file exists, so CheckOKButton and
                                ' the save do not use a stale choice.
                                If Not _webAkteExists AndAlso Not IsWebAkteNachricht Then chkWebAkte.Checked = False
                            End If
                        Else
                            pnlWebAkte.Enabled = False
                        End If
                    End Using
                End If
            Catch ex As Exception
                ErrorMessage(ex, True)
            End Try
        End If

        ' The subfolder tree is reloaded only when it shows a different file than the control.
        If m_SubDirs AndAlso Not System.String.Equals(EaTreeCombo1.Akte, AktNummer.Aktennummer) Then
            ' Laden der Akten-Unterordner
            _tracer.logInfo("Start loading subfolders...")
            EaTreeCombo1.Akte = AktNummer.Aktennummer
            _tracer.logInfo("Loading subfolder complete.")
        End If
        ' Participants are read on every call, even when nothing changed.
        BeteiligteEinlesen()
    End Sub

    ''' <summary>
    ''' Decides whether OK is enabled and returns the same value. For example, a number whose error
    ''' code is AkteNichtAngelegt, with cmbBenutzer index 0, yields False. The web-file rule and the
    ''' archive-drive check can only turn True into False. The final result is also passed to
    ''' tfs652CheckOkButton.
    ''' </summary>
    Private Function CheckOKButton() As Boolean
        ' Code flow adjusted with 2019.1
        Dim bReturn As Boolean = False

        If (String.IsNullOrEmpty(AktNummer.Aktennummer) AndAlso cmbBenutzer.SelectedIndex > 1) OrElse DMSData.Aktennummer.IstBenutzerAkte(AktNummer.Aktennummer) Then
            bReturn = True
        Else
            Select Case AktNummer.AktenFehlerNummer
                ' Only NoError and AkteVorhanden allow saving into a regular file.
                Case Global.galvolin.stm.ui.AktenFehlerNummerEnum.NoError, Global.galvolin.stm.ui.AktenFehlerNummerEnum.AkteVorhanden
                    bReturn = True
            End Select
        End If

        ' Eine neue Akte darf nur angelegt werden, sobald ein Akteneintrag vorhanden ist
        ' und in einer E-Akte abgelegt werden soll!
        If m_DMSDocumentFields_Intern IsNot Nothing AndAlso IsWebAkteNachricht AndAlso bReturn AndAlso Not _webAkteExists AndAlso Not String.IsNullOrEmpty(KurzbriefNotiz1.Text) Then
            bReturn = False
        End If

        If bReturn AndAlso m_DMSDocumentFields_Intern.Akte.IsValid AndAlso needAccess2ArchiveDrive(m_DMSDocumentFields_Intern.Akte, DataSource) Then
            ' When the file needs the archive drive, the result depends solely on whether the
            ' drive is reachable.
            bReturn = isArchiveDriveAccessible(2)
        End If

        XpsAbschluss1.Button(galvolin.ui.XPSAbschluss.btnIds.btnOK).Enabled = bReturn

        tfs652CheckOkButton(bReturn)

        Return bReturn
    End Function

#End Region

#Region "Eingabe Datum"

    Private Sub DatumControl1_Validating(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles DatumControl1.Validating
        ' Cancelling keeps focus in the date control while its value equals Nothing (the default
        ' of its type), so the form cannot move on without a date.
        If DatumControl1.Value = Nothing Then
            e.Cancel = True
        End If

    End Sub

#End Region

#Region "Eingehende/Ausgehende Daten"

    ''' <summary>
    ''' Fills AbsenderEmpfaenger1 from the logic collection; entries with a positive ID are added
    ''' together with that ID. Without a default ID, the first collection entry is shown, falling
    ''' back to the sender/recipient stored on the document. With a default ID, the stored text is
    ''' added if missing and the entry matching the ID is selected. Returns whether an entry was
    ''' found or added. Errors show a message box and return the flag as it stood.
    ''' </summary>
    Private Function SetDefaultEmpfaenger() As Boolean
        Dim bEmpFound As Boolean = False
        Try
            Dim sFirstEmpfaenger As String = String.Empty
            Dim sDokStsEmpfaenger As String = m_DMSDocumentFields_Intern.AbsenderEmpfaenger
            If _saveDlgLogic.AbsenderEmpfaengerCollection IsNot Nothing Then
                For Each item As TextIDPair In _saveDlgLogic.AbsenderEmpfaengerCollection
                    If item.ID > 0 Then
                        AbsenderEmpfaenger1.AddItem(item.Text, item.ID)
                    Else
                        AbsenderEmpfaenger1.AddItem(item.Text)
                    End If

                    ' Remembers the first entry's text for the no-default case below.
                    If String.IsNullOrEmpty(sFirstEmpfaenger) Then sFirstEmpfaenger = item.Text
                Next
            End If

            If _saveDlgLogic.DefaultAbsenderEmpfaengerID = 0 Then
                ' 28473: Empfänger erscheint nicht nach der Rechtsvorschubeingabe
                If String.IsNullOrEmpty(sFirstEmpfaenger) Then
                    ' Example: with an empty collection and stored text "X", "X" is added to the
                    ' list and displayed.
                    If Not String.IsNullOrEmpty(sDokStsEmpfaenger) Then
                        sFirstEmpfaenger = sDokStsEmpfaenger
                    End If
                End If
                If Not String.IsNullOrEmpty(sFirstEmpfaenger) Then
                    Try
                        If AbsenderEmpfaenger1.FindString(-1, sFirstEmpfaenger) > -1 Then
                            bEmpFound = True
                        End If
                    Finally
                        ' Being in Finally, the missing text is added and shown even if FindString
                        ' throws. The exception still reaches the outer Catch afterwards.
                        If Not bEmpFound Then
                            AbsenderEmpfaenger1.AddItem(sFirstEmpfaenger)
                            bEmpFound = True
                        End If
                        AbsenderEmpfaenger1.Text = sFirstEmpfaenger
                    End Try
                End If
            Else
                ' Card 43169 - [2016] Änderung bei der Anzeige des Absenders 
                If Not String.IsNullOrEmpty(sDokStsEmpfaenger) Then
                    Try
                        If AbsenderEmpfaenger1.FindString(-1, sDokStsEmpfaenger) > -1 Then
                            bEmpFound = True
                        End If
                    Finally
                        If Not bEmpFound Then
                            AbsenderEmpfaenger1.AddItem(sDokStsEmpfaenger)
                            bEmpFound = True
                        End If
                    End Try
                End If

                ' Selects the first entry whose indexed value equals the default ID; if none
                ' matches, the selection is left unchanged.
                For i As Integer = 0 To AbsenderEmpfaenger1.ListCount - 1
                    If AbsenderEmpfaenger1(i).Equals(_saveDlgLogic.DefaultAbsenderEmpfaengerID) Then
                        AbsenderEmpfaenger1.ListIndex = i
                        Exit For
                    End If
                Next
            End If

            Return bEmpFound
        Catch ex As System.Exception
            ErrorMessageWithMessagebox(ex)
        End Try
        Return bEmpFound
    End Function

#End Region

#Region "Button Buttons und Toolbar Buttons"

    Private Sub chkWebAkte_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkWebAkte.Click
        ' The OK button is re-evaluated only when SendenAnWebAkteChecked returns True.
        If SendenAnWebAkteChecked() Then
            CheckOKButton()
        End If
    End Sub

    Private Sub XpsAbschluss1_ButtonAbbruchClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles XpsAbschluss1.ButtonAbbruchClick
        ' The file number and remark are cleared before cancelling, so the caller gets no file
        ' from an aborted dialog.
        m_DMSDocumentFields_Intern.Akte.Akte = String.Empty
        m_DMSDocumentFields_Intern.Bemerkung = String.Empty
        DialogResult = DialogResult.Cancel
        Close()
    End Sub

    Private Sub XpsAbschluss1_ButtonOKClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles XpsAbschluss1.ButtonOKClick

        ' bSaveRABox becomes False only when a document code is required but incomplete. The
        ' dialog then stays open and no RABox or GoMandant save happens.
        Dim bSaveRABox As Boolean = True
        If ShouldSaveEAkte() Then
            If IsDKSActive AndAlso Not CtrlDKSVonAn1.TheDKSValueObject.isFullSet Then
                RARuntime.Instance.RAMsgBoxEx("Bitte vergeben Sie eine Dokumentenkennung!", Main.Settings.DMSCaption, MessageBoxButtons.OK)
                bSaveRABox = False
            Else
                SaveEAkte()
            End If
        End If

        If pnlOCR.Visible Then
            ' The scan format is written to the user profile whenever the OCR panel is shown, even
            ' if the save is aborted.
            Main.Settings.RAPutProfile(Main.Settings.sRABenutzer, "ScanAs", cmbScanSaveFormat.Text, Main.Settings.IniName_DP_Benutzer)
        End If

        If bSaveRABox Then
            If ShouldSaveRABox() Then SaveRABox()
            saveGoMandantApp()
        End If

        If bSaveRABox Then
            ' Close is reached only if no save step threw, because exceptions from Save propagate
            ' out of this handler.
            Close()
        End If

    End Sub

#Region "Speichern der Dokumentes"
    ' BPRO: Save Document
    '   Save the document, print it if needed.
    Private Sub SaveEAkte()

        ' The form is disabled for the whole save while the wait cursor is shown.
        Using New MyWaitCursor(Me)
            ' die E-Akte kann speichern.

            Dim sMsgOKCaption As String = String.Empty
            Dim sMsgOKText As String = String.Empty

            Enabled = False

            ' With "replace file" offered but not ticked, RecordID 0 and the file names
            ' re-initialised with their current values make the save create a new entry instead of
            ' overwriting the existing one.
            If chkDateiErsetzen.Visible AndAlso Not chkDateiErsetzen.Checked Then
                m_DMSDocumentFields_Intern.RecordID = 0
                Dim oCheckZEntryNew As ChangingData(Of System.String)()
                oCheckZEntryNew = New ChangingData(Of String)() {m_DMSDocumentFields_Intern._objDateiname,
                                                                 m_DMSDocumentFields_Intern._objDateinameDruck}
                For Each oCheck As ChangingData(Of System.String) In oCheckZEntryNew
                    oCheck.Initialize(oCheck.Value.RANoNothing)
                Next
            End If

            ' The save format follows the flags: text gives RODTextGesamt, otherwise RODPDF. When
            ' both text and PDF are set, RODText overrides either. The "TV" profile entry stores
            ' ORG or PDF.
            If m_EAkteAlsText Then
                ' Textview in Orginalgröße anzeigen.
                Main.Settings.RAPutProfile(Main.Settings.sRABenutzer, "TV", "ORG", Main.Settings(_poolpath))
                m_SaveFormat = EAkteDocumentType.RODTextGesamt
            Else
                Main.Settings.RAPutProfile(Main.Settings.sRABenutzer, "TV", "PDF", Main.Settings(_poolpath))
                m_SaveFormat = EAkteDocumentType.RODPDF
            End If
            If m_EAkteAlsPDF And m_EAkteAlsText Then m_SaveFormat = EAkteDocumentType.RODText
            Enabled = False

            ' Derives the inbox from the cmbBenutzer text when the inbox options are accessible.
            ' If the leading three characters convert to zero, a text containing "zentral" selects
            ' the central inbox 0 and any other text gives -1 (no inbox). A non-zero prefix is
            ' used as the inbox number.
            If OptionsAccessibleEPostkorb(False) Then
                If cmbBenutzer.Text.RANoNothing.RALeft(3).RAToInteger(0) = 0 Then
                    If cmbBenutzer.Text.RANoNothing.ToLower.Contains("zentral") Then
                        m_DMSDocumentFields_Intern.BenPostfach = 0
                        Main.Settings.RAPutProfile(Main.Settings.sRABenutzer, "VerschiebenNach", "ZPE", Main.Settings(_poolpath))
                        EA_DeBug("ButtonOkClick", "Postkorb: zentral")
                    Else
                        m_DMSDocumentFields_Intern.BenPostfach = -1
                        EA_DeBug("ButtonOkClick", "Postkorb: keiner (1)")
                    End If
                Else
                    m_DMSDocumentFields_Intern.BenPostfach = cmbBenutzer.Text.RALeft(3).RAToShort(0S)
                    EA_DeBug("ButtonOkClick", "Postkorb: " & m_DMSDocumentFields_Intern.BenPostfach)
                End If
            Else
                m_DMSDocumentFields_Intern.BenPostfach = -1
                EA_DeBug("ButtonOkClick", "Postkorb: keiner (3)")
            End If

            If Tools.clsDebug.RADebugFlag() Then
                EA_DeBug("XpsAbschluss1_ButtonOKClick",
                         "cmbB: '" & cmbBenutzer.Text & "'",
                         "iPost: " & m_DMSDocumentFields_Intern.BenPostfach.ToString())
            End If

            ' Copies the control values into the internal fields; the dictation mark falls back to
            ' the current user's mark only when it is empty.
            With m_DMSDocumentFields_Intern
                .DKSVonAnObject = CtrlDKSVonAn1.TheDKSValueObject
                .DKSVonAnObject.TheWeg.TheValue = CmbDKSWeg1.TheDKSWeg
                If .Diktatzeichen.IsEmpty Then .Diktatzeichen = RARuntime.Instance.RABenutzer.sDiktatzeichen

                .Dokumentdatum = DatumControl1.Value
                .AbsenderEmpfaenger = AbsenderEmpfaenger1.Text
                .EingangAusgangModus = AbsenderEmpfaenger1.SelectedEingangAusgang
                .EmpfaengerArt = AbsenderEmpfaenger1.SelectedEmpfaengerArt

                If _saveDlgLogic.MetaDatenDialogOption IsNot Nothing Then
                    With _saveDlgLogic.MetaDatenDialogOption
                        ' The e-mail subject option applies only when its checkbox is shown. When
                        ' it is ticked, the original remark is kept instead of the combo text.
                        If .chkUseEmailSubjectVisible Then
                            .UseEmailSubjectChecked = chkUseEMailSubject.Checked
                            If .UseEmailSubjectChecked Then
                                m_DMSDocumentFields_Intern.Bemerkung = .TheOrigBemerkung.RANoNothing
                            Else
                                m_DMSDocumentFields_Intern.Bemerkung = cmbBemerkung.Text.RANoNothing
                            End If
                        Else
                            m_DMSDocumentFields_Intern.Bemerkung = cmbBemerkung.Text.RANoNothing
                        End If
                    End With
                Else
                    .Bemerkung = cmbBemerkung.Text.RANoNothing
                End If

                .OrdnerID = EaTreeCombo1.SelectedID

                If cmbRubrik.Visible Then
                    ' Only the text before a tab character is stored as the rubric; text without a
                    ' tab clears it. A hidden combo leaves the field untouched.
                    If cmbRubrik.Text.Contains(Chr(Keys.Tab)) Then
                        .Rubrik = Tools.GetLeftOf(cmbRubrik.Text, Chr(Keys.Tab))
                    Else
                        .Rubrik = String.Empty

                    End If
                End If
                If cmbSchlagwort.Visible Then
                    If cmbSchlagwort.Text.Trim.IsNotEmpty() Then
                        .Schlagwort = cmbSchlagwort.Text.RANoNothing
                    Else
                        .Schlagwort = String.Empty
                    End If
                End If
                ' Versenden als Sofortnachricht?
                If RARuntime.Instance.RARMXStatus.Contains(RARMXStatus.RARMXSTATUS_Erledigt) Then
                    ' The send-as-instant-message flag and the processing status are taken over
                    ' only when the RMX status contains Erledigt.
                    .SendenAls_SofortNachricht = chkSofortnachricht.Checked
                    _tracer.logInfo("Vorher: .BearbeitungStatus: {0}, cmbDokStatus.DokumentBearbeitungStatus: {1}",
                                    .BearbeitungStatus,
                                    cmbDokStatus.DokumentBearbeitungStatus)
                    .BearbeitungStatus = cmbDokStatus.DokumentBearbeitungStatus
                    _tracer.logInfo("Nachher: .BearbeitungStatus: {0}, cmbDokStatus.DokumentBearbeitungStatus: {1}",
                                    .BearbeitungStatus,
                                    cmbDokStatus.DokumentBearbeitungStatus)
                End If
            End With

            If EnumExtensions.Contains(m_DialogFlags, DMSDocumentSaveDialog.DMSDocumentSaveDialogFlags.ShowPrintControls) Then
                ' DMSS-2511
                If chkEMailDelete.Visible AndAlso chkEMailDelete.Checked Then
                    ' The mail-delete profile entry is only ever set to "1" here, never reset.
                    Main.Settings.RAPutProfile(Main.Settings.sRABenutzer, "MailLoeschen", "1", Main.Settings(_poolpath))
                End If
            End If

            ' Must run before saving so that the attachments carry the same metadata as the main
            ' document.
            syncAttachmentProperties()

            If EnumExtensions.Contains(m_DialogFlags, DMSDocumentSaveDialog.DMSDocumentSaveDialogFlags.ShowAsDokumentMetaDatenDialog) _
            AndAlso _saveDlgLogic.MetaDatenDialogOption IsNot Nothing Then
                ' In meta-data dialog mode with NoAutoSaveOnOK, nothing is saved. The internal
                ' fields are copied to the external ones and the dialog reports OK.
                If Not _saveDlgLogic.MetaDatenDialogOption.NoAutoSaveOnOK Then
                    Save()
                Else
                    m_DMSDocumentFields_Extern.Copy(m_DMSDocumentFields_Intern)
                    DialogResult = DialogResult.OK
                End If
            Else
                Save()
            End If
        End Using
        ' The print choices are copied after the save block, whichever save path ran.
        PrintDocument = chkPrintDocuments.Checked
        PrintOptions = chkPrintOptions.Checked
    End Sub
    ''' <summary>
    ''' Copies the main document's metadata onto every attachment from index 1 upward; index 0 is
    ''' not touched, and nothing happens unless there are at least two entries. Each attachment
    ''' keeps its own remark. Rubric and keyword are copied only while their combos are visible.
    ''' </summary>
    Private Sub syncAttachmentProperties()
        If m_ColAttachments IsNot Nothing AndAlso m_ColAttachments.Count > 1 Then
            For i As Integer = 1 To m_ColAttachments.Count - 1

                Dim oAtt As DMSDocument.Attachment = m_ColAttachments(i)
                If oAtt.DMSDocFields IsNot Nothing Then

                    With m_DMSDocumentFields_Intern
                        ' The inbox is copied only when the inbox options are accessible, matching
                        ' how SaveEAkte set it.
                        If OptionsAccessibleEPostkorb(False) Then oAtt.DMSDocFields.BenPostfach = .BenPostfach

                        oAtt.DMSDocFields.DKSVonAnObject = .DKSVonAnObject 'Umst. 32444
                        oAtt.DMSDocFields.Akte = .Akte

                        oAtt.DMSDocFields.Dokumentdatum = .Dokumentdatum
                        oAtt.DMSDocFields.AbsenderEmpfaenger = .AbsenderEmpfaenger
                        oAtt.DMSDocFields.EingangAusgangModus = .EingangAusgangModus
                        oAtt.DMSDocFields.EmpfaengerArt = .EmpfaengerArt

                        oAtt.DMSDocFields.Bemerkung = oAtt.Bemerkung
                        oAtt.DMSDocFields.OrdnerID = .OrdnerID

                        oAtt.DMSDocFields.SendenAls_SofortNachricht = .SendenAls_SofortNachricht


                        If cmbRubrik.Visible Then
                            oAtt.DMSDocFields.Rubrik = .Rubrik
                        End If
                        If cmbSchlagwort.Visible Then
                            oAtt.DMSDocFields.Schlagwort = .Schlagwort
                        End If

                        ' Versenden als Sofortnachricht?
                        If RARuntime.Instance.RARMXStatus.Contains(RARMXStatus.RARMXSTATUS_Erledigt) Then
                            oAtt.DMSDocFields.SendenAls_SofortNachricht = .SendenAls_SofortNachricht
                            oAtt.DMSDocFields.BearbeitungStatus = .BearbeitungStatus
                        End If

                    End With
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Saves only when checkFilesExistWithSlider returns True. It shows a wait cursor and status
    ''' text and passes the attachment list to _saveDlgLogic.Save, keeping the result in
    ''' SavedDocuments. It then runs the post-save extensions, sends to the E-Mandantenakte, and
    ''' finally sets DialogResult OK.
    ''' </summary>
    Private Sub Save()

        If checkFilesExistWithSlider(m_DMSDocumentFields_Intern, _tracer) Then

            Dim oldCursor As Cursor = Cursor
            If Tools.clsDebug.RADebugFlag(XPtraceSysDebug.XPDEBUG_Enter) Then
                Tools.EA_DeBug("Save", "DMSDocumentSaveDialogArchive")
            End If

            Try
                Cursor = Cursors.WaitCursor

                XpsAbschluss1.StatusTextVisible = True
                XpsAbschluss1.StatusText = "Dokument wird gespeichert..."

                Dim details As List(Of DMSDocument.Attachment) = Nothing
                ' details stays Nothing when there are no attachments.
                If Not m_ColAttachments.IsNullOrEmpty() Then details = m_ColAttachments.ToList()

                SavedDocuments = _saveDlgLogic.Save(DataSource,
                                                    m_DMSDocumentFields_Intern,
                                                    m_SaveFormat,
                                                    ScanSaveFormat,
                                                    details,
                                                    chkWebAkte.Checked,
                                                    m_DMSDocumentFields_Extern,
                                                    KurzbriefNotiz1.Text)

                ' Umst. 32444
                dispatchErweiterungen32444AfterSave()

                sendToEMandantenAkte(SavedDocuments)
                DialogResult = DialogResult.OK

            Catch ex2 As Exception
                ErrorMessageWithMessagebox(ex2)
                ' Rethrown after the message, so DialogResult is not set to OK and the OK handler
                ' does not close the form.
                Throw ex2
            Finally
                If Tools.clsDebug.RADebugFlag(XPtraceSysDebug.XPDEBUG_Leave) Then
                    Tools.EA_DeBug("Save")
                End If
                XpsAbschluss1.StatusTextVisible = False
                XpsAbschluss1.StatusText = ""

                ' Cursor and status line are restored in Finally whether or not the save
                ' succeeded.
                Cursor = oldCursor
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Wir versenden die hochgeladenen Dokumente an die hostbasierte Mandantenakte.
    ''' </summary>
    Private Sub sendToEMandantenAkte(doclst As IEnumerable(Of DMSDocumentFields))

        Dim iSentCount As Integer = 0

        ' 12.07.2018: BUG: Mantis 3877!
        ' "E-Mandantenakte Dienst Installiert":
        Dim oldCursor As Cursor = Cursor
        ' Keeps the current status text so the Save status line is restored after sending.
        Dim oldStatusText As String = XpsAbschluss1.StatusText
        Try
            Cursor = Cursors.WaitCursor
            ' Sends only when the panel is visible and enabled and the box is ticked. Errors are
            ' logged and shown but not rethrown, so an already completed save keeps its OK result.
            If pnlEMandantenAkte.Visible AndAlso pnlEMandantenAkte.Enabled AndAlso chkEMandantenAkte.Checked Then
                _tracer.funcIn()
                XpsAbschluss1.StatusText = "Senden an Online Mandantenkonto (OMK)..."
                iSentCount = clsOMKHelper.sendToEMandantenAkte(_emandantenAkte, doclst)
                _tracer.funcOut("Gesendet: {0} Dokument/e", iSentCount)
            End If
        Catch ex As Exception
            _tracer.logErr(ex)
            ErrorMessageWithMessagebox(ex)
        Finally
            XpsAbschluss1.StatusText = oldStatusText
            Cursor = oldCursor
        End Try
    End Sub


#End Region


#End Region


    Private Sub cmbBenutzer_Leave(sender As Object, e As EventArgs) Handles cmbBenutzer.Leave
        ' Resets typed text to the selected item's text, so the inbox parsed in SaveEAkte matches
        ' the selection.
        If cmbBenutzer.SelectedItem IsNot Nothing AndAlso Not System.String.Equals(cmbBenutzer.Text, cmbBenutzer.SelectedItem.ToString) Then
            cmbBenutzer.Text = cmbBenutzer.SelectedItem.ToString
        End If
    End Sub

    ''' <summary>
    ''' Changing the inbox choice reruns the file handling, because the valid-file rules depend on
    ''' the cmbBenutzer index. CheckOKButton comes last so it sees the updated state.
    ''' </summary>
    Private Sub cmbBenutzer_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbBenutzer.SelectedIndexChanged
        SetDokumentenStatusWennEPostkorb()
        AktennummerGeaendert()
        SetControlStatusSofortnachricht()
        CheckOKButton()
    End Sub

End Class
