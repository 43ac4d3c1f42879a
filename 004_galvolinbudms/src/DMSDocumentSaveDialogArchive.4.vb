' Sets up the archive save dialog when it loads and copies the incoming document fields into its
' controls. Each OnLoad_ section shows, hides or fills one area of the form based on dialog flags,
' license flags, profile settings and the document's source (Quelle). These sections share
' m_DMSDocumentFields_Intern and may change it. In particular, BenPostfach is reset to -1 whenever
' the post-basket target is not allowed. The instant-message controls depend on the basket combo's
' selection and enabled state, so that combo must be filled first. The form overrides send
' Alt+Enter and Escape to the OK and Cancel buttons, run checks once the form is shown, and delete
' temporary files when it closes.
Imports System.ComponentModel
Imports galvolin.bu.dms.Data
Imports galvolin.bu.dms.RAM
Imports galvolin.bu.dms.ui
Imports galvolin.bu.dms.View.DMSDocumentSaveDialog
Imports galvolin.common.contracts
Imports galvolin.common.out
Imports galvolin.common.ramain
Imports galvolin.ui

Partial Friend Class DMSDocumentSaveDialogArchive
    Inherits XPForm

#Region "NEW 32444"

#Region "OnLoad_EPostkorb"
    ''' <summary>
    ''' Fills the user post-basket combo and picks its initial entry from docFld.BenPostfach.
    ''' BenPostfach follows one convention throughout: -1 or less means no basket, 0 means the
    ''' central basket, and a positive value is a user number. A value the user may not send to is
    ''' reset to -1 so that it is not saved.
    ''' </summary>
    Private Sub OnLoad_EPostkorb()
        ' A preset selection is computed only when RAKompakt2 is not licensed. With that license
        ' the combo is filled but left at its default.
        Dim keinDokumentmanager As Boolean = Not DMSLicenses.RAKompakt2
        Dim docFld = m_DMSDocumentFields_Intern
        Dim idx As Integer
        Dim blnDokumentEnthaeltElementBlatt As Boolean

        ' ***
        ' *** e-Postkorb
        ' ***
        If OptionsAccessibleEPostkorb(False) Then

            ' mehr Einträge in cmbBenutzer möglich, weil die Ebene Nachrichten dafür weggefallen ist
            cmbBenutzer.ShowBoth = False
            ' The threshold depends on _RABoxExportOption_: 4 when it is set, otherwise 0.
            cmbBenutzer.MaximumItemCountToChangeToCombo = If(_RABoxExportOption_, 4, 0)

            lblPostkorb.Visible = True
            cmbBenutzer.ErsterEintragLeer = True
            ' The central basket is added as its own entry. When the right for basket 0 is
            ' missing, the entry is added but greyed out rather than left out.
            idx = cmbBenutzer.Add("Zentraler Postkorb")
            If Not CRechteEWF.HasRightToSendToPostBasket(0) Then
                CType(cmbBenutzer.Items(idx), MultiSelectionControl.MultiSelectionControlComboItem).ItemEnabled = False
            End If

            ' *** e-Postkorb füllen ***
            For Each Benutzer As KeyValuePair(Of Short, EABenutzer) In Main.Settings.arBenutzer()
                ' Entries are formatted as a three-digit number followed by the name, for example
                ' user 7 "Meier" becomes "007     Meier". FindString later locates a user by that
                ' zero-padded prefix.
                idx = cmbBenutzer.Add(String.Format("{0:000}     {1}", Benutzer.Value.BenutzerNummer, Benutzer.Value.Name))
                If Not CRechteEWF.HasRightToSendToPostBasket(Benutzer.Value.BenutzerNummer) Then
                    CType(cmbBenutzer.Items(idx), MultiSelectionControl.MultiSelectionControlComboItem).ItemEnabled = False
                End If
            Next

            ' ComboboxEinträge finden Sichtbarkeit
            blnDokumentEnthaeltElementBlatt = (((docFld.SourceModule = SourceModule.BlattAkte) Or (docFld.SourceModule = SourceModule.Blatt)) AndAlso Main.Settings.IsMobileBox)
            ' This is true only for a sheet-type source module on a mobile box. In that case the
            ' combo is told not to keep an empty first entry.
            cmbBenutzer.ErsterEintragLeer = Not blnDokumentEnthaeltElementBlatt

            If keinDokumentmanager Then
                If docFld.BenPostfach <= -1 Then
                    ' Kein BenutzerPostfach => Set Default and break processing

                    ' Eill Anfrage A3253. Wenn  CirtixMobileBox und Einzelartikel/Blatt ausgewählt, dann immer vorbelegen auf den angemeldeten Benutzer
                    If blnDokumentEnthaeltElementBlatt AndAlso RARuntime.Instance.RABenutzer.lNummer > 0 Then
                        ' For a sheet-type document on a mobile box, the logged-in user is
                        ' preselected by their zero-padded number.
                        cmbBenutzer.SelectedIndex = cmbBenutzer.FindString(RARuntime.Instance.RABenutzer.lNummer.ToString("000"))
                    Else
                        ' Index 0 is the no-selection default used throughout this method.
                        cmbBenutzer.SelectedIndex = 0
                    End If
                ElseIf docFld.BenPostfach = 0 Then
                    ' Sonderstellung: Kein Benutzer, nur Postkorb

                    If CRechteEWF.HasRightToSendToPostBasket(0) Then
                        ' Index 1 is the slot this code treats as the central basket.
                        cmbBenutzer.SelectedIndex = 1
                    Else
                        ' Postkorb ist verboten so initialisieren, wie es ohne Berechtigung (Anfrage vom 15.09.2016)
                        docFld.BenPostfach = -1
                        ' The stored value is cleared as well as the selection, so the dialog does
                        ' not save a basket target the user has no right to.
                        cmbBenutzer.SelectedIndex = 0
                    End If
                Else
                    ' Benutzerkorb

                    If Not IsEPostkorbValid(docFld.BenPostfach, True, False) Then
                        ' With AllowZero True and AllowDummy False, the accepted range starts at
                        ' 0. A value outside it is treated as having no basket.
                        docFld.BenPostfach = -1
                        cmbBenutzer.SelectedIndex = 0
                    Else
                        If CRechteEWF.HasRightToSendToPostBasket(docFld.BenPostfach) Then
                            ' Selects the user by their three-digit prefix; for example,
                            ' BenPostfach 12 searches for "012".
                            cmbBenutzer.SelectedIndex = cmbBenutzer.FindString(docFld.BenPostfach.ToString("000"))
                        Else
                            ' Postkorb ist verboten so initialisieren, wie es ohne Berechtigung (Anfrage vom 15.09.2016)
                            docFld.BenPostfach = -1
                            cmbBenutzer.SelectedIndex = 0
                        End If
                    End If
                End If
                ' If FindString found no entry (for example, a user number not in the list), the
                ' selection falls back to the empty default instead of remaining invalid.
                If cmbBenutzer.SelectedIndex = MainConstants.CB_ERR Then cmbBenutzer.SelectedIndex = 0

            End If

            pnlPostkorb.Visible = True
            ' The basket choice is locked while the document has open dispositions.
            cmbBenutzer.Enabled = Not docFld.HatUnerledigteVerfugungen
            ' When a basket can be chosen, the file number is no longer mandatory.
            AktNummer.AktenNrPflicht = False

        Else
            ' Without basket access, the field is cleared so that no stale basket target is saved.
            docFld.BenPostfach = -1
            pnlPostkorb.Visible = False
        End If

    End Sub
