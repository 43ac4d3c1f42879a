' Lets the user pick documents from the electronic file (E-Akte) of a case number and hands them
' back as attachments. When the number control reports a valid choice, that number's documents are
' queried from the DMS and listed in the grid, then sorted by the remembered column. mDocuments
' keeps that list so grid rows can later be mapped back to their document records by file name. OK
' and double-click go through SetSelectedDocument, which tries to fetch a file copy for each
' selected row, appends it to SelectedDocuments and sets the dialog result. Sort column and
' direction are read from a per-user INI file on load and written back on closing, and the
' header-click and SortCompare handlers keep the grid order in step with them.
Imports Infragistics.Win
Imports Selvolio.Office.RegistryRoutines
Imports galvolin.common.constants
Imports galvolin.common.errors
Imports galvolin.common.ramain
Imports galvolin.common.util
Imports galvolin.stm
Imports galvolin.ui
Imports Selvolio.Central.GenericFunctions

Partial Friend Class frmEAkte
  Inherits System.Windows.Forms.Form
#Region "Variablen"

  ''' <summary>
  ''' ausgewählte Dokumente
  ''' </summary>
  Private mDocuments As bu.dms.Data.DMSDocumentList

#End Region

#Region "Neue Klasse"
#Region "Variablen"

  ''' <summary>
  ''' Pfad zur Datei
  ''' </summary>
  Private mFile As String

  ''' <summary>
  ''' RecordID es Dokuments
  ''' </summary>
  Private mDocumentNr As Integer

  ''' <summary>
  ''' dataset für das Ausgewählte dokument
  ''' </summary>
  Private mEAkteDocumentFields As bu.dms.Data.DMSDocumentFields

  ''' <summary>
  ''' Sortierungs index für die eAkte Listbox
  ''' </summary>
  Private mSort As Byte()

#End Region

#Region "Properties"

  ''' <summary>
  ''' Only FillGridWithDocuments reads this number, focusing the grid when a row's RecordID equals
  ''' it. The case-number handler resets it to 0 before filling, so a value set here only counts
  ''' when FillGridWithDocuments is called directly.
  ''' </summary>
  Public WriteOnly Property DocumentNr() As Integer
    Set(ByVal value As Integer)
      mDocumentNr = value
    End Set
  End Property

  ''' <summary>
  ''' Path of the file fetched for the last document added by SetSelectedDocument; Nothing until
  ''' that method has run.
  ''' </summary>
  Public ReadOnly Property FileName() As String
    Get
      Return mFile
    End Get
  End Property

  ''' <summary>
  ''' Fields of the grid's current row as left by SetSelectedDocument, which need not be the last
  ''' selected document added.
  ''' </summary>
  Public ReadOnly Property DocumentFields As bu.dms.Data.DMSDocumentFields
    Get
      Return mEAkteDocumentFields
    End Get
  End Property
#End Region
#End Region

  ''' <summary>
  ''' Aktennummer
  ''' </summary>
  Private _Aktennummer As String = String.Empty
  ''' <summary>
  ''' Copied into the case-number control only during Load, so it must be set before the form is
  ''' shown.
  ''' </summary>
  Public Property Aktennummer() As String
    Get
      Return _Aktennummer
    End Get
    Set(ByVal Value As String)
      _Aktennummer = Value
    End Set
  End Property

  Private _SelectedDocuments As New List(Of clsEGVPDocument)
  ''' <summary>
  ''' Grows by one entry per selected row whose file could be fetched. SetSelectedDocument never
  ''' clears it, so entries from earlier OK runs remain, and the last entry drives the dialog's
  ''' result fields.
  ''' </summary>
  Public Property SelectedDocuments As List(Of clsEGVPDocument)
    Get
      Return _SelectedDocuments
    End Get
    Set(ByVal value As List(Of clsEGVPDocument))
      _SelectedDocuments = value
    End Set
  End Property

  Private mbShowCheckerPDF As Boolean = False

  ''' <summary>
  ''' Only shows or hides chkPDF during Load; the checkbox state then decides which file copy
  ''' SetSelectedDocument requests.
  ''' </summary>
  Public Property ShowCheckboxPDF As Boolean
    Get
      Return mbShowCheckerPDF
    End Get
    Set(value As Boolean)
      mbShowCheckerPDF = value
    End Set
  End Property

