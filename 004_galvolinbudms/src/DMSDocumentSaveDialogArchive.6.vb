' Drives the archive save dialog's interactive behaviour: the attachment grid with its optional
' select-all row, the comment box that feeds attachment remarks, the scan-format combo that blocks
' OCR formats when OCR is unavailable, the WebAkte recipient filter and the GoMandantApp panel.
' createColAttachmentEx builds the grid list and sets the three row indexes C_ATT_SELECT_ALL,
' C_ATT_MAINDOC_IDX and C_ATT_START_ATTACHMENT_IDX, which every grid handler later reads.
' Selection toggles flow from CellClick into the Selected flags, and from
' m_ColAttachments.ListChanged into the enabled state and text of cmbBemerkung. Text changes in
' cmbBemerkung are then written back into the remarks of rows that cannot be edited. OK-button
' state is recomputed from the EAkte flag and checkbox.
Imports System.ComponentModel
Imports galvolin.bu.dms.Data
Imports galvolin.bu.dms.ui
Imports galvolin.bu.dms.View
Imports talrevik.central.global.definitions
Imports talrevik.central.routines
Imports galvolin.common.ramain
Imports galvolin.ui

Partial Friend Class DMSDocumentSaveDialogArchive
    Inherits XPForm

    Private Sub SetDokumentenStatusWennEPostkorb()
        ' Acts only when RADat(667) has no "L" and the user combo is past its first entry. If the
        ' external fields' status was changed, status 2 is set only when that status is 0.
        ' Otherwise it is set only when the user has not touched cmbDokStatus.
        If Not RARuntime.Instance.RADat(667).Contains("L") AndAlso cmbBenutzer.SelectedIndex > 0 Then
            Dim setStatus As Boolean = False
            If m_DMSDocumentFields_Extern._DokumentBearbeitungStatus.DataChanged Then
                If m_DMSDocumentFields_Extern.BearbeitungStatus = 0 Then
                    setStatus = True
                End If
            Else
                setStatus = Not _cmbDokStatusChanged
            End If
            If setStatus Then
                cmbDokStatus.DokumentBearbeitungStatus = 2
            End If
        End If
    End Sub

    Private Sub chkSofortnachricht_CheckedChanged(sender As Object, e As EventArgs) Handles chkSofortnachricht.CheckedChanged
    End Sub

    Private Sub cmbDokStatus_DokumentBearbeitungStatusChanged(sender As Object, e As EventArgs) Handles cmbDokStatus.DokumentBearbeitungStatusChanged
        ' Read by SetDokumentenStatusWennEPostkorb, so that a status chosen by hand is not
        ' overwritten.
        _cmbDokStatusChanged = True
    End Sub

    Private Sub lblInfo_VisibleChanged(sender As Object, e As EventArgs) Handles lblInfo.VisibleChanged
        ' The status text of XpsAbschluss1 and lblInfo are shown alternately, never both.
        XpsAbschluss1.StatusTextVisible = Not lblInfo.Visible
    End Sub

#Region "RABox"
    Private ReadOnly Property _RABoxExportOption_ As Boolean
        Get
            Return False
        End Get
    End Property

    Private Sub tfs652CheckOkButton(ByVal bEAkteBtnOk As Boolean)
        ' The flag is kept so that ShouldSaveEAkte can combine it with the checkbox on later
        ' calls.
        m_bEAkteBtnOk = bEAkteBtnOk
        If (ShouldSaveRABox()) Then
            XpsAbschluss1.Button(XPSAbschluss.btnIds.btnOK).Enabled = True
            Return
        End If
        XpsAbschluss1.Button(XPSAbschluss.btnIds.btnOK).Enabled = ShouldSaveEAkte()
    End Sub

    Private Sub OnLoad_RABox()
        frameRABox.Visible = _RABoxExportOption_
    End Sub

    Private Function ShouldSaveEAkte() As Boolean
        ' OK needs both the flag passed to tfs652CheckOkButton and a checked EAkte box.
        Return m_bEAkteBtnOk And chkSaveEAkte.Checked
    End Function

    Private Function ShouldSaveRABox() As Boolean
        Return False
    End Function

    Private Sub SaveRABox()
    End Sub

#End Region

