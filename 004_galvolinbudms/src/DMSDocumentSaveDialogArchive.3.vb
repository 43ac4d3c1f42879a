' Sets up the dialog that stores a document in the E-Akte, or edits its metadata when run as a
' metadata dialog. The constructor keeps the caller's field set as passed and makes an internal
' working copy for the dialog to edit. OnLoad hides the form, runs a fixed chain of OnLoad_* steps
' between SuspendLayout and ResumeLayout, then centres and shows the form. m_DialogFlags decides
' most branches: metadata mode, which panels appear and whether the file number is locked. Order
' matters: SetPoolPath fills _poolpath before later steps read it, OnLoad_WebAkte sets m_WebAkte
' before OnLoad_General reads it, and Onload_EMandantenAkte can hide the WebAkte panel again
' afterwards.
Imports galvolin.bu.dms.Data
Imports galvolin.bu.dms.Data.DMSDocumentFields
Imports galvolin.bu.dms.Models
Imports galvolin.bu.dms.View
Imports galvolin.central.global.definitions
Imports galvolin.common.contracts
Imports galvolin.common.desktop
Imports galvolin.common.ramain
Imports galvolin.common.rds
Imports galvolin.stm.ui
Imports galvolin.ui
Imports galvolin.ui.XPSAbschluss

Partial Friend Class DMSDocumentSaveDialogArchive
    Inherits XPForm


#Region "Events"

#End Region