#Region "AktennrControl1_AuswahlErfolgt"

  ''' <summary>
  ''' Auswahl der Aktennummer
  ''' </summary>
  Private Sub AktennrControl1_AuswahlErfolgt() Handles AktennrControl1.AuswahlErfolgt
    Dim bOk As Boolean = True
    Dim dms As New bu.dms.Data.DMSDocumentList, DMSAktenNummer As bu.dms.Data.Aktennummer


    Try
      ' The True branch tests IsOk again against bOk, which is always True, so it runs whenever
      ' the control reports success.
      Select Case AktennrControl1.IsOk
        Case True
          If AktennrControl1.IsOk = bOk Then
            'Akte sichtbar machen, Akte am Bildschirm ausgeben
            lblKurzbez.Text = AktennrControl1.Akte.sAktenkurzinfo
            System.Windows.Forms.Cursor.Current = Cursors.WaitCursor

            DMSAktenNummer = New bu.dms.Data.Aktennummer(AktennrControl1.Aktennummer)
            ' Loads the documents of the chosen case number into dms; an empty result only shows a
            ' message and leaves the grid as it was.
            dms.QueryDocuments(bu.dms.DMSModes.classic, DMSAktenNummer, CType(Nothing, String()))
            ' Reset so no row is matched by RecordID while the new list is filled.
            mDocumentNr = 0

            If dms.Count = 0 Then
              MsgBox("Keine Dokumente zur Akte " & AktennrControl1.Aktennummer & " gefunden.",
                     MsgBoxStyle.Information, "Dokumente aus E-Akte")
            Else
              FillGridWithDocuments(dms)
              ' -1 means no sort chosen yet; otherwise the remembered column and direction are
              ' applied again because the grid was just refilled.
              If iChoiceSortIndex = -1 Then
                ' nix
              Else
                RAGridII1.Sort(RAGridII1.Columns(iChoiceSortIndex), iChoiceSortOrder)
              End If
            End If

            System.Windows.Forms.Cursor.Current = Cursors.Default
          End If

        ' Number not accepted: focus goes back to the control only when IsAktenNummerOKforXP
        ' rejects it and some text was typed, so an empty field leaves focus where it is.
        Case Else
          If Not IsAktenNummerOKforXP(AktennrControl1) AndAlso Len(AktennrControl1.Aktennummer) > 0 Then
            AktennrControl1.Focus()
          End If
      End Select

    Catch ex As Exception
      MsgBox("Fehler: " & ex.Message & "Zeile: " & Err.Number)
    Finally
      ' Runs on success and failure alike, so the wait cursor set above does not stay after an
      ' exception.
      dms = Nothing : DMSAktenNummer = Nothing
      System.Windows.Forms.Cursor.Current = Cursors.Default

    End Try
  End Sub
#End Region

  Private Sub frmEAkte_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
    Dim oRAKeys As New galvolin.common.ramain.RAclsRAKeys
    ' The Shift flag is added to every key code before RA_Keys sees it. Result 1 takes the OK
    ' path, result 2 the cancel path, and any other result is ignored.
    Dim lKeys As System.Windows.Forms.Keys = eventArgs.KeyCode Or Keys.Shift

    Select Case oRAKeys.RA_Keys(True, New System.Windows.Forms.KeyEventArgs(lKeys))
      Case 1
        XpsAbschluss1_ButtonOKClick(eventSender, eventArgs)
      Case 2
        XpsAbschluss1_ButtonAbbruchClick(eventSender, eventArgs)
    End Select
  End Sub

  ''' <summary>
  ''' Startevent der Form
  ''' </summary>
  Private Sub frmEAkte_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
    Dim sSort As String = Nothing


    'Schalter setzen, wenn Offen und Abgelegt Buttons AUf DialogResult = Ok gesetzt werden müssen
    XPSAbschluss1.Button(XPSAbschluss.btnIds.idOK).DialogResult = System.Windows.Forms.DialogResult.OK
    ' With DialogResult set on both buttons, either click ends a modal dialog with that result, so
    ' the cancel handler needs no code of its own.
    XPSAbschluss1.Button(XPSAbschluss.btnIds.idAbbruch).DialogResult = System.Windows.Forms.DialogResult.Cancel
    '
    ' Forms zentrieren !!!
    ' 
    galvolin.common.ramain.RARuntime.Instance.RACenterForm(Me, True)

    Tag = False

    RaHelpProvider1.HelpNamespace = System.IO.Path.Combine(galvolin.common.ramain.RARuntime.Instance.RAPlatz.sHelpPath, "e-akte.chm")
    RaHelpProvider1.SetHelpNavigator(Me, HelpNavigator.TopicId)

    chkPDF.Visible = mbShowCheckerPDF

    AktennrControl1.Aktennummer = Aktennummer
    AktennrControl1.Validate()

    ' Programmatic mode stops the grid from sorting on header clicks by itself;
    ' RAGridII1_ColumnHeaderMouseClick sorts instead and keeps iChoiceSortIndex and
    ' iChoiceSortOrder current.
    For Each col In RAGridII1.Columns
      DirectCast(col, DataGridViewColumn).SortMode = DataGridViewColumnSortMode.Programmatic
    Next

    SortierungGemerkt(False, sSort)
    ' sSort has the form "index,direction". For the default "1,1", character 0 gives column 1
    ' (Datum) and character 2 equal to 1 means Descending, so a user without a stored value sees
    ' the newest documents first.
    iChoiceSortIndex = CInt(Val(sSort.Substring(0, 1)))

    If CInt(Val(sSort.Substring(2, 1))) = 1 Then
      iChoiceSortOrder = System.ComponentModel.ListSortDirection.Descending
      RAGridII1.Columns(iChoiceSortIndex).HeaderCell.SortGlyphDirection = SortOrder.Descending
    Else
      iChoiceSortOrder = System.ComponentModel.ListSortDirection.Ascending
      RAGridII1.Columns(iChoiceSortIndex).HeaderCell.SortGlyphDirection = SortOrder.Ascending
    End If

    RAGridII1.Sort(RAGridII1.Columns(iChoiceSortIndex), iChoiceSortOrder)

  End Sub

  ''' <summary>
  ''' Reads or writes the remembered sort in section Auswahl_E-Akte, key Sortierung; on read, sValue
  ''' is replaced by the stored text or by "1,1".
  ''' </summary>
  Private Sub SortierungGemerkt(ByVal bWrite As Boolean, ByRef sValue As String)
    Const sSection As String = "Auswahl_E-Akte", sKey As String = "Sortierung"
    Dim sFilePath As String

    ' Per-user file: for user number 7 this is the pool path followed by Benutzer\7\RAWORD.INI.
    sFilePath = galvolin.common.ramain.RARuntime.Instance.RAAddBackSlash(galvolin.common.ramain.RARuntime.Instance.RAPlatz.sPoolPath) & "Benutzer\" _
        & galvolin.common.ramain.RARuntime.Instance.RABenutzer.lNummer.ToString() & "\RAWORD.INI"

    If bWrite Then
      Helper.SetIniEntryFromFile(sSection, sKey, sValue, sFilePath)
    Else
      sValue = galvolin.common.ramain.RARuntime.Instance.RAGetProfile(sSection, sKey, "1,1", sFilePath)
      ' Anything that is not exactly three characters with a comma falls back to "1,1". The grid's
      ' four columns give single-digit indexes, so Load can read characters 0 and 2 without a
      ' range error.
      If Not sValue.Length = 3 Or Not sValue.Contains(",") Then sValue = "1,1"
    End If
  End Sub

  Private Sub RAGridII1_CellDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles RAGridII1.CellDoubleClick
    ' Double-click takes the same path as OK, with the PDF checkbox deciding the copy type.
    SetSelectedDocument(chkPDF.Checked)
  End Sub

  ''' <param name="lColIndex"></param>
  Private Sub RAGridII1_HeadClicked(ByVal lColIndex As Integer)
  End Sub

  ''' <summary>
  ''' Enter moves focus to the button bar; SuppressKeyPress keeps the grid from also moving to the
  ''' next row.
  ''' </summary>
  Private Sub RAGridII1_KeyDownEnterTabToOkButton(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles RAGridII1.KeyDown
    If e.KeyCode = Keys.Enter Then
      e.SuppressKeyPress = True
      XPSAbschluss1.Focus()
    End If
    Return
  End Sub

  Private Sub XpsAbschluss1_ButtonAbbruchClick(ByVal sender As Object, ByVal e As EventArgs) Handles XPSAbschluss1.ButtonAbbruchClick
    Exit Sub
  End Sub

  Private Sub XpsAbschluss1_ButtonOKClick(ByVal sender As Object, ByVal e As EventArgs) Handles XPSAbschluss1.ButtonOKClick
    SetSelectedDocument(chkPDF.Checked)
  End Sub

#Region "XPToolBar1_ButtonClick"

  ''' <summary>
  ''' Click auf einen Button der Toolbar.
  ''' </summary>
  ''' <param name="eventSender"></param>
  ''' <param name="eventArgs"></param>
  Private Sub XPToolBar1_ButtonClick(ByVal eventSender As Object, ByVal eventArgs As XPToolBar.XPToolBarClickEventArgs) Handles XPToolBar1.ButtonClick
    ' -5 routes F1 with Alt through the form's KeyDown handler, and -4 sends a plain F1 keystroke;
    ' all other tool IDs are ignored.
    Select Case eventArgs.iToolID
      Case -5
        'PF-5 -> Helptaste
        frmEAkte_KeyDown(Me, New System.Windows.Forms.KeyEventArgs(Keys.F1 Or Keys.Alt))
        Exit Sub
      Case -4
        SendKeys.Send("{F1}")
        Exit Sub
      Case Else
    End Select
  End Sub
