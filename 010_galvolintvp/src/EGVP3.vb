' Hosts the document list for an outgoing EGVP message. Files come from the file system, the
' clipboard, an electronic file store or the command string. Each one becomes a grid row and is
' registered in the shared clsEGVPDocumentList, keyed by full path. The row cells hold remark,
' date, print target, copies and signing flag, and the Documents property reads them back,
' resolving each displayed name to its path through that list. AddBeteiligung and AddDocuments
' fill Beteiligung and Dokument structures from address and grid data, and DoAction drives
' XPSAbschluss1_ButtonClick, which can zip the message file. GridColumns must be set before
' SetGridColumns builds the columns, and EGVP_Load prepares runtime state before the command
' string is evaluated.
Option Explicit On

Imports Microsoft.Win32
Imports System.Text.RegularExpressions
Imports galvolin.stm
Imports galvolin.ui
Imports galvolin.common.contracts
Imports galvolin.common.razip
Imports galvolin.common.ramain
Imports galvolin.common.xtrace
Imports galvolin.bu.dms

Imports System.Xml
Imports System.Xml.Schema
Imports System.IO

Partial Public Class EGVP3
    Inherits UserControl

#Region "Controls"
    ''' <summary>
    ''' Only forwards to the base class, which raises Load; the actual setup runs in EGVP_Load,
    ''' which handles that event.
    ''' </summary>
    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        MyBase.OnLoad(e)
    End Sub

    ''' <summary>
    ''' Shows or hides the file-number control and Label2 together; the getter reports only the
    ''' control's visibility, so Label2 can differ after ShowAkte changes the control alone.
    ''' </summary>
    <System.ComponentModel.Browsable(True)>
    <System.ComponentModel.Category("galvolin.bu.egvp3")>
    <System.ComponentModel.DefaultValue(True)>
    Public Property AktenNrControlVisible() As Boolean
        Get
            Return AktennrControl1.Visible
        End Get
        Set(value As Boolean)
            AktennrControl1.Visible = value
            Label2.Visible = value
        End Set
    End Property

    ''' <summary>
    ''' Setting the row count discards every column and row and rebuilds the columns from
    ''' mGridColumns through SetGridColumns, which then sets RowCount to this value. Documents
    ''' already listed disappear from the grid, while their entries in clsEGVPDocumentList stay.
    ''' </summary>
    <System.ComponentModel.Category("galvolin.bu.egvp3")>
    <System.ComponentModel.DefaultValue(11)>
    Public Property DocumentRows() As Integer
        Get
            Return igrdDokumentRows
        End Get
        Set(value As Integer)
            igrdDokumentRows = value
            grdDokumente.ClearSelection()
            grdDokumente.Columns.Clear()
            grdDokumente.Rows.Clear()
            Documents.Clear()
            SetGridColumns()
        End Set
    End Property

    ''' <summary>
    ''' Builds a fresh list on each call by walking every grid row; rows whose Name cell is empty
    ''' are skipped, so blank padding rows never appear. Each item carries the full path, remark,
    ''' print target, copies text and signing flag.
    ''' </summary>
    Public ReadOnly Property Documents() As List(Of EGVPDocumentsItem)
        Get
            Dim strFile As String = String.Empty
            Dim strComment As String = String.Empty
            Dim strDrucken As String = String.Empty
            Dim strKopien As String = String.Empty
            Dim blSig As Boolean

            Dim li As New List(Of EGVPDocumentsItem)

            ' Cell readers that turn an empty or missing value into an empty string, 0 or False;
            ' the numeric reader uses EditedFormattedValue so a copies count still being typed is
            ' included.
            Dim GetStringPropertyFromRow As Func(Of DataGridViewRow, String, String) = Function(row As DataGridViewRow, propName As String) IIf(String.IsNullOrEmpty(CStr(row.Cells(propName).Value)), "", row.Cells(propName).Value)
            Dim GetNumericPropertyFromRow As Func(Of DataGridViewRow, String, Integer) = Function(row As DataGridViewRow, propName As String) IIf(String.IsNullOrEmpty(CStr(row.Cells(propName).EditedFormattedValue)), 0, row.Cells(propName).EditedFormattedValue)
            Dim GetBoolPropertyFromRow As Func(Of DataGridViewRow, String, Boolean) = Function(row As DataGridViewRow, propName As String) IIf(row.Cells(propName).Value IsNot Nothing, row.Cells(propName).Value, False)
            Dim bSign As Boolean

            ' Any exception while reading rows, for example a lookup of a column name the grid
            ' lacks, is swallowed and the items collected so far are returned.
            Try
                With grdDokumente
                    ' Schritt über jede Zeile
                    For Each row As DataGridViewRow In .Rows
                        strFile = GetStringPropertyFromRow(row, "Name")
                        If Not String.IsNullOrEmpty(strFile) Then
                            strComment = GetStringPropertyFromRow(row, "Bemerkung")
                            strDrucken = GetStringPropertyFromRow(row, "Drucken")
                            strKopien = GetNumericPropertyFromRow(row, "Kopien").ToString()
                            ' bSign is assigned only while parameter 13009 is active; otherwise it
                            ' stays False for every row.
                            If AufParameterAktiv(13009, 0) Then bSign = GetBoolPropertyFromRow(row, "Sig.")

                            ' The copies text is passed only when the Kopien flag is set in
                            ' mGridColumns, otherwise an empty string; a blank copies cell reads
                            ' as 0 and is passed as "0".
                            If (mGridColumns And GridColumnType.Kopien) = GridColumnType.Kopien Then
                                ' The cell shows the display name; GetFilePathFromFileNameOnCell
                                ' turns it back into the full path registered in
                                ' clsEGVPDocumentList, and ToDruckEnum maps the print text to a
                                ' DruckZiel.
                                li.Add(New EGVPDocumentsItem(GetFilePathFromFileNameOnCell(strFile), strComment, ToDruckEnum(strDrucken), strKopien, bSign))
                            Else
                                li.Add(New EGVPDocumentsItem(GetFilePathFromFileNameOnCell(strFile), strComment, ToDruckEnum(strDrucken), String.Empty, bSign))
                            End If
                        End If
                    Next
                End With
            Catch ex As Exception
            End Try

            Return li
        End Get
    End Property

    Public ReadOnly Property sPreviewFile() As String
        Get
            Return m_sPreviewFile
        End Get
    End Property

    ''' <summary>
    ''' The value lives in modPublic and is therefore shared; every assignment, even of an unchanged
    ''' value, re-runs EvaluateCommandParameter, which applies the file number, address number and
    ''' files named in it.
    ''' </summary>
    Public Property CommandString() As String
        Get
            CommandString = modPublic.CommandString
        End Get

        Set(ByVal value As String)
            Dim thisCommandString As String = value
            modPublic.CommandString = thisCommandString
            EvaluateCommandParameter()
        End Set
    End Property

    ''' <summary>
    ''' Empty unless the file-number control is valid and has a loaded file; otherwise it takes the
    ''' court participant at position 1 and extracts the court code from that address's note through
    ''' GetGkz, which prefers m_lAdressNr when the command string supplied an address.
    ''' </summary>
    Public ReadOnly Property sGerichtsAkz() As String
        Get
            If AktennrControl1.IsOk AndAlso AktennrControl1.Akte IsNot Nothing Then
                sGerichtsAkz = GetGkz(AktennrControl1.Akte.colAktenbeteiligte.LiefereBeteiligten(RABeteiligtenArt.ljBetGericht, 1).lAdressnummer)
            Else
                sGerichtsAkz = String.Empty
            End If
        End Get
    End Property

    ''' <summary>
    ''' Hides the inherited member and returns the base control's active control typed as Object.
    ''' </summary>
    Public Shadows ReadOnly Property ActiveControl() As Object
        Get
            Return MyBase.ActiveControl
        End Get
    End Property

    ''' <summary>
    ''' Unlike AktenNrControlVisible, this leaves Label2 unchanged and keeps the value in
    ''' m_bShowAkte, which the getter returns instead of reading the control.
    ''' </summary>
    <System.ComponentModel.Browsable(True)>
    <System.ComponentModel.Category("galvolin.bu.egvp3")>
    <System.ComponentModel.DefaultValue(True)>
    Public Property ShowAkte() As Boolean
        Get
            ShowAkte = m_bShowAkte
        End Get
        Set(ByVal value As Boolean)
            m_bShowAkte = value
            AktennrControl1.Visible = value
        End Set
    End Property

    ''' <summary>
    ''' Toggles both count labels together; lblDocCount's text is refreshed in
    ''' grdDokumente_CellLeave.
    ''' </summary>
    <System.ComponentModel.Browsable(True)>
    <System.ComponentModel.Category("galvolin.bu.egvp3")>
    <System.ComponentModel.DefaultValue(False)>
    Public Property ShowAnzahlDokumente() As Boolean
        Get
            ShowAnzahlDokumente = m_bShowAnzahlDokumente
        End Get
        Set(ByVal value As Boolean)
            m_bShowAnzahlDokumente = value
            lblCount.Visible = value
            lblDocCount.Visible = value
        End Set
    End Property

    ''' <summary>
    ''' Stored in m_bLocked only; setting it changes no control.
    ''' </summary>
    Public Property Locked() As Boolean
        Get
            Locked = m_bLocked
        End Get
        Set(ByVal value As Boolean)
            m_bLocked = value
        End Set
    End Property

    ''' <summary>
    ''' Maps directly to the caption display of the fraDokumente group box.
    ''' </summary>
    Public Property ShowFrame() As Boolean
        Get
            ShowFrame = fraDokumente.ShowCaption
        End Get
        Set(ByVal value As Boolean)
            fraDokumente.ShowCaption = value
        End Set
    End Property

    <System.ComponentModel.Browsable(True)>
    <System.ComponentModel.Category("galvolin.bu.egvp3")>
    <System.ComponentModel.DefaultValue("Dokumente")>
    Public Property FrameCaption() As String
        Get
            FrameCaption = fraDokumente.Text
        End Get
        Set(ByVal value As String)
            fraDokumente.Text = value
        End Set
    End Property

    ''' <summary>
    ''' Stores the number and copies the frame's back colour to FlowLayoutPanel1 so both areas
    ''' match.
    ''' </summary>
    Public Property FrameStyle() As Integer
        Get
            FrameStyle = m_lFrameStyle
        End Get
        Set(ByVal value As Integer)
            m_lFrameStyle = value
            FlowLayoutPanel1.BackColor = fraDokumente.BackColor
        End Set
    End Property
    ''' <summary>
    ''' Only stores the flags; the grid changes when SetGridColumns next runs, from Form_Load or the
    ''' DocumentRows setter. Documents, AddDocumentsToGrid and the grid events find columns by the
    ''' names Name, Bemerkung, Datum, Drucken, Kopien and Sig., so those lookups depend on the flags
    ''' set here.
    ''' </summary>
    <System.ComponentModel.Browsable(True)>
    <System.ComponentModel.Category("galvolin.bu.egvp3")>
    <System.ComponentModel.DefaultValue(GridColumnType.Datei)>
    Public Property GridColumns() As GridColumnType
        Get
            GridColumns = mGridColumns
        End Get
        Set(ByVal value As GridColumnType)
            mGridColumns = value
        End Set
    End Property
#End Region

#Region "Member"
    ''' <summary>
    ''' Column flags combined with Or, as in UserControl_InitProperties; SetGridColumns tests them
    ''' with Contains and Documents with a bitwise And.
    ''' </summary>
    Private mGridColumns As GridColumnType
    Dim m_sUrkunde As String
    Dim m_sNotarName As String
    Dim m_lBtnZip As Integer
    ''' <summary>
    ''' Grid indexes filled by SetGridColumns; mnuTextspeicher_Click uses them to write the file and
    ''' date cells of the current row.
    ''' </summary>
    Dim m_iCalendarCol As Integer
    Dim m_iDateiCol As Integer = 0
    ''' <summary>
    ''' Set only when the Datei flag builds the file column; grdDokumente_CellValueChanged
    ''' propagates print targets only while it is not Nothing and reads its Index.
    ''' </summary>
    Dim m_dateiColumn As DateiColumn
    Dim m_bShowAkte As Boolean
    Dim m_bShowAnzahlDokumente As Boolean
    Dim m_lFrameStyle As Integer
    ''' <summary>
    ''' Set by DoAction whenever the text passed in contains HideEAkte.
    ''' </summary>
    Dim m_bHideEAkte As Boolean
    ''' <summary>
    ''' Decides whether DoAction returns 1 and whether the send and zip branches of
    ''' XPSAbschluss1_ButtonClick act at all.
    ''' </summary>
    Dim m_bSerialized As Boolean
    Dim m_sPreviewFile As String
    Dim m_sGridHeader As String
    Dim m_bLocked As Boolean
    ''' <summary>
    ''' Address number taken from the command string's Adresse entry; when above zero, GetGkz uses
    ''' it in place of the number it is given.
    ''' </summary>
    Dim m_lAdressNr As Integer
    ''' <summary>
    ''' Label of the electronic-file print target, set in EGVP_Load before
    ''' UserControl_InitProperties; ToDruckEnum compares print-cell texts with it.
    ''' </summary>
    Dim mEAkteOrELO As String = String.Empty