#Region "Atachments Grid"

    ''' <summary>
    ''' Re-derives the select-all row from the attachment rows. If there are no attachment rows, the
    ''' loop does not run and select-all ends up True.
    ''' </summary>
    Private Sub RefreshAttachments()
        If C_ATT_SELECT_ALL >= 0 Then

            Dim allSelected = True
            For i As Integer = C_ATT_START_ATTACHMENT_IDX To m_ColAttachments4Grid.Count - 1
                If Not m_ColAttachments4Grid(i).Selected Then
                    allSelected = False
                    Exit For
                End If
            Next
            m_ColAttachments4Grid(C_ATT_SELECT_ALL).Selected = allSelected


        End If
        grdAttachments.Refresh()

    End Sub

    Private Sub grdAttachments_CellClick(sender As Object, e As DataGridViewCellEventArgs) Handles grdAttachments.CellClick

        ' attrFile_grdAttachments_CellClick gets the click first, and a True result means it
        ' consumed it. Header clicks (row -1) are ignored.
        If Not attrFile_grdAttachments_CellClick(sender, e) AndAlso e.RowIndex >= 0 Then


            ' When a select-all row exists, CellBeginEdit cancels editing of the Selected column,
            ' so toggling happens here by hand.
            If Visible AndAlso C_ATT_SELECT_ALL >= 0 AndAlso e.ColumnIndex = clmSelected.Index AndAlso
               (Not grdAttachments.Rows(e.RowIndex).ReadOnly) Then

                m_ColAttachments4Grid(e.RowIndex).Selected = Not m_ColAttachments4Grid(e.RowIndex).Selected

                ' Example with select-all at 0, main document at 1 and attachments from 2: ticking
                ' row 0 sets rows 2 and up, but leaves the main document row unchanged. Clicking
                ' row 1 changes neither branch.
                If (e.RowIndex = C_ATT_SELECT_ALL) Then
                    For i As Integer = C_ATT_START_ATTACHMENT_IDX To m_ColAttachments4Grid.Count - 1
                        m_ColAttachments4Grid(i).Selected = m_ColAttachments4Grid(C_ATT_SELECT_ALL).Selected
                    Next
                ElseIf (e.RowIndex >= C_ATT_START_ATTACHMENT_IDX) Then

                    Dim allSelectedFilesSelected = True
                    For i As Integer = C_ATT_START_ATTACHMENT_IDX To m_ColAttachments4Grid.Count - 1
                        If Not m_ColAttachments4Grid(i).Selected Then
                            allSelectedFilesSelected = False
                            Exit For
                        End If
                    Next
                    ' Select-all is ticked only when every attachment row is ticked, and cleared
                    ' as soon as one is not.
                    m_ColAttachments4Grid(C_ATT_SELECT_ALL).Selected = allSelectedFilesSelected
                End If

                grdAttachments.InvalidateColumn(clmSelected.Index)
                grdAttachments.InvalidateRow(e.RowIndex)
                grdAttachments.Refresh()
            End If
        End If

    End Sub

    Private Sub grdAttachments_CellPainting(sender As Object, e As DataGridViewCellPaintingEventArgs) Handles grdAttachments.CellPainting
        If attrFile_grdAttachments_CellPaint(sender, e) Then
            Return
        End If

        ' Gray on control colour marks every cell that cannot be edited: all cells while the grid
        ' is disabled, and otherwise any cell outside the Selected column whose row does not allow
        ' editing its remark.
        If Not grdAttachments.Enabled OrElse
               ((Not (e.ColumnIndex = clmSelected.Index)) AndAlso
               (Not (allowEditBemerkungInGrid(e.RowIndex)))) Then

            e.CellStyle.BackColor = SystemColors.Control
            e.CellStyle.ForeColor = Color.Gray
        End If
        If (Not grdAttachments.Focused) Then
            ' When the grid lacks focus, the selection colours equal the normal colours, so the
            ' selected row does not stand out.
            e.CellStyle.SelectionBackColor = e.CellStyle.BackColor
            e.CellStyle.SelectionForeColor = e.CellStyle.ForeColor
        End If
        e.Paint(e.CellBounds, DataGridViewPaintParts.All)
        If ((Not grdAttachments.CurrentCell Is Nothing) AndAlso grdAttachments.Focused AndAlso
            (e.State.Contains(DataGridViewElementStates.Selected)) AndAlso (grdAttachments.CurrentCell.ColumnIndex = e.ColumnIndex)) Then
            ' The focus rectangle is drawn by hand only on the focused grid's selected cell in the
            ' current column. Handled = True then stops the default painting from drawing over
            ' this.
            ControlPaint.DrawFocusRectangle(e.Graphics, e.CellBounds)
        End If
        e.Handled = True
    End Sub

    Private Sub grdAttachments_EnterLeave(sender As Object, e As EventArgs) Handles grdAttachments.Enter, grdAttachments.Leave
        ' Repaints on focus change because CellPainting chooses its colours by grid focus.
        grdAttachments.Invalidate()
    End Sub

    Private Sub grdAttachments_CellBeginEdit(sender As Object, e As DataGridViewCellCancelEventArgs) Handles grdAttachments.CellBeginEdit
        If (Not (e.ColumnIndex = clmSelected.Index)) Then
            e.Cancel = Not (allowEditBemerkungInGrid(e.RowIndex))
        Else
            ' Outside the Selected column, editing follows allowEditBemerkungInGrid. The Selected
            ' column is edited directly only when the grid has no select-all row.
            e.Cancel = (C_ATT_SELECT_ALL >= 0)
        End If
    End Sub


    Private Sub grdAttachments_CurrentCellDirtyStateChanged(sender As Object, e As EventArgs) Handles grdAttachments.CurrentCellDirtyStateChanged
        If grdAttachments.IsCurrentCellDirty Then
            ' Commits checkbox edits at once, so the bound Selected value and ListChanged update
            ' on the click rather than when the cell is left.
            grdAttachments.CommitEdit(DataGridViewDataErrorContexts.Commit)
        End If
    End Sub

    ''' <summary>
    ''' The main document row and the select-all row never allow editing their remark. With no
    ''' select-all row the index is -1, so only row 0 is excluded. Every other row becomes read-only
    ''' while chkBetreffEmail is checked.
    ''' </summary>
    Private Function allowEditBemerkungInGrid(rowIndex As Integer) As Boolean
        If (rowIndex = C_ATT_MAINDOC_IDX OrElse rowIndex = C_ATT_SELECT_ALL) Then
            Return False
        Else
            Return Not chkBetreffEmail.Checked
        End If
    End Function

#End Region

#Region "EAkte"
    Private Sub chkEMailDelete_CheckedChanged(sender As Object, e As EventArgs) Handles chkEMailDelete.CheckedChanged
        _saveDlgLogic.DeleteDocumentIsChecked = chkEMailDelete.Checked
    End Sub

    ''' <summary>
    ''' Also handles chkSaveRABox. BeginInvoke defers the work until the current event has finished,
    ''' and it needs a window handle, hence the IsHandleCreated checks.
    ''' </summary>
    Private Sub chkSaveEAkte_CheckedChanged(sender As Object, e As EventArgs) Handles chkSaveEAkte.CheckedChanged, chkSaveRABox.CheckedChanged
        If chkSaveEAkte.Checked Then
            If IsHandleCreated Then BeginInvoke(New Action(AddressOf SetControlStatusSofortnachricht))
        Else
            chkSofortnachricht.Enabled = False
        End If
        If IsHandleCreated Then
            BeginInvoke(
                Sub()
                    CheckOKButton()
                End Sub
            )
        End If

    End Sub

#End Region

#Region "WebAkte"

    ''' <summary>True while SendenAnWebAkteChecked runs (re-entry guard).</summary>
    Private lv As Boolean

    ''' <summary>
    ''' Returns False only for a nested call made while a call is already running; otherwise it
    ''' returns True. Without the WebAkte licence it unchecks chkWebAkte and shows the advert
    ''' message.
    ''' </summary>
    Private Function SendenAnWebAkteChecked() As Boolean
        Dim isWebAkteLicense As Boolean = True
        Dim showWerbeSpot As Boolean = False
        Try
            If lv Then Return False
            lv = True
            If (Not DMSLicenses.WebAkte) Then
                isWebAkteLicense = False
                showWerbeSpot = True
            End If
            If (Not isWebAkteLicense) AndAlso chkWebAkte.Checked Then chkWebAkte.Checked = False
            If showWerbeSpot Then WebAkteWerbespot()
            Return True
        Finally
            ' Reset in Finally so that an exception in the message display cannot leave the guard
            ' stuck on.
            lv = False
        End Try
    End Function

    Private Sub WebAkteWerbespot()
        ShowInfoMessage(My.Resources.WebAkteWerbespot, "WebAkte")
    End Sub

#End Region

    Private Function GetDisplayvalueBemerkungHauptnachricht() As String
        ' For example, a comment of "Angebot" gives "Email-Text (Angebot)".
        Return String.Format("Email-Text ({0})", cmbBemerkung.Text)
    End Function

    Private Function createColAttachmentEx(dmsDoc As DMSDocument) As BindingList(Of DMSDocument.Attachment)
        Dim colAttachments As BindingList(Of DMSDocument.Attachment) = Nothing
        ' A null document leaves the grid list as Nothing and uses the layout without a select-all
        ' row: main document at 0, attachments from 1.
        If dmsDoc Is Nothing Then
            m_ColAttachments4Grid = colAttachments
            C_ATT_SELECT_ALL = -1
            C_ATT_MAINDOC_IDX = 0
            C_ATT_START_ATTACHMENT_IDX = 1
        Else
            dmsDoc.attachmentAutoCorrection(False)
            ' A main-document row is added only when attachments exist. If there are none,
            ' colAttachments stays Nothing and the loop below does not run.
            If dmsDoc.Attachments.Count > 0 Then
                colAttachments = New BindingList(Of DMSDocument.Attachment)()
                Dim mainDoc As New DMSDocument.Attachment()
                mainDoc.Bemerkung = GetDisplayvalueBemerkungHauptnachricht()
                mainDoc.FileName = dmsDoc.Dateiname
                mainDoc.Selected = True
                mainDoc.DMSDocFields = dmsDoc
                loadEingangsStempel(dmsDoc)
                colAttachments.Add(mainDoc)
            End If
            For Each att As DMSDocument.Attachment In dmsDoc.Attachments
                colAttachments.Add(att)
                ' Attachments without fields get new ones seeded from the file name and remark, so
                ' loadEingangsStempel always receives an object.
                If att.DMSDocFields Is Nothing Then
                    att.DMSDocFields = New DMSDocumentFields()
                    With att.DMSDocFields
                        .Dateiname = att.FileName
                        .DateinameOrg = att.FileName
                        .Bemerkung = att.Bemerkung
                    End With
                End If
                loadEingangsStempel(att.DMSDocFields)
            Next
            ' Main document plus at least one attachment always gives more than one entry, so a
            ' select-all row is added exactly when attachments exist. Example: with 2 attachments,
            ' colAttachments holds 3 entries, the grid holds 4, and the indexes become 0/1/2.
            If colAttachments IsNot Nothing AndAlso colAttachments.Count > 1 Then
                m_ColAttachments4Grid = New BindingList(Of DMSDocument.Attachment)()
                Dim selectAllRow As New DMSDocument.Attachment()
                selectAllRow.Bemerkung = "Anhänge speichern"
                m_ColAttachments4Grid.Add(selectAllRow)
                For Each gridAtt As DMSDocument.Attachment In colAttachments
                    m_ColAttachments4Grid.Add(gridAtt)
                Next
                C_ATT_SELECT_ALL = 0
                C_ATT_MAINDOC_IDX = 1
                C_ATT_START_ATTACHMENT_IDX = 2
            Else
                m_ColAttachments4Grid = colAttachments
                C_ATT_SELECT_ALL = -1
                C_ATT_MAINDOC_IDX = 0
                C_ATT_START_ATTACHMENT_IDX = 1
            End If
        End If
        Return colAttachments
    End Function

    Private Sub AbsenderEmpfaenger1_BeforeAddItem(sender As Object, e As AbsenderEmpfaenger.BeforeAddItemEventArgs) Handles AbsenderEmpfaenger1.BeforeAddItem
        ' For WebAkte messages, only addresses present in _WebAdressen may be added. Anything not
        ' cancelled is passed on through this form's own BeforeAddItem event, where subscribers
        ' can still cancel.
        If IsWebAkteNachricht AndAlso Not _WebAdressen.ContainsKey(e.Adresse) Then
            e.Cancel = True
        End If
        If Not e.Cancel Then
            RaiseEvent BeforeAddItem(Me, e)
        End If
    End Sub

    Private Sub tmrTipOfTheDay_Tick(sender As Object, e As EventArgs) Handles tmrTipOfTheDay.Tick
        ' Disabled before showing the tip, so the timer fires only once.
        tmrTipOfTheDay.Enabled = False
        Tools.ShowSaveDlgTipOfTheDay()
    End Sub

    Private Sub EaTreeCombo1_CountChanged(sender As Object, e As EventArgs) Handles EaTreeCombo1.CountChanged
        ' The combo is usable only when there is more than one entry to choose from.
        EaTreeCombo1.Enabled = EaTreeCombo1.Count > 1
    End Sub

    Private Sub cmbScanSaveFormat_DrawItem(sender As Object, e As DrawItemEventArgs) Handles cmbScanSaveFormat.DrawItem
        Try
            Dim combo As XPComboSimple = TryCast(sender, XPComboSimple)
            If combo IsNot Nothing AndAlso e.Index >= 0 Then
                Dim item As Object = combo.Items(e.Index)
                If item IsNot Nothing Then
                    Dim itemText As String = item.ToString()
                    Dim textBrush As Brush
                    Dim isSelectable As Boolean = False
                    ' Each item's text must be an enum name. Enum.Parse throws otherwise, and the
                    ' Catch reports the error.
                    Dim saveFormat As DMSDocumentSaveDialog.ScanSaveFormat = CType([Enum].Parse(GetType(DMSDocumentSaveDialog.ScanSaveFormat), cmbScanSaveFormat.Items(e.Index).ToString()), DMSDocumentSaveDialog.ScanSaveFormat)
                    ' Without OCR, the two OCR PDF formats are drawn grayed.
                    ' SelectionChangeCommitted rejects them when they are chosen.
                    If _OCRAvailable Then
                        isSelectable = True
                    Else
                        Select Case saveFormat
                            Case DMSDocumentSaveDialog.ScanSaveFormat.PdfOcr, DMSDocumentSaveDialog.ScanSaveFormat.PdfAOcr
                                isSelectable = False
                            Case Else
                                isSelectable = True
                        End Select
                    End If
                    If isSelectable Then
                        ' The brushes are cached across DrawItem calls and replaced, with the old
                        ' one disposed, only when the colour changes.
                        If foreColorBrush Is Nothing Then
                            foreColorBrush = New SolidBrush(e.ForeColor)
                        ElseIf Not foreColorBrush.Color.Equals(e.ForeColor) Then
                            foreColorBrush.Dispose()
                            foreColorBrush = New SolidBrush(e.ForeColor)
                        End If
                        If (e.State And DrawItemState.Selected) = DrawItemState.Selected Then
                            textBrush = SystemBrushes.HighlightText
                        Else
                            textBrush = foreColorBrush
                        End If
                        e.DrawBackground()
                    Else
                        textBrush = SystemBrushes.GrayText
                        If BackColorBrush Is Nothing Then
                            BackColorBrush = New SolidBrush(combo.BackColor)
                        ElseIf Not BackColorBrush.Color.Equals(combo.BackColor) Then
                            BackColorBrush.Dispose()
                            BackColorBrush = New SolidBrush(combo.BackColor)
                        End If
                        e.Graphics.FillRectangle(BackColorBrush, e.Bounds)
                    End If
                    e.Graphics.MeasureString(itemText, cmbDokStatus.Font)
                    e.Graphics.DrawString(itemText, cmbDokStatus.Font, textBrush, e.Bounds)
                    e.DrawFocusRectangle()
                    item = Nothing
                End If
            End If
        Catch ex As Exception
            Tools.ErrorMessage(ex, True)
        End Try
    End Sub

    Private ReadOnly Property IsWebAkteNachricht As Boolean
        Get
            ' A message counts as WebAkte when the internal fields' source is WebAkteText.
            Return m_DMSDocumentFields_Intern.Quelle.Equals(DMSDocumentFields.EnumQuelle.WebAkteText)
        End Get
    End Property

    Private Sub KurzbriefNotiz1_EmpfaengerAdded(sender As Object, e As KurzbriefNotiz.AdresseTextEventArgs) Handles KurzbriefNotiz1.EmpfaengerAdded
        ' Duplicate address numbers keep the first text reported.
        If Not _WebAdressen.ContainsKey(e.Adresse) Then
            _WebAdressen.Add(e.Adresse, e.Text)
        End If
    End Sub

    Private Sub InitNotiz(akte As String)
        ' Cleared first, so that only the recipients reported during InitWebAktenEmpfaenger
        ' through EmpfaengerAdded are collected.
        _WebAdressen.Clear()
        KurzbriefNotiz1.Akte = akte
        KurzbriefNotiz1.InitWebAktenEmpfaenger(False)
        AbsenderEmpfaenger1.Akte = AktNummer.Aktennummer
        ' AddItem runs while _WebAdressen still holds the keys that BeforeAddItem checks for
        ' WebAkte messages. Negative keys are skipped.
        For Each webAdresse As KeyValuePair(Of Integer, String) In _WebAdressen
            If webAdresse.Key >= 0 Then
                AbsenderEmpfaenger1.AddItem(webAdresse.Value, webAdresse.Key)
            End If
        Next
        ' If nothing is selected yet and the list has more than one entry, entry 1 is chosen.
        If String.IsNullOrEmpty(AbsenderEmpfaenger1.Text) AndAlso AbsenderEmpfaenger1.ListCount > 1 Then
            AbsenderEmpfaenger1.ListIndex = 1
        End If
        _WebAdressen.Clear()
    End Sub

    Private Sub cmbScanSaveFormat_SelectionChangeCommitted(sender As Object, e As EventArgs) Handles cmbScanSaveFormat.SelectionChangeCommitted
        Dim isSelectable As Boolean = False
        Dim saveFormat As DMSDocumentSaveDialog.ScanSaveFormat = CType([Enum].Parse(GetType(DMSDocumentSaveDialog.ScanSaveFormat), cmbScanSaveFormat.SelectedItem.ToString()), DMSDocumentSaveDialog.ScanSaveFormat)
        If _OCRAvailable Then
            isSelectable = True
        Else
            Select Case saveFormat
                Case DMSDocumentSaveDialog.ScanSaveFormat.PdfOcr, DMSDocumentSaveDialog.ScanSaveFormat.PdfAOcr
                    isSelectable = False
                Case Else
                    isSelectable = True
            End Select
        End If
        If isSelectable Then
            ScanSaveFormat = saveFormat
            _LastCommittedSaveFormat = saveFormat
        Else
            ' Reverts to the last accepted format. The enum's integer value is used as the item
            ' index, so the items must be listed in enum order.
            cmbScanSaveFormat.SelectedIndex = CInt(_LastCommittedSaveFormat)
        End If
    End Sub

    Private Sub DMSDocumentSaveDialogArchive_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        ' Alt+W toggles WebAkte, but only while its checkbox is visible and its panel is enabled.
        If chkWebAkte.Visible AndAlso pnlWebAkte.Enabled AndAlso e.Alt AndAlso e.KeyCode = Keys.W Then
            chkWebAkte.Checked = Not chkWebAkte.Checked
        End If
    End Sub

    Private Sub reLayOutWithoutDKS()
        ' The gap between rows is measured before anything moves. Example: DKS control at Top 10
        ' with Height 20 and the sender control at Top 35 give a gap of 5, so pnlAkte shrinks by
        ' 25.
        Dim gap As Integer = AbsenderEmpfaenger1.Top - CtrlDKSVonAn1.Top - CtrlDKSVonAn1.Height
        Dim labelTop As Integer = lblDKSVonAn.Top
        Dim controlTop As Integer = CtrlDKSVonAn1.Top
        lblDKSVonAn.Visible = False
        CtrlDKSVonAn1.Visible = False
        Dim nextLabelTop As Integer = lblAbsenderEmpf.Top
        Dim nextControlTop As Integer = AbsenderEmpfaenger1.Top
        ' Each following row moves up into the position of the row above it. The old positions are
        ' saved first so that they can be passed on.
        lblAbsenderEmpf.Top = labelTop
        AbsenderEmpfaenger1.Top = controlTop
        labelTop = nextLabelTop
        controlTop = nextControlTop
        nextLabelTop = lblBemerkung.Top
        nextControlTop = cmbBemerkung.Top
        lblBemerkung.Top = labelTop
        cmbBemerkung.Top = controlTop
        ' Keeps the mail-subject panel 2 pixels above the comment box it belongs to.
        pnlUseMailSubject.Top = cmbBemerkung.Top - 2
        pnlAkte.Height = pnlAkte.Height - CtrlDKSVonAn1.Height - gap
        lblDKSVersandWeg.Visible = False
        CmbDKSWeg1.Visible = False
        ' The same gap is reused to shrink pnlRubrik by the hidden dispatch-route row.
        pnlRubrik.Height = pnlRubrik.Height - CmbDKSWeg1.Height - gap
    End Sub

    Private Sub chkUseEMailSubject_Click(sender As Object, e As EventArgs) Handles chkUseEMailSubject.Click
        If _saveDlgLogic.MetaDatenDialogOption IsNot Nothing Then
            With _saveDlgLogic.MetaDatenDialogOption
                .UseEmailSubjectChecked = chkUseEMailSubject.Checked
                ' When the mail subject is used, the comment is cleared and locked. Unchecking
                ' only unlocks it, without restoring any text.
                If .UseEmailSubjectChecked Then
                    cmbBemerkung.Text = String.Empty
                    cmbBemerkung.Enabled = False
                Else
                    cmbBemerkung.Enabled = True
                End If
            End With
        End If
    End Sub

    Private ReadOnly Property ShouldShowGoMandantApp As Boolean
        Get
            ' Shown only when the HideSend2GoMandantApp flag bit is clear and
            ' Tools.IstInEntwicklung also returns True.
            Return (DialogFlags And DMSDocumentSaveDialog.DMSDocumentSaveDialogFlags.HideSend2GoMandantApp) <> DMSDocumentSaveDialog.DMSDocumentSaveDialogFlags.HideSend2GoMandantApp AndAlso Tools.IstInEntwicklung("T10178#")
        End Get
    End Property

    Private Sub OnLoad_Send2GoMandantApp()
        Dim showApp As Boolean = ShouldShowGoMandantApp
        chkSendAnGoMandantApp.Checked = showApp
        pnlGoMandantApp.Visible = showApp
        ' The checkbox state set above is overwritten here by the result for the currently
        ' selected address.
        checkSend2GoMandantAppVisibility()
    End Sub

    Private Sub saveGoMandantApp()
        If pnlGoMandantApp.Visible AndAlso chkSendAnGoMandantApp.Checked Then
            ' Sends only when the panel is visible and checked. The visibility check depends on
            ' checkSend2GoMandantAppVisibility having run for the current address.
            ExternCalls.send2GoMandantApp(m_DMSDocumentFields_Intern.Aktennummer, SavedDocuments)
        End If
    End Sub

    Private Sub checkSend2GoMandantAppVisibility()
        Dim showApp As Boolean = ShouldShowGoMandantApp
        Dim isMandantWithApp As Boolean = False
        ' The selected entry's value is used as an address number, and that address is loaded. It
        ' qualifies when Sel is "M" and bit 1024 of Zustellung is set.
        If showApp AndAlso AbsenderEmpfaenger1.ListIndex >= 0 Then
            Dim adressNr As Integer = AbsenderEmpfaenger1(AbsenderEmpfaenger1.ListIndex)
            Dim adresse As New galvolin.stm.Adresse()
            Call New galvolin.stm.AdressenClass().GetAdresse(adressNr.ToString(), adresse, "", "", True, False)
            isMandantWithApp = adresse.Sel.Equals("M") AndAlso (CInt(adresse.Zustellung) And 1024) = 1024
        End If
        chkSendAnGoMandantApp.Checked = isMandantWithApp
        ' The panel stays hidden whenever the feature itself is off, whatever the address.
        pnlGoMandantApp.Visible = If(Not showApp, False, isMandantWithApp)
    End Sub

    Private Sub AbsenderEmpfaenger1_ClickAbsenderEmpfaenger(sender As Object, e As EventArgs) Handles AbsenderEmpfaenger1.ClickAbsenderEmpfaenger
        checkSend2GoMandantAppVisibility()
    End Sub

    Private Sub chkBetreffEmail_CheckedChanged(sender As Object, e As EventArgs) Handles chkBetreffEmail.CheckedChanged
        If chkBetreffEmail.Visible Then
            If chkBetreffEmail.Checked Then
                If String.IsNullOrEmpty(cmbBemerkung.Text) Then
                    ' Tag holds the text restored into an empty comment box.
                    cmbBemerkung.Text = CStr(cmbBemerkung.Tag)
                    cmbBemerkung.Enabled = True
                End If
                SetAttachmentsText()
            Else
                ' Unchecking clears and locks the comment only when the first entry of
                ' m_ColAttachments is not selected.
                If Not m_ColAttachments(0).Selected Then
                    cmbBemerkung.Text = String.Empty
                    cmbBemerkung.Enabled = False
                End If
                SetAttachmentsText()
            End If
        End If
        grdAttachments.Invalidate()
    End Sub

    Private Sub m_ColAttachments_ListChanged(sender As Object, e As ListChangedEventArgs) Handles m_ColAttachments.ListChanged
        ' Reacts only to changes of the Selected property. Other list changes are ignored here.
        If e.ListChangedType = ListChangedType.ItemChanged AndAlso e.PropertyDescriptor.Name = "Selected" Then
            If e.NewIndex = 0 And chkBetreffEmail.Visible Then
                If m_ColAttachments(e.NewIndex).Selected Then
                    If String.IsNullOrEmpty(cmbBemerkung.Text) Then
                        cmbBemerkung.Text = CStr(cmbBemerkung.Tag)
                        cmbBemerkung.Enabled = True
                    End If
                ElseIf Not chkBetreffEmail.Checked Then
                    cmbBemerkung.Text = String.Empty
                    cmbBemerkung.Enabled = False
                ElseIf String.IsNullOrEmpty(cmbBemerkung.Text) Then
                    cmbBemerkung.Text = CStr(cmbBemerkung.Tag)
                    cmbBemerkung.Enabled = True
                End If
                SetAttachmentsText()
            End If
            grdAttachments.Invalidate()
        End If
    End Sub

    Private Sub cmbBemerkung_TextChanged(sender As Object, e As EventArgs) Handles cmbBemerkung.TextChanged
        If IsWebAkteNachricht Then
            ' Shows the characters left out of 120. Example: a 30-character comment gives "(90
            ' Zeichen)".
            lblBemerkung.Text = String.Format("{0} ({1} Zeichen):", _sBetreffLable, 120 - cmbBemerkung.Text.Length)
        End If
        If Not m_ColAttachments.IsNullOrEmpty() Then
            m_ColAttachments(0).Bemerkung = GetDisplayvalueBemerkungHauptnachricht()
            If chkBetreffEmail.Checked Then
                For i As Integer = C_ATT_START_ATTACHMENT_IDX To m_ColAttachments4Grid.Count - 1
                    ' While chkBetreffEmail is checked, no attachment row is editable, so every
                    ' attachment remark is rebuilt from the new comment.
                    If Not allowEditBemerkungInGrid(i) Then
                        m_ColAttachments4Grid(i).Bemerkung = String.Format("{1} ({2}. Datei: {0})", m_ColAttachments4Grid(i).OriginalValue, cmbBemerkung.Text, i)
                    End If
                Next
            End If
            grdAttachments.Invalidate()
        End If
    End Sub

    Private Sub SetAttachmentsText()
        ' Read-only rows save their own remark once in OriginalValue and show a composed text.
        ' Example: comment "Rechnung", OriginalValue "Anlage.pdf", row 2 gives "Rechnung (2.
        ' Datei: Anlage.pdf)". The number is the grid row index.
        For i As Integer = C_ATT_START_ATTACHMENT_IDX To m_ColAttachments4Grid.Count - 1
            If Not (allowEditBemerkungInGrid(i)) Then
                If (m_ColAttachments4Grid(i).OriginalValue Is Nothing) Then
                    m_ColAttachments4Grid(i).OriginalValue = m_ColAttachments4Grid(i).Bemerkung
                End If
                m_ColAttachments4Grid(i).Bemerkung = String.Format("{1} ({2}. Datei: {0})", m_ColAttachments4Grid(i).OriginalValue, cmbBemerkung.Text, i)
            Else
                ' Once a row is editable again, its saved remark is restored and OriginalValue
                ' cleared, so the next switch saves afresh.
                If (Not m_ColAttachments4Grid(i).OriginalValue Is Nothing) Then
                    m_ColAttachments4Grid(i).Bemerkung = m_ColAttachments4Grid(i).OriginalValue
                    m_ColAttachments4Grid(i).OriginalValue = Nothing
                End If
            End If


        Next
        grdAttachments.Invalidate()
    End Sub

    Private Sub DMSDocumentSaveDialogArchive_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        ' Raises the dialog and takes focus once it is first displayed.
        BringToFront()
        Focus()
    End Sub
End Class