#End Region
  '-------------------


#Region "Gridy Füllen Spalte Sortieren oder Column MouseClick"

  ''' <summary>
  ''' Sortierung gespeichert
  ''' </summary>
  Private iChoiceSortOrder As System.ComponentModel.ListSortDirection = System.ComponentModel.ListSortDirection.Descending
  ''' <summary>
  ''' -1 means no column chosen. Load replaces it with the stored index, and header clicks and
  ''' FormClosing read and update it.
  ''' </summary>
  Private iChoiceSortIndex As Integer = -1

  ''' <summary>
  ''' Stores column and direction as "index,direction". ListSortDirection converts to 0 for
  ''' Ascending and 1 for Descending, so column 2 descending is written as "2,1".
  ''' </summary>
  Private Sub frmEAkte_FormClosing(sender As Object, e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
    If iChoiceSortIndex = -1 Then
      ' nix
    Else
      Dim sValue As String
      sValue = iChoiceSortIndex.ToString & "," & CInt(iChoiceSortOrder).ToString
      SortierungGemerkt(True, sValue)
    End If

  End Sub

  ''' <summary>
  ''' Füllt das Grid für die Dokumenten Auswahl
  ''' </summary>
  ''' <param name="documents">Liste mit den Dokumenten</param>
  Public Sub FillGridWithDocuments(ByVal documents As bu.dms.Data.DMSDocumentList)
    Dim dsDocument As bu.dms.Data.DMSDocumentFields
    Dim enumDocuments As IEnumerator(Of bu.dms.Data.DMSDocumentFields)

    Try
      dsDocument = New bu.dms.Data.DMSDocumentFields

      ' Kept so GetDMSDocument can map grid rows back to their records and SetSelectedDocument can
      ' detect an empty list.
      mDocuments = documents

      With Me.RAGridII1

        ' Old rows are cleared first, so choosing another case number replaces the list instead of
        ' appending to it.
        .Rows.Clear()
        .Refresh()

        .SelectionMode = DataGridViewSelectionMode.FullRowSelect

        ' Four columns, matching the four tab-separated parts of each AddItem call; column 1 is
        ' Datum, which SortCompare compares as dates.
        .FormatString = "<Datei|<Datum|<Bemerkung|<Schlagwort"


        enumDocuments = documents.GetEnumerator

        Try
          While enumDocuments.MoveNext

            dsDocument = enumDocuments.Current

            ' Only the date part of Dokumentdatum is shown, so documents of the same day compare
            ' equal in the Datum column whatever their time.
            .AddItem(dsDocument.Dateiname & vbTab &
                     dsDocument.Dokumentdatum.Date & vbTab &
                     dsDocument.Bemerkung & vbTab &
                     dsDocument.Schlagwort)

            ' Select() gives the grid focus; it does not move the selection to this row.
            If dsDocument.RecordID = mDocumentNr Then
              'die Nummer schon gegeben ist, das Dokument nach der Nummer anzeigen
              RAGridII1.Select()
            End If

          End While
        Finally
          ' Finally disposes the enumerator even when AddItem throws; the outer Catch then reports
          ' the error.
          enumDocuments.Dispose()
        End Try


      End With


      With RAGridII1
        .ColumnHeadersVisible = True
        .AllowUserToAddRows = False

        ' The first row is preselected so OK works without a click; on an empty list nothing is
        ' selected.
        If .Rows.Count > 0 Then
          .Rows(0).Selected = True
        End If
      End With

    Catch ex As Exception
      MsgBox("Fehler: " & ex.Message)
    End Try

  End Sub

  ''' <summary>
  ''' Gibt die Daten des Dokuments als Dataset  zurück
  ''' </summary>
  ''' <param name="oRow">DataGridViewRow</param>
  ''' <returns>DataSet oder Null</returns>
  Private Function GetDMSDocument(ByVal oRow As DataGridViewRow) As bu.dms.Data.DMSDocumentFields
    Dim enumDocuments As IEnumerator(Of bu.dms.Data.DMSDocumentFields)
    Dim dsDocument As bu.dms.Data.DMSDocumentFields = Nothing


    ' Linear search on the file name in cell 0. The first document with that name wins, so two
    ' documents with the same name both resolve to the first one; Nothing is returned when no name
    ' matches.
    enumDocuments = mDocuments.GetEnumerator

    Try
      While enumDocuments.MoveNext

        If oRow.Cells(0).Value.ToString() = enumDocuments.Current.Dateiname Then
          dsDocument = enumDocuments.Current
          Exit While
        End If
      End While
    Finally
      enumDocuments.Dispose()
    End Try

    Return dsDocument
  End Function