#End Region

#Region "OnLoad_Rubrik"
    ''' <summary>
    ''' Shows or hides the rubric row from the profile key, and relabels it under one specific
    ''' license number.
    ''' </summary>
    Private Sub OnLoad_Rubrik()
        Dim RubrikDefWert As String

        ' Defaulteintrag "1" = Ja
        RubrikDefWert = Main.Settings.RAGetProfile("Allgemein", "Rubik", "1")

        ' ausblenden?
        If RubrikDefWert <> "1" Then
            ' Any profile value other than "1" hides the row, including an empty value.
            lblRubrik.Visible = False
            cmbRubrik.Visible = False
            ' The panel keeps half its height. CInt uses banker's rounding, so a height of 45
            ' becomes 22.
            pnlRubrik.Height = CInt(pnlRubrik.Height / 2)

            ' DKS-Weg entsprechend hochschieben
            lblDKSVersandWeg.Top = lblRubrik.Top
            ' The DKS row moves into the rubric row's old position so that no gap is left.
            CmbDKSWeg1.Top = cmbRubrik.Top
        End If
        ' In Modul RAK umbenennen
        If If(DMSLicenses.RALizenz.Nr?.Equals("277/12"), False) Then
            ' Strips the colon and appends a suffix, for example "Rubrik:" becomes "Rubrik
            ' (Modul):". The comparison is null-safe: a missing license number yields False.
            lblRubrik.Text = lblRubrik.Text.Replace(":", "") & " (Modul):"
        End If
    End Sub
#End Region

#Region "OnLoad_Schlagwort"
    ''' <summary>
    ''' Hides the keyword panel unless its profile key is "1". Under the same license check as the
    ''' rubric, it relabels the keyword label with a different suffix.
    ''' </summary>
    Private Sub OnLoad_Schlagwort()
        ' Defaulteintrag "1" = Ja
        If Main.Settings.RAGetProfile("Allgemein", "SchW", "1") <> "1" Then pnlSchlagwort.Visible = False

        ' In Modul RAK umbenennen
        If If(DMSLicenses.RALizenz.Nr?.Equals("277/12"), False) Then
            lblSchlagwort.Text = lblSchlagwort.Text.Replace(":", "") & " (Programm):"
        End If
    End Sub