#End Region
#Region "WinApi2"
    Dim m_iCmdBrose As Short

    ''' <summary>
    ''' Standard Windows clipboard format identifiers as defined by the Win32 API.
    ''' </summary>
    Private Const CF_BITMAP As Short = 2
    Private Const CF_DIB As Short = 8
    Private Const CF_DIBV5 As Short = 17
    Private Const CF_DIF As Short = 5
    Private Const CF_DSPBITMAP As Integer = 130
    Private Const CF_DSPENHMETAFILE As Integer = 142
    Private Const CF_DSPMETAFILEPICT As Integer = 131
    Private Const CF_DSPTEXT As Integer = 129
    Private Const CF_ENHMETAFILE As Short = 14
    Private Const CF_GDIOBJFIRST As Integer = 768
    Private Const CF_GDIOBJLAST As Integer = 1023
    Private Const CF_HDROP As Short = 15
    Private Const CF_LOCALE As Short = 16
    Private Const CF_METAFILEPICT As Short = 3
    Private Const CF_OEMTEXT As Short = 7
    Private Const CF_OWNERDISPLAY As Integer = 128
    Private Const CF_PALETTE As Short = 9
    Private Const CF_PENDATA As Short = 10
    Private Const CF_PRIVATEFIRST As Integer = 512
    Private Const CF_PRIVATELAST As Integer = 767
    Private Const CF_RIFF As Short = 11
    Private Const CF_SYLK As Short = 4
    Private Const CF_TEXT As Short = 1
    Private Const CF_WAVE As Short = 12
    Private Const CF_TIFF As Short = 6
    Private Const CF_UNICODETEXT As Short = 13

    ''' <summary>
    ''' Win32 imports: ShellExecuteA opens a file or runs an operation through the shell, and
    ''' SetParent re-parents a window; both take window handles as Integer.
    ''' </summary>
    Private Declare Function ShellExecute Lib "shell32.dll" _
                               Alias "ShellExecuteA" _
                               (ByVal hWnd As Integer, _
                                ByVal lpOperation As String, _
                                ByVal lpFile As String, _
                                ByVal lpParameters As String, _
                                ByVal lpDirectory As String, _
                                ByVal nShowCmd As Integer) As Integer
    Private Declare Function SetParent Lib "user32" (ByVal hWndChild As Integer, ByVal hWndNewParent As Integer) As Integer
#End Region

#Region "LokaleKons"
    ''' <summary>
    ''' Default grid row count, matching the DefaultValue(11) on DocumentRows.
    ''' </summary>
    Dim igrdDokumentRows As Integer = 11
    Dim offset_left_cmdDocButton As Integer = 115
    Dim offset_top_cmdDocButton As Integer = 15
    ''' <summary>
    ''' Gap in pixels between the first column's right edge and cmdDocFile, applied in
    ''' grdDokumente_ColumnWidthChanged.
    ''' </summary>
    Dim offset_ColumnWidthChanged_cmdDocButton As Integer = 4
    ''' <summary>
    ''' First and last grid rows filled by the latest AddDocumentsToGrid call;
    ''' grdDokumente_CellValueChanged spreads a print choice across this range, and -1 in
    ''' m_iFirstGroupRow marks no group.
    ''' </summary>
    Dim m_iFirstGroupRow As Integer = 0
    Dim m_iLastGroupRow As Integer = 0

#End Region

    ''' <summary>
    ''' Choices for the print combo when no electronic file is in the data pool: an empty entry and
    ''' Drucken, filled in Form_Load.
    ''' </summary>
    Dim colDruckAuswahl As New Collection
    ''' <summary>
    ''' Fills the status and signature-level lists, rebuilds the grid columns from mGridColumns and
    ''' sets header text and font; it must run after GridColumns is set, as
    ''' UserControl_InitProperties does.
    ''' </summary>
    Private Sub Form_Load()
        Dim i As Integer

        AktennrControl1.lLeseart = 34

        With cboStatus
            .Items.Clear()
            .AddItem("nicht signiert")
            .AddItem("zu signieren")
            .AddItem("signiert")
            .ListIndex = 0
        End With

        With cboSignaturNiveau
            .Items.Clear()
            .AddItem("ohne Signatur")
            .AddItem("fortgeschrittene Signatur")
            .AddItem("qualifizierte Signatur")
            ' Preselects the last entry, the qualified signature.
            .ListIndex = .ListCount() - 1
        End With

        With grdDokumente
            ' The grid is disabled while rows and columns are cleared and rebuilt, then enabled
            ' again with columns filling the width.
            .SuspendLayout()
            If .Enabled() Then .Enabled = False
            .Rows.Clear()
            .ClearSelection()
            .Columns.Clear()
            SetGridColumns()
            .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
            .Enabled = True
        End With

        ' Caption der Gruppenbox auf leerzeichen, da sonst die Held dr gruppenbox nicht sichtabar ist
        fraDokumente.Text = " "

        Label16.Text = "Dateigröße Dokumente:"
        ' Without an electronic file in the data pool, column index 3 is headed Drucken. With the
        ' default flags from UserControl_InitProperties the order is Datei, Bemerkung, Datum,
        ' Druck, so index 3 is the print column. The print choices are then limited to
        ' colDruckAuswahl.
        If KeineEAkteImDatenpool(False) Then
            grdDokumente.Columns(3).HeaderText = "Drucken"
            colDruckAuswahl.Add("")
            colDruckAuswahl.Add("Drucken")
        End If

        grdDokumente.ColumnHeadersDefaultCellStyle.Font = New Font("Segoe UI", 10, FontStyle.Bold)
    End Sub

    ''' <summary>
    ''' Appends one column per flag in a fixed order, so indexes depend on the flags; with Datei,
    ''' Bemerkung, Datum, Druck and Kopien they run 0 to 4. The signature column also needs
    ''' parameter 13008. Existing columns are not cleared here, so callers clear first. RowCount
    ''' then supplies igrdDokumentRows empty rows, since EGVP_Load turns off user-added rows.
    ''' </summary>
    Private Sub SetGridColumns()
        With grdDokumente
            .TabIndex = fraDokumente.TabIndex + 1
            If mGridColumns.Contains(GridColumnType.Datei) Then
                m_dateiColumn = New DateiColumn
                m_iDateiCol = .Columns.Add(m_dateiColumn)
            Else
                ' Without a file column the menu button placed beside it is hidden.
                cmdDocFile.Visible = False
            End If

            If mGridColumns.Contains(GridColumnType.DokArt) Then
                m_iDateiCol = .Columns.Add(New DokumentenArtColumn)
            End If

            If mGridColumns.Contains(GridColumnType.Bemerkung) Then
                .Columns.Add(New BemerkungColumn())
            End If

            If mGridColumns.Contains(GridColumnType.Datum) Then
                Dim datum As New DatumColumn
                m_iCalendarCol = .Columns.Add(datum)
            End If

            If mGridColumns.Contains(GridColumnType.Druck) Then
                .Columns.Add(New DruckColumn())
            End If

            If mGridColumns.Contains(GridColumnType.Status) Then
                .Columns.Add(New StatusColumn())
            End If

            If mGridColumns.Contains(GridColumnType.Kopien) Then
                .Columns.Add(New KopieColumn())
            End If

            If AufParameterAktiv(13008, 0) AndAlso mGridColumns.Contains(GridColumnType.Signatur) Then
                .Columns.Add(New SignaturColumn())
            End If

            .RowCount = igrdDokumentRows
        End With
    End Sub

    ''' <summary>
    ''' Leaving a cell of the Name column recounts Documents, that is rows with a non-empty name,
    ''' for the count label.
    ''' </summary>
    Private Sub grdDokumente_CellLeave(sender As Object, e As System.Windows.Forms.DataGridViewCellEventArgs) Handles grdDokumente.CellLeave
        If grdDokumente.Columns(e.ColumnIndex).Name = "Name" Then
            lblDocCount.Text = Documents.Count.ToString()
        End If
    End Sub

    Private Sub grdDokumente_CellMouseMove(sender As Object, e As System.Windows.Forms.DataGridViewCellMouseEventArgs) Handles grdDokumente.CellMouseMove
    End Sub
    ''' <summary>
    ''' Scrolling drops the highlight of the current row, and entering any cell highlights its row
    ''' again, so the row being edited stays marked.
    ''' </summary>
    Private Sub grdDokumente_Scroll(sender As Object, e As System.Windows.Forms.ScrollEventArgs) Handles grdDokumente.Scroll
        grdDokumente.CurrentRow.Selected = False
    End Sub
    Private Sub grdDokumente_TabNewRow(sender As Object, e As System.Windows.Forms.DataGridViewCellEventArgs) Handles grdDokumente.CellEnter
        grdDokumente.CurrentRow.Selected = True
    End Sub

    ''' <summary>
    ''' For a cell that edits through a combo box, it restricts the choices to colDruckAuswahl when
    ''' no electronic file is in the data pool, then sends F4 so the drop-down opens at once and a
    ''' single click is enough.
    ''' </summary>
    Private Sub grdDokumente_CellClickNeedOnlyOnceOnColumnDrucken(sender As Object, e As DataGridViewCellEventArgs)
        If grdDokumente.Item(e.ColumnIndex, e.RowIndex).EditType IsNot Nothing Then
            ' The editing type is recognised by its full type name.
            If grdDokumente.Item(e.ColumnIndex, e.RowIndex).EditType.ToString() = "System.Windows.Forms.DataGridViewComboBoxEditingControl" Then
                If KeineEAkteImDatenpool(False) Then
                    CType(grdDokumente.Item(e.ColumnIndex, e.RowIndex), DruckCell).DataSource() = colDruckAuswahl
                End If
                SendKeys.Send("{F4}")
            End If
        End If
    End Sub

    ''' <summary>
    ''' DataGriedView1_CellEnter
    ''' auf ersteter spalte in EditMode schalten um den cursor in das Datum feld zu setzten
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub grdDokumente_ChangeEditModeFirstColumn(sender As Object, e As System.Windows.Forms.DataGridViewCellEventArgs) Handles grdDokumente.CellEnter
        ' Switched on every cell entry so that reaching a cell by mouse or keyboard starts editing
        ' immediately and the cursor lands in the field.
        grdDokumente.EditMode = DataGridViewEditMode.EditOnEnter
    End Sub

    ''' <summary>
    ''' Keeps cmdDocFile beside the first column: at a column width of 200 its Left becomes 204.
    ''' </summary>
    Private Sub grdDokumente_ColumnWidthChanged(sender As Object, e As System.Windows.Forms.DataGridViewColumnEventArgs) Handles grdDokumente.ColumnWidthChanged
        If e.Column.Index = 0 Then
            cmdDocFile.Left = e.Column.Width + offset_ColumnWidthChanged_cmdDocButton
        End If
    End Sub

    ''' <summary>
    ''' Key handler in the older key-code form; on Delete it recomputes the size display and appends
    ''' an empty row.
    ''' </summary>
    Private Sub grdDokumente_KeyDown(ByRef KeyCode As Short, ByRef Shift As Short)
        If KeyCode = System.Windows.Forms.Keys.Delete Then
            AktualisiereDocSize()
            grdDokumente.Rows.Add()
        End If
    End Sub

    ''' <summary>
    ''' Loads electronic-file documents for the current file number; only when at least one is found
    ''' is the selection shown and its result appended to the grid. Exceptions are swallowed, so a
    ''' failure adds nothing and shows nothing.
    ''' </summary>
    Public Sub mnuEAkte_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuEAkte.Click
        Try
            Dim docs As New EGVPDocuments
            If docs.GetEAkteDocuments(DocumentType.EAkte3, AktennrControl1.Aktennummer, 0) > 0 Then
                docs.Show(False)

                AddDocumentsToGrid(docs.ToList())
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Turns clipboard content into files and adds them. Text is tried first and saved as a
    ''' temporary .txt, then the bitmap-type formats are saved as .bmp, then a dropped file list is
    ''' taken as is. Only one branch runs, so text wins over an image when both are present.
    ''' </summary>
    Public Sub mnuEinfugen_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuEinfugen.Click
        Dim StringCollection As New System.Collections.Specialized.StringCollection
        Dim sTempFilename As String = ""
        Try
            If Clipboard.GetDataObject.GetDataPresent(DataFormats.Text) = True Then
                Dim strClipboardContent As String
                strClipboardContent = Clipboard.GetText(TextDataFormat.Text)
                sTempFilename = SaveText(strClipboardContent)
                If Not String.IsNullOrEmpty(sTempFilename) AndAlso File.Exists(sTempFilename) Then
                    StringCollection.Add(sTempFilename)
                End If
            ElseIf Clipboard.GetDataObject.GetDataPresent(DataFormats.Dib) = True Or Clipboard.GetDataObject.GetDataPresent(DataFormats.MetafilePict) = True Or Clipboard.GetDataObject.GetDataPresent(DataFormats.Bitmap) = True Then
                sTempFilename = SavePicture()
                If Not String.IsNullOrEmpty(sTempFilename) AndAlso File.Exists(sTempFilename) Then
                    StringCollection.Add(sTempFilename)
                End If
            ElseIf Clipboard.GetDataObject.GetDataPresent(DataFormats.FileDrop) = True Then
                If Clipboard.ContainsFileDropList() Then
                    StringCollection = Clipboard.GetFileDropList()
                End If
            End If
            If StringCollection.Count > 0 Then
                ' Clearing the clipboard afterwards makes ShowMenu hide the paste entry until new
                ' content arrives.
                SaveClipboardFiles(StringCollection)
                Clipboard.Clear()
                RARuntime.Instance.RAMsgBoxEx(My.Resources.SaveClipboardFiles_Success, "Anlagen", MessageBoxButtons.OK)
            Else
                RARuntime.Instance.RAMsgBoxEx(My.Resources.Err_SaveClipboardFiles, "Anlagen", MessageBoxButtons.OK)
            End If
        Catch ex As Exception
        Finally
            StringCollection = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Writes the text to the next unused Zwischenablage#####.txt in the temp folder and returns
    ''' that path, so earlier pastes are never overwritten.
    ''' </summary>
    Private Function SaveText(ByVal sString As String) As String
        GetTempDirectory()
        Dim sFileName As String = GetTempName("Zwischenablage", ".txt")
        My.Computer.FileSystem.WriteAllText(sFileName, sString, False)
        Return sFileName
    End Function

    ''' <summary>
    ''' Prefers the Bitmap format and otherwise asks Clipboard.GetImage. If neither yields an image,
    ''' the name is still returned without a file behind it, and the caller's File.Exists check then
    ''' skips it. Any exception returns an empty string.
    ''' </summary>
    Private Function SavePicture() As String
        SavePicture = String.Empty
        Try
            Dim sFileName As String = GetTempName("Zwischenablage", ".bmp")
            Dim myimage As Image
            If Clipboard.GetDataObject.GetDataPresent(DataFormats.Bitmap) = True Then
                myimage = CType(Clipboard.GetDataObject.GetData(DataFormats.Bitmap), Bitmap)
            Else
                myimage = System.Windows.Forms.Clipboard.GetImage()
            End If

            If Not myimage Is Nothing Then
                myimage.Save(sFileName)
            End If
            SavePicture = sFileName
        Catch ex As Exception
            SavePicture = ""
        End Try
    End Function

    ''' <summary>
    ''' Counts upward from 1 with five-digit padding until a name is free. Example: if
    ''' Zwischenablage00001.txt and Zwischenablage00002.txt exist, Zwischenablage00003.txt is
    ''' returned. The file itself is not created here.
    ''' </summary>
    Private Function GetTempName(ByVal sName As String, ByVal [extension] As String) As String
        Dim sTempName As String = String.Empty
        Dim sTempDirectory As String = GetTempDirectory()
        Dim nummer As Integer
        Dim CombineName = Function(k As Integer) StringExtensions.CombinePath(sTempDirectory, sName & k.ToString("D5") & [extension])
        Do
            nummer += 1
            sTempName = CombineName(nummer)
        Loop While IO.File.Exists(sTempName)
        GetTempName = sTempName
    End Function

    ''' <summary>
    ''' Temp folder below the runtime temp path, created on demand so every caller can write into it
    ''' directly.
    ''' </summary>
    Private Function GetTempDirectory() As String
        GetTempDirectory = StringExtensions.CombinePath(RARuntime.Instance.RATempPath, "SELVOLIO\EGVP_TMP\")
        If Not Directory.Exists(GetTempDirectory) Then
            RARuntime.Instance.RACreatePath(GetTempDirectory)
        End If
    End Function

    ''' <summary>
    ''' Wraps each path in a clsEGVPDocument and adds all of them in one AddDocumentsToGrid call, so
    ''' they form one group for print-target propagation.
    ''' </summary>
    Private Sub SaveClipboardFiles(ByRef files As System.Collections.Specialized.StringCollection)
        Dim InsertedList As New List(Of clsEGVPDocument)
        For Each [file] As String In files
            InsertedList.Add(New clsEGVPDocument(New System.IO.FileInfo([file])))
        Next
        AddDocumentsToGrid(InsertedList)
        InsertedList = Nothing
    End Sub

    ''' <summary>
    ''' Multi-select file dialog that accepts only existing files; all chosen files are added as one
    ''' group, and exceptions are swallowed.
    ''' </summary>
    Public Sub mnuFilesystem_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuFilesystem.Click

        Using dlg = New OpenFileDialog()
            Try
                With dlg
                    .CheckFileExists = True
                    .CheckPathExists = True
                    .ValidateNames = True
                    .Multiselect = True

                    If .ShowDialog() = System.Windows.Forms.DialogResult.OK Then
                        Dim files As New List(Of clsEGVPDocument)
                        For Each filename As String In .FileNames
                            Dim doc = New clsEGVPDocument(New IO.FileInfo(filename))
                            ' The remark defaults to the file name without extension, e.g.
                            ' Vertrag.pdf gives Vertrag.
                            doc.Bezeichnung = IO.Path.GetFileNameWithoutExtension(filename)
                            files.Add(doc)
                        Next
                        AddDocumentsToGrid(files)
                    End If
                End With
            Catch ex As Exception

            End Try
        End Using
    End Sub

    ''' <summary>
    ''' Marks the current row as coming from the text store: the file cell gets the literal
    ''' Textspeicher and the date cell the current time, each only if that column exists. Without a
    ''' current cell the exception is swallowed.
    ''' </summary>
    Public Sub mnuTextspeicher_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuTextspeicher.Click

        Try
            With grdDokumente
                If mGridColumns.Contains(GridColumnType.Datei) Then
                    .Item(m_iDateiCol, .CurrentCell.RowIndex).Value = "Textspeicher"
                End If
                If mGridColumns.Contains(GridColumnType.Datum) Then
                    .Item(m_iCalendarCol, .CurrentCell.RowIndex).Value = System.DateTime.Now
                End If
                If mGridColumns.Contains(GridColumnType.Status) Then
                End If
            End With
            AktualisiereDocSize()
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' While a Kopien cell is being edited, the editor text is reduced to its leading valid count
    ''' before the value is committed.
    ''' </summary>
    Private Sub grdDokumenteColumnKopien_CellValidatingEvent(ByVal eventSender As System.Object, _
    ByVal eventArgs As System.Windows.Forms.DataGridViewCellValidatingEventArgs) _
    Handles grdDokumente.CellValidating
        With grdDokumente
            If .Item(eventArgs.ColumnIndex, eventArgs.RowIndex).IsInEditMode Then
                Dim ctl As System.Windows.Forms.Control = .EditingControl

                If .Columns(eventArgs.ColumnIndex).Name = "Kopien" Then
                    ctl.Text = CleanInputNumber(ctl.Text)
                End If
            End If
        End With
    End Sub

    ''' <summary>
    ''' Keeps the leading match of 1 to 99 or a zero followed by 1 to 9, else an empty string.
    ''' Examples: 123 gives 12, 05 gives 05, 0 gives an empty string, and abc gives an empty string.
    ''' </summary>
    Private Function CleanInputNumber(ByVal str As String) As String

        Dim strPattern As String = "\d+"
        strPattern = "^([1-9]{1}[0-9]{0,1}|[0]{1}[1-9]{1})"
        Dim regEx = New Regex(strPattern)
        Return regEx.Match(str).Value
    End Function

    ''' <summary>
    ''' Chooses the column flags (with the signature column only under parameter 13008) before
    ''' Form_Load builds the grid, then sets the display properties.
    ''' </summary>
    Private Sub UserControl_InitProperties()

        If AufParameterAktiv(13008, 0) Then
            GridColumns = GridColumnType.Datei Or GridColumnType.Bemerkung Or GridColumnType.Datum Or GridColumnType.Druck Or GridColumnType.Kopien Or GridColumnType.Signatur
        Else
            GridColumns = GridColumnType.Datei Or GridColumnType.Bemerkung Or GridColumnType.Datum Or GridColumnType.Druck Or GridColumnType.Kopien
        End If

        Form_Load()
        Label2.Visible = True

        ShowAkte = True
        AktenNrControlVisible = True

        ShowFrame = True

        FrameCaption = fraDokumente.Text

        ' The shared document list is emptied before the command string is re-evaluated, so the
        ' registered files are exactly those it names plus any added later.
        clsEGVPDocumentList.Clear()

        ' Aufruf der Routinen, die von der Aufrufliste initiert werden
        CommandString = modPublic.CommandString

        Locked = False
        ' Rows are sized to their contents once the command-string files are in the grid.
        For Each row As DataGridViewRow In grdDokumente.Rows
            grdDokumente.AutoResizeRow(row.Index, DataGridViewAutoSizeRowMode.AllCellsExceptHeader)
        Next
    End Sub

    Private Sub UserControl_Terminate()
    End Sub

    ''' <summary>
    ''' Shows the loaded file's short info, or clears it, without changing the Cancel decision of
    ''' the event.
    ''' </summary>
    Private Sub AktennrControl1_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles AktennrControl1.Validating
        Dim cancel As Boolean = e.Cancel

        If AktennrControl1.Akte IsNot Nothing Then
            lblKurzbez.Text = AktennrControl1.Akte.sAktenkurzinfo
        Else
            lblKurzbez.Text = String.Empty
        End If

        e.Cancel = cancel
    End Sub

    ''' <summary>
    ''' Opens the source menu 20 pixels below the button's top-left corner.
    ''' </summary>
    Private Sub cmdDocFile_ClickEvent(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdDocFile.Click
        ShowMenu(cmdDocFile, New Point(0, 20))
    End Sub

    ''' <summary>
    ''' The paste entry is shown only for clipboard formats that mnuEinfugen_Click can handle. The
    ''' electronic-file entry needs the RADMS mode to be active and is hidden again when no
    ''' electronic file is in the data pool. The other entries are always shown.
    ''' </summary>
    Private Sub ShowMenu(ByVal relativeControl As Control, ByVal menuPoint As Point)
        Dim bPasteActive As Boolean = Clipboard.GetDataObject.GetDataPresent(DataFormats.FileDrop) Or Clipboard.GetDataObject.GetDataPresent(DataFormats.Text) Or _
         Clipboard.GetDataObject.GetDataPresent(DataFormats.Dib) = True Or Clipboard.GetDataObject.GetDataPresent(DataFormats.MetafilePict) = True Or Clipboard.GetDataObject.GetDataPresent(DataFormats.Bitmap) = True
        mnuEinfugen.Visible = bPasteActive
        mnuEAkte.Visible = RARuntime.Instance.RAGetActiveDMSModes().Contains(Bu.dms.DMSModes.RADMS)

        ' EAkte im Anlagenbereich ausgeschlossen weil keine Lizenz vorhanden
        If KeineEAkteImDatenpool(False) Then mnuEAkte.Visible = False

        mnuFilesystem.Visible = True
        mnuTextspeicher.Visible = True
        mnuAnlage.Visible = True
        mnuAnlage.Show(relativeControl, menuPoint)
    End Sub

    ''' <summary>
    ''' True once any row has a non-empty Name cell; a grid without a Name column gives False.
    ''' </summary>
    Private Function HasDocuments(ByRef grid As XPGrid) As Boolean
        For Each row As DataGridViewRow In grid.Rows
            If grid.Columns("Name") IsNot Nothing AndAlso Not String.IsNullOrEmpty(CStr(row.Cells("Name").Value)) Then
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' An empty value or D becomes DE without asking; any other code opens an input box with that
    ''' code preset, so building a participant can stop for user input.
    ''' </summary>
    Private Function GetLaenderKennz(ByVal sValue As String) As String
        If Len(sValue) = 0 Or sValue = "D" Then
            GetLaenderKennz = "DE"
        Else
            GetLaenderKennz = InputBox("Länderkennzeichen:", "Eingabe", sValue)
        End If
    End Function
#Region "Beteiligtendaten"
    Private Sub AddCrossReferenzenToBeteiligungen(ByRef beteiligungen As BeteiligungCollection, ByVal referenzen As Dictionary(Of Integer, ReferenzItem))
    End Sub

    ''' <summary>
    ''' Only the three participant types listed get a mask; any other type leaves the result at 0,
    ''' which AddBeteiligung treats as no mask.
    ''' </summary>
    Private Function GetMaskeByBeteiligtenArt(ByVal eValue As RABeteiligtenArt) As XPMasken
        Select Case eValue
            Case stm.RABeteiligtenArt.ljBetZwangsverwalter
                GetMaskeByBeteiligtenArt = XPMasken.ljAdr1Maske_Zwangsverwalter_1119
            Case stm.RABeteiligtenArt.ljBetSachverstaendiger
                GetMaskeByBeteiligtenArt = XPMasken.ljAdr1Maske_Sachverstaendiger_1122
            Case stm.RABeteiligtenArt.ljBetGericht
                GetMaskeByBeteiligtenArt = XPMasken.ljAdr1Maske_Gericht_1110
        End Select
    End Function

    ''' <summary>
    ''' Adds one participant with one role to verfahrensDaten from the address of aktenbeteiligter
    ''' and returns the new participant. Organisation and natural person are filled differently.
    ''' Phone, mail and bank data are copied for both.
    ''' </summary>
    Private Function AddBeteiligung(ByRef verfahrensDaten As Verfahrensdaten, ByRef instanzDaten As Instanzdaten, ByRef aktenbeteiligter As clsAktenbeteiligter, ByRef beteiligungsIndex As Integer) As Beteiligung
        Dim AdrClass As New AdressenClass
        Dim Adr As New Adresse


        Dim sTmp As String
        Dim i As Integer

        AddBeteiligung = Nothing

        With verfahrensDaten

            AdrClass.GetAdresse(aktenbeteiligter.lAdressnummer, Adr, "", "", True, False)

            ' Only an address whose number evaluates above zero produces a participant; otherwise
            ' nothing is added and Nothing is returned.
            If Val(Adr.Nr) > 0 Then
                ' beteiligungsIndex is passed by reference, so the caller's counter advances and
                ' successive calls number roles and participants 1, 2, 3.
                beteiligungsIndex += 1

                Dim newBeteiligung As Beteiligung
                newBeteiligung = .BeteiligungCollection.Add()

                Dim newRolle As Rolle
                newRolle = newBeteiligung.RolleCollection.Add()

                newRolle.Rollennummer = CStr(beteiligungsIndex)
                newRolle.Nr = CStr(beteiligungsIndex)

                Dim khk As New RAclsMaskData

                khk.Maske = GetMaskeByBeteiligtenArt(aktenbeteiligter.lBeteiligtenArt)

                ' Looks the trimmed Kennzeichen up in the mask list, case-insensitively and
                ' against the first column only. On a match, the label is the text after the first
                ' tab of the full entry. Example: an entry KL, tab, Kläger with Kennzeichen kl
                ' gives Kläger. Without a match the Kennzeichen itself is used.
                If khk.Maske > 0 Then
                    sTmp = RTrim(aktenbeteiligter.sKennzeichen)
                    With khk
                        .UseOnlyFirstCol = True
                        For i = 0 To .ListCount() - 1
                            If StrComp(.List(i), sTmp, vbTextCompare) = 0 Then
                                .UseOnlyFirstCol = False
                                sTmp = Mid$(.List(i), InStr(.List(i), vbTab) + 1)
                                Exit For
                            End If
                        Next
                    End With

                    newRolle.Rollenbezeichnung.Bezeichnung = sTmp
                End If


                newRolle.Geschaeftszeichen = aktenbeteiligter.sBetreffzeile1
                ' The business reference ends as file number and address number joined by a
                ' semicolon, e.g. 100/5;42, replacing the subject line assigned just before.
                newRolle.Geschaeftszeichen = AktennrControl1.Aktennummer & ";" & Adr.Nr


                With newBeteiligung.Beteiligter
                    .Beteiligtennummer = CStr(beteiligungsIndex)
                    ' Address key 4 is written as an organisation; any other key as a natural
                    ' person.
                    If Val(Adr.AnrSchl) = 4 Then
                        With .Organisation
                            .Bezeichnung.Bezeichnung_Aktuell = GetNameAndZusatz(Adr)
                            ' The country code is fetched once and used for both the address and
                            ' the seat.
                            sTmp = GetLaenderKennz(Adr.Alkz)
                            Dim firstAnschrift As T_Anschrift = .AnschriftCollection.Add()
                            With firstAnschrift
                                .Anschriftstyp.Value = "Aktuelle Anschrift"
                                .Ort = Adr.OrtNam
                                .Postleitzahl = Adr.PLZ
                                .Hausnummer = GetHausNummer(Adr.Stra)
                                .Strasse = GetStrasseOhneHausnummer(Adr.Stra)
                                .Staat.Value = sTmp
                            End With

                            Dim firstSitz As Sitz = .SitzCollection.Add()
                            firstSitz.Ort = Adr.OrtNam
                            firstSitz.Staat.Value = sTmp

                            ' The legal form is resolved like the role label above: the text after
                            ' the tab of a matching list entry, or the raw value when nothing
                            ' matches.
                            sTmp = Adr.sRechtsform

                            With cboRechtsform
                                .UseOnlyFirstCol = True
                                For i = 0 To .ListCount() - 1
                                    If StrComp(.List(i), Adr.sRechtsform, vbTextCompare) = 0 Then
                                        .UseOnlyFirstCol = False
                                        sTmp = Mid$(.List(i), InStr(.List(i), vbTab) + 1)
                                        Exit For
                                    End If
                                Next
                            End With

                            .Rechtsform.Value = sTmp

                            ' After the lookup loop, i is 0 only when the first list entry matched
                            ' or the list was empty, and only then is the commercial register
                            ' number stored as instanzDaten.Aktenzeichen.
                            If i = 0 Then
                                'Das erste Beteiligtenelement ist immer der Dreh- und Angelpunkt der XDOM-Datei
                                'Bei mehreren Beteiligten müssten die jetzt folgenden Zuweisungen auf die "wichtigste" Beteiligung (z. B. Beklagter) erfolgen
                                'Beteiligungs-Element erfolgen
                                'Die Bezeichnung "instanzdaten.Aktenzeichen" ist irreführend, hier ist das Gerichtsakzeichen gemeint

                                instanzDaten.Aktenzeichen = Adr.HandelRegisterNr

                                sTmp = Adr.sRechtsform
                                sTmp = GetNameAndZusatz(Adr)

                            End If

                            CopyBankverbindungCollectionFromAdresse(.BankverbindungCollection, Adr)
                            CopyTelekommunikationCollectionFromAdresse(.TelekommunikationCollection, Adr)
                        End With

                    Else
                        With .Natuerliche_Person
                            Dim newVollerName As Voller_Name = .Voller_NameCollection.Add()
                            newVollerName.Titel = Adr.sAkademischerTitel
                            ' The academic title is removed once from the first name: Vor Dr. Anna
                            ' with title Dr. gives Anna.
                            If Len(Adr.sAkademischerTitel) = 0 Then
                                newVollerName.Vorname = Adr.Vor
                            Else
                                newVollerName.Vorname = Trim$(Replace(Adr.Vor, Adr.sAkademischerTitel, vbNullString, 1, 1))
                            End If

                            newVollerName.Nachname = GetNameAndZusatz(Adr)

                            If Len(Adr.GNam) > 0 Then
                                newVollerName.Geburtsname = Adr.GNam
                            End If

                            ' A birth group is written only when both a valid birth date and a
                            ' birthplace exist.
                            If RARuntime.Instance.RAIsDatum(Adr.GDat) And Len(Adr.sGeburtsOrt) > 0 Then
                                With .Geburt
                                    If RARuntime.Instance.RAIsDatum(Adr.GDat) Then
                                        .Geburtsdatum = CDate(Adr.GDat)
                                    End If

                                    If Len(Adr.sGeburtsOrt) > 0 Then
                                        .Geburtsort.Ort = Adr.sGeburtsOrt
                                    End If

                                End With
                            End If

                            ' Address key 2 maps to weiblich, every other key to männlich.
                            .Geschlecht.Value = IIf(Val(Adr.AnrSchl) = 2, "weiblich", "männlich")
                            .Familienstand.Value = ""
                            With .AnschriftCollection.Add().T_Anschrift
                                .Anschriftstyp.Value = "Aktuelle Anschrift"
                                .Ort = Adr.OrtNam
                                .Postleitzahl = Adr.PLZ
                                .Hausnummer = GetHausNummer(Adr.Stra)
                                .Strasse = GetStrasseOhneHausnummer(Adr.Stra)
                                .Staat.Value = GetLaenderKennz(Adr.Alkz)
                            End With

                            .BerufCollection.Add(Adr.Ber)
                        End With

                        With .Natuerliche_Person
                            CopyBankverbindungCollectionFromAdresse(.BankverbindungCollection, Adr)
                            CopyTelekommunikationCollectionFromAdresse(.TelekommunikationCollection, Adr)
                        End With
                    End If

                End With

                ' The participant just added is the last item of the collection.
                AddBeteiligung = .BeteiligungCollection.Item(.BeteiligungCollection.Count - 1)
            End If
        End With
    End Function

    ''' <summary>
    ''' Adds one entry per non-empty field in the order phone, second phone, mobile, e-mail, fax;
    ''' the two phone numbers share the type Telefon.
    ''' </summary>
    Private Sub CopyTelekommunikationCollectionFromAdresse(ByRef telcoCollection As T_TelekommunikationCollection, ByRef adresse As Adresse)
        Dim newTelCO As T_Telekommunikation

        If Not String.IsNullOrEmpty(adresse.Tel) Then
            newTelCO = telcoCollection.Add()
            newTelCO.Telekommunikationsart.Value = "Telefon"
            newTelCO.Verbindung = adresse.Tel
        End If

        If Not String.IsNullOrEmpty(adresse.Tel_2) Then
            newTelCO = telcoCollection.Add()
            newTelCO.Telekommunikationsart.Value = "Telefon"
            newTelCO.Verbindung = adresse.Tel_2
        End If


        If Not String.IsNullOrEmpty(adresse.sMobilTelefon) Then
            newTelCO = telcoCollection.Add()
            newTelCO.Telekommunikationsart.Value = "Mobiltelefon"
            newTelCO.Verbindung = adresse.sMobilTelefon
        End If

        If Not String.IsNullOrEmpty(adresse.MAIL) Then
            newTelCO = telcoCollection.Add()
            newTelCO.Telekommunikationsart.Value = "E-Mail"
            newTelCO.Verbindung = adresse.MAIL
        End If

        If Not String.IsNullOrEmpty(adresse.fax) Then
            newTelCO = telcoCollection.Add()
            newTelCO.Telekommunikationsart.Value = "Fax"
            newTelCO.Verbindung = adresse.fax
        End If
    End Sub

    ''' <summary>
    ''' Copies every bank connection of the address by 0-based index, one new entry each.
    ''' </summary>
    Private Sub CopyBankverbindungCollectionFromAdresse(ByRef bankverbindungCollection As T_BankverbindungCollection, ByRef adresse As Adresse)
        Dim i As Integer
        Dim newBankverbindung As T_Bankverbindung
        If adresse.colBankverbindung.Count > 0 Then
            For i = 0 To adresse.colBankverbindung.Count - 1
                newBankverbindung = bankverbindungCollection.Add()
                newBankverbindung.Bank = adresse.colBankverbindung(i).sBankname
                newBankverbindung.Bankleitzahl = adresse.colBankverbindung(i).sBankleitzahl
                newBankverbindung.Kontoinhaber = adresse.colBankverbindung(i).sKontoinhaber
                newBankverbindung.Kontonummer = adresse.colBankverbindung(i).sKontonummer
            Next
        End If
    End Sub

    ''' <summary>
    ''' Returns only the trimmed name field.
    ''' </summary>
    Private Function GetNameAndZusatz(ByVal Adr As Adresse) As String
        Return Adr.Nam.Trim()
    End Function