#End Region

#Region "Perform Double/Click or Selected Row/OK_Click"
  ''' <summary>
  ''' Führt das Ergeignis des Windows Buttons aus und schliesst das Form
  ''' </summary>
  Private Sub SetSelectedDocument(ByVal bAlsPDF As Boolean)
    ' Builds one clsEGVPDocument per selected grid row, then fills the result fields from the last
    ' one added and sets DialogResult.
    Dim dms As bu.dms.Data.DMSDocument
    Dim selectedDoc As clsEGVPDocument

    ' Nothing loaded yet, for example OK before a case number was chosen: the dialog is cancelled
    ' instead of searching an empty list.
    If mDocuments Is Nothing OrElse mDocuments.Count = 0 Then
      Me.DialogResult = Windows.Forms.DialogResult.Cancel
      Exit Sub
    End If

    For Each row As DataGridViewRow In RAGridII1.SelectedRows

      mEAkteDocumentFields = GetDMSDocument(row)
      dms = New bu.dms.Data.DMSDocument(mEAkteDocumentFields)

      selectedDoc = New clsEGVPDocument
      Try
        ' With the checkbox ticked, .msg files are requested as PDF and all others as the original
        ' file; unticked, every file is requested as PDF. Example: ticked with Brief.msg gives the
        ' PDF copy, ticked with Brief.docx gives the original.
        If bAlsPDF Then
          ' wurde der Pfad der elektronischen Akte ausgewählt, lokale Sperre aufheben
          If mEAkteDocumentFields.Dateiname.ToLower.EndsWith(".msg") Then
            selectedDoc.FullName =
                    dms.GetDMSFile(bu.dms.Data.DMSDocument.FileCopyType.PDF)
          Else
            selectedDoc.FullName =
                    dms.GetDMSFile(bu.dms.Data.DMSDocument.FileCopyType.OrgFileCopy)
          End If
        Else
          selectedDoc.FullName = dms.GetDMSFile(bu.dms.Data.DMSDocument.FileCopyType.PDF)
        End If

        selectedDoc.Bezeichnung = mEAkteDocumentFields.Bemerkung
        selectedDoc.DisplayName = dms.Dateiname
        selectedDoc.AktenNr = dms.Akte.Akte(False)
        ' Name is only the file part of the fetched path, while DisplayName keeps the file name
        ' from the DMS.
        selectedDoc.Name = New IO.FileInfo(selectedDoc.FullName).Name
        selectedDoc.Datum = mEAkteDocumentFields.Dokumentdatum
        selectedDoc.Nr = mEAkteDocumentFields.RecordID
        selectedDoc.Selected = True
        SelectedDocuments.Add(selectedDoc)

      Catch ex As Exception
        ' A failure for one row shows a message and the loop goes on with the next row, so the
        ' remaining rows can still be added.
        galvolin.common.ramain.RARuntime.Instance.RAMsgBoxEx("Dokument " & row.Cells("Datei").Value &
                                          " kann nicht als Anlage eingefügt werden. Die Datei ist nicht vorhanden.",
                                          "E-Akte Dokument",
                                          MessageBoxButtons.OK)
      End Try

    Next

    ' Read again from the current row, not the last selected one, so DocumentFields reflects the
    ' row that has focus.
    mEAkteDocumentFields = GetDMSDocument(RAGridII1.CurrentRow)
    dms = New bu.dms.Data.DMSDocument(mEAkteDocumentFields)

    ' Every fetch failed or no row was selected: the dialog is cancelled.
    If SelectedDocuments.Count = 0 Then
      Me.DialogResult = Windows.Forms.DialogResult.Cancel
      Exit Sub
    End If

    ' With several selected rows, only the last document added feeds OrgFileName, FileEGVP,
    ' FilePath and Datum; the full set stays in SelectedDocuments.
    selectedDoc = SelectedDocuments(SelectedDocuments.Count - 1)
    OrgFileName = selectedDoc.DisplayName
    OrgFileNameVisible = True
    mFile = selectedDoc.FullName
    FileEGVP = mFile
    FilePath = mFile
    Datum = selectedDoc.Datum
    DatumFrmEAktenVisible = True
    dms = Nothing

    ' An empty path means no file was delivered; the message names the current row, not the
    ' document that mFile came from.
    If String.IsNullOrEmpty(mFile) Then
      galvolin.common.ramain.RARuntime.Instance.RAMsgBoxEx("Dokument " & RAGridII1.CurrentRow.Cells("Datei").Value.ToString() &
        " kann nicht als Anlage eingefügt werden. Die Datei ist nicht vorhanden.",
        "E-Akte Dokument",
        MessageBoxButtons.OK)

      Me.DialogResult = Windows.Forms.DialogResult.Cancel
    Else
      ' Setting DialogResult on a modal form closes it, so this ends the dialog.
      Me.DialogResult = Windows.Forms.DialogResult.OK
    End If

  End Sub
#End Region

#Region "GridIII Column HeadClick Sortierung"

  ''' <summary>
  ''' Click auf einen Kopfpunkt in der Columnüberschrift.
  ''' Sortierung ist integriert.
  ''' </summary>
  ''' <param name="sender"></param>
  ''' <param name="e"></param>
  Private Sub RAGridII1_ColumnHeaderMouseClick(sender As Object, e As DataGridViewCellMouseEventArgs) Handles RAGridII1.ColumnHeaderMouseClick
    ' First click on any column sorts it descending, and a click on the sorted column flips the
    ' direction. A click on another column clears the old glyph and keeps the current direction.
    ' Example: Datum descending, a click on Datei gives Datei descending, and a second click gives
    ' Datei ascending.
    If iChoiceSortIndex = -1 Then
      iChoiceSortIndex = e.ColumnIndex
      iChoiceSortOrder = System.ComponentModel.ListSortDirection.Descending
      RAGridII1.Columns(iChoiceSortIndex).HeaderCell.SortGlyphDirection = SortOrder.Descending
    Else
      If iChoiceSortIndex = e.ColumnIndex Then
        If iChoiceSortOrder = System.ComponentModel.ListSortDirection.Ascending Then
          iChoiceSortOrder = System.ComponentModel.ListSortDirection.Descending
          RAGridII1.Columns(iChoiceSortIndex).HeaderCell.SortGlyphDirection = SortOrder.Descending
        Else
          iChoiceSortOrder = System.ComponentModel.ListSortDirection.Ascending
          RAGridII1.Columns(iChoiceSortIndex).HeaderCell.SortGlyphDirection = SortOrder.Ascending
        End If
      Else
        RAGridII1.Columns(iChoiceSortIndex).HeaderCell.SortGlyphDirection = SortOrder.None
        iChoiceSortIndex = e.ColumnIndex
      End If

      ' The new column's glyph must show the direction that was kept.
      If iChoiceSortOrder = System.ComponentModel.ListSortDirection.Ascending Then
        RAGridII1.Columns(iChoiceSortIndex).HeaderCell.SortGlyphDirection = SortOrder.Ascending
      Else
        RAGridII1.Columns(iChoiceSortIndex).HeaderCell.SortGlyphDirection = SortOrder.Descending
      End If

    End If

    RAGridII1.Sort(RAGridII1.Columns(iChoiceSortIndex), iChoiceSortOrder)

  End Sub

  ''' <summary>
  ''' Datum cells are compared as dates, because the text of a date need not order like the date
  ''' itself. Empty cells and text that is not a date count as Date.MinValue, so they come first in
  ''' ascending order.
  ''' </summary>
  Private Sub RAGridII1_SortCompare(sender As Object, e As System.Windows.Forms.DataGridViewSortCompareEventArgs) Handles RAGridII1.SortCompare
    Dim iReturn As Integer

    If e.Column.Name = "Datum" Then

      Dim dVal1 As Date = Date.MinValue
      Dim dVal2 As Date = Date.MinValue

      If e.CellValue1 IsNot Nothing AndAlso IsDate(e.CellValue1) Then dVal1 = CDate(e.CellValue1)
      If e.CellValue2 IsNot Nothing AndAlso IsDate(e.CellValue2) Then dVal2 = CDate(e.CellValue2)

      ' Two unreadable dates compare as equal.
      If dVal1 = Date.MinValue AndAlso dVal2 = Date.MinValue Then
        iReturn = 0

      Else

        iReturn = dVal1.CompareTo(dVal2)
      End If

    Else

      ' Other columns use string CompareTo, which is culture-aware, and a missing cell value is
      ' treated as the empty string.
      If e.CellValue1 IsNot Nothing AndAlso e.CellValue2 IsNot Nothing Then
        iReturn = e.CellValue1.ToString().CompareTo(e.CellValue2.ToString())

      ElseIf e.CellValue1 IsNot Nothing AndAlso e.CellValue2 Is Nothing Then
        iReturn = e.CellValue1.ToString().CompareTo(String.Empty)

      ElseIf e.CellValue1 Is Nothing AndAlso e.CellValue2 IsNot Nothing Then
        iReturn = String.Empty.CompareTo(e.CellValue2.ToString())

      Else
        iReturn = 0

      End If

    End If
    ' Handled tells the grid to use SortResult instead of its own comparison.
    e.Handled = True
    e.SortResult = iReturn

  End Sub
#End Region

End Class