#End Region

#Region "OnLoad_Attachments"
    ''' <summary>
    ''' Shows the attachment grid only when the dialog flag asks for it, and preselects attachments
    ''' before binding.
    ''' </summary>
    Private Sub OnLoad_Attachments()

        If m_DialogFlags.Contains(DMSDocumentSaveDialogFlags.ShowAttachmentsControls) Then
            Dim _indexCurAttch As Integer

            grdAttachments.AutoGenerateColumns = False
            clmBemerkung.DataPropertyName = "Bemerkung"
            clmSelected.DataPropertyName = "Selected"

            _indexCurAttch = 0
            For Each attch In m_ColAttachments
                ' Only the first attachment is selected unless SelectAllAttachments is set. For
                ' example, with three attachments and the setting off, only the one at index 0 is
                ' marked.
                If (_saveDlgLogic.SelectAllAttachments OrElse _indexCurAttch = 0) Then attch.Selected = True Else attch.Selected = False
                _indexCurAttch += 1
            Next
            ' The grid is bound to m_ColAttachments4Grid, not to the m_ColAttachments collection
            ' whose Selected flags were just set.
            grdAttachments.DataSource = m_ColAttachments4Grid
            ' A negative constant means there is no select-all row. When the constant is
            ' non-negative, the row at that index mirrors the SelectAllAttachments setting.
            If C_ATT_SELECT_ALL >= 0 Then
                m_ColAttachments4Grid.Item(C_ATT_SELECT_ALL).Selected = _saveDlgLogic.SelectAllAttachments
            End If
            pnlAttachments.Visible = True
            If m_DMSDocumentFields_Intern.Quelle = DMSDocumentFields.EnumQuelle.Eingang_beA OrElse m_DMSDocumentFields_Intern.Quelle = DMSDocumentFields.EnumQuelle.Eingang_beA_KSW Then
                ' For these incoming sources, the main document row is made read-only so its
                ' selection cannot be changed in the grid.
                grdAttachments.Rows(C_ATT_MAINDOC_IDX).ReadOnly = True
            End If
        Else
            pnlAttachments.Visible = False
        End If
    End Sub
#End Region