#End Region

#Region "Dokumentendaten"
    ''' <summary>
    ''' Adds a Dokument entry for every row whose first file part resolves to an existing file, and
    ''' appends ";" plus each full path to pipeSeperatedDocuments. XPSAbschluss1_ButtonClick splits
    ''' its file list on the same ";". The ID is the grid row index.
    ''' </summary>
    Private Sub AddDocuments(ByRef sendungsDaten As Sendungsdaten, ByRef pipeSeperatedDocuments As String)
        If HasDocuments(grdDokumente) Then
            Dim splitted() As String
            Dim documentName As String
            Dim formate As New WL_String

            With sendungsDaten

                For Each row As DataGridViewRow In grdDokumente.Rows
                    documentName = CStr(If(grdDokumente.Columns("Name") IsNot Nothing, row.Cells("Name").Value, String.Empty))
                    If Not String.IsNullOrEmpty(documentName) Then
                        ' A cell may hold two names joined by |, the document and its signature
                        ' file. Example: brief.pdf|brief.pdf.p7s gives two Primaerdokument entries
                        ' with formats pdf and p7s, and adds both full paths to the string.
                        splitted = Split(documentName, "|")
                        If RARuntime.Instance.RAFileExist(GetFilePathFromFileNameOnCell(splitted(0))) Then
                            Dim newDocument As Dokument = .XDOMEA.XDOMEA_Daten.DokumentCollection.Add()

                            With newDocument.Identifizierung.get_T_Identifizierung
                                .ID = row.Index.ToString()
                            End With

                            newDocument.Beschreibung.Betreff = CStr(grdDokumente.Rows(row.Index).Cells("Bemerkung").Value)

                            Dim oDate As Date
                            ' An empty or unparsable date leaves oDate at its default,
                            ' Date.MinValue, which is then used for both date fields.
                            Date.TryParse(CStr(grdDokumente.Rows(row.Index).Cells("Datum").Value), oDate)

                            newDocument.Beschreibung.Dokumentdatum = oDate

                            Dim newPrimaerdokument As Primaerdokument = newDocument.PrimaerdokumentCollection.Add()

                            ' The entry stores the displayed name, while the caller's string
                            ' collects the resolved full path.
                            newPrimaerdokument.Dateiname = splitted(0)
                            pipeSeperatedDocuments &= ";" & GetFilePathFromFileNameOnCell(splitted(0))
                            Dim iFile As New IO.FileInfo(newPrimaerdokument.Dateiname)
                            formate.Value = iFile.Extension.Replace(".", "")
                            newPrimaerdokument.Dateiformat = formate
                            newPrimaerdokument.Datum = oDate


                            If UBound(splitted) > 0 Then
                                Dim newSignaturdokument As Primaerdokument = newDocument.PrimaerdokumentCollection.Add()

                                newSignaturdokument.Dateiname = splitted(1)
                                pipeSeperatedDocuments &= ";" & GetFilePathFromFileNameOnCell(splitted(1))
                                iFile = New IO.FileInfo(newSignaturdokument.Dateiname)
                                formate.Value = iFile.Extension.Replace(".", "")
                                newSignaturdokument.Dateiformat = formate
                                newSignaturdokument.Datum = oDate
                            End If

                        End If
                    End If
                Next

            End With
        End If
    End Sub

    ''' <summary>
    ''' Resolves a displayed name to the full path of the first registered document with that
    ''' display name, ignoring case; without a match the result is Nothing.
    ''' </summary>
    Private Function GetFilePathFromFileNameOnCell(ByVal sFileName As String) As String
        Return clsEGVPDocumentList. _
        Where(Function(doc) doc.Value.DisplayName.Equals(sFileName, StringComparison.OrdinalIgnoreCase)) _
        .Select(Function(doc) doc.Value.FullName) _
        .FirstOrDefault()

    End Function

    ''' <summary>
    ''' Maps the print-cell text to targets; the combined text is the electronic-file label followed
    ''' by " / Drucken", giving both flags, and any other text gives None.
    ''' </summary>
    Private Function ToDruckEnum(ByVal sValue As String) As DruckZiel

        Select Case sValue
            Case mEAkteOrELO
                Return DruckZiel.EAkte
            Case "Drucken"
                Return DruckZiel.Drucker
            Case mEAkteOrELO & " / Drucken"
                Return DruckZiel.EAkte Or DruckZiel.Drucker
            Case Else
                Return DruckZiel.None
        End Select
    End Function
#End Region
#Region "Utility_Funktionen"
    ''' <summary>
    ''' Write-only helper: assigning an error object shows a critical message with the current Err
    ''' number and description, the source, module, routine, the Erl line and, if given, the file.
    ''' </summary>
    Private WriteOnly Property ErrorMsg(ByVal Modul As String, ByVal Routine As String, Optional ByVal Datei As String = "") As ErrObject
        Set(ByVal value As ErrObject)
            MsgBox("Fehler Nr.: " & vbTab & Err.Number & " (" & Err.Description & ") ist aufgetreten!" & vbCrLf & vbCrLf & _
                   "Objekt: " & vbTab & vbTab & "'" & value.Source & "'" & vbCrLf & _
                   "im Modul: " & vbTab & "'" & Modul & "'" & vbCrLf & _
                   "in Routine: " & vbTab & "'" & Routine & "' (Zeile: " & Erl() & ")" & _
                   CStr(IIf(Datei <> "", vbCrLf & "in Datei: " & vbTab & "'" & Datei & "'", "")), MsgBoxStyle.Critical, "F E H L E R")
        End Set
    End Property

    ''' <summary>
    ''' Message folder under the pool path: user number, file number with / turned into _, and a
    ''' timestamp, e.g. 7-100_5-&lt;timestamp&gt;. The path is kept in a Static, so later calls
    ''' reuse it until bNew is passed, and one run of sending shares one folder.
    ''' </summary>
    Private ReadOnly Property XJFilePath(Optional ByVal bNew As Boolean = False) As String
        Get
            Static sLastPath As String
            Dim sPath As String
            If bNew Or Len(sLastPath) = 0 Then
                sPath = RARuntime.Instance.RAAddBackSlash(RARuntime.Instance.RAPlatz.sPoolPath) & "EGVP_Ausgang\Nachrichten\"
                sPath = sPath & RARuntime.Instance.RABenutzer.lNummer & "-" & Replace(AktennrControl1.Aktennummer, "/", "_") & "-" & System.DateTime.Now.ToString("yyyyMMddhhmmss") & "\"
                sLastPath = sPath
            Else
                sPath = sLastPath
            End If
            Return sPath
        End Get
    End Property

    ''' <summary>
    ''' The result is always nachricht.xml; the earlier assignment is replaced.
    ''' </summary>
    Private ReadOnly Property XJFileName() As String
        Get
            XJFileName = "A" & AktennrControl1.Aktennummer
            XJFileName = "nachricht.xml"
        End Get
    End Property

    ''' <summary>
    ''' External entry point: 1 runs the signing button, 2 the send button (8), 3 the zip button.
    ''' The result is 1 only when m_bSerialized is set afterwards.
    ''' </summary>
    Public Function DoAction(ByVal lValue As Integer, ByVal sUnused As String) As Integer
        m_bHideEAkte = sUnused Like "*HideEAkte*"
        DoAction = 0
        Select Case lValue
            Case 1
                XPSAbschluss1_ButtonClick(1)
            Case 2
                XPSAbschluss1_ButtonClick(8)
            Case 3
                XPSAbschluss1_ButtonClick(m_lBtnZip)
        End Select
        If m_bSerialized Then
            DoAction = 1
        End If
    End Function

    ''' <summary>
    ''' Reads the court code from the address note. Example: the note Gerichtskennzahl: K1234
    ''' without a line break gives length 23 - 18 = 5 and returns K1234. With a line break right
    ''' after the code, its position 24 minus 19 also gives 5. The caption is matched
    ''' case-insensitively.
    ''' </summary>
    Private Function GetGkz(ByVal lAdrNr As Integer) As String
        Dim keys As New RAclsRAKeys
        Dim iGKzStart As Integer
        Dim iGKzLen As Integer

        Const GKZCAPTION As String = "Gerichtskennzahl: "

        Dim Adr As New Adresse
        Dim AdrClass As New AdressenClass

        GetGkz = vbNullString
        ' An address from the command string overrides the number passed in.
        If m_lAdressNr > 0 Then lAdrNr = m_lAdressNr
        If lAdrNr > 0 Then
            AdrClass.GetAdresse(lAdrNr, Adr, "", "", True, False)

            If keys.RADebugMessages Then MsgBox("GOAdr: " & lAdrNr & " - " & Adr.Notiz, vbInformation, "Debugmeldung")
            If InStr(1, Adr.Notiz, GKZCAPTION, vbTextCompare) > 0 Then ' Gerichtskennzahl aus Adresse holen
                iGKzStart = InStr(1, Adr.Notiz, GKZCAPTION, vbTextCompare)
                iGKzLen = InStr(1, Adr.Notiz, vbCrLf, vbTextCompare) - (Len(GKZCAPTION) + 1)
                If iGKzLen < 1 Then iGKzLen = Len(Adr.Notiz) - (Len(GKZCAPTION))
                GetGkz = Trim$(Mid$(Adr.Notiz, iGKzStart + Len(GKZCAPTION), iGKzLen))
            End If
        End If
    End Function
#End Region


#Region "Fokus annehmender Controls"
    ''' <summary>
    ''' When the cell editor is a TextBoxWithButtonControl, its button opens the source menu and
    ''' Delete or Backspace in its text box clears the row through WipeRow.
    ''' </summary>
    Private Sub grdDokumente_EditingControlShowing(sender As Object, e As DataGridViewEditingControlShowingEventArgs) Handles grdDokumente.EditingControlShowing
        Dim active As New DateiColumn
        If TypeOf e.Control Is TextBoxWithButtonControl Then
            AddHandler DirectCast(e.Control, TextBoxWithButtonControl).Button.Click, AddressOf btnShowMenu_Click
            AddHandler DirectCast(e.Control, TextBoxWithButtonControl).Textbox.KeyDown, AddressOf Me.DateiColumnOnKeyDown
        End If
    End Sub

    ''' <summary>
    ''' Only for column 0: switches to programmatic editing and docks a square ... button, as high
    ''' as the cell, at the right of the editing panel. The name check keeps the button from being
    ''' added twice.
    ''' </summary>
    Private Sub AddOpenMenuButton()
        If grdDokumente.CurrentCell.ColumnIndex = 0 Then
            grdDokumente.EditMode = DataGridViewEditMode.EditProgrammatically

            Dim cmdShowMenu As New Button
            ' Parameterswerte
            cmdShowMenu.Name = "btnShowMenu"
            cmdShowMenu.Text = "..."
            cmdShowMenu.Size = New Size(grdDokumente.CurrentCell.Size.Height, grdDokumente.CurrentCell.Size.Height)
            cmdShowMenu.Dock = DockStyle.Right
            If Not grdDokumente.EditingPanel.Controls.ContainsKey(cmdShowMenu.Name) Then
                grdDokumente.EditingPanel.Controls.Add(cmdShowMenu)
                AddHandler cmdShowMenu.Click, AddressOf btnShowMenu_Click
                cmdShowMenu.BringToFront()
            End If

        End If
    End Sub

    ''' <summary>
    ''' Reacts only to a Button labelled ..., which opens the source menu below it.
    ''' </summary>
    Private Sub btnShowMenu_Click(ByVal sender As Object, ByVal e As EventArgs)
        If TypeOf sender Is Button AndAlso DirectCast(sender, Button).Text = "..." Then
            ShowMenu(DirectCast(sender, Button), New Point(0, 20))
        End If
    End Sub
    Private Sub DateiColumnOnKeyDown(sender As Object, e As KeyEventArgs)
        If e.KeyCode = Keys.Delete Or e.KeyCode = Keys.Back Then
            WipeRow(sender, e)
        End If
    End Sub
    ''' <summary>
    ''' Clears a filled row. It removes the matching entry from clsEGVPDocumentList, comparing
    ''' display names case-sensitively, unlike the path lookup. If no entry matches, the key is
    ''' empty and any exception from Remove is swallowed. Then it blanks Name, Bemerkung, Datum and
    ''' Drucken.
    ''' </summary>
    Private Sub WipeRow(ByVal sender As Object, e As KeyEventArgs)
        If e.KeyCode = Keys.Delete Or e.KeyCode = Keys.Back Then
            If Not String.IsNullOrEmpty(CStr(grdDokumente.CurrentRow.Cells("Name").Value)) Then
                Try
                    clsEGVPDocumentList.
                        Remove(clsEGVPDocumentList.
                               FirstOrDefault(Function(kv) kv.Value.DisplayName.Equals(grdDokumente.CurrentRow.Cells("Name").Value.ToString())).
                               Key
                       )
                Catch

                End Try
                grdDokumente.CurrentRow.Cells("Name").Value = ""
                grdDokumente.CurrentRow.Cells("Bemerkung").Value = ""
                grdDokumente.CurrentRow.Cells("Datum").Value = Nothing
                grdDokumente.CurrentRow.Cells("Drucken").Value = Nothing
                ' Six tab presses move the focus onward out of the cleared row before the size
                ' display is recomputed.
                SendKeys.Send("{TAB}{TAB}{TAB}{TAB}{TAB}{TAB}")
                AktualisiereDocSize()
            End If
        End If
    End Sub

    ''' <summary>
    ''' When the user edits a Drucken cell, the value is copied into the empty Drucken cells of the
    ''' last added group, stopping at the first row with an empty file cell. Example: group rows 2
    ''' to 4, with Drucken chosen in row 2, gives rows 3 and 4 Drucken if they were blank.
    ''' </summary>
    Private Sub grdDokumente_CellValueChanged(sender As Object, e As DataGridViewCellEventArgs) Handles grdDokumente.CellValueChanged
        If e.RowIndex >= 0 Then
            Dim cell As DataGridViewCell = grdDokumente(e.ColumnIndex, e.RowIndex)
            If cell.IsInEditMode AndAlso grdDokumente.Columns(e.ColumnIndex).Name = "Drucken" And m_dateiColumn IsNot Nothing Then

                If m_iFirstGroupRow <> m_iLastGroupRow And m_iFirstGroupRow > -1 Then
                    With grdDokumente
                        For i As Integer = m_iFirstGroupRow To m_iLastGroupRow
                            If .Item(m_dateiColumn.Index, i).Value.ToString().Length = 0 Then
                                Exit For
                            End If
                            If grdDokumente.Item(e.ColumnIndex, i).Value Is Nothing OrElse grdDokumente.Item(e.ColumnIndex, i).Value.ToString().Length = 0 Then
                                .Item(e.ColumnIndex, i).Value = cell.Value.ToString()
                            End If
                        Next
                    End With
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Date columns compare as dates, and a missing or invalid date counts as Date.MinValue, so in
    ''' ascending order blank dates come first. Two blanks are equal. Other columns compare as text
    ''' with Nothing treated as an empty string. Handled tells the grid to use this result.
    ''' </summary>
    Private Sub grdDokumente_SortCompare(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewSortCompareEventArgs) Handles grdDokumente.SortCompare
        Dim compareResult As Integer = 0

        If e.Column.GetType() Is GetType(DatumColumn) Then

            Dim date1 As Date = Date.MinValue
            Dim date2 As Date = Date.MinValue

            If e.CellValue1 IsNot Nothing AndAlso IsDate(e.CellValue1) Then
                date1 = CDate(e.CellValue1)
            End If
            If e.CellValue2 IsNot Nothing AndAlso IsDate(e.CellValue2) Then
                date2 = CDate(e.CellValue2)
            End If
            If date1 = Date.MinValue AndAlso date2 = Date.MinValue Then
                compareResult = 0
            Else
                compareResult = date1.CompareTo(date2)
            End If
        Else
            If e.CellValue1 IsNot Nothing AndAlso e.CellValue2 IsNot Nothing Then
                compareResult = e.CellValue1.ToString().CompareTo(e.CellValue2.ToString())
            ElseIf e.CellValue1 IsNot Nothing AndAlso e.CellValue2 Is Nothing Then
                compareResult = e.CellValue1.ToString().CompareTo(String.Empty)
            ElseIf e.CellValue1 Is Nothing AndAlso e.CellValue2 IsNot Nothing Then
                compareResult = String.Empty.CompareTo(e.CellValue2.ToString())
            Else
                compareResult = 0
            End If

        End If

        e.Handled = True
        e.SortResult = compareResult
    End Sub

    ''' <summary>
    ''' Sorts ascending unless the grid's current sort is ascending; since SortOrder belongs to the
    ''' last sorted column, clicking a new column right after an ascending sort sorts it descending.
    ''' </summary>
    Private Sub grdDokumente_ColumnHeaderMouseClick(ByVal sender As Object, ByVal e As DataGridViewCellMouseEventArgs) Handles grdDokumente.ColumnHeaderMouseClick
        If Me.grdDokumente.SortOrder = Windows.Forms.SortOrder.Descending Or Me.grdDokumente.SortOrder = Windows.Forms.SortOrder.None Then
            Me.grdDokumente.Sort(Me.grdDokumente.Columns(e.ColumnIndex), System.ComponentModel.ListSortDirection.Ascending)
        Else
            Me.grdDokumente.Sort(Me.grdDokumente.Columns(e.ColumnIndex), System.ComponentModel.ListSortDirection.Descending)
        End If
    End Sub
#End Region

#Region "Auto properties from Xproperties"
    ''' <summary>
    ''' With a file list, text or bitmap on the clipboard, the character code 22 triggers the paste
    ''' handler; exceptions are swallowed and the character is passed on unchanged.
    ''' </summary>
    Private Sub EGVP_KeyPress(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs) Handles MyBase.KeyPress
        Dim KeyAscii As Short = Asc(eventArgs.KeyChar)
        Try
            If Clipboard.GetDataObject().GetDataPresent(DataFormats.FileDrop) Or
               Clipboard.GetDataObject().GetDataPresent(DataFormats.Text) Or
               Clipboard.GetDataObject().GetDataPresent(DataFormats.Bitmap) Then

                If KeyAscii = 22 Then
                    mnuEinfugen_Click(mnuEinfugen, New EventArgs())
                End If
            End If
        Catch ex As Exception
        Finally
            eventArgs.KeyChar = Chr(KeyAscii)
            If (KeyAscii = 0) Then
                eventArgs.Handled = True
            End If
        End Try
    End Sub


#End Region
    ''' <summary>
    ''' Order matters: runtime initialisation and the electronic-file label come first, because
    ''' UserControl_InitProperties builds the grid and evaluates the command string, and ToDruckEnum
    ''' relies on that label.
    ''' </summary>
    Private Sub EGVP_Load(sender As Object, e As EventArgs) Handles Me.Load
        Call InitRAMain()
        grdDokumente.AllowUserToAddRows = False
        mEAkteOrELO = GetEAkteOrELODescription()

        Call UserControl_InitProperties()

    End Sub

    ''' <summary>
    ''' The group box always fills the whole control.
    ''' </summary>
    Private Sub EGVP_Resize(sender As Object, e As EventArgs) Handles Me.Resize
        fraDokumente.Width = Me.Width
        fraDokumente.Height = Me.Height
    End Sub

    ''' <summary>
    ''' Button actions: 1 signs, 8 signs again and, when serialized, either warns about a missing
    ''' court code or strips folders from file names in the message via DeleteDocumentsPath. The zip
    ''' button packs the message into a zip. Any exception is swallowed.
    ''' </summary>
    Private Sub XPSAbschluss1_ButtonClick(ByVal lBtnIndex As Integer)
        Dim i As Integer
        Dim sDocFile As String
        Dim sArr() As String
        Dim sZipName As String = String.Empty
        Dim sZipPath As String = String.Empty
        Dim sXJRename As String = String.Empty
        Dim sXJZipFile As String = String.Empty
        Dim sTmp As String
        Dim sTmpDir As String

        ' Kopieren der Dokumente dort bereitstellen 
        Dim sDocuments As String = String.Empty
        Dim sSignature As String = String.Empty
        Dim sGerichtsAkz As String = String.Empty

        Try
            Select Case lBtnIndex
                Case 1
                    SignDocs()
                Case 8
                    ' Und jetzt auch nochmals zur Signatur übertragen 
                    SignDocs()

                    ' Only a serialized message is passed on; otherwise button 8 does nothing
                    ' after signing.
                    If m_bSerialized Then
                        ' Gerichtskennzahl setzten
                        If Len(sGerichtsAkz) = 0 Then
                            MsgBox("Gerichtskennzahl fehlt.", vbExclamation, Me.Name)
                        Else
                            DeleteDocumentsPath(XJFilePath, XJFileName, sDocuments)
                        End If
                    End If
                ' Matched only when m_lBtnZip is neither 1 nor 8, because Select Case takes the
                ' first matching case.
                Case m_lBtnZip
                    If m_bSerialized Then
                        ' XJ an Empfänger verteilen
                        Dim tmpPath As String = StringExtensions.CombinePath(RARuntime.Instance.RATempPath, "SELVOLIO")
                        ' Working folder SELVOLIO\nachricht below the temp path, created if
                        ' missing or emptied if it already holds files, so the zip contains only
                        ' this message.
                        If RARuntime.Instance.RADirExist(tmpPath) = 0 Then
                            RARuntime.Instance.RACreatePath(tmpPath)
                        End If
                        sTmpDir = StringExtensions.CombinePath(tmpPath, RARuntime.Instance.RAStripExtension(XJFileName))
                        Try

                            If RARuntime.Instance.RADirExist(sTmpDir) = 0 Then
                                RARuntime.Instance.RACreatePath(sTmpDir)
                            Else
                                sTmp = Dir$(StringExtensions.CombinePath(sTmpDir, "*.*"), FileAttribute.Normal)
                                Do While Len(sTmp)
                                    Kill(StringExtensions.CombinePath(sTmpDir, sTmp))
                                    sTmp = Dir()
                                Loop
                            End If

                            ' The zip sits beside the message: XJFilePath plus nachricht with the
                            ' extension replaced by .zip; an existing zip is deleted first.
                            sZipName = RARuntime.Instance.RAStripExtension(XJFilePath & XJFileName) & ".zip"

                            If RARuntime.Instance.RAFileExist(sZipName) Then Kill(sZipName)

                            ' Ausgangsnachricht und ihre Dokumente kopieren
                            sArr = Split(XJFilePath & XJFileName & sDocuments, ";")

                            ' The message path is followed by the ";"-prefixed document paths in
                            ' the form AddDocuments builds. Each existing file is copied into the
                            ' working folder under its own file name, and empty or missing entries
                            ' are skipped.
                            For i = 0 To UBound(sArr)
                                sDocFile = Trim(sArr(i))
                                If Len(sDocFile) > 0 Then
                                    If RARuntime.Instance.RAFileExist(sDocFile) Then
                                        sXJRename = StringExtensions.CombinePath(sTmpDir, RARuntime.Instance.RAStripPath(sDocFile))
                                        My.Computer.FileSystem.CopyFile(sDocFile, sXJRename)
                                    End If
                                End If
                            Next

                            ' Everything in the working folder is zipped; the folder's files and
                            ' the folder itself are removed afterwards.
                            Dim bm As New RAZip
                            Dim fileList As New List(Of IO.FileInfo)
                            Dim di As New IO.DirectoryInfo(sTmpDir)
                            fileList = di.GetFiles().ToList
                            bm.Zip(fileList.ToArray, sZipName)
                            ' Inhalt des Temporären Verzeichnisses löschen
                            sTmp = Dir$(StringExtensions.CombinePath(sTmpDir, "*.*"), vbNormal)
                            Do While Len(sTmp)
                                Kill(StringExtensions.CombinePath(sTmpDir, sTmp))
                                sTmp = Dir()
                            Loop

                            ' Schlussendlich das Temparäre Verzeichnis selber löschen
                            RmDir(sTmpDir)

                            ' Any failure in this block is swallowed, leaving the working folder
                            ' and a partial result in place.
                            Err.Clear()
                        Catch ex As Exception

                        End Try

                    End If
            End Select

        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Rewrites the message file below sXJFilePath\egvp\Nachrichten\&lt;name without .xml&gt;\ so
    ''' every Dateiname element holds a bare file name, e.g. C:\a\b\doc.pdf becomes doc.pdf. Only
    ''' segments starting with a drive letter and containing the closing tag are changed.
    ''' </summary>
    Private Sub DeleteDocumentsPath(ByVal sXJFilePath As String, ByVal sXJFileName As String, ByVal sDocuments As String)
        Dim lFile As Short
        Dim sFileContent As String
        ' Holen des Dateinamens der Nachricht oder Antwort.
        Dim sXJPath As String = StringExtensions.CombinePath(sXJFilePath, "egvp\Nachrichten\" & Replace(sXJFileName, ".xml", "") & "\" & sXJFileName)
        If RARuntime.Instance.RAFileExist(sXJPath) Then
            lFile = FreeFile()


            FileOpen(lFile, sXJPath, OpenMode.Binary, OpenAccess.Read)
            ' The whole file is read into a string of its own length.
            sFileContent = Space(LOF(lFile))
            FileGet(lFile, sFileContent)
            FileClose(lFile)
            Dim Attachment() As String = Split(sFileContent, "<xdo:Dateiname>")
            Dim i As Long
            For i = LBound(Attachment) To UBound(Attachment)
                If (Attachment(i) Like "?:\*") And InStr(Attachment(i), "</xdo:Dateiname>") > 0 Then
                    Do While InStr(1, Split(Attachment(i), "</xdo:Dateiname>")(0), "\") > 0
                        Attachment(i) = Mid$(Attachment(i), InStr(Attachment(i), "\") + 1)
                    Loop
                End If
            Next
            sFileContent = Join(Attachment, "<xdo:Dateiname>")
            ' Deleting before writing ensures the rewritten file holds only the new content, since
            ' binary mode writes over bytes in place.
            Kill(sXJPath)

            lFile = FreeFile()
            FileOpen(lFile, sXJPath, OpenMode.Binary, OpenAccess.Write)
            FilePut(lFile, sFileContent)
            FileClose(lFile)
        End If

    End Sub

    Private Function SignDocs() As Boolean
        Throw New NotImplementedException("Migration unvollständig!")
    End Function

    ''' <summary>
    ''' Puts each document into the first row with an empty Name cell, or appends a row when none is
    ''' free. The first row used and the last row used are recorded as the group for print
    ''' propagation. Each document is then registered in clsEGVPDocumentList unless its full path is
    ''' already there.
    ''' </summary>
    Private Sub AddDocumentsToGrid(ByVal newDocuments As List(Of clsEGVPDocument))

        Dim rowIndex As Integer
        m_iFirstGroupRow = -1

        For Each document As clsEGVPDocument In newDocuments
            With grdDokumente

                Dim iNameCol As Integer = If(.Columns.Contains("Name"), .Columns("Name").Index, -1)

                If iNameCol > -1 Then

                    ' Free rows are those whose Name cell is Nothing or empty, found again for
                    ' each document so rows filled in this loop are not reused.
                    Dim rows As IEnumerable(Of Object) = (From emptyRow As Object In .Rows.Cast(Of Object)().Where(Function(r) CType(r, DataGridViewRow).Cells(iNameCol).Value Is Nothing OrElse
                                                                 String.IsNullOrEmpty(CType(r, DataGridViewRow).Cells(iNameCol).Value.ToString()))
                                                          Select emptyRow)

                    If rows.Count > 0 Then
                        If rows.Count > 0 Then
                            rowIndex = CType(rows(0), DataGridViewRow).Index
                        Else
                            rowIndex = .Rows.Add()
                        End If
                    Else
                        rowIndex = .Rows.Add()
                    End If
                    If m_iFirstGroupRow < 0 Then
                        m_iFirstGroupRow = rowIndex
                    Else
                        m_iLastGroupRow = rowIndex
                    End If
                    Dim row As DataGridViewRow = .Rows(rowIndex)
                    ' Dateiname In Zelle setzten

                    If .Columns.Contains("Name") Then
                        row.Cells("Name").Value = document.DisplayName
                    End If

                    ' Bezeichnung adden
                    If .Columns.Contains("Bemerkung") Then
                        row.Cells("Bemerkung").Value = document.Bezeichnung
                    End If

                    ' An unset date (the default DateTime) leaves the date cell as it was.
                    If .Columns.Contains("Datum") AndAlso document.Datum <> New DateTime() Then
                        row.Cells("Datum").Value = document.Datum
                    End If

                    ' A new row without a print target inherits a non-empty one from the row
                    ' above, e.g. row 5 takes Drucken from row 4.
                    If .Columns.Contains("Drucken") AndAlso rowIndex > 0 Then
                        If row.Cells("Drucken").Value Is Nothing AndAlso
                            .Item(.Columns("Drucken").Index, rowIndex - 1).Value IsNot Nothing AndAlso
                            .Item(.Columns("Drucken").Index, rowIndex - 1).Value.ToString().Length > 0 Then

                            row.Cells("Drucken").Value = .Item(.Columns("Drucken").Index, rowIndex - 1).Value

                        End If
                    End If

                    If AufParameterAktiv(13009, 0) AndAlso .Columns.Contains("Sig.") Then
                        row.Cells("Sig.").Value = document.Signieren
                    End If
                End If

            End With

            ' Gibt es das Dokument bereits als welches über die API signiert wird? 
            If Not clsEGVPDocumentList.ContainsKey(document.FullName) Then
                ' The key is the full path, so adding the same file twice fills another row but
                ' keeps one registry entry; Key carries the display name used by the grid.
                document.Key = document.DisplayName
                ' Wenn nicht: Neu adden 
                clsEGVPDocumentList.Add(document.FullName, document)

            End If

        Next

        With grdDokumente
            ' Hack: Bei einem Datei da der User bei dem DataGridView direkt die datei übergibt sollte die TabTaste nicht benötigt werden:
            ' Daher simulieren wir hier die Tab Taste damit der Focus auf das Datum Feld springt, sodass der User sofort weiter arbeiten kann.
            If .CurrentCell IsNot Nothing AndAlso .Columns(.CurrentCell.ColumnIndex) IsNot Nothing Then
                ' When focus is in the Name column, an Enter key press is simulated so the user
                ' lands in the next field without pressing Tab.
                If .Columns(.CurrentCell.ColumnIndex).Name = "Name" Then
                    Dim key As New KeyEventArgs(Keys.Enter)
                    Dim bm As New RAclsRAKeys()
                    bm.RA_Keys(True, key)
                End If
            End If
        End With

        AktualisiereDocSize()

    End Sub

    ''' <summary>
    ''' Drops registry entries whose files are gone, then shows the total size of the remaining
    ''' files. Below 1024 the total is shown in bytes, below 1 MiB in KB with two decimals,
    ''' otherwise in MB. Example: 1536 bytes shows 1.50 KB and 3145728 bytes shows 3.00 MB, using
    ''' the current culture's decimal separator.
    ''' </summary>
    Private Sub AktualisiereDocSize()
        Dim sFileSize As Long
        Dim lSize As Long = 0
        ' Keys are collected first and removed in a second loop, because a dictionary cannot
        ' change while it is being enumerated.
        Dim keysToBeRemoved As New List(Of String)

        ' Einträge entfernen, deren Datei nicht mehr existiert:
        For Each key As String In modPublic.clsEGVPDocumentList.Keys
            If Not IO.File.Exists(clsEGVPDocumentList(key).FullName) Then
                keysToBeRemoved.Add(key)
            End If
        Next
        For Each key As String In keysToBeRemoved
            If clsEGVPDocumentList.ContainsKey(key) Then
                clsEGVPDocumentList.Remove(key)
            End If
        Next

        Dim l As Long = (From doc As KeyValuePair(Of String, clsEGVPDocument) In modPublic.clsEGVPDocumentList
                         Select New IO.FileInfo(doc.Value.FullName).Length).Sum()

        lSize = l
        If lSize < 1024 Then
            labelSummeDokumente.Text = lSize.ToString("0") & " Bytes"
            Label16.Visible = True
            labelSummeDokumente.Visible = True
        ElseIf lSize < 1024 * 1024 Then
            labelSummeDokumente.Text = (lSize / 1024).ToString("F2") & " KB"
            Label16.Visible = True
            labelSummeDokumente.Visible = True
        Else
            labelSummeDokumente.Text = (lSize / 1024 / 1024).ToString("F2") & " MB"
            Label16.Visible = True
            labelSummeDokumente.Visible = True

        End If

    End Sub

    ''' <summary>
    ''' Returns the cell's value as T, or the default of T when the cell or its value is Nothing.
    ''' </summary>
    Private Function GetCellValue(Of T)(cells As DataGridViewCellCollection, cellName As String) As T
        GetCellValue = Nothing
        If (Not cells(cellName) Is Nothing And Not cells(cellName).Value Is Nothing) Then
            GetCellValue = cells(cellName).Value
        End If
    End Function

    ''' <summary>
    ''' Wertet den Parameterstring aus und übernimmt Akte, Adresse und Dateien
    ''' </summary>
    Private Sub EvaluateCommandParameter()
        ' Applies the command string: Akte sets and validates the file number, and Adresse sets
        ' m_lAdressNr (a non-numeric value gives 0). Datei, Bezeichnung and Signieren are
        ' |-separated lists whose positions belong together. Missing keys are added as empty so
        ' the lookups below cannot fail.
        If Not String.IsNullOrEmpty(CommandString) Then
            Dim docList As New List(Of clsEGVPDocument)

            Dim cmdParams As Dictionary(Of String, String) = GetKeyValuePairsFromConcatenatedString(CommandString, New Char() {";"c})
            Dim i As Int32

            If cmdParams.ContainsKey("Akte") Then
                AktennrControl1.Aktennummer = cmdParams("Akte")
                AktennrControl1.Validate()
            End If

            If cmdParams.ContainsKey("Adresse") Then
                m_lAdressNr = CInt(Val(cmdParams("Adresse")))
            End If

            If Not cmdParams.ContainsKey("Datei") Then cmdParams.Add("Datei", String.Empty)
            If Not cmdParams.ContainsKey("Bezeichnung") Then cmdParams.Add("Bezeichnung", String.Empty)
            If Not cmdParams.ContainsKey("Signieren") Then cmdParams.Add("Signieren", String.Empty)

            i = 0
            ' i advances only for files that exist, so remarks and signing flags line up with
            ' existing files. Example: Datei a|missing|b and Bezeichnung A|B|C, with missing
            ' absent, give a the remark A and b the remark B.
            For Each colDateien In cmdParams("Datei").Split("|"c)
                If IO.File.Exists(colDateien) Then

                    Dim doc = New clsEGVPDocument(New IO.FileInfo(colDateien))

                    ' The signing flag is read only when the file has a non-empty remark and
                    ' parameter 13009 is active.
                    If cmdParams("Bezeichnung").Split("|"c).Length > i AndAlso Not String.IsNullOrEmpty(cmdParams("Bezeichnung").Split("|"c)(i)) Then
                        doc.Bezeichnung = cmdParams("Bezeichnung").Split("|"c)(i)

                        If AufParameterAktiv(13009, 0) Then
                            Dim signAsText As String

                            If cmdParams("Signieren").Split("|"c).Length > i AndAlso Not String.IsNullOrEmpty(cmdParams("Signieren").Split("|"c)(i)) Then
                                signAsText = cmdParams("Signieren").Split("|"c)(i)

                                If String.IsNullOrEmpty(signAsText) Then
                                    doc.Signieren = False
                                Else
                                    ' j, t or x in either case means sign; any other value means
                                    ' no signing.
                                    signAsText = signAsText.ToLower()
                                    If signAsText = "j" Or
                                        signAsText = "t" Or
                                        signAsText = "x" Then
                                        doc.Signieren = True
                                    Else
                                        doc.Signieren = False
                                    End If
                                End If
                            Else
                                doc.Signieren = False
                            End If
                        End If

                    End If

                    docList.Add(doc)
                    i += 1
                End If
            Next

            ' All files from the command string are added as one group.
            AddDocumentsToGrid(docList)
            docList = Nothing
        End If
    End Sub

End Class