#Region "Subs und Functions"

    ''' <summary>
    ''' Tracer named after this class; Onload_EMandantenAkte writes its info messages through it.
    ''' </summary>
    Private _tracer As clsTraceNet = New clsTraceNet("DMSDocumentSaveDialogArchive")

    ''' <summary>
    ''' A DMSDocument argument supplies the save format and an attachment collection. Any other
    ''' field set takes the else branch instead and only has its incoming stamp loaded. In both
    ''' cases the working copy is a new object built from the argument, and later steps edit that
    ''' copy.
    ''' </summary>
    Public Sub New(saveDlgLogic As DMSDocumentSaveDialog, DMSDocumentFields As Data.DMSDocumentFields)
        MyBase.New()
        If Tools.clsDebug.RADebugFlag(XPtraceSysDebug.MemoText) Then Tools.EA_DeBug("DMSDocumentSaveDialogArchive", "IN New/Constructor")
        InitializeComponent()
        _saveDlgLogic = saveDlgLogic
        m_DMSDocumentFields_Extern = DMSDocumentFields
        If TypeOf DMSDocumentFields Is DMSDocument Then
            ' m_SaveFormat is assigned only in this branch, and OnLoad derives the PDF and text
            ' flags from it.
            m_SaveFormat = CType(DMSDocumentFields, DMSDocument).SaveFormatEAkte
            m_DMSDocumentFields_Intern = New DMSDocument(CType(DMSDocumentFields, DMSDocument))
            ' The attachment collection is built from the internal copy, not from the caller's
            ' object.
            m_ColAttachments = createColAttachmentEx(m_DMSDocumentFields_Intern)
        Else
            C_ATT_SELECT_ALL = -1
            m_DMSDocumentFields_Intern = New DMSDocumentFields(DMSDocumentFields)
            loadEingangsStempel(m_DMSDocumentFields_Intern)
        End If
        System.Windows.Forms.Application.EnableVisualStyles()
        If Tools.clsDebug.RADebugFlag(XPtraceSysDebug.MemoText) Then Tools.EA_DeBug("DMSDocumentSaveDialogArchive", "OUT New/Constructor")
    End Sub

    ''' <summary>
    ''' Every OnLoad_* step reads m_DialogFlags, so set this before the form is shown or the
    ''' flag-driven branches will see the old value.
    ''' </summary>
    Public Property DialogFlags As DMSDocumentSaveDialog.DMSDocumentSaveDialogFlags
        Get
            Return m_DialogFlags
        End Get
        Set
            m_DialogFlags = Value
        End Set
    End Property

    <Obsolete>
    Public Property RABoxFileType As Long = 0L

    <Obsolete>
    Public Property RABoxExportAsPDF As Boolean = True

    ''' <summary>
    ''' Sets the document's pool on the participant control and the tree combo. The file number
    ''' control gets the value resolved through GetPoolPathFromShort. _poolpath is read again later
    ''' when deciding whether subfolders are offered.
    ''' </summary>
    Private Sub SetPoolPath(ByVal value As String)
        EA_DeBug("SetPoolPath", "IN")
        _poolpath = value ' festhalten, welcher Pool für dieses Dokument/DMS zugeordnet ist
        AbsenderEmpfaenger1.PoolPath = _poolpath
        EaTreeCombo1.PoolPath = _poolpath
        AktNummer.AndererPoolpath = GetPoolPathFromShort(value)
        EA_DeBug("SetPoolPath", "OUT")
    End Sub

    ''' <summary>
    ''' Returns True when the ShowPostkorbControls flag is set. With CheckVisibility it also
    ''' requires pnlPostkorb and cmbBenutzer to be visible. Example: flag set but panel hidden gives
    ''' True when called with False and False when called with True.
    ''' </summary>
    Private Function OptionsAccessibleEPostkorb(CheckVisibility As Boolean) As Boolean
        OptionsAccessibleEPostkorb = m_DialogFlags.Contains(DMSDocumentSaveDialog.DMSDocumentSaveDialogFlags.ShowPostkorbControls)
        If CheckVisibility Then
            OptionsAccessibleEPostkorb = OptionsAccessibleEPostkorb AndAlso
                                         pnlPostkorb.Visible AndAlso
                                         cmbBenutzer.Visible
        End If
    End Function

    ''' <summary>
    ''' Rereads participants only when the participant control's file differs from the file number
    ''' control's. String.Equals treats Nothing and an empty string as different, so that pair also
    ''' triggers a reread.
    ''' </summary>
    Private Sub BeteiligteEinlesen()
        If Not String.Equals(AbsenderEmpfaenger1.Akte, AktNummer.Aktennummer) Then
            ' A WebAkte message initialises the note from the file number instead of setting the
            ' participant control's file. Both paths then set the default recipient.
            If IsWebAkteNachricht Then
                InitNotiz(AktNummer.Aktennummer)
                EA_DeBug("BeteiligteEinlesen", "Beginn: AbsenderEmpfaenger1.Akte = AktNummer.Aktennummer...")
            Else
                AbsenderEmpfaenger1.Akte = AktNummer.Aktennummer
            End If

            EA_DeBug("BeteiligteEinlesen", "End: AbsenderEmpfaenger1.Akte = AktNummer.Aktennummer...")
            SetDefaultEmpfaenger()
        End If
    End Sub

    ''' <summary>
    ''' The CanFocus check skips hidden or disabled controls, which would otherwise not take the
    ''' focus.
    ''' </summary>
    Private Sub FokusSetzen(ctrl As System.Windows.Forms.Control)
        If ctrl.CanFocus Then ctrl.Focus()
    End Sub

    Protected Overrides Sub OnLoad(e As System.EventArgs)
        If Tools.clsDebug.RADebugFlag(XPtraceSysDebug.MemoText) Then Tools.EA_DeBug("OnLoad", "DMSDocumentSaveDialogArchive")
        Try
            ' lt. MSDN: Sichtbarkeit der Form erst am Ende des Ladevorgangs durchführen
            Visible = False
            ' The base load runs while the form is still hidden, so the later layout changes are
            ' not painted step by step.
            MyBase.OnLoad(e)

            ' Both combos accept free text and filter their list by prefix.
            cmbBemerkung.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDown
            cmbBemerkung.FilterType = galvolin.ui.ComfoBoxFilterType.StartWith
            cmbBemerkung.Ziffernwahl = False

            cmbSchlagwort.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDown
            cmbSchlagwort.FilterType = galvolin.ui.ComfoBoxFilterType.StartWith
            cmbSchlagwort.Ziffernwahl = False

            lblAbsenderEmpf.Text = "Beteiligter:"
            lblBemerkung.Text = "Bemerkung:"

            If Tools.clsDebug.RADebugFlag(XPtraceSysDebug.All) Then
                Tools.EA_DeBug(
                    "OnLoad",
                    "DMSDocumentSaveDialogArchive",
                    "iPost1: " & m_DMSDocumentFields_Intern.BenPostfach.ToString,
                    "BNr: " & Main.Settings.sRABenutzer
                )
            End If
            Icon = Tools.EAkteIcon

            ' The caption depends on the RABox export option.
            If _RABoxExportOption_ Then
                Text = "E-Speichern"                        ' Überschrift anpassen !
            Else
                Text = "Speichern in E-Akte"                ' Überschrift anpassen !
            End If

            EA_DeBug("OnLoad", "Beginn: Main.Settings.IsReadOnlyUser...")

            EA_DeBug("OnLoad", "End: Main.Settings.IsReadOnlyUser...")

            EA_DeBug("OnLoad", "Beginn: Me.AktNummer.Is50LogicEnabled = true...")
            AktNummer.Is50LogicEnabled = True
            EA_DeBug("OnLoad", "End: Me.AktNummer.Is50LogicEnabled = true...")

            ' Übergabeparameter auslesen Save-As-PDF vorhanden
            m_EAkteAlsPDF = ((m_SaveFormat And DMSDocument.EnumSaveFormat.doc_Saveas_PDF) = DMSDocument.EnumSaveFormat.doc_Saveas_PDF)
            m_EAkteAlsText = ((m_SaveFormat And DMSDocument.EnumSaveFormat.doc_Saveas_TXT) = DMSDocument.EnumSaveFormat.doc_Saveas_TXT)

            EA_DeBug("OnLoad", "Beginn: AktenNr-Ctrl -> Aktennr. setzen...")
            ' This value does not stay as set. OnLoad_General later sets the file number and the
            ' ZV file number to empty, and that happens before OnLoad_Data runs.
            AktNummer.Aktennummer = m_DMSDocumentFields_Extern.Aktennummer
            EA_DeBug("OnLoad", "Ende: AktenNr-Ctrl -> Aktennr. gesetzt.")

            ' The pool comes from the caller's object, and it must be set before
            ' OnLoad_AsDokumentMetaDatenDlg, which passes _poolpath to UseDMSSubDirs.
            SetPoolPath(m_DMSDocumentFields_Extern.Akte.PoolPath)

            OnLoad_Help()

            ' Layout is suspended while the steps toggle many panels, and ResumeLayout(True) below
            ' does one layout pass for all of them.
            SuspendLayout()

            EA_DeBug("OnLoad", "OnLoad_EPostkorb")
            OnLoad_EPostkorb()

            EA_DeBug("OnLoad", "OnLoad_WebAkte")
            OnLoad_WebAkte()

            EA_DeBug("OnLoad", "OnLoad_SofortNachricht")
            OnLoad_SofortNachricht()

            EA_DeBug("OnLoad", "OnLoad_RABox")
            OnLoad_RABox()

            EA_DeBug("OnLoad", "OnLoad_Dokumentenstatus")
            OnLoad_Dokumentenstatus()

            EA_DeBug("OnLoad", "OnLoad_Attachments")
            OnLoad_Attachments()

            EA_DeBug("OnLoad", "OnLoad_Notiz")
            OnLoad_Notiz()

            EA_DeBug("OnLoad", "OnLoad_PrintControls")
            OnLoad_PrintControls()

            EA_DeBug("OnLoad", "OnLoad_Rubrik")
            OnLoad_Rubrik()

            EA_DeBug("OnLoad", "OnLoad_Schlagwort")
            OnLoad_Schlagwort()

            EA_DeBug("OnLoad", "OnLoad_SubDirs")
            OnLoad_SubDirs()

            EA_DeBug("OlLoad", "OnLoad_ScanSaveFormat")
            OnLoad_ScanSaveFormat()

            EA_DeBug("OnLoad", "OnLoad_WebAkte")
            ' This step must follow OnLoad_WebAkte because it reads m_WebAkte to decide whether
            ' the extra save frame is shown.
            OnLoad_General()

            EA_DeBug("OnLoad", "OnLoad_Data")
            OnLoad_Data()

            EA_DeBug("OnLoad", "OnLoad_DKS")
            OnLoad_DKS()

            EA_DeBug("OnLoad", "OnLoad_Send2GoMandantApp")
            OnLoad_Send2GoMandantApp()

            EA_DeBug("OnLoad", "OnLoad_Eingangsstempel")
            OnLoad_Eingangsstempel()

            ' Runs before Onload_EMandantenAkte. That step sets its own panel's visibility again
            ' and keeps it hidden in metadata mode.
            OnLoad_AsDokumentMetaDatenDlg()

            Onload_EMandantenAkte()


            OnLoad_Erweiterungen32444()

            ResumeLayout(True)
        Catch ex As Exception
            ' A failure in any step is reported, and the remaining steps are skipped. Execution
            ' still continues below, so the form is positioned and shown.
            ErrorMessage(ex, False)
        Finally
            If Tools.clsDebug.RADebugFlag(XPtraceSysDebug.EAkte) Then Tools.EA_DeBug("OnLoad", "DMSDocumentSaveDialogArchive")
        End Try


        ' Centres the form on the primary screen with integer division. Example: screen width 1920
        ' and form width 800 give Left = 560.
        Left = (Screen.PrimaryScreen.Bounds.Width - Width) \ 2
        Top = (Screen.PrimaryScreen.Bounds.Height - Height) \ 2

        ' The tip timer starts only after all setup is done, right before the form becomes
        ' visible.
        tmrTipOfTheDay.Enabled = True
        Visible = True

    End Sub

    ''' <summary>
    ''' The panel is shown only outside metadata mode, with the OMK interface active and
    ''' UseOMKInsteadOfWebAkte set. Because this step runs after OnLoad_WebAkte, hiding the WebAkte
    ''' panel here overrides that step's result.
    ''' </summary>
    Private Sub Onload_EMandantenAkte()

        ' initial sichten
        pnlEMandantenAkte.Visible = False

        If m_DialogFlags.Contains(DMSDocumentSaveDialog.DMSDocumentSaveDialogFlags.ShowAsDokumentMetaDatenDialog) Then
            ' Dokument-Metadaten, alle "Handlungsoptionen" / "Menüpunkte" unsichtbar
        Else
            If clsEMandantenAkteInterf.isEMandantenAkteActive Then


                If DMSSettings.UseOMKInsteadOfWebAkte Then

                    _tracer.logInfo("OMK statt WebAkte | global.ini [E-Workflow] Mandantenkonto=J/True")

                    pnlEMandantenAkte.Visible = True
                    ' das WebAkte-Panel ausbloden, wenn OMK statt WebAkte benutzt wird
                    pnlWebAkte.Visible = False ' das eigentliche OMK-Thema!
                    pnlWebAkte.Enabled = False

                Else

                    _tracer.logInfo("WebAkte statt OMK | global.ini [E-Workflow] Mandantenkonto=N/False")

                End If

            Else
                _tracer.logInfo("OMK ist nicht aktiviert! Parameter 695/D ist nicht gesetzt?")

            End If

        End If

        ' A visible panel starts disabled and unchecked. It is enabled only for a valid file that
        ' has at least one recipient.
        If pnlEMandantenAkte.Visible Then

            ' anfänglich ausschalten und erst durch Einstellung aktivieren (check auf den Aktennummer-Validate-Event)!
            pnlEMandantenAkte.Enabled = False

            ' initialisieren
            chkEMandantenAkte.Checked = False

            ' With an invalid file the panel stays visible but disabled and unchecked, and
            ' _emandantenAkte is not created.
            If m_DMSDocumentFields_Intern.Akte.IsValid Then
                _emandantenAkte = New clsEMandantenAkteInterf(m_DMSDocumentFields_Intern.Akte)
                pnlEMandantenAkte.Enabled = _emandantenAkte.HasAnyReciepient
                ' initialisieren
                If pnlEMandantenAkte.Enabled Then
                    ' The checkbox takes its preset from the save logic only when the panel is
                    ' enabled.
                    chkEMandantenAkte.Checked = _saveDlgLogic.SelectSendToOMKIfPossible
                    ' zum EventValidateAktenNr !
                End If
            End If

        End If

    End Sub

    ''' <summary>
    ''' Applies the lock and hide flags, then switches to metadata mode when that flag is set.
    ''' </summary>
    Private Sub OnLoad_AsDokumentMetaDatenDlg()

        If m_DialogFlags.Contains(DMSDocumentSaveDialog.DMSDocumentSaveDialogFlags.LockAktennummer) Then
            AktNummer.Enabled = False
        End If

        If m_DialogFlags.Contains(DMSDocumentSaveDialog.DMSDocumentSaveDialogFlags.HideDateControl) Then
            lblDatum.Visible = False
            DatumControl1.Visible = False
        End If

        If m_DialogFlags.Contains(DMSDocumentSaveDialog.DMSDocumentSaveDialogFlags.ShowAsDokumentMetaDatenDialog) Then

            Text = "Dokument-Metadaten"  ' Caption/Überschrift anpassen !

            ' ausblenden und mit Vorbelegung als Dokument-Metadaten unter dem Windows-Dialog speichern
            pnlFolders.Visible = False

            panelDokStatus.Visible = False

            pnlEMandantenAkte.Visible = False
            pnlEMandantenAkte.Enabled = False
            chkEMandantenAkte.Checked = False

            ' Without an option object the metadata dialog keeps its default caption and the
            ' hidden folder panel.
            If _saveDlgLogic.MetaDatenDialogOption IsNot Nothing Then
                With _saveDlgLogic.MetaDatenDialogOption
                    If Not String.IsNullOrEmpty(.WindowTitle) Then
                        Text = .WindowTitle
                    End If

                    ' AllowEditAktenNummer re-enables the file number even when LockAktennummer
                    ' disabled it above.
                    If .AllowEditAktenNummer Then
                        AktNummer.Enabled = True
                    End If

                    ' The e-mail subject checkbox replaces the remark label. When the checkbox
                    ' starts checked, the remark is cleared and locked so the subject is used
                    ' instead.
                    If .chkUseEmailSubjectVisible Then
                        lblBemerkung.Visible = False
                        pnlUseMailSubject.Visible = True
                        If Not String.IsNullOrEmpty(.chkUseEMailSubjectTitle) Then
                            chkUseEMailSubject.Text = .chkUseEMailSubjectTitle
                        End If
                        chkUseEMailSubject.Checked = .UseEmailSubjectChecked
                        If chkUseEMailSubject.Checked Then
                            cmbBemerkung.Text = String.Empty
                            cmbBemerkung.Enabled = False
                        End If
                    End If

                    ' Subfolders are offered only when both the pool and the option allow them.
                    pnlFolders.Visible = DMSSettings.UseDMSSubDirs(_poolpath) AndAlso .UseDMSSubFolder
                End With
            End If

        End If

    End Sub

    ''' <summary>
    ''' Merges the document's DKS value and the control's current value into a new object, fills
    ''' defaults, and writes the result back to the control. When DKS is inactive the layout is
    ''' rebuilt without those controls.
    ''' </summary>
    Private Sub OnLoad_DKS()
        If Tools.IsDKSActive Then
            Dim theDKSValue = New CDKSVonAnValue()
            theDKSValue.combineValue(m_DMSDocumentFields_Intern.DKSVonAnObject)
            theDKSValue.combineValue(CtrlDKSVonAn1.TheDKSValueObject)

            ' For a WebAkte message, an empty way becomes WebAkte and an empty direction gets a
            ' default value. Values already set are kept.
            If IsWebAkteNachricht Then
                If theDKSValue.TheWeg.isNone Then
                    theDKSValue.TheWeg.TheValue = TEnumDKSWeg.WebAkte
                End If
                If theDKSValue.TheRichtung.isNone Then
                    theDKSValue.TheRichtung.TheValue = EingangAusgangModi.AngezeigtText
                End If

            End If
            theDKSValue.autoCorrectAssigment()
            ' The fixed kürzel is applied only if it is still empty after auto-correction and the
            ' new CDKSKuerzel reports an index of 0 or more.
            If theDKSValue.TheKuerzel.isNone Then
                Dim LocalDefault = New CDKSKuerzel("M1")
                If LocalDefault.TheValueIndex >= 0 Then
                    theDKSValue.TheKuerzel = LocalDefault
                End If
            End If
            CtrlDKSVonAn1.TheDKSValueObject = theDKSValue
            ' The way combo mirrors the way stored in the control after the merge.
            CmbDKSWeg1.TheDKSWeg = CtrlDKSVonAn1.TheDKSValueObject.TheWeg.TheValue
            lblDKSVonAn.Visible = True
            CtrlDKSVonAn1.Visible = True

            If (m_DialogFlags.Contains(DMSDocumentSaveDialog.DMSDocumentSaveDialogFlags.DKSDirectionLockUserInput)) Then
                CtrlDKSVonAn1.DKSDirectionLock = True
            End If
        Else
            reLayOutWithoutDKS()
        End If
    End Sub

    ''' <summary>
    ''' Walks the controls in a fixed order and focuses the first focusable one that is empty. The
    ''' file number control is tested on Aktennummer, the others on Text. If none is empty, the Save
    ''' button gets the focus. Example: file number filled and date empty puts the focus on the
    ''' date.
    ''' </summary>
    Private Sub OnShown_CntrlChk()
        Dim bAbgefangen = False
        Dim Ctrls As Control() = {AktNummer, DatumControl1, AbsenderEmpfaenger1, cmbBemerkung, cmbSchlagwort, cmbRubrik, EaTreeCombo1, cmbDokStatus, cmbBenutzer}
        For Each ctrl As Control In Ctrls
            If ctrl.CanFocus Then
                If TypeOf ctrl Is XPAktenNr Then
                    If String.IsNullOrEmpty(CType(ctrl, XPAktenNr).Aktennummer) Then
                        ctrl.Focus()
                        bAbgefangen = True
                        Exit For
                    End If
                Else
                    If String.IsNullOrEmpty(ctrl.Text) Then
                        ctrl.Focus()
                        bAbgefangen = True
                        Exit For
                    End If
                End If

                Continue For
            End If
        Next


        If Not bAbgefangen Then
            XpsAbschluss1.Button(XPSAbschluss.btnIds.btnSpeich).Focus()
        End If
    End Sub


    Private Sub OnLoad_General()

        ' nicht CausesValidation durch Click - sonst werden die neuen Ctrl nicht angezeigt!!
        XpsAbschluss1.Button(XPSAbschluss.btnIds.btnAbbruch).CausesValidation = False
        ' The whole button bar is also excluded from validation, not just the cancel button.
        XpsAbschluss1.CausesValidation = False
        AktNummer.Aktennummer = ""
        AktNummer.ZVAktennummer = ""

        ' The print options checkbox is enabled exactly while the print documents checkbox is
        ' checked.
        Me.chkPrintOptions.DataBindings.Add(New System.Windows.Forms.Binding("Enabled", Me.chkPrintDocuments, "Checked"))

        ' The extra save frame appears when WebAkte is on, when the Postkorb flag is set (ignoring
        ' panel visibility), or when GoMandantApp should be shown.
        fraSpeichernZusatz.Visible = m_WebAkte OrElse OptionsAccessibleEPostkorb(False) OrElse ShouldShowGoMandantApp
    End Sub

    Private Sub OnLoad_Data()
        With m_DMSDocumentFields_Intern
            ' For note and message sources, but not e-mail, an empty remark takes the file name.
            If .Quelle = DMSDocumentFields.EnumQuelle.EMail_oder_EMailAnlage OrElse
                .Quelle = DMSDocumentFields.EnumQuelle.Memo_Kurznotizen OrElse
                .Quelle = DMSDocumentFields.EnumQuelle.Memo_ENachricht Then

                If .Quelle <> DMSDocumentFields.EnumQuelle.EMail_oder_EMailAnlage Then
                    If String.IsNullOrEmpty(.Bemerkung) Then
                        .Bemerkung = .Dateiname
                    End If
                End If
            End If
            ' Top margin for the info label: half the button bar height, minus the label height,
            ' plus 5. Example: bar 60 and label 20 give 30 − 20 + 5 = 15.
            Dim DatumControlTopPosition = XpsAbschluss1.Height \ 2 - lblInfo.Height + 5

            ' With a zero RecordID or in metadata mode, the replace-file option is hidden,
            ' disabled and unchecked.
            If .RecordID.Equals(0) OrElse
                m_DialogFlags.Contains(DMSDocumentSaveDialog.DMSDocumentSaveDialogFlags.ShowAsDokumentMetaDatenDialog) Then
                chkDateiErsetzen.Visible = False
                chkDateiErsetzen.Enabled = False
                chkDateiErsetzen.Checked = False
                lblInfo.Margin = New Padding(3, DatumControlTopPosition, 3, 0)
            Else
                ' Otherwise it is checked by default and visible unless the RABox export option is
                ' on. The info label keeps the checkbox's side and bottom margins.
                chkDateiErsetzen.Visible = Not _RABoxExportOption_
                chkDateiErsetzen.Enabled = True

                chkDateiErsetzen.Checked = True
                Dim oldPaddings = chkDateiErsetzen.Margin

                Dim newPaddings As Padding = New Padding(oldPaddings.Left, DatumControlTopPosition, oldPaddings.Right, oldPaddings.Bottom)

                lblInfo.Margin = newPaddings
            End If
        End With
        ' Runs last in this step, after the remark default and the replace option are settled.
        SetDocumentFieldsData()
    End Sub

    Private Sub OnLoad_WebAkte()

        Dim bNoDataFahrplan As Boolean = False

        ' The WebAkte panel is dropped in metadata mode, or when HideWebAkte is set and the
        ' message is not a WebAkte message.
        If m_DialogFlags.Contains(DMSDocumentSaveDialog.DMSDocumentSaveDialogFlags.ShowAsDokumentMetaDatenDialog) OrElse
            (m_DialogFlags.Contains(DMSDocumentSaveDialog.DMSDocumentSaveDialogFlags.HideWebAkte) AndAlso
                Not IsWebAkteNachricht) Then

            If Tools.clsDebug.RADebugFlag(XPtraceSysDebug.All) Then Tools.EA_DeBug("OnLoad", "DMSDocumentSaveDialogArchive", "Keine WebAkte")
            pnlWebAkte.Visible = False
            pnlWebAkte.Enabled = False
        Else
            If Tools.clsDebug.RADebugFlag(XPtraceSysDebug.All) Then Tools.EA_DeBug("OnLoad", "DMSDocumentSaveDialogArchive", "Vor WebAkte")
            ' An exception while reading the settings leaves m_WebAkte at its previous value.
            Try
                If m_DialogFlags.Contains(DMSDocumentSaveDialog.DMSDocumentSaveDialogFlags.HideWebAkte) Then
                    m_WebAkte = False
                Else
                    ' die Einstellungen holen abhängig von der Arbeitsgruppe
                    ' & Lizenz
                    m_WebAkte = Main.Settings.WebAkte And DMSLicenses.WebAkte
                End If
            Catch ex As Exception
            End Try
            If Tools.clsDebug.RADebugFlag(XPtraceSysDebug.All) Then Tools.EA_DeBug("OnLoad", "DMSDocumentSaveDialogArchive", "Nach WebAkte=" & m_WebAkte.ToString())

            If m_DialogFlags.Contains(DMSDocumentSaveDialog.DMSDocumentSaveDialogFlags.HideWebAkte) Then
                pnlWebAkte.Visible = False
                pnlWebAkte.Enabled = False
            Else
                pnlWebAkte.Visible = True
                ' The panel is enabled only when the message is not a WebAkte message.
                pnlWebAkte.Enabled = Not (IsWebAkteNachricht Or bNoDataFahrplan)
            End If

            ' The panel also requires stored WebAkte access data, whatever was decided above.
            pnlWebAkte.Enabled = pnlWebAkte.Enabled AndAlso (Main.Settings.WebAkteZugangdaten.Zugangsdaten_vorhanden)

            If Main.Settings.IsCloudBox AndAlso Not Main.Settings.IsMobileBox Then
                ' WebAkteNachricht nur über Mobile-Belegexchange möglich
                pnlWebAkte.Visible = False
            End If

            ' For a WebAkte message the subject is limited to 120 characters and the label shows
            ' the limit. Example: "Bemerkung:" becomes "Bemerkung (120 Zeichen):".
            If IsWebAkteNachricht Then
                cmbBemerkung.MaxLength = 120

                _sBetreffLable = lblBemerkung.Text.Replace(":", "")
                lblBemerkung.Text = _sBetreffLable & " (120" & " Zeichen):"
            End If
        End If

    End Sub

    ''' <summary>
    ''' Connects F1 to the online help by topic. The keyword depends on the document source, and any
    ''' other source gets the default keyword.
    ''' </summary>
    Private Sub OnLoad_Help()
        With HelpProvider1
            .HelpNamespace = "https://onlinehilfen.example/wiki2/index.php/Speichern_in_E-Akte"
            .SetHelpNavigator(Me, HelpNavigator.TopicId)
            .SetShowHelp(Me, True)
            Select Case m_DMSDocumentFields_Intern.Quelle
                Case DMSDocumentFields.EnumQuelle.EMail_oder_EMailAnlage
                    .SetHelpKeyword(Me, "1300")
                Case DMSDocumentFields.EnumQuelle.WebAkteText
                    .SetHelpKeyword(Me, "580")
                Case DMSDocumentFields.EnumQuelle.TelefonNotiz
                    .SetHelpKeyword(Me, "141")
                Case Else
                    .SetHelpKeyword(Me, "140")
            End Select
        End With
    End Sub

#End Region

End Class