#Region "OnLoad_Notiz"
    ''' <summary>
    ''' Shows the note panel only for a IsWebAkteNachricht document.
    ''' </summary>
    Private Sub OnLoad_Notiz()
        pnlNotiz.Visible = IsWebAkteNachricht
        If IsWebAkteNachricht Then
            KurzbriefNotiz1.DataSource = Me.DataSource
            'make notes for webakte easy (Eill Anfrage 29550 vom 31.10.2019)
            chkWebAkte.Checked = True
            ' The checkbox is forced on and its panel disabled, so the user cannot switch the
            ' option off for such notes.
            pnlWebAkte.Enabled = False
            Me.Text = "E-Akte: Textnachricht WebAkte"
        End If
    End Sub
#End Region

#Region "OnLoad_PrintControls"
    ''' <summary>
    ''' Shows the print/output frame when the dialog flag asks for it, and adapts its captions to
    ''' the document source.
    ''' </summary>
    Private Sub OnLoad_PrintControls()
        Dim docFld = m_DMSDocumentFields_Intern

        If m_DialogFlags.Contains(DMSDocumentSaveDialogFlags.ShowPrintControls) Then
            With fraPrintControls
                .Enabled = True
                .Visible = True
            End With
            ' Dokumentenquelle kann auch dialogweite Einstellungen verändern
            Select Case docFld.Quelle
                Case DMSDocumentFields.EnumQuelle.EMail_oder_EMailAnlage
                    chkEMailDelete.Visible = True
                    ' Whether the delete option can be used and is preset comes from the
                    ' save-dialog logic object, not from this form.
                    chkEMailDelete.Enabled = _saveDlgLogic.DeleteDocumentEnabled
                    chkEMailDelete.Checked = _saveDlgLogic.DeleteDocumentIsChecked
                    fraPrintControls.Text = "Outlook-Schnittstelle"
                    ' chkPrintDocuments.Text acts as a format template: its {0} is replaced with
                    ' the source name, and the "&" marks the access-key letter.
                    chkPrintDocuments.Text = String.Format(chkPrintDocuments.Text, "E-&Mail")
                    chkPrintOptions.Visible = True
                Case DMSDocumentFields.EnumQuelle.RAE_Post
                    fraPrintControls.Text = ""
                    chkPrintDocuments.Text = String.Format(chkPrintDocuments.Text, "E-&Brief")
                    chkPrintOptions.Visible = True
                    'NEW 27506
                    chkEMailDelete.Visible = False  ' Manchmal war chkEMailDelete noch sichtbar von dem letzten Dokument
                Case Else
                    fraPrintControls.Text = ""
                    chkPrintDocuments.Text = String.Format(chkPrintDocuments.Text, "Datei")
                    'NEW 27506
                    chkEMailDelete.Visible = False  ' Manchmal war chkEMailDelete noch sichtbar von dem letzten Dokument
            End Select

        Else
            fraPrintControls.Enabled = False
            fraPrintControls.Visible = False
        End If
    End Sub
#End Region

#Region "OnLoad_SubDirs"
    ''' <summary>
    ''' Reads from the settings whether the pool path uses subfolders, and shows or hides the
    ''' subfolder picker accordingly.
    ''' </summary>
    Private Sub OnLoad_SubDirs()
        m_SubDirs = DMSSettings.UseDMSSubDirs(_poolpath)

        If m_SubDirs = True Then
            lblUnterordner.Visible = True
            EaTreeCombo1.Visible = True
            ' With both of these licenses set, the picker stays visible but disabled, and
            ' m_SubDirs is forced off so no subfolder is used.
            If DMSLicenses.RAJunior And DMSLicenses.RM1Basis2017 Then
                lblUnterordner.Enabled = False
                EaTreeCombo1.Enabled = False
                m_SubDirs = False
            End If
        Else
            lblUnterordner.Visible = False
            EaTreeCombo1.Visible = False
            ' Shrinks the save frame by the picker's height, so the hidden row leaves no empty
            ' space.
            fraSpeichern.Height -= EaTreeCombo1.Height
        End If
    End Sub
#End Region

#Region "OnLoad_ScanSaveFormat"
    ''' <summary>
    ''' Builds the list of scan save formats and preselects the user's saved choice.
    ''' </summary>
    Private Sub OnLoad_ScanSaveFormat()
        If DialogFlags.Contains(DMSDocumentSaveDialogFlags.ShowOCRControls) Then
            pnlOCR.Visible = True
            cmbScanSaveFormat.Visible = True

            ' This list collects formats to exclude, not formats to offer. A format is added here
            ' when the engine reports it unsupported.
            Dim _OcrEngineAvailableFormats As New List(Of ScanSaveFormat)
            ' Using handles the case where the factory returns Nothing, so the engine is released
            ' only when one was created.
            Using ocr As IOCR = Factories.CreateOCREngineLocalIfAny()
                If IsNothing(ocr) = False AndAlso ocr.Status Then
                    _OCRAvailable = True
                    If ocr.IsSupported(OcrExportFileType.RTF) = False Then _OcrEngineAvailableFormats.Add(ScanSaveFormat.RTF)
                    If ocr.IsSupported(OcrExportFileType.Text) = False Then
                        'Q: Wie soll Verwendung mit nicht lizenziertem OCR-Server erfolgen?
                        'A: Beim Aufruf der Suche oder Sammelerkennung aus dem File Eingang: Formatauswahl unterdrücken, jeweils als Text sichern
                        _OcrEngineAvailableFormats.Add(ScanSaveFormat.Text)
                    End If
                Else
                    ' Without a working local OCR engine, both text-based formats are excluded.
                    _OcrEngineAvailableFormats.Add(ScanSaveFormat.RTF)
                    _OcrEngineAvailableFormats.Add(ScanSaveFormat.Text)
                End If
            End Using

            ' Offers every enum value except the excluded ones; for example, with no engine, RTF
            ' and Text are removed and the rest remain.
            Dim allFormats As ScanSaveFormat() = [Enum].GetValues(GetType(ScanSaveFormat)).Cast(Of ScanSaveFormat)().Except(_OcrEngineAvailableFormats).ToArray()
            cmbScanSaveFormat.DataSource = allFormats.Select(Function(item) (item).ToString()).ToArray()
            ' The saved choice is read from the per-user profile under "ScanAs", with Original as
            ' the default.
            Dim saveAs As String = Main.Settings.RAGetProfile(Main.Settings.sRABenutzer, "ScanAs", ScanSaveFormat.Original.ToString(), Main.Settings.IniName_DP_Benutzer)
            Try
                Dim idx = cmbScanSaveFormat.FindStringExact(saveAs)
                If idx < 0 Then
                    ' If the saved format is not offered, the fallback is Original when the
                    ' save-format flags include OriginalExtension, and PDF otherwise.
                    If (m_SaveFormat And DMSFileNameFields.OriginalExtension) = DMSFileNameFields.OriginalExtension Then
                        saveAs = ScanSaveFormat.Original.ToString()
                    Else
                        saveAs = ScanSaveFormat.PDF.ToString()
                    End If
                    idx = cmbScanSaveFormat.FindStringExact(saveAs)
                End If
                If idx > -1 Then
                    cmbScanSaveFormat.SelectedIndex = idx
                Else
                    ' If the fallback is also missing, the first offered format is used.
                    cmbScanSaveFormat.SelectedIndex = 0
                End If
                ' The enum is parsed back from the displayed name. _LastCommittedSaveFormat is set
                ' to the same value so that both start out equal.
                ScanSaveFormat = [Enum].Parse(GetType(ScanSaveFormat), cmbScanSaveFormat.SelectedItem.ToString())
                _LastCommittedSaveFormat = ScanSaveFormat
            Catch ex As Exception
                ' Any failure here is only logged. ScanSaveFormat and _LastCommittedSaveFormat
                ' then keep their previous values.
                _tracer.logInfo("Kein Scanformat zur Auswahl verfügbar!")
            End Try

        End If
    End Sub
