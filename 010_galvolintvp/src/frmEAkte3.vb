' Lets the user pick a case-file number, lists that file's active DMS documents in a grid, filters
' and sorts them, and returns the chosen ones as clsEGVPDocument entries with a local file path.
' Load lays out the borderless form, passes the preset Aktennummer to AktennrControl1 and
' validates it. A successful selection queries the documents and hands them to
' FillGridWithDocuments, which also fills the filter combos. OK or a row double-click runs
' SetSelectedDocument, which maps each selected row back to its DMSDocumentFields by file name,
' fetches a file copy and sets DialogResult. The sort column and direction are read from a
' per-user INI on load and written back on closing.
Imports System.ComponentModel
Imports System.Drawing.Printing
Imports galvolin.bu.dms.Data
Imports galvolin.bu.dms
Imports galvolin.stm.ui
Imports galvolin.ui
Imports galvolin.common.contracts
Imports galvolin.common.ramain
Imports galvolin.stm.clsAktenroutinen

Friend Class frmEAkte3
	''' <summary>
	''' Document list last shown in the grid; GetDMSDocument and SetSelectedDocument resolve grid
	''' rows against it, so it must be set by FillGridWithDocuments before either runs.
	''' </summary>
	Private mDocuments As DMSDocumentList
	Private mFile As String
    ''' <summary>
    ''' Record number compared against each document's RecordID while filling; the selection handler
    ''' resets it to 0 before each query.
    ''' </summary>
    Private mDocumentNr As Int32
	Private mEAkteDocumentFields As DMSDocumentFields
	Private mSort() As Byte
	''' <summary>
	''' Mouse offset inside the title bar captured at the start of a drag; Title_MouseMove moves the
	''' form by the difference from it.
	''' </summary>
	Private iXstart As Integer
	Private iYstart As Integer
    ''' <summary>
    ''' True while a left-button drag of the title bar is in progress.
    ''' </summary>
    Private bSchieb As Boolean = False

    Private _Aktennummer As String = String.Empty
    ''' <summary>
    ''' Output list of the dialog; SetSelectedDocument appends to it and does not clear it, so
    ''' entries from earlier calls stay in it.
    ''' </summary>
    Private _SelectedDocuments As New List(Of clsEGVPDocument)
    Private mbShowCheckerPDF As Boolean = False
    Private iChoiceSortOrder As ListSortDirection = ListSortDirection.Descending
    ''' <summary>
    ''' -1 means no sort column chosen yet; Load replaces it with the stored index, so the first
    ''' header click normally toggles rather than starts fresh.
    ''' </summary>
    Private iChoiceSortIndex As Integer = -1
	''' <summary>
	''' Re-entry guard for the selection handler, so a second selection event raised while documents
	''' are loading is ignored.
	''' </summary>
	Private IsWorking As Boolean = False

#Region "Properties"

    Public WriteOnly Property DocumentNr() As Int32
        Set(value As Int32)
            mDocumentNr = value
        End Set
    End Property

    Public ReadOnly Property FileName() As String
        Get
            Return mFile
        End Get
    End Property

    Public ReadOnly Property DocumentFields() As DMSDocumentFields
        Get
            Return mEAkteDocumentFields
        End Get
    End Property

    Public Property Aktennummer() As String
        Get
            Return _Aktennummer
        End Get
        Set(value As String)
            _Aktennummer = value
        End Set
    End Property

    Public Property SelectedDocuments() As List(Of clsEGVPDocument)
        Get
            Return _SelectedDocuments
        End Get
        Set(value As List(Of clsEGVPDocument))
            _SelectedDocuments = value
        End Set
    End Property

    Public Property ShowCheckboxPDF() As Boolean
        Get
            Return mbShowCheckerPDF
        End Get
        Set(value As Boolean)
            mbShowCheckerPDF = value
        End Set
    End Property

#End Region

    ''' <summary>
    ''' Runs when AktennrControl1 reports a selection: on a valid number it queries the file's
    ''' active documents, fills the grid and reapplies the remembered sort; otherwise it may return
    ''' focus to the control.
    ''' </summary>
    Private Sub AktennrControl1_AuswahlErfolgt() Handles AktennrControl1.AuswahlErfolgt
        Dim bTrue As Boolean = True
		Dim documents As New DMSDocumentList
		Dim oAkte As galvolin.bu.dms.Data.Aktennummer

        If IsWorking = True Then
            Return
        End If

		IsWorking = True
		Try
			Select Case AktennrControl1.IsOk
				' Matches only when IsOk is True, because the Select compares against a True
				' variable.
				Case bTrue
					lblKurzbez.Text = AktennrControl1.Akte.sAktenkurzinfo

					System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

					oAkte = New galvolin.bu.dms.Data.Aktennummer(AktennrControl1.Aktennummer)
					' Passing Nothing as the string array leaves the query without that extra
					' restriction beyond active mode and the case file.
					documents.QueryDocuments(DMSModes.Active, oAkte, CType(Nothing, String()))

                    mDocumentNr = 0

                    If documents.Count = 0 Then
                        MsgBox("Keine Dokumente zur Akte " & AktennrControl1.Aktennummer & " gefunden.", MsgBoxStyle.Information, "Dokumente aus E-Akte")
                    Else
                        FillGridWithDocuments(documents)

                        ' FillGridWithDocuments clears and refills the rows, so the chosen column
                        ' and direction must be applied again here.
                        If iChoiceSortIndex <> -1 Then
                            RAGridII1.Sort(RAGridII1.Columns(iChoiceSortIndex), iChoiceSortOrder)
                        End If
                    End If

					System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
				Case Else
                    ' Focus goes back to the number control only when the number fails
                    ' IsAktenNummerOKforXP and something was typed, so an empty field does not
                    ' trap the user.
                    If IsAktenNummerOKforXP(AktennrControl1) = False Then
                        If Len(AktennrControl1.Aktennummer) > 0 Then
                            AktennrControl1.Focus()
                        End If
                    End If
			End Select
		Catch ex As Exception
			MsgBox("Fehler: " & ex.Message & "Zeile: " & Err.Number)
		Finally
			' Cleared in Finally so an exception during the query still allows the next selection
			' to load.
			IsWorking = False
			documents = Nothing
			oAkte = Nothing
			System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
		End Try
    End Sub

    ''' <summary>
    ''' Maps keys through RA_Keys with Shift added to the key code: result 1 takes the OK path, 2
    ''' the cancel path, anything else is ignored.
    ''' </summary>
    Private Sub frmEAkte3_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        Dim oKey As New RAclsRAKeys

        Select Case oKey.RA_Keys(True, New KeyEventArgs(eventArgs.KeyCode Or Keys.Shift))
            Case 1
                XpsAbschluss1_ButtonOKClick(eventSender, eventArgs)
            Case 2
                XpsAbschluss1_ButtonAbbruchClick(eventSender, eventArgs)
            Case Else
        End Select
    End Sub

    ''' <summary>
    ''' Sets up the borderless layout, help, the remembered sort and the column layout for whichever
    ''' DMS fields (keyword, rubric, subfolder) the settings turn on.
    ''' </summary>
    Private Sub frmEAkte3_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        Dim sEAkteSort As String

        ' Giving the buttons a DialogResult closes a modally shown form when they are clicked,
        ' beside their own click handlers.
        XPSAbschluss1.Button(XPSAbschluss.btnIds.idOK).DialogResult = System.Windows.Forms.DialogResult.OK
        XPSAbschluss1.Button(XPSAbschluss.btnIds.btnAbbruch).DialogResult = System.Windows.Forms.DialogResult.Cancel
        panLine.Size = New System.Drawing.Size(Width - 2, 32)
        panLine.BackColor = System.Drawing.Color.DimGray
        panTitle.Size = New System.Drawing.Size(panLine.Width, 32)
        picTitle.Location = New System.Drawing.Point(5, 1)
        lblTitle.Text = "E-Akte"
        ' Centres the title horizontally; for a 600-pixel form and a 100-pixel label the label
        ' starts at x = 300 - 50 = 250.
        lblTitle.Location = New System.Drawing.Point(CInt(Width / 2) - CInt(lblTitle.Width / 2), 7)
        picCancel.Location = New System.Drawing.Point(Width - picCancel.Width, 0)
        XPSAbschluss1.Location = New System.Drawing.Point(1, Height - XPSAbschluss1.Height - 1)
        XPSAbschluss1.Size = New System.Drawing.Size(Width - 2, XPSAbschluss1.Height)
        RARuntime.Instance.RACenterForm(Me, True)
        Tag = False

        HelpProvider1.HelpNamespace = IO.Path.Combine(RARuntime.Instance.RAPlatz.sHelpPath, "e-akte.chm")
        HelpProvider1.SetHelpNavigator(Me, HelpNavigator.TopicId)

        chkPDF.Visible = mbShowCheckerPDF

        'auch als public-Funktion  ist das Füllen des Grids möglich
        AktennrControl1.Aktennummer = Aktennummer
        ' Validating here lets a number set through Aktennummer before showing fill the grid
        ' without user input.
        AktennrControl1.Validate()

        For Each col As DataGridViewColumn In RAGridII1.Columns
            ' Programmatic mode stops the grid's automatic header sorting, so every header click
            ' goes through RAGridII1_ColumnHeaderMouseClick and SortCompare.
            col.SortMode = DataGridViewColumnSortMode.Programmatic
        Next

        ' The stored value has the form "index,order" with a single-digit index; for "2,0" the
        ' index is 2 and the order 0 means ascending, and the default "1,1" gives column 1
        ' descending.
        SortierungGemerkt(False, sEAkteSort)
        iChoiceSortIndex = Val(sEAkteSort.Substring(0, 1))
        Dim iSortOrder As Integer = Val(sEAkteSort.Substring(2, 1))

        ' A stored index beyond the current column count, for example after a field was switched
        ' off, falls back to the first column.
        If iChoiceSortIndex >= RAGridII1.Columns.Count Then
            iChoiceSortIndex = 0
        End If

        ' 1 matches CInt(ListSortDirection.Descending) and 0 Ascending, the same numbers
        ' FormClosing writes.
        If iSortOrder = 1 Then
            iChoiceSortOrder = ListSortDirection.Descending
            RAGridII1.Columns(iChoiceSortIndex).HeaderCell.SortGlyphDirection = SortOrder.Descending
        Else
            iChoiceSortOrder = ListSortDirection.Ascending
            RAGridII1.Columns(iChoiceSortIndex).HeaderCell.SortGlyphDirection = SortOrder.Ascending
        End If

        RAGridII1.Sort(RAGridII1.Columns(iChoiceSortIndex), iChoiceSortOrder)

        RAGridII1.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.None
        RAGridII1.AutoSizeRowsMode = DataGridViewAutoSizeRowsMode.None

        RAGridII1.Columns(0).Width = 250
        RAGridII1.Columns(2).Width = 250

        ' Moves the visible filter combos and labels left into the slots of hidden ones so no gap
        ' remains; with subfolders off and rubric on, rubric takes the subfolder slot and keyword
        ' takes the rubric slot.
        If DMSSettings.UseDMSSubDirs = False And DMSSettings.UseDMSRubrik = True Then
            cmbSchlagwort.Left = cmbRubrik.Left
            cmbRubrik.Left = cmbUnterordner.Left
            XpComfoRubrik.Left = cmbUnterordner.Left
            lblSchlagwort.Left = lblRubrik.Left
            lblRubrik.Left = lblUNterordner.Left
        ElseIf DMSSettings.UseDMSSubDirs = False And DMSSettings.UseDMSRubrik = False And DMSSettings.UseDMSSchlagwort = True Then
            cmbSchlagwort.Left = cmbUnterordner.Left
            lblSchlagwort.Left = lblUNterordner.Left
        ElseIf DMSSettings.UseDMSSubDirs = True And DMSSettings.UseDMSRubrik = False And DMSSettings.UseDMSSchlagwort = True Then
            cmbSchlagwort.Left = cmbRubrik.Left
            lblSchlagwort.Left = lblRubrik.Left
        End If

        ' Each enabled optional field takes 28 pixels from both the file-name and remark columns;
        ' with all three enabled each drops from 250 to 166.
        If DMSSettings.UseDMSSchlagwort = False Then
            cmbSchlagwort.Visible = False
            lblSchlagwort.Visible = False
        Else
            RAGridII1.Columns(0).Width -= 28
            RAGridII1.Columns(2).Width -= 28
        End If
        If DMSSettings.UseDMSRubrik = False Then
            cmbRubrik.Visible = False
            XpComfoRubrik.Visible = False
            lblRubrik.Visible = False
        Else
            RAGridII1.Columns(0).Width -= 28
            RAGridII1.Columns(2).Width -= 28
        End If
        If DMSSettings.UseDMSSubDirs = False Then
            cmbUnterordner.Visible = False
            lblUNterordner.Visible = False
        Else
            RAGridII1.Columns(0).Width -= 28
            RAGridII1.Columns(2).Width -= 28
        End If

        ' Column 0 then fills leftover width; clicking in the grid or double-clicking a header
        ' switches this off so the user can resize it.
        RAGridII1.Columns(0).AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
    End Sub

    ''' <summary>
    ''' Draws a one-pixel DimGray frame around the borderless form; Width - 1 and Height - 1 keep
    ''' the right and bottom edges inside the client area.
    ''' </summary>
    Protected Overrides Sub OnPaintBackground(ByVal e As System.Windows.Forms.PaintEventArgs)
        MyBase.OnPaintBackground(e)
        Dim aRect As Rectangle
        aRect = New Rectangle(0, 0, Width - 1, Height - 1)
        e.Graphics.DrawRectangle(Pens.DimGray, aRect)
    End Sub

    Private Sub picCancel_MouseHover(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles picCancel.MouseHover
        picCancel.BackColor = Color.LightGray
        ToolTip2.SetToolTip(picCancel, "Abbruch + Schließen")
    End Sub

    Private Sub picCancel_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles picCancel.MouseLeave
        picCancel.BackColor = Color.White
        ToolTip2.SetToolTip(picCancel, Nothing)
    End Sub

    ''' <summary>
    ''' Moves the borderless form by dragging the title bar: the first move with the left button
    ''' held records the grab point, later moves shift the form by the offset from it, and any move
    ''' without the button ends the drag.
    ''' </summary>
    Private Sub Title_MouseMove(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles panTitle.MouseMove, lblTitle.MouseMove, picTitle.MouseMove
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

    ''' <summary>
    ''' Reads or writes the sort setting in RAWORD.INI under the current user's numbered folder in
    ''' the pool path, section Auswahl_E-Akte, key Sortierung.
    ''' </summary>
    Private Sub SortierungGemerkt(ByVal bWrite As Boolean, ByRef sValue As String)
        Dim sIniFile As String

        sIniFile = RARuntime.Instance.RAAddBackSlash(RARuntime.Instance.RAPlatz.sPoolPath) & "Benutzer\" & RARuntime.Instance.RABenutzer.lNummer.ToString & "\RAWORD.INI"

        If bWrite = True Then
            Helper.SetIniEntryFromFile("Auswahl_E-Akte", "Sortierung", sValue, sIniFile)
        Else
            sValue = RARuntime.Instance.RAGetProfile("Auswahl_E-Akte", "Sortierung", "1,1", sIniFile)
            ' Any stored value not exactly three characters long with a comma, for example "12,1",
            ' falls back to "1,1", so only column indices 0 to 9 survive a round trip.
            If sValue.Length <> 3 Or sValue.Contains(",") = False Then
                sValue = "1,1"
            End If
        End If
    End Sub

    ''' <summary>
    ''' A double-click on a data row accepts the selection like OK; on the header row (index -1) it
    ''' only releases column 0 from fill mode.
    ''' </summary>
    Private Sub RAGridII1_CellDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles RAGridII1.CellDoubleClick
        If e.RowIndex >= 0 Then
            SetSelectedDocument(chkPDF.Checked)
        Else
            RAGridII1.Columns(0).AutoSizeMode = DataGridViewAutoSizeColumnMode.None
        End If
    End Sub

    ''' <summary>
    ''' Enter is swallowed so the grid does not move to the next row, and focus goes to the
    ''' OK/Cancel bar instead.
    ''' </summary>
    Private Sub RAGridII1_KeyDownEnterTabToOkButton(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles RAGridII1.KeyDown
        If e.KeyCode = Keys.Enter Then
            e.SuppressKeyPress = True
            XPSAbschluss1.Focus()
        End If
    End Sub

    Private Sub XpsAbschluss1_ButtonAbbruchClick(ByVal sender As Object, ByVal e As EventArgs) Handles XPSAbschluss1.ButtonAbbruchClick, picCancel.Click
        Me.Close()
    End Sub

    Private Sub XpsAbschluss1_ButtonOKClick(ByVal sender As Object, ByVal e As EventArgs) Handles XPSAbschluss1.ButtonOKClick
        SetSelectedDocument(chkPDF.Checked)
    End Sub

    ''' <summary>
    ''' Tool id -5 is routed through the form's key handler as Alt+F1; -4 sends F1 so the
    ''' HelpProvider opens its topic.
    ''' </summary>
    Private Sub XPToolBar1_ButtonClick(ByVal eventSender As System.Object, ByVal eventArgs As galvolin.ui.XPToolBar.XPToolBarClickEventArgs) Handles XPToolBar1.ButtonClick
        Select Case eventArgs.iToolID
            Case -5
                'Zurüber
                frmEAkte3_KeyDown(Me, New KeyEventArgs(Keys.F1 Or Keys.Alt))
            Case -4
                'Hilfe
                SendKeys.Send("{F1}")
        End Select
    End Sub

    ''' <summary>
    ''' Saves "index,order", for example column 3 descending as "3,1"; nothing is written while no
    ''' column has been chosen.
    ''' </summary>
    Private Sub frmEAkte3_FormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        If iChoiceSortIndex <> -1 Then
            SortierungGemerkt(True, iChoiceSortIndex.ToString & "," & CInt(iChoiceSortOrder).ToString)
        End If
    End Sub

    ''' <summary>
    ''' Clears and rebuilds the grid and the filter combos from a document list; also callable from
    ''' outside the form.
    ''' </summary>
    Public Sub FillGridWithDocuments(ByVal documents As DMSDocumentList)
        Dim oDoc As DMSDocumentFields
        Try
            oDoc = New DMSDocumentFields

            'Combos leeren
            cmbSchlagwort.Items.Clear()
            cmbRubrik.Items.Clear()
            cmbUnterordner.Items.Clear()
            cmbSchlagwort.Text = String.Empty
            cmbRubrik.Text = String.Empty
            XpComfoRubrik.Text = String.Empty
            cmbUnterordner.Text = String.Empty
            ' Combo texts were just emptied, so each label is shown exactly when its field is
            ' enabled.
            If DMSSettings.UseDMSSubDirs = True And String.IsNullOrEmpty(cmbUnterordner.Text) Then
                lblUNterordner.Visible = True
            Else
                lblUNterordner.Visible = Not True
            End If
            If DMSSettings.UseDMSSchlagwort = True And String.IsNullOrEmpty(cmbSchlagwort.Text) Then
                lblSchlagwort.Visible = True
            Else
                lblSchlagwort.Visible = Not True
            End If
            If DMSSettings.UseDMSRubrik = True And String.IsNullOrEmpty(XpComfoRubrik.Text) Then
                lblRubrik.Visible = True
            Else
                lblRubrik.Visible = Not True
            End If


            mDocuments = documents

            With RAGridII1
                .Rows.Clear()
                .Refresh()
                .SelectionMode = DataGridViewSelectionMode.FullRowSelect
                ' Header text defines the columns; later lookups by the names Datei, Datum,
                ' Schlagwort, Rubrik and Unterordner use these words, and each row below must add
                ' its tab-separated values in the same order.
                .FormatString = "<Datei" &
                    "|<Datum" &
                    "|<Bemerkung"
                If DMSSettings.UseDMSSchlagwort = True Then
                    .FormatString = .FormatString & "|<Schlagwort"
                End If
                If DMSSettings.UseDMSRubrik = True Then
                    .FormatString = .FormatString & "|<Rubrik"
                End If
                If DMSSettings.UseDMSSubDirs = True Then
                    .FormatString = .FormatString & "|<Unterordner"
                End If

                For Each oDoc In documents
                    'Unterordner holen
                    Dim sFolder As String = String.Empty
                    Dim sRow As String
                    ' A document without a folder id gets an empty subfolder cell, which also
                    ' becomes an empty entry in the subfolder combo.
                    If Not String.IsNullOrEmpty(oDoc.OrdnerID) Then
                        Dim oFolder As New DMSDocumentFolder(oDoc.OrdnerID)
                        sFolder = oFolder.Name
                    End If

                    ' The date is written as text with the time cut off; SortCompare parses it
                    ' back so this column sorts by date rather than alphabetically.
                    sRow = oDoc.Dateiname & vbTab & oDoc.Dokumentdatum.Date & vbTab & oDoc.Bemerkung
                    If DMSSettings.UseDMSSchlagwort = True Then
                        sRow = sRow & vbTab & oDoc.Schlagwort
                    End If
                    If DMSSettings.UseDMSRubrik = True Then
                        sRow = sRow & vbTab & oDoc.Rubrik
                    End If
                    If DMSSettings.UseDMSSubDirs = True Then
                        sRow = sRow & vbTab & sFolder
                    End If
                    .AddItem(sRow)

                    'Kombos aktuell füllen
                    If DMSSettings.UseDMSSchlagwort = True Then
                        If cmbSchlagwort.Items.Contains(oDoc.Schlagwort) = False Then
                            cmbSchlagwort.Items.Add(oDoc.Schlagwort)
                        End If
                    End If
                    If DMSSettings.UseDMSRubrik = True Then
                        If cmbRubrik.Items.Contains(oDoc.Rubrik) = False Then
                            cmbRubrik.Items.Add(oDoc.Rubrik)
                        End If
                    End If
                    If DMSSettings.UseDMSSubDirs = True Then
                        If cmbUnterordner.Items.Contains(sFolder) = False Then
                            cmbUnterordner.Items.Add(sFolder)
                        End If
                    End If


                    If oDoc.RecordID = mDocumentNr Then
                        RAGridII1.Select()
                    End If
                Next

            End With

            With RAGridII1
                .ColumnHeadersVisible = True
                .AllowUserToAddRows = False
                ' Preselects the first row so OK works without a click.
                If .Rows.Count > 0 Then
                    .Rows(0).Selected = True
                End If
            End With

            For i As Integer = 0 To RAGridII1.Columns.Count - 1
                If RAGridII1.Columns.Count >= i Then
                    RAGridII1.Columns(i).HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                End If
            Next

        Catch ex As Exception
            MsgBox("Fehler: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Finds the document whose file name equals the row's first cell; with duplicate names the
    ''' first match in mDocuments wins, and no match returns Nothing.
    ''' </summary>
    Private Function GetDMSDocument(ByVal oRow As DataGridViewRow) As DMSDocumentFields
        Dim oRet As DMSDocumentFields = Nothing

        For Each oDoc As DMSDocumentFields In mDocuments
            If oRow.Cells(0).Value.ToString = oDoc.Dateiname Then
                oRet = oDoc
                Exit For
            End If
        Next
        Return oRet
    End Function

    ''' <summary>
    ''' Turns every selected grid row into a clsEGVPDocument holding a local copy of its file, then
    ''' copies the last added entry's name, path and date into the single-file values and sets
    ''' DialogResult.
    ''' </summary>
    Private Sub SetSelectedDocument(ByVal bAlsPDF As Boolean)
        ' An empty result list cancels the dialog at once.
        If mDocuments.Count = 0 Then
            DialogResult = Windows.Forms.DialogResult.Cancel
            Return
        End If

        For Each row As DataGridViewRow In RAGridII1.SelectedRows
            mEAkteDocumentFields = GetDMSDocument(row)
            Dim oDMS As New DMSDocument(mEAkteDocumentFields)
            Dim oEGVP As New clsEGVPDocument
            Try
                If bAlsPDF = True Then
                    ' Outlook .msg files are always handed over as the original copy, even when
                    ' PDF output is requested.
                    If mEAkteDocumentFields.Dateiname.ToLower.EndsWith(".msg") = True Then
                        Dim sOrgFile As String
                        sOrgFile = oDMS.GetDMSFile(DMSDocument.FileCopyType.OrgFileCopy)
                        oEGVP.FullName = sOrgFile
                    Else
                        oEGVP.FullName = oDMS.GetDMSFile(DMSDocument.FileCopyType.PDF)
                    End If
                Else
                    oEGVP.FullName = oDMS.GetDMSFile(DMSDocument.FileCopyType.OrgFileCopy)
                End If

                oEGVP.Bezeichnung = oDMS.Bemerkung
                oEGVP.DisplayName = oDMS.Dateiname
                oEGVP.AktenNr = oDMS.Akte.Akte
                oEGVP.Name = New IO.FileInfo(oEGVP.FullName).Name
                oEGVP.Datum = oDMS.Dokumentdatum
                oEGVP.Nr = oDMS.RecordID
                oEGVP.Selected = True
                SelectedDocuments.Add(oEGVP)

            Catch ex As Exception
                ' A row whose file cannot be fetched is reported and skipped; the loop continues
                ' with the remaining selected rows.
                RARuntime.Instance.RAMsgBoxEx("Dokument " & row.Cells.Item("Datei").Value & " kann nicht als Anlage eingefügt werden. Die Datei ist nicht vorhanden.", "E-Akte Dokument", MessageBoxButtons.OK)
            End Try

        Next

        mEAkteDocumentFields = mDocuments(RAGridII1.CurrentRow.Index)

        Dim oDMSs As New DMSDocument(mEAkteDocumentFields)

        ' Dokumentinfos umkopieren
        Dim oTmpEgvp As clsEGVPDocument = SelectedDocuments(SelectedDocuments.Count - 1)
        OrgFileName = oTmpEgvp.DisplayName
        OrgFileNameVisible = True
        mFile = oTmpEgvp.FullName
        FileEGVP = mFile
        FilePath = mFile
        Datum = oTmpEgvp.Datum
        DatumFrmEAktenVisible = True
        oDMSs = Nothing

        ' An empty path cancels the dialog after a message; otherwise OK closes it with
        ' SelectedDocuments filled.
        If String.IsNullOrEmpty(mFile) Then
            RARuntime.Instance.RAMsgBoxEx("Dokument " & RAGridII1.CurrentRow.Cells.Item("Datei").Value.ToString & " kann nicht als Anlage eingefügt werden. Die Datei ist nicht vorhanden.", "E-Akte Dokument", MessageBoxButtons.OK)
            DialogResult = Windows.Forms.DialogResult.Cancel
        Else
            DialogResult = Windows.Forms.DialogResult.OK
        End If
    End Sub

    ''' <summary>
    ''' Header click sorting: the first choice starts descending, clicking the same column toggles
    ''' direction, and clicking another column keeps the current direction, clears the old glyph and
    ''' moves it to the new one. Example: column 1 descending, click column 2 gives column 2
    ''' descending, clicking column 2 again gives ascending.
    ''' </summary>
    Private Sub RAGridII1_ColumnHeaderMouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellMouseEventArgs) Handles RAGridII1.ColumnHeaderMouseClick
        If iChoiceSortIndex = -1 Then
            iChoiceSortIndex = e.ColumnIndex
            iChoiceSortOrder = ListSortDirection.Descending
            RAGridII1.Columns(iChoiceSortIndex).HeaderCell.SortGlyphDirection = SortOrder.Descending
        Else
            If iChoiceSortIndex = e.ColumnIndex Then
                If iChoiceSortOrder = ListSortDirection.Ascending Then
                    iChoiceSortOrder = ListSortDirection.Descending
                    RAGridII1.Columns(iChoiceSortIndex).HeaderCell.SortGlyphDirection = SortOrder.Descending
                Else
                    iChoiceSortOrder = ListSortDirection.Ascending
                    RAGridII1.Columns(iChoiceSortIndex).HeaderCell.SortGlyphDirection = SortOrder.Ascending
                End If
            Else
                RAGridII1.Columns(iChoiceSortIndex).HeaderCell.SortGlyphDirection = SortOrder.None
                iChoiceSortIndex = e.ColumnIndex
            End If
            If iChoiceSortOrder = ListSortDirection.Ascending Then
                RAGridII1.Columns(iChoiceSortIndex).HeaderCell.SortGlyphDirection = SortOrder.Ascending
            Else
                RAGridII1.Columns(iChoiceSortIndex).HeaderCell.SortGlyphDirection = SortOrder.Descending
            End If
        End If
        RAGridII1.Sort(RAGridII1.Columns(iChoiceSortIndex), iChoiceSortOrder)
    End Sub

    ''' <summary>
    ''' Custom comparison used by Sort: the Datum column compares parsed dates, all other columns
    ''' compare cell text; e.Handled must be True or the grid ignores SortResult.
    ''' </summary>
    Private Sub RAGridII1_SortCompare(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewSortCompareEventArgs) Handles RAGridII1.SortCompare
        If e.Column.Name = "Datum" Then
            'date
            Dim date1 As DateTime = Nothing
            Dim date2 As DateTime = Nothing
            ' Text that is not a date leaves the default DateTime, so such cells sort before every
            ' real date in ascending order.
            If e.CellValue1 IsNot Nothing AndAlso IsDate(e.CellValue1) Then
                date1 = CDate(e.CellValue1)
            End If
            If e.CellValue2 IsNot Nothing AndAlso IsDate(e.CellValue2) Then
                date2 = CDate(e.CellValue2)
            End If
            If date1 = Nothing AndAlso date2 = Nothing Then
                e.SortResult = 0
            Else
                e.SortResult = date1.CompareTo(date2)
            End If
        Else
            ' A missing cell value is treated as an empty string, which sorts before any non-empty
            ' text ascending.
            If e.CellValue1 IsNot Nothing AndAlso e.CellValue2 IsNot Nothing Then
                e.SortResult = e.CellValue1.ToString.CompareTo(e.CellValue2.ToString)
            ElseIf e.CellValue1 IsNot Nothing AndAlso e.CellValue2 Is Nothing Then
                e.SortResult = e.CellValue1.ToString.CompareTo(String.Empty)
            ElseIf e.CellValue1 Is Nothing AndAlso e.CellValue2 IsNot Nothing Then
                e.SortResult = String.Empty.CompareTo(e.CellValue2.ToString)
            Else
                e.SortResult = 0
            End If
        End If
        e.Handled = True
    End Sub

    ''' <summary>
    ''' Shows a row only when it passes every enabled filter; an empty combo text means that filter
    ''' accepts all rows, and then the matching placeholder label is shown again.
    ''' </summary>
    Private Sub cmbFilter_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbRubrik.SelectedIndexChanged, cmbUnterordner.SelectedIndexChanged, cmbSchlagwort.SelectedIndexChanged, XpComfoRubrik.SelectedIndexChanged

        Try

            For Each oRow As DataGridViewRow In RAGridII1.Rows
                Dim b1 As Boolean = False
                Dim b0 As Boolean = False
                Dim b2 As Boolean = False


                If DMSSettings.UseDMSSubDirs = True Then
                    If String.IsNullOrEmpty(cmbUnterordner.Text) Or oRow.Cells("Unterordner").Value.ToString = cmbUnterordner.Text Then
                        b1 = True
                    End If
                Else
                    b1 = True
                End If

                If DMSSettings.UseDMSSchlagwort = True Then
                    If String.IsNullOrEmpty(cmbSchlagwort.Text) Or oRow.Cells("Schlagwort").Value.ToString = cmbSchlagwort.Text Then
                        b0 = True
                    End If
                Else
                    b0 = True
                End If

                If DMSSettings.UseDMSRubrik = True Then
                    If Not String.IsNullOrEmpty(XpComfoRubrik.Text) Then
                        ' Rubric matching uses only the first two characters of the chosen
                        ' XpComfoRubrik entry and accepts any row whose rubric text contains them.
                        If String.IsNullOrEmpty(XpComfoRubrik.Text) Or oRow.Cells("Rubrik").Value.ToString.Contains(XpComfoRubrik.Text.Substring(0, 2)) Then
                            b2 = True
                        End If
                    Else
                        b2 = True
                    End If
                Else
                    b2 = True
                End If


                If b1 = True And b0 = True And b2 = True Then
                    oRow.Visible = True
                Else
                    oRow.Visible = False
                End If
            Next
            If DMSSettings.UseDMSSubDirs = True And String.IsNullOrEmpty(cmbUnterordner.Text) Then
                lblUNterordner.Visible = True
            Else
                lblUNterordner.Visible = Not True
            End If
            If DMSSettings.UseDMSSchlagwort = True And String.IsNullOrEmpty(cmbSchlagwort.Text) Then
                lblSchlagwort.Visible = True
            Else
                lblSchlagwort.Visible = Not True
            End If
            If DMSSettings.UseDMSRubrik = True And String.IsNullOrEmpty(XpComfoRubrik.Text) Then
                lblRubrik.Visible = True
            Else
                lblRubrik.Visible = Not True
            End If

        Catch ex As Exception
            MessageBox.Show(ex.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' Any key press empties the combo and is swallowed, so the keyboard can only reset a filter;
    ''' values are chosen from the list.
    ''' </summary>
    Private Sub combo_KeyPress(sender As Object, e As System.Windows.Forms.KeyPressEventArgs) Handles cmbSchlagwort.KeyPress, cmbRubrik.KeyPress, cmbUnterordner.KeyPress
        CType(sender, ComboBox).Text = ""
        e.Handled = True
    End Sub

    ''' <summary>
    ''' Loads the rubric list into XpComfoRubrik and keeps only entries whose first two characters
    ''' appear in cmbRubrik, i.e. rubrics present in the documents FillGridWithDocuments last
    ''' loaded.
    ''' </summary>
    Private Sub AktennrControl1_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles AktennrControl1.Validated
        Dim x As Object

        XpComfoRubrik.Maske = XPMasken.DMS_Rubriken

        Dim z As Integer
        ' Walks backwards so removing an entry does not shift the indices still to be visited.
        For z = XpComfoRubrik.Items.Count - 1 To 0 Step -1
            x = XpComfoRubrik.Items(z)
            If Not cmbRubrik.Items.Contains(x.ToString.Substring(0, 2)) Then
                XpComfoRubrik.Items.Remove(x)
            End If
        Next

        XpComfoRubrik.ShowEditButton = Not True

        ' A blank first entry lets the user clear the rubric filter, which
        ' cmbFilter_SelectedIndexChanged treats as no filter.
        XpComfoRubrik.ErsterEintragLeer = True

        XpComfoRubrik.Width = 122
        XpComfoRubrik.Height = 25

        lblRubrik.Visible = True

    End Sub
    ''' <summary>
    ''' Releases column 0 from fill mode on the first mouse press so later manual resizing keeps the
    ''' width the user sets.
    ''' </summary>
    Private Sub RAGridII1_MouseDown(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles RAGridII1.MouseDown
        If RAGridII1.Columns(0).AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill Then
            RAGridII1.Columns(0).AutoSizeMode = DataGridViewAutoSizeColumnMode.None
        End If
    End Sub

End Class