#End Region

#Region "OnLoad_SofortNachricht"
    ''' <summary>
    ''' Shows the instant-message section only on a server installation where basket options are
    ''' accessible.
    ''' </summary>
    Private Sub OnLoad_SofortNachricht()

        If RARuntime.Instance.RARMXStatus.Contains(RARMXStatus.Server) Then
            If Me.OptionsAccessibleEPostkorb(False) Then

                'diese Anfrage (29099) besteht zusätzlich zur 18590.
                Dim _bShowSofortNachrichtSection As Boolean = False

                Select Case m_DMSDocumentFields_Intern.Quelle
                    ' Phone notes and memo messages always get the section. Other sources get it
                    ' only when the dialog flag asks for it.
                    Case DMSDocumentFields.EnumQuelle.TelefonNotiz, DMSDocumentFields.EnumQuelle.Memo_ENachricht
                        _bShowSofortNachrichtSection = True
                    Case Else
                        _bShowSofortNachrichtSection = DialogFlags.Contains(DMSDocumentSaveDialogFlags.ShowSofortnachrichten)
                End Select

                If _bShowSofortNachrichtSection Then
                    chkSofortnachricht.Text = "S&ofortnachricht"
                    pnlSofortNachricht.Visible = True
                    ' The option is prechecked only when the field requests it and BenPostfach is
                    ' a user basket. With both optional flags False, -1 and 0 are rejected.
                    chkSofortnachricht.Checked = m_DMSDocumentFields_Intern.SendenAls_SofortNachricht AndAlso Me.IsEPostkorbValid(m_DMSDocumentFields_Intern.BenPostfach, False, False)
                    ' Runs after the check state is set, because it may uncheck the box again
                    ' based on the basket combo.
                    SetControlStatusSofortnachricht()
                Else
                    pnlSofortNachricht.Visible = False
                    ' The document status panel is hidden as well. OnLoad_Dokumentenstatus sets it
                    ' visible again whenever it runs with the server status present.
                    panelDokStatus.Visible = False
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Enables the instant-message option only when a specific user basket is selected in an
    ''' enabled basket combo.
    ''' </summary>
    Private Sub SetControlStatusSofortnachricht()

        If RARuntime.Instance.RARMXStatus.Contains(RARMXStatus.Server) Then
            Dim bKeinDokumentManager As Boolean
            bKeinDokumentManager = Not DMSLicenses.RAKompakt2

            If cmbBenutzer.Enabled Then
                Dim InitIdx As Integer = 0
                InitIdx = 1
                ' Index 0 is the empty entry and index 1 is the central basket, so only an index
                ' above 1 (a user entry) qualifies. For example, choosing the central basket
                ' disables and unchecks the option.
                If cmbBenutzer.SelectedIndex > InitIdx Then
                    ' Even with a user selected, the option is enabled only when RAKompakt2 is not
                    ' licensed.
                    chkSofortnachricht.Enabled = bKeinDokumentManager
                    picSofortNachricht.Enabled = bKeinDokumentManager
                    ' Invalidate forces the icon box to repaint after its enabled state changes.
                    picSofortNachricht.Invalidate()
                Else
                    chkSofortnachricht.Enabled = False
                    chkSofortnachricht.Checked = False
                    picSofortNachricht.Enabled = False
                    picSofortNachricht.Invalidate()
                End If
            Else
                ' A locked basket combo always clears the option, whatever is selected.
                chkSofortnachricht.Enabled = False
                chkSofortnachricht.Checked = False
                picSofortNachricht.Enabled = False
                picSofortNachricht.Invalidate()
            End If
        End If
    End Sub

    Private Sub picSofortNachricht_Paint(ByVal sender As Object, ByVal e As PaintEventArgs) Handles picSofortNachricht.Paint
        With picSofortNachricht
            Dim strResouceName As String = "BLITZ"
            ' Draws the "BLITZ" icon from the image resources for the application culture at the
            ' top-left corner.
            e.Graphics.DrawIcon(My.Resources.DMSImages.ResourceManager.GetObject(strResouceName, My.Application.Culture), 0, 0)
        End With
    End Sub
#End Region

#Region "OnLoad_Dokumentenstatus"
    ''' <summary>
    ''' On a server installation, loads the document's processing status into the status combo and
    ''' shows the panel.
    ''' </summary>
    Private Sub OnLoad_Dokumentenstatus()
        If RARuntime.Instance.RARMXStatus.Contains(RARMXStatus.Server) Then
            ' Logs the values before and after the assignment so the initial status can be traced.
            _tracer.logInfo("VorInit: .BearbeitungStatus: {0}, cmbDokStatus.VorschlagWert: {1}", m_DMSDocumentFields_Intern.BearbeitungStatus, cmbDokStatus.DokumentBearbeitungStatus)
            cmbDokStatus.DokumentBearbeitungStatus = m_DMSDocumentFields_Intern.DokumentBearbeitungStatus
            _tracer.logInfo("NachInit: .BearbeitungStatus: {0}, cmbDokStatus.DokumentBearbeitungStatus: {1}", m_DMSDocumentFields_Intern.BearbeitungStatus, cmbDokStatus.DokumentBearbeitungStatus)
            panelDokStatus.Visible = True
        End If
        ' The change flag is cleared at the end of initialisation, even without server status.
        ' Anything the status assignment set before this point is therefore discarded.
        _cmbDokStatusChanged = False
    End Sub
#End Region

#End Region

#Region "Form Events"
    ''' <summary>
    ''' Runs the final checks once the form is shown. Layout is suspended during these steps and
    ''' resumed in Finally, even on error.
    ''' </summary>
    Protected Overrides Sub OnShown(e As EventArgs)
        If Tools.clsDebug().RADebugFlag(DEBUG_FORM) Then Tools.EA_DeBug("OnShown", "DMSDocumentSaveDialogArchive_Load")

        Try
            MyBase.OnActivated(e)
            Me.SuspendLayout()

            'moved up by .Visible to prevent flicker after initialization
            CheckOKButton()

            If Me.Visible Then
                'Me.Activate() hätte auch funktioniert
                AktNummer.Focus()
                If Tools.clsDebug().RADebugFlag() Then Tools.EA_DeBug("OnShown", "DMSDocumentSaveDialogArchive_Load", "Nach AktNummer.Focus : " & AktNummer.Aktennummer)
            End If

            ' The extra control check runs only when setting 283 contains this marker.
            If RARuntime.Instance.RADat(283).Contains("A3537") Then
                OnShown_CntrlChk()
            End If

        Catch ex As Exception
            ' The error is shown to the user and then rethrown, so the caller still sees the
            ' failure.
            Tools.ErrorMessage(ex)
            Throw ex
        Finally
            Me.ResumeLayout(True)
            If Tools.clsDebug().RADebugFlag(XPtraceSysDebug.ShowFormsProtected) Then Tools.EA_DeBug("OnShown", "DMSDocumentSaveDialogArchive_Load")
        End Try

    End Sub

    ''' <summary>
    ''' Alt+Enter acts like clicking OK, but only when OK is enabled. Other keys go through the
    ''' shared key handler.
    ''' </summary>
    Protected Overrides Sub OnKeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)
        If e.Alt AndAlso e.KeyCode = Keys.[Return] Then
            e.Handled = True
            If XpsAbschluss1.Button(XPSAbschluss.btnIds.OK).Enabled Then
                ' Focus moves to OK before the click handler runs, just as with a mouse click.
                XpsAbschluss1.Button(XPSAbschluss.btnIds.OK).Focus()
                XpsAbschluss1_ButtonOKClick(XpsAbschluss1, e)
            End If
        Else
            ' F1 without Shift is swallowed here. Shift+F1 falls through to the shared key
            ' handler.
            If e.KeyCode = Keys.F1 And e.Shift = False Then
                e.Handled = True
            Else
                Dim ra_keys_obj As New RAclsRAKeys
                ' Enter is passed as an action to RA_Keys unless the focused control is the note
                ' (named C_NOTIZ_CAPTION), so Enter there is left alone.
                Dim decide_action = (Me.ActiveControl IsNot Nothing AndAlso Not String.Equals(Me.ActiveControl.Name, C_NOTIZ_CAPTION)) AndAlso e.KeyCode = Keys.Enter
                ra_keys_obj.RA_Keys(decide_action, e)
            End If
            MyBase.OnKeyDown(e)
        End If

    End Sub

    ''' <summary>
    ''' Escape acts like the Cancel button. The key is still passed to the base class afterwards.
    ''' </summary>
    Protected Overrides Sub OnKeyPress(e As KeyPressEventArgs)
        If e.KeyChar = ChrW(Keys.Escape) Then
            e.Handled = True
            'new 22250
            XpsAbschluss1.Button(XPSAbschluss.btnIds.Abbruch).Focus()
            XpsAbschluss1_ButtonAbbruchClick(XpsAbschluss1, e)
        End If

        MyBase.OnKeyPress(e)
    End Sub


    Protected Overrides Sub OnKeyUp(e As KeyEventArgs)
        MyBase.OnKeyUp(e)
    End Sub

    ''' <summary>
    ''' Runs the base closing logic first, then the closing extensions, then deletes all temporary
    ''' files.
    ''' </summary>
    Protected Overrides Sub OnClosing(e As CancelEventArgs)
        Try
            MyBase.OnClosing(e)

            onClosingErweiterungen32444()

            deleteAllTmpFiles()

        Catch ex As Exception
            ' Errors are only logged, so a failing cleanup does not stop the dialog from closing.
            _tracer.logErr(ex)
        End Try
    End Sub

#End Region

#Region "Eingangsdaten in Controls setzen"

    ''' <summary>
    ''' Copies the incoming document fields into the controls and decides which control gets the
    ''' initial focus.
    ''' </summary>
    Private Sub SetDocumentFieldsData()

        If Not m_DMSDocumentFields_Intern Is Nothing Then

            Dim SetCursorToAktenNrFeld As Boolean = True

            Try
                With m_DMSDocumentFields_Intern
                    '******************************************** Aktennummer **********************************************************

                    If .Akte.Akte(False).IsNotEmpty() Then

                        ' A file number is used only when it contains "/" after its first
                        ' character, for example "12/20". A number without "/", or starting with
                        ' one, clears the file and disables the folder picker.
                        If .Akte.Akte(False).IndexOf("/") > 0 Then

                            ' ok, Akte aufbauen
                            If (.Akte.Nummer > 0) Then
                                ' The file is loaded only when it has a positive number.
                                SetAkte(.Akte.Akte(False))
                            End If

                            ' The stored folder is preselected unless it still has the not-set
                            ' marker.
                            If .OrdnerID <> gcs_PARENTNODEIDNOTSET Then
                                EaTreeCombo1.SelectedID = .OrdnerID
                            End If

                            Tools.EA_DeBug("xxxxx", "SetDocumentFieldsData EaTreeCombo1.Enabled = " & EaTreeCombo1.Enabled)

                            If (.Akte.Nummer > 0) Then
                                lblAktenKurzBez.Text = .Akte.AktenKurzInfo
                                ToolTip1.SetToolTip(lblAktenKurzBez, lblAktenKurzBez.Text)
                            End If

                            If Not AktNummer.Akte Is Nothing Then
                                With AktNummer.Akte
                                    Dim bIstEnabled As Boolean = .bAkteIstAbgelegt
                                End With
                            End If

                            ' Once a file is loaded, the file-number field no longer claims the
                            ' initial focus.
                            SetCursorToAktenNrFeld = False

                        Else
                            SetAkte(String.Empty)
                            EaTreeCombo1.Enabled = False

                        End If

                    End If

                    If AktNummer.Aktennummer.IsNotEmpty() Then
                        ' With a file number present, the file's participants are read. Otherwise
                        ' a default recipient is set and focused when SetDefaultEmpfaenger reports
                        ' success.
                        BeteiligteEinlesen()

                    Else
                        If SetDefaultEmpfaenger() Then
                            FokusSetzen(AbsenderEmpfaenger1)
                        End If
                    End If


                    ' Datum, Sachgebiet, Schlagwort, Rubrik:
                    ' **************************************

                    DatumControl1.Value = .Dokumentdatum


                    '******************************************** Bemerkung **********************************************************
                    If .Bemerkung.IsNotEmpty() Then
                        cmbBemerkung.Text = .Bemerkung
                        ' FokusSetzen is called in field order for each prefilled field: remark,
                        ' keyword, rubric and, when no file was loaded, the file number.
                        FokusSetzen(cmbBemerkung)
                    End If
                    ' The remark text as loaded is kept in Tag.
                    cmbBemerkung.Tag = cmbBemerkung.Text

                    ' Schlagwort:
                    ' ***********
                    If .Schlagwort.Trim.IsNotEmpty() Then
                        cmbSchlagwort.Text = .Schlagwort
                        FokusSetzen(cmbSchlagwort)
                    End If

                    ' Rubrik:
                    ' *******
                    If .Rubrik.Trim().IsNotEmpty() Then
                        Dim foundIdx As Integer
                        foundIdx = cmbRubrik.FindString(.Rubrik)
                        ' When the rubric is not found, FindString yields -1, which leaves the
                        ' combo without a selection.
                        cmbRubrik.SelectedIndex = foundIdx
                        FokusSetzen(cmbRubrik)
                    End If

                    ' The incoming/outgoing mode is set before the recipient type, which is
                    ' applied next.
                    SetEingnagAusgangModi(AbsenderEmpfaenger1, .EingangAusgangModus, .Quelle)

                    ' The recipient type is applied only when this development toggle is off.
                    If Not Tools.IstInEntwicklung("TFS197") Then AbsenderEmpfaenger1.SelectedEmpfaengerArt = .EmpfaengerArt

                    If SetCursorToAktenNrFeld Then
                        FokusSetzen(AktNummer)
                    End If

                End With

            Catch ex As Exception
                ' Errors are shown but not rethrown, so the dialog opens with whatever fields were
                ' set before the failure.
                Tools.ErrorMessage(ex)

            End Try

        End If

    End Sub


#End Region

#Region "Private Helper"
    ''' <summary>
    ''' Checks a basket value against a range through RABetween. AllowZero extends the range to 0,
    ''' and AllowDummy accepts -1.
    ''' </summary>
    Private Function IsEPostkorbValid(ByVal EPostkorbValue As Short, Optional ByVal AllowZero As Boolean = False, Optional ByVal AllowDummy As Boolean = True) As Boolean

        If AllowZero Then
            If AllowDummy Then
                Return RARuntime.Instance.RABetween(EPostkorbValue, -1, 250)
            Else
                Return RARuntime.Instance.RABetween(EPostkorbValue, 0, 250)
            End If
        Else
            If AllowDummy Then
                ' With the defaults, -1 passes through the explicit equality test whatever the
                ' range helper does. Other values are checked from 1 to 250.
                Return (EPostkorbValue = -1) _
            Or RARuntime.Instance.RABetween(EPostkorbValue, 1, 250)
            Else
                Return RARuntime.Instance.RABetween(EPostkorbValue, 1, 250)
            End If
        End If
    End Function

    ''' <summary>
    ''' Converts the document's incoming/outgoing mode into the sender/recipient control's combined
    ''' mode.
    ''' </summary>
    Private Sub SetEingnagAusgangModi(ByVal objAbsenderEmpfaenger As AbsenderEmpfaengerV2, eModus As EingangAusgangModi, ByVal Quelle As DMSDocumentFields.EnumQuelle)
        With objAbsenderEmpfaenger
            Select Case eModus
                Case EingangAusgangModi.Ausgang
                    .EingangAusgangModi = AbsenderEmpfaenger.EingangAusgangKombiModi.Ausgang
                Case EingangAusgangModi.Eingang
                    .EingangAusgangModi = AbsenderEmpfaenger.EingangAusgangKombiModi.Eingang
                Case EingangAusgangModi.Keine
                    .EingangAusgangModi = AbsenderEmpfaenger.EingangAusgangKombiModi.Keine
                Case EingangAusgangModi.Neutral
                    ' Neutral is shown the same way as Keine.
                    .EingangAusgangModi = AbsenderEmpfaenger.EingangAusgangKombiModi.Keine
                Case EingangAusgangModi.DefaultSetting
                    ' A default mode is resolved only while the control is still at its default
                    ' setting. A mode already chosen on the control is kept.
                    If .EingangAusgangModi = AbsenderEmpfaenger.EingangAusgangKombiModi.DefaultSetting Then
                        ' Abhängig von der Kopierquelle nun etwas vorbelegen!
                        Select Case Quelle
                            Case DMSDocumentFields.EnumQuelle.RAE_Post, DMSDocumentFields.EnumQuelle.Aktenabschnitt
                                .EingangAusgangModi = AbsenderEmpfaenger.EingangAusgangKombiModi.Ausgang
                            Case Else
                                ' For other sources, incoming, outgoing and none are combined as
                                ' flags, so all three remain available.
                                .EingangAusgangModi = AbsenderEmpfaenger.EingangAusgangKombiModi.Eingang _
                                Or AbsenderEmpfaenger.EingangAusgangKombiModi.Ausgang _
                                Or AbsenderEmpfaenger.EingangAusgangKombiModi.Keine
                        End Select
                    End If

            End Select

        End With
    End Sub

#End Region


    ''' <summary>
    ''' Releases the two brushes and sets them to Nothing when disposing with a components
    ''' container. The base Dispose runs in Finally in every case.
    ''' </summary>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                If foreColorBrush IsNot Nothing Then
                    foreColorBrush.Dispose()
                    foreColorBrush = Nothing
                End If

                If BackColorBrush IsNot Nothing Then
                    BackColorBrush.Dispose()
                    BackColorBrush = Nothing
                End If
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub
End Class
