' A Windows Forms user control collects attachment files in a grid, records each one in the shared
' dictionary clsEGVPDocumentList keyed by full path, and shows their combined size. Files come
' from the CommandString property, a file dialog, a DMS browse dialog or the clipboard, and each
' of these routes ends in AddDocumentsToGrid, which fills a free row, registers the file and calls
' AktualisiereDocSize. Documents and AddDocuments read the grid back and turn displayed names into
' full paths through that same dictionary. Further helpers build participant and document entries
' for a message structure and zip files from an output folder. On load, EGVP_Load calls InitRAMain
' and then UserControl_InitProperties, which sets GridColumns before Form_Load builds the columns
' and only then applies the command string.
Option Strict Off
Imports SELVOLIO.Central.UI.EAFileBrowser
Imports System.ComponentModel
Imports galvolin.stm.ui
Imports galvolin.common.ramain
Imports RaZip = galvolin.common.razip.RAZip
Imports RAClsDate = galvolin.common.ramain.RAclsDate
Imports galvolin.tvp.Helper
Imports System.IO
Imports SELVOLIO.beA.Export
Imports System.Text

<System.Drawing.ToolboxBitmap(GetType(EGVP), "EGVP.ToolboxBitmap")> _
Partial Public Class EGVP
  Inherits System.Windows.Forms.UserControl

    Private ReadOnly Property XJFilePath(Optional ByVal bNew As Boolean = False) As String
      Get
      ' A Static local in an instance property keeps its value per control instance, so the cached
      ' folder lasts as long as the control does.
      Static sXJFilePath As String
      Dim sEGVPDirectory As String

      ' Or evaluates both operands. Len of an unset string is 0, so the first call always builds
      ' the path.
      If bNew Or Len(sXJFilePath) = 0 Then
        sEGVPDirectory = RARuntime.Instance.RAAddBackSlash(RARuntime.Instance.RAPlatz.sPoolPath)

        sEGVPDirectory &= "EGVP_Ausgang\Nachrichten\"

        sEGVPDirectory &= CStr(RARuntime.Instance.RABenutzer.lNummer) & "-" & Replace(Me.AktennrControl1.Aktennummer, "/", "_") & "-" & DateTime.Now.ToString("yyyyMMddhhmmss") & "\"
        sXJFilePath = sEGVPDirectory
      Else
        sEGVPDirectory = sXJFilePath
      End If

      Return sEGVPDirectory
    End Get
    End Property
    Private ReadOnly Property XJFileName() As String
      Get
      Dim sRet As String

      sRet = "A" & Me.AktennrControl1.Aktennummer

      ' The value returned is always the fixed name "nachricht.xml", whatever the file number is.
      sRet = "nachricht.xml"

      Return sRet
    End Get
    End Property
#Region "Source"
  Private Declare Function ShellExecute Lib "shell32.dll" Alias "ShellExecuteA" (ByVal hWnd As Integer, ByVal lpOperation As String, ByVal lpFile As String, ByVal lpParameters As String, ByVal lpDirectory As String, ByVal nShowCmd As Integer) As Integer
  Private Declare Function SetParent Lib "user32" (ByVal hWndChild As Integer, ByVal hWndNewParent As Integer) As Integer

  ''' <summary>
  ''' These are the standard Windows clipboard format identifiers.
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
  ''' Backing fields for the three switches that ToDruckEnum reads when it fills an empty print/save
  ''' choice. Documents also reads bolUsePrintSavePreselections when it writes choices back to the
  ''' grid.
  ''' </summary>
  Private bolSaveInEAkte As Boolean
  Private bolPrintAttachmen As Boolean
  Private bolUsePrintSavePreselections As Boolean
  Public Property SaveInEAkte() As Boolean
    Get
      Return Me.bolSaveInEAkte
    End Get
    Set(value As Boolean)
      Me.bolSaveInEAkte = value
    End Set
  End Property
  Public Property PrintAttachment() As Boolean
    Get
      Return Me.bolPrintAttachmen
    End Get
    Set(value As Boolean)
      Me.bolPrintAttachmen = value
    End Set
  End Property
  Public Property UsePrintSavePreselections() As Boolean
    Get
      Return Me.bolUsePrintSavePreselections
    End Get
    Set(value As Boolean)
      Me.bolUsePrintSavePreselections = value
    End Set
  End Property

#End Region

#Region "Control Properties"
  <DefaultValue(True)>
  <Category("galvolin.bu.egvp")>
  <Browsable(True)>
  Public Property AktenNrControlVisible() As Boolean
    Get
      Return AktennrControl1.Visible
    End Get
    Set(ByVal bValue As Boolean)
      ' Label2 is hidden and shown together with the file-number control, unlike ShowAkte, which
      ' only toggles the control.
      Me.AktennrControl1.Visible = bValue
      Me.Label2.Visible = bValue
    End Set
  End Property
  ''' <summary>
  ''' Number of rows SetGridColumns creates through RowCount. AllowUserToAddRows is switched off on
  ''' load, so these rows are the only ones the user can fill by hand.
  ''' </summary>
  Private igrdDokumentRows As Integer = 11
  <DefaultValue(11)>
  <Category("galvolin.bu.egvp")>
  Public Property DocumentRows() As Integer
    Get
      Return Me.igrdDokumentRows
    End Get
    Set(ByVal iValue As Integer)
      ' Setting this discards every grid row and every entered value, then SetGridColumns rebuilds
      ' the columns from mGridColumns with the new row count. The path dictionary
      ' clsEGVPDocumentList is not cleared here, so its entries outlive the rows.
      Me.igrdDokumentRows = iValue
      Me.grdDokumente.ClearSelection()
      Me.grdDokumente.Columns.Clear()
      Me.grdDokumente.Rows.Clear()
      Documents.Clear()
      SetGridColumns()
    End Set    'Allows the setting of the property.
  End Property
  Private offset_left_cmdDocButton As Integer = 115
  Private offset_top_cmdDocButton As Integer = 15
  ''' <summary>
  ''' Gap in pixels between the first column's right edge and cmdDocFile, used by
  ''' grdDokumente_ColumnWidthChanged.
  ''' </summary>
  Private offset_ColumnWidthChanged_cmdDocButton As Integer = 4
  ''' <summary>
  ''' First and last grid row filled by the most recent AddDocumentsToGrid batch.
  ''' grdDokumente_CellValueChanged copies a print choice across this range.
  ''' </summary>
  Private m_iFirstGroupRow As Integer = 0
  Private m_iLastGroupRow As Integer = 0
  ''' <summary>
  ''' Items for the "Drucken" combo cells ("" and "Drucken"), added by Form_Load when the data pool
  ''' has no EAkte.
  ''' </summary>
  Private collection As New Microsoft.VisualBasic.Collection()
  ''' <summary>
  ''' Builds a new list on each call from every grid row whose Name cell is filled, resolving the
  ''' shown name to a full path via GetFilePathFromFileNameOnCell. Any exception is swallowed and
  ''' the items gathered so far are returned. Reading this property can change the grid: with
  ''' UsePrintSavePreselections, ToDruckEnum may fill an empty print choice through its ByRef
  ''' argument, and that value is written back to the "Drucken" cell.
  ''' </summary>
  Public ReadOnly Property Documents() As List(Of EGVPDocumentsItem)
    Get
      Dim sAttachmentFileName As String
      Dim sComment As String = String.Empty
      Dim sDrucken As String = String.Empty
      Dim sKopien As String = String.Empty
      Dim sName As String = String.Empty
      Dim bSig As Boolean

      Dim returnedItems As New List(Of EGVPDocumentsItem)
      ' Gives "" for a null or empty cell, so later string comparisons never see Nothing.
      Dim GetRowValue As Func(Of DataGridViewRow, String, String) = Function(row As DataGridViewRow, ByVal propName As String)
                          Return DirectCast(IIf(String.IsNullOrEmpty(row.Cells(propName).Value), "", row.Cells(propName).Value), String)
                        End Function
      ' Reads EditedFormattedValue so a copy count still being typed is counted. An empty cell
      ' gives 0, so "3" becomes 3 and then "3", and a blank gives "0".
      Dim GetIntValueFromFormattedCellValue As Func(Of DataGridViewRow, String, Integer) = Function(row As DataGridViewRow, ByVal propName As String)
                                                Return CInt(IIf(String.IsNullOrEmpty(DirectCast(row.Cells(propName).EditedFormattedValue, String)), 0, row.Cells(propName).EditedFormattedValue))
                                              End Function
      ' A checkbox cell that was never set gives False.
      Dim GetBoolValueFromCell As Func(Of DataGridViewRow, String, Boolean) = Function(row As DataGridViewRow, ByVal propName As String)
                                   Return DirectCast(IIf(row.Cells(propName).Value IsNot Nothing, row.Cells(propName).Value, False), Boolean)
                                 End Function
      Try
        With grdDokumente
          For Each gridRow As DataGridViewRow In .Rows
            sAttachmentFileName = GetRowValue(gridRow, "Name")
            If Not String.IsNullOrEmpty(sAttachmentFileName) Then
              sComment = GetRowValue(gridRow, "Bemerkung")
              sDrucken = GetRowValue(gridRow, "Drucken")
              sKopien = GetIntValueFromFormattedCellValue(gridRow, "Kopien").ToString
              ' The signature flag is read only when parameter 13009 is active. Otherwise bSig
              ' keeps its initial False for every row.
              If Helper.AufParameterAktiv(13009, 0) Then
                bSig = GetBoolValueFromCell(gridRow, "Sig.")
              End If
              ' The copy count is passed on only when the Kopien column is part of GridColumns.
              ' Otherwise the item gets an empty string.
              If (mGridColumns And GridColumnType.Kopien) = GridColumnType.Kopien Then
                returnedItems.Add(
                New EGVPDocumentsItem(GetFilePathFromFileNameOnCell(sAttachmentFileName),
                                      sComment,
                                      ToDruckEnum(sDrucken),
                                      sKopien,
                                      bSig))
              Else
                returnedItems.Add(
                New EGVPDocumentsItem(GetFilePathFromFileNameOnCell(sAttachmentFileName),
                                      sComment,
                                      ToDruckEnum(sDrucken),
                                      String.Empty,
                                      bSig))
              End If
              ' Stores the choice back because ToDruckEnum may have replaced an empty value with a
              ' fallback.
              If UsePrintSavePreselections Then
                gridRow.Cells("Drucken").Value = sDrucken
              End If
            Else
              If UsePrintSavePreselections Then
                ' Rows without a file lose any print choice, so inherited choices do not linger on
                ' empty rows.
                gridRow.Cells("Drucken").Value = ""
              End If
            End If
          Next
        End With
      Catch ex As Exception
      End Try

      Return returnedItems
    End Get
  End Property
  Public ReadOnly Property sPreviewFile() As String
    Get
        Return m_sPreviewFile
    End Get
  End Property
  Public Property CommandString() As String
    Get
      Return modPublic.CommandString
    End Get
    Set(value As String)
      ' Stored in the shared module field, then parsed at once, so assigning this property adds
      ' the listed files to the grid.
      modPublic.CommandString = value
      EvaluateCommandParameter()
    End Set
  End Property
  Public ReadOnly Property sGerichtsAkz() As String
    Get
      ' The court code is looked up only when the file number is valid (AktenNrOk = 1) and its
      ' file is loaded. The address comes from the first participant of kind Gericht, and GetGkz
      ' then replaces it with m_lAdressNr when that is set.
      If Me.AktennrControl1.AktenNrOk = 1 AndAlso
                                    (Not Me.AktennrControl1.Akte Is Nothing) Then
        Return Me.GetGkz(Me.AktennrControl1.Akte.colAktenbeteiligte.LiefereBeteiligten(stm.RABeteiligtenArt.Gericht, 1).lAdressnummer)
      Else
        Return String.Empty
      End If
    End Get
  End Property

#End Region

#Region "Propertys"

  <DefaultValue(True)>
  <Category("galvolin.bu.egvp")>
  <Browsable(True)>
  Public Property ShowAkte() As Boolean
    Get
      Return m_bShowAkte
    End Get
    Set(ByVal bValue As Boolean)     'Allows the setting of the property.
      m_bShowAkte = bValue
      ' Unlike AktenNrControlVisible, this leaves Label2 as it is.
      AktennrControl1.Visible = bValue
    End Set
  End Property
  <DefaultValue(False)>
  <Category("galvolin.bu.egvp")>
  <Browsable(True)>
  Public Property ShowAnzahlDokumente() As Boolean
    Get
      Return m_bShowAnzahlDokumente
    End Get
    Set(ByVal bValue As Boolean)     'Allows the setting of the property.
      m_bShowAnzahlDokumente = bValue
      lblCount.Visible = bValue
      lblDocCount.Visible = bValue
    End Set
  End Property
  Public Property Locked() As Boolean
    Get
      Return m_bLocked
    End Get
    Set(ByVal bValue As Boolean)     'Allows the setting of the property.
      m_bLocked = bValue
    End Set
  End Property
  Public Property ShowFrame() As Boolean
    Get
      Return fraDokumente.ShowCaption
    End Get
    Set(ByVal value As Boolean)
      fraDokumente.ShowCaption = value
    End Set
  End Property
  <DefaultValue("Dokumente")>
  <Category("galvolin.bu.egvp")>
  <Browsable(True)>
  Public Property FrameCaption() As String
    Get
      Return fraDokumente.Text
    End Get
    Set(ByVal value As String)
      fraDokumente.Text = value
    End Set
  End Property
  Public Property FrameStyle() As Integer
    Get
      Return m_lFrameStyle
    End Get
    Set(ByVal lValue As Integer)     'Allows the setting of the property.
      m_lFrameStyle = lValue
      ' Besides storing the style, the panel takes on the frame's background colour.
      Me.FlowLayoutPanel1.BackColor = Me.fraDokumente.BackColor
    End Set
  End Property

  ''' <summary>
  ''' Column flags read by SetGridColumns, Documents and mnuTextspeicher_Click. Changing them has no
  ''' effect on the grid until SetGridColumns runs again, for example through the DocumentRows
  ''' setter or Form_Load.
  ''' </summary>
  Private mGridColumns As GridColumnType
  <DefaultValue(GridColumnType.Datei)>
  <Category("galvolin.bu.egvp")>
  <Browsable(True)>
  Public Property GridColumns() As GridColumnType
    Get
      Return Me.mGridColumns
    End Get
    Set(ByVal value As GridColumnType)
      mGridColumns = value
    End Set
  End Property
#Region "Constructors"
  Private WriteOnly Property ErrorMsg(ByVal Modul As String, ByVal Routine As String, Optional ByVal Datei As String = "") As ErrObject
    Set(ByVal Value As ErrObject)
      ' Shows a critical message with the current Err number and description, the Source of the
      ' ErrObject passed in, the given module and routine, the Erl line and, when not empty, the
      ' file name.
      MsgBox("Fehler Nr.: " & vbTab & Err().Number & " (" & Err().Description & ") ist aufgetreten!" & vbCrLf & vbCrLf & "Objekt: " & vbTab & vbTab & "'" & Value.Source & "'" & vbCrLf & "im Modul: " & vbTab & "'" & Modul & "'" & vbCrLf & "in Routine: " & vbTab & "'" & Routine & "' (Zeile: " & Erl() & ")" & IIf(Datei <> "", vbCrLf & "in Datei: " & vbTab & "'" & Datei & "'", ""), MsgBoxStyle.Critical, "F E H L E R")
    End Set
  End Property
  Protected Overrides Sub OnLoad(ByVal e As EventArgs)
    MyBase.OnLoad(e)
  End Sub
#End Region
#End Region

  ''' <summary>
  ''' Shadows the base member and returns MyBase.ActiveControl by assigning to the property name.
  ''' </summary>
  Public Shadows ReadOnly Property ActiveControl() As Object
    Get
      Dim Value As Object

      Value = MyBase.ActiveControl

      ActiveControl = Value
    End Get
  End Property
  Private m_sUrkunde As String
  Private m_sNotarName As String

  ''' <summary>
  ''' Button index that selects the zip branch of XPSAbschluss1_ButtonClick, passed in by DoAction
  ''' for action 3. Select Case tests the cases in order, so if this value equals 12, 11, 1 or 8,
  ''' the earlier case wins.
  ''' </summary>
  Private m_lBtnZip As Integer
  Private m_iCalendarCol As Integer
  ''' <summary>
  ''' Index of the file column from SetGridColumns. If a DokArt column is configured, its index
  ''' replaces this one. mnuTextspeicher_Click writes through it.
  ''' </summary>
  Private m_iDateiCol As Integer = 0
  ''' <summary>
  ''' Label text from GetEAkteOrELODescription, set in EGVP_Load. ToDruckEnum matches print choices
  ''' against this text and "&lt;label&gt; / Drucken".
  ''' </summary>
  Private mEAkteOrELO As String = String.Empty
  ''' <summary>
  ''' Set only when GridColumns contains Datei. grdDokumente_CellValueChanged needs it to find each
  ''' row's file cell.
  ''' </summary>
  Private dateiColumn As DateiColumn
  Private m_bShowAkte As Boolean
  Private m_bShowAnzahlDokumente As Boolean
  Private m_lFrameStyle As Integer
  Private m_bHideEAkte As Boolean
  Private m_bSerialized As Boolean
  Private m_sPreviewFile As String
  Private m_sGridHeader As String
  Private m_bLocked As Boolean
  ''' <summary>
  ''' Address number taken from the command string key "Adresse". When above zero, GetGkz uses it in
  ''' place of the court participant's address.
  ''' </summary>
  Private m_lAdressNr As Integer
  Private m_iCmdBrose As Short

  ''' <summary>
  ''' Maps action 1 to button 1, action 2 to button 8 and action 3 to the zip button. Despite its
  ''' name, sUnused is read: if it contains "HideEAkte", m_bHideEAkte is set. The result is 1 when
  ''' m_bSerialized is True after the action, otherwise 0.
  ''' </summary>
  Public Function DoAction(ByVal lValue As Integer, ByVal sUnused As String) As Integer
    m_bHideEAkte = sUnused Like "*HideEAkte*"
    Dim lRet As Integer = 0
    Select Case lValue
      Case 1 : XPSAbschluss1_ButtonClick(1)
      Case 2 : XPSAbschluss1_ButtonClick(8)
      Case 3 : XPSAbschluss1_ButtonClick(m_lBtnZip)
    End Select
    If m_bSerialized Then
      lRet = 1
    End If
    Return lRet
  End Function

#Region "Form Methoden"
  ''' <summary>
  ''' First drops dictionary entries whose files no longer exist, then sums the sizes of the
  ''' remaining files. Missing keys are collected in a separate list before removal, because
  ''' removing entries while enumerating Keys would throw InvalidOperationException.
  ''' </summary>
  Private Sub AktualisiereDocSize()

    Dim lDocSize As Long = 0
    'Nicht mehr vorhandene Dateien entfernen
    Dim list As Dictionary(Of String, clsEGVPDocument).KeyCollection
    Dim aList As New List(Of String)
    Dim k As String
    list = clsEGVPDocumentList.Keys
    For Each k In list
      If Not IO.File.Exists(clsEGVPDocumentList(k).FullName) Then
        aList.Add(k)
      End If
    Next
    For Each k In aList
      If clsEGVPDocumentList.ContainsKey(k) Then
        clsEGVPDocumentList.Remove(k)
      End If
    Next
    'Size ermitteln
    lDocSize = clsEGVPDocumentList.Select(Function(doc) (New IO.FileInfo(doc.Value.FullName)).Length).Sum()
    ' The first matching case wins. For example, 800 bytes shows "800 Bytes", 1536 bytes shows
    ' 1.50 KB, and 3145728 bytes shows 3.00 MB. "F2" uses the current culture's decimal separator.
    Select Case lDocSize
      Case < 1024
        Me.labelSummeDokumente.Text = lDocSize.ToString("0") & " Bytes"
        Me.Label16.Visible = True
        Me.labelSummeDokumente.Visible = True
      Case < (1024 * 1024)
        Me.labelSummeDokumente.Text = (lDocSize / 1024).ToString("F2") & " KB"
        Me.Label16.Visible = True
        Me.labelSummeDokumente.Visible = True
      Case Else
        Me.labelSummeDokumente.Text = (lDocSize / (1024 * 1024)).ToString("F2") & " MB"
        Me.Label16.Visible = True
        Me.labelSummeDokumente.Visible = True
    End Select
  End Sub

  ''' <summary>
  ''' Returns the default of T when the cell value is Nothing. DirectCast needs the stored value to
  ''' be exactly of type T.
  ''' </summary>
  Private Function GetCellValue(Of T)(cells As DataGridViewCellCollection, ByVal cellName As String) As T
    Dim value As T = Nothing
    If cells(cellName) IsNot Nothing And cells(cellName).Value IsNot Nothing Then
      value = DirectCast(cells(cellName).Value, T)
    End If
    Return value
  End Function
#End Region

#Region "Methoden"

  ''' <summary>
  ''' Parses the command string as ";"-separated key/value pairs. Akte sets and validates the file
  ''' number, Adresse sets m_lAdressNr, and Datei, Bezeichnung and Signieren are "|"-separated lists
  ''' matched by position. Missing list keys are added as empty strings so that the Split calls
  ''' below always have a value to work on.
  ''' </summary>
  Private Sub EvaluateCommandParameter()
    If Not String.IsNullOrEmpty(CommandString) Then
      Dim Dokumente As New List(Of clsEGVPDocument)
      Dim mkvp As Dictionary(Of String, String) = GetKeyValuePairsFromConcatenatedString(CommandString, New Char() {";"c})

      If mkvp.ContainsKey("Akte") Then
        Me.AktennrControl1.Aktennummer = mkvp("Akte")
        Me.AktennrControl1.Validate()
      End If
      If mkvp.ContainsKey("Adresse") Then
        ' Val reads leading digits only. A non-numeric value gives 0, and then GetGkz does not
        ' override the address.
        m_lAdressNr = CInt(Val(mkvp("Adresse")))
      End If
      If Not mkvp.ContainsKey("Datei") Then
        mkvp.Add("Datei", String.Empty)
      End If
      If Not mkvp.ContainsKey("Bezeichnung") Then
        mkvp.Add("Bezeichnung", String.Empty)
      End If
      If Not mkvp.ContainsKey("Signieren") Then
        mkvp.Add("Signieren", String.Empty)
      End If
      Dim i As Integer = 0
      Dim Files() As String = mkvp("Datei").Split("|"c)
      ' A file that does not exist is skipped and does not advance i. With Datei
      ' "missing.pdf|b.pdf" and Bezeichnung "X|Y", b.pdf takes position 0 and gets "X".
      For Each file As String In Files
        If IO.File.Exists(file) Then
          Dim doc As New clsEGVPDocument(New FileInfo(file))
          ' A signature choice is read only when the description at the same position is filled
          ' and parameter 13009 is active. "j", "t" or "x", in either case, gives True, and
          ' anything else gives False.
          If mkvp("Bezeichnung").Split("|"c).Length > i AndAlso Not String.IsNullOrEmpty(mkvp("Bezeichnung").Split("|"c)(i)) Then
            doc.Bezeichnung = mkvp("Bezeichnung").Split("|"c)(i)
            If Helper.AufParameterAktiv(13009, 0) Then
              If mkvp("Signieren").Split("|"c).Length > i AndAlso Not String.IsNullOrEmpty(mkvp("Signieren").Split("|"c)(i)) Then
                Dim sSignieren As String = mkvp("Signieren").Split("|"c)(i)
                If String.IsNullOrEmpty(sSignieren) Then
                  doc.Signieren = False
                Else
                  sSignieren = sSignieren.ToLower
                  If sSignieren = "j" Or sSignieren = "t" Or sSignieren = "x" Then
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
          Dokumente.Add(doc)
          i += 1
        End If
      Next

      ' All existing files are handed over in one batch, so they form a single group for
      ' m_iFirstGroupRow/m_iLastGroupRow.
      AddDocumentsToGrid(Dokumente)
      Dokumente = Nothing
    End If

  End Sub
  ''' <summary>
  ''' Each document goes into the first row whose Name cell is empty, or into a newly appended row.
  ''' The row is filled with name, description, date, an inherited print choice and the signature
  ''' flag, and the document is registered in clsEGVPDocumentList by full path. Afterwards the size
  ''' label is refreshed.
  ''' </summary>
  Private Sub AddDocumentsToGrid(documents As List(Of clsEGVPDocument))
    m_iFirstGroupRow = -1
    For Each doc As clsEGVPDocument In documents
      Dim rowIndex As Integer

      ' Without a Name column no row is written, but the document is still registered in the
      ' dictionary below.
      Dim iColNameIndex = If((Me.grdDokumente.ColumnExists("Name")), Me.grdDokumente.Columns("Name").Index, -1)

      If iColNameIndex > -1 Then

        ' The query is deferred, so it is evaluated again on each pass of the loop and sees the
        ' rows filled earlier in this batch. Consecutive documents therefore land in consecutive
        ' free rows.
        Dim gridRows = From row In Me.grdDokumente.Rows
                       Where DirectCast(row, DataGridViewRow).Cells(iColNameIndex).Value Is Nothing OrElse
                       String.IsNullOrEmpty(DirectCast(row, DataGridViewRow).Cells(iColNameIndex).Value.ToString)
                       Select row

        If gridRows.Count > 0 Then
          If gridRows.Count > 0 Then
            rowIndex = DirectCast(gridRows(0), DataGridViewRow).Index
          Else
            rowIndex = Me.grdDokumente.Rows.Add
          End If
        Else
          rowIndex = Me.grdDokumente.Rows.Add
        End If

        ' The first document of the batch sets the first row, and each later one moves the last
        ' row.
        If m_iFirstGroupRow < 0 Then
          m_iFirstGroupRow = rowIndex
        Else
          m_iLastGroupRow = rowIndex
        End If

        With Me.grdDokumente.Rows(rowIndex)
          If Me.grdDokumente.ColumnExists("Name") Then
            .Cells("Name").Value = doc.DisplayName
          End If
          If Me.grdDokumente.ColumnExists("Bemerkung") Then
            .Cells("Bemerkung").Value = doc.Bezeichnung
          End If

          If Me.grdDokumente.ColumnExists("Datum") Then
            ' Date.MinValue means no date is known, so the cell is left empty.
            If Not doc.Datum = Date.MinValue Then
              .Cells("Datum").Value = doc.Datum
            End If
          End If
          If Me.grdDokumente.ColumnExists("Drucken") Then
            ' An empty print choice is copied from the row directly above when that row has one.
            ' If row 0 holds "Drucken", a document placed in row 1 also gets "Drucken".
            If rowIndex > 0 AndAlso .Cells("Drucken").Value Is Nothing AndAlso
                Me.grdDokumente.Item(Me.grdDokumente.Columns("Drucken").Index, rowIndex - 1).Value IsNot Nothing AndAlso
                Me.grdDokumente.Item(Me.grdDokumente.Columns("Drucken").Index, rowIndex - 1).Value.ToString.Length > 0 Then
              .Cells("Drucken").Value = Me.grdDokumente.Item(Me.grdDokumente.Columns("Drucken").Index, rowIndex - 1).Value
            End If
          End If
          If Helper.AufParameterAktiv(13009, 0) Then
            If Me.grdDokumente.ColumnExists("Sig.") Then
              .Cells("Sig.").Value = doc.Signieren
            End If
          End If
        End With
      End If

      ' The key is the full path, so adding the same file again creates no second dictionary
      ' entry, even though it still takes a grid row. Key is set to the displayed name that the
      ' grid shows.
      If Not clsEGVPDocumentList.ContainsKey(doc.FullName) Then
        doc.Key = doc.DisplayName
        clsEGVPDocumentList.Add(doc.FullName, doc)
      End If
    Next

    With grdDokumente
      ' When the current cell is in the Name column, an Enter key event is passed to
      ' RAclsRAKeys.RA_Keys.
      If .CurrentCell IsNot Nothing AndAlso
        .Columns(.CurrentCell.ColumnIndex) IsNot Nothing AndAlso
                    .Columns(.CurrentCell.ColumnIndex).Name = "Name" Then
        Dim key As New System.Windows.Forms.KeyEventArgs(Keys.Enter)
        Dim oKeys As New RAclsRAKeys()
        oKeys.RA_Keys(True, key)
      End If

    End With

    AktualisiereDocSize()
  End Sub
  Private Function GetNameAndZusatz(ByVal Adr As stm.Adresse) As String
    ' Only the trimmed Nam field is returned.
    Return Adr.Nam.Trim
  End Function
  Private Sub AktennrControl1_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles AktennrControl1.Validating
    ' The cancel state is kept unchanged. Only the short-info label is updated.
    Dim bCancel As Boolean = e.Cancel

    If Not Me.AktennrControl1.Akte Is Nothing Then
      Me.lblKurzbez.Text = Me.AktennrControl1.Akte.sAktenkurzinfo
    Else
      Me.lblKurzbez.Text = String.Empty
    End If

    e.Cancel = bCancel
  End Sub

  Private Sub cmdDocFile_ClickEvent(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdDocFile.Click
    ShowMenu(Me.cmdDocFile, New Point(0, 20))
  End Sub

  Private Sub ShowMenu(ByVal relativeControl As System.Windows.Forms.Control, ByVal point As Point)
    Dim enabled As Boolean

    ' The paste item is offered when the clipboard holds a file list, text, a DIB, a metafile
    ' picture or a bitmap. These are the formats mnuEinfugen_Click can handle.
    enabled = Clipboard.GetDataObject().GetDataPresent(DataFormats.FileDrop) Or
              Clipboard.GetDataObject().GetDataPresent(DataFormats.Text) Or
              Clipboard.GetDataObject().GetDataPresent(DataFormats.Dib) Or
              Clipboard.GetDataObject().GetDataPresent(DataFormats.MetafilePict) Or
              Clipboard.GetDataObject().GetDataPresent(DataFormats.Bitmap)

    mnuEinfugen.Visible = enabled
    ' The EAkte item appears only when the eAkte DMS mode is active and
    ' KeineEAkteImDatenpool(False) returns False.
    mnuEAkte.Visible = EnumExtensions.Contains(RARuntime.Instance.RAGetActiveDMSModes, bu.dms.DMSModes.eAkte)
    If KeineEAkteImDatenpool(False) Then
      mnuEAkte.Visible = False
    End If

    mnuFilesystem.Visible = True
    mnuTextspeicher.Visible = True
    mnuAnlage.Visible = True
    mnuAnlage.Show(relativeControl, point)
  End Sub

  ''' <summary>
  ''' Runs from UserControl_InitProperties, not from the Load event. It must run after GridColumns
  ''' is set, because SetGridColumns builds columns from those flags.
  ''' </summary>
  Private Sub Form_Load()
    Me.AktennrControl1.lLeseart = stm.clsAktenroutinen.raEnumlleseart.RaLeseBetreff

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
      ' Selects the last entry, "qualifizierte Signatur".
      .ListIndex = .ListCount - 1
    End With

    With grdDokumente
      .SuspendLayout()
      ' Layout is suspended and the grid disabled while columns are rebuilt, so no cell events run
      ' against a half-built column set.
      If .Enabled Then .Enabled = False
      .Rows.Clear()
      .ClearSelection()
      .Columns.Clear()
      SetGridColumns()
      .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
      .Enabled = True
    End With

    Me.fraDokumente.Text = " "

    Me.Label16.Text = "Dateigröße Dokumente:"

    If KeineEAkteImDatenpool(False) Then
      ' Column index 3 depends on the flags. With the set from UserControl_InitProperties (Datei
      ' 0, Bemerkung 1, Datum 2, Druck 3), this is the print column.
      Me.grdDokumente.Columns(3).HeaderText = "Drucken"
      Me.collection.Add("")
      Me.collection.Add("Drucken")
    End If
  End Sub


  ''' <summary>
  ''' Adds columns in a fixed order: Datei, DokArt, Bemerkung, Datum, Druck, Status, Kopien,
  ''' Signatur, each only when its flag is set. Signatur also needs parameter 13008. Without Datei,
  ''' the file button is hidden. RowCount is set last, creating igrdDokumentRows empty rows.
  ''' </summary>
  Private Sub SetGridColumns()
    Dim oCol As DataGridViewColumn

    With grdDokumente
      ' Places the grid directly after the frame in the tab order.
      .TabIndex = Me.fraDokumente.TabIndex + 1

      If EnumExtensions.Contains(Me.mGridColumns, GridColumnType.Datei) Then
        Me.dateiColumn = New DateiColumn
        oCol = Me.dateiColumn
        Me.m_iDateiCol = .Columns.Add(oCol)
      Else
        Me.cmdDocFile.Visible = False
      End If

      If EnumExtensions.Contains(Me.mGridColumns, GridColumnType.DokArt) Then
        oCol = New DokumentenArtColumn
        Me.m_iDateiCol = .Columns.Add(oCol)
      End If

      If EnumExtensions.Contains(Me.mGridColumns, GridColumnType.Bemerkung) Then
        oCol = New BemerkungColumn
        .Columns.Add(oCol)
      End If

      If EnumExtensions.Contains(Me.mGridColumns, GridColumnType.Datum) Then
        oCol = New DatumColumn
        Me.m_iCalendarCol = .Columns.Add(oCol)
      End If

      If EnumExtensions.Contains(Me.mGridColumns, GridColumnType.Druck) Then
        oCol = New DruckColumn
        .Columns.Add(oCol)
      End If

      If EnumExtensions.Contains(Me.mGridColumns, GridColumnType.Status) Then
        oCol = New StatusColumn
        .Columns.Add(oCol)
      End If

      If EnumExtensions.Contains(Me.mGridColumns, GridColumnType.Kopien) Then
        oCol = New KopieColumn
        .Columns.Add(oCol)
      End If

      If Helper.AufParameterAktiv(13008, 0) AndAlso EnumExtensions.Contains(Me.mGridColumns, GridColumnType.Signatur) Then
        oCol = New SignaturColumn
        .Columns.Add(oCol)
      End If

      Me.grdDokumente.RowCount = igrdDokumentRows

    End With
  End Sub

  Private Sub grdDokumente_CellLeave(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles grdDokumente.CellLeave
    If Me.grdDokumente.Columns(e.ColumnIndex).Name = "Name" Then
      ' The count comes from Documents, so it counts rows with a filled Name cell. Reading it can
      ' also write back print choices.
      Me.lblDocCount.Text = Me.Documents.Count.ToString
    End If
  End Sub

  Private Sub grdDokumente_CellMouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellMouseEventArgs) Handles grdDokumente.CellMouseMove
    With Me.grdDokumente
      ' The tooltip goes on column 0 of the current row, not the row under the mouse.
      .Set_CellToolTipText(.CurrentRow.Index, 0, CStr(.CurrentRow.Cells(0).Value))
    End With
  End Sub

  Private Sub grdDokumente_Scroll(ByVal sender As Object, ByVal e As System.Windows.Forms.ScrollEventArgs) Handles grdDokumente.Scroll
    'Markieren der eingetragenen Aktenzeile "verschwindet" sonst
    Me.grdDokumente.CurrentRow.Selected = False
  End Sub

  Private Sub grdDokumente_TabNewRow(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles grdDokumente.CellEnter
    ' Keeps the current row highlighted on each cell entry. The Scroll handler removes the
    ' highlight while scrolling.
    Me.grdDokumente.CurrentRow.Selected = True
  End Sub

#Region "Combobox in Column 2 Drucken"

  Private Sub grdDokumente_CellClickNeedOnlyOnceOnColumnDrucken(sender As Object, e As System.Windows.Forms.DataGridViewCellEventArgs) Handles grdDokumente.CellEnter
    ' For combo cells, F4 is sent so the list drops down on the first click. When the pool has no
    ' EAkte, the cell's choices come from collection.
    If grdDokumente(e.ColumnIndex, e.RowIndex).EditType IsNot Nothing AndAlso
        grdDokumente(e.ColumnIndex, e.RowIndex).EditType.ToString = "System.Windows.Forms.DataGridViewComboBoxEditingControl" Then
      If KeineEAkteImDatenpool(False) Then
        CType(grdDokumente(e.ColumnIndex, e.RowIndex), DruckCell).DataSource = Me.collection
      End If
      SendKeys.Send("{F4}")
    End If
  End Sub

  Private Sub grdDokumente_ChangeEditModeFirstColumn(sender As Object, e As System.Windows.Forms.DataGridViewCellEventArgs) Handles grdDokumente.CellEnter
    ' Runs on every cell entry, so edit mode is always EditOnEnter once a cell is entered.
    grdDokumente.EditMode = DataGridViewEditMode.EditOnEnter
  End Sub

#End Region

#Region "Placing the TextBoxWithButtonControl"

  Private Sub grdDokumente_ColumnWidthChanged(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewColumnEventArgs) Handles grdDokumente.ColumnWidthChanged
    If e.Column.Index = 0 Then
      ' Keeps cmdDocFile next to the first column. A width of 200 places the button at Left 204.
      Me.cmdDocFile.Left = e.Column.Width + offset_ColumnWidthChanged_cmdDocButton
    End If
  End Sub

  Private Sub grdDokumente_KeyDown(ByRef KeyCode As Short, ByRef Shift As Short)
    If KeyCode = Keys.Delete Then
      AktualisiereDocSize()
      ' Recalculates the size and appends an empty row when Delete is pressed.
      grdDokumente.AddItem("")
    End If
  End Sub
#End Region

#Region "Kontextmenü"

  ''' <summary>
  ''' Each selected DMS document's temporary file is copied to a new temp name that keeps its
  ''' original extension, for example tmpAB12.tmp becomes tmpAB12.pdf. The original file name is
  ''' used as the displayed name, so GetFilePathFromFileNameOnCell later maps it back to the copy.
  ''' </summary>
  Public Sub mnuEAkte_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuEAkte.Click
    Try
      Using dlg As New BrowseEAkteFileDialog(RARuntime.Instance.RATempPath)
        dlg.AllowMultiselect = True
        dlg.SelectOriginalExtensionAsDefault = True
        dlg.ShowColumn_SelectedExtension = False
        dlg.AllowPreview = True

        dlg.ShowDialog()

        Dim docs As New EGVPDocuments
        For i = 0 To dlg.SelectedDMSDocumentInfos.Count - 1
          With dlg.SelectedDMSDocumentInfos(i)
            Dim doc As New clsEGVPDocument()
            Dim oFileInfo As New System.IO.FileInfo(.TempFile)
            Dim sDest As String = IO.Path.GetTempFileName.Replace(".tmp", "") & oFileInfo.Extension
            IO.File.Copy(.TempFile, sDest)
            doc.FullName = sDest
            doc.DisplayName = .OriginalFileName
            doc.Datum = .Date
            doc.Bezeichnung = .Comment
            doc.Nr = .RecordID
            doc.AktenNr = Me.AktennrControl1.Aktennummer
            doc.Selected = True
            doc.Name = New IO.FileInfo(sDest).Name
            docs.Add(doc)
          End With
        Next
        ' Documents are added only at the end. An exception during any copy therefore adds nothing
        ' and is swallowed by the Catch below.
        If docs.Count > 0 Then
          AddDocumentsToGrid(docs.ToList)
        End If
      End Using
        Catch ex As Exception
        End Try
  End Sub

  Public Sub mnuEinfugen_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuEinfugen.Click
    Dim dokumenteResult As New Specialized.StringCollection
    Dim loadedFile As String = ""
    Try
      ' Priority is text, then image, then file list. A clipboard holding both text and files is
      ' treated as text.
      If Clipboard.GetDataObject().GetDataPresent(DataFormats.Text) Then
        Dim sText As String = Clipboard.GetText(TextDataFormat.Text)
        loadedFile = SaveText(sText)
        If Not String.IsNullOrEmpty(loadedFile) AndAlso
           IO.File.Exists(loadedFile) Then
          dokumenteResult.Add(loadedFile)
        End If
      ElseIf Clipboard.GetDataObject().GetDataPresent(DataFormats.Dib) Or
             Clipboard.GetDataObject().GetDataPresent(DataFormats.MetafilePict) Or
             Clipboard.GetDataObject().GetDataPresent(DataFormats.Bitmap) Then
        loadedFile = SavePicture()
        If Not String.IsNullOrEmpty(loadedFile) AndAlso
           IO.File.Exists(loadedFile) Then
          dokumenteResult.Add(loadedFile)
        End If
      ElseIf Clipboard.GetDataObject().GetDataPresent(DataFormats.FileDrop) AndAlso
             Clipboard.ContainsFileDropList() Then
        ' Dropped files are used where they are. They are not copied into the temp folder.
        dokumenteResult = Clipboard.GetFileDropList()
      End If

      If dokumenteResult.Count > 0 Then
        ' The clipboard is cleared only after the files have reached the grid, and a success
        ' message follows. If nothing usable was found, an error message is shown. An exception
        ' shows neither.
        SaveClipboardFiles(dokumenteResult)
        'Kopierte Daten aus der Zwischenablage entfernen
        Clipboard.Clear()
        RARuntime.Instance.RAMsgBoxEx(My.Resources.SaveClipboardFiles_Success, "Anlagen", MessageBoxButtons.OK)
      Else
        RARuntime.Instance.RAMsgBoxEx(My.Resources.Err_SaveClipboardFiles, "Anlagen", MessageBoxButtons.OK)
      End If

        Catch ex As Exception
        Finally
            dokumenteResult = Nothing
        End Try
  End Sub

  ''' <summary>
  ''' Writes the text to the next free "ZwischenablageNNNNN.txt" in the EGVP temp folder, replacing
  ''' any content, and returns that path.
  ''' </summary>
  Private Function SaveText(sString As String) As String
    Dim sFile As String = GetTempDirectory()
    sFile = GetTempName("Zwischenablage", ".txt")
    My.Computer.FileSystem.WriteAllText(sFile, sString, False)
    Return sFile
  End Function
  ''' <summary>
  ''' Prefers the Bitmap format and otherwise uses Clipboard.GetImage. If no image is present,
  ''' nothing is saved and the returned path does not exist, so the caller's File.Exists check adds
  ''' nothing. An exception returns "".
  ''' </summary>
  Private Function SavePicture() As String
    Dim sFile As String = String.Empty
    Dim bitmapData As System.Drawing.Image
    Try
      sFile = GetTempName("Zwischenablage", ".bmp")
      If Clipboard.GetDataObject().GetDataPresent(DataFormats.Bitmap) Then
        bitmapData = CType(Clipboard.GetDataObject().GetData(DataFormats.Bitmap), Bitmap)
      Else
        bitmapData = Clipboard.GetImage()
      End If
      If bitmapData IsNot Nothing Then
        bitmapData.Save(sFile)
      End If
        Catch ex As Exception
            sFile = ""
        End Try
    Return sFile
  End Function
  ''' <param name="extension">Needs to include the Dotseparator ".txt"</param>
  Private Function GetTempName(name As String, extension As String) As String
    Dim sTempFileName As String = String.Empty
    Dim path As String = GetTempDirectory()
    Dim value As Integer
    Do
      value += 1
      sTempFileName = StringExtensions.CombinePath(path, String.Concat(name, value.ToString("D5"), extension))
    Loop While IO.File.Exists(sTempFileName)

    Return sTempFileName
  End Function
  Private Function GetTempDirectory() As String
    ' The folder is "SELVOLIO\EGVP_TMP\" under the runtime temp path and is created on first use.
    Dim path As String = StringExtensions.CombinePath(
          RARuntime.Instance.RATempPath, "SELVOLIO\EGVP_TMP\")
    If Not IO.Directory.Exists(path) Then
      RARuntime.Instance.RACreatePath(path)
    End If
    Return path
  End Function

  Private Sub SaveClipboardFiles(ByRef files As Specialized.StringCollection)
    Dim docs As New List(Of clsEGVPDocument)
    Dim oEnum As Specialized.StringEnumerator
    oEnum = files.GetEnumerator

    While oEnum.MoveNext
      ' Clipboard files get no description, unlike files chosen in the file dialog.
      docs.Add(New clsEGVPDocument(New IO.FileInfo(oEnum.Current)))
    End While

    AddDocumentsToGrid(docs)
    docs = Nothing
  End Sub

  Public Sub mnuFilesystem_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuFilesystem.Click
    Using dlg As New OpenFileDialog()
      Try
        With dlg
          .CheckFileExists = True
          .CheckPathExists = True
          .ValidateNames = True
          .Multiselect = True
          If .ShowDialog() = Windows.Forms.DialogResult.OK Then
            Dim docs As New List(Of clsEGVPDocument)
            For Each file In .FileNames
              Dim d As New clsEGVPDocument(New FileInfo(file))
              ' The description defaults to the file name without extension, so "Klage.pdf" gets
              ' "Klage".
              d.Bezeichnung = IO.Path.GetFileNameWithoutExtension(file)
              docs.Add(d)
            Next
            AddDocumentsToGrid(docs)
          End If

        End With
      Catch ex As Exception
      End Try
    End Using
  End Sub

  Public Sub mnuTextspeicher_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuTextspeicher.Click
    Try
      With grdDokumente
        If EnumExtensions.Contains(Me.mGridColumns, GridColumnType.Datei) Then
          ' Writes the literal "Textspeicher" into the current row's file cell. No dictionary
          ' entry is created, so Documents resolves this row's path to Nothing.
          .Item(Me.m_iDateiCol, .CurrentCell.RowIndex).Value = "Textspeicher"
        End If
        If EnumExtensions.Contains(Me.mGridColumns, GridColumnType.Datum) Then
          .Item(Me.m_iCalendarCol, .CurrentCell.RowIndex).Value = DateTime.Now
        End If
        If EnumExtensions.Contains(Me.mGridColumns, GridColumnType.Status) Then
        End If

      End With

      ' Any exception, such as no current cell, is swallowed.
      AktualisiereDocSize()
        Catch ex As Exception
        End Try
  End Sub


  Private Sub grdDokumenteColumnKopien_CellValidatingEvent(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.DataGridViewCellValidatingEventArgs) Handles grdDokumente.CellValidating
    With grdDokumente
      If .Item(eventArgs.ColumnIndex, eventArgs.RowIndex).IsInEditMode() Then
        Dim ctl As Windows.Forms.Control = .EditingControl

        If Me.grdDokumente.Columns(eventArgs.ColumnIndex).Name = "Kopien" Then
          ' The edited text is replaced by its cleaned form before validation ends, so only an
          ' accepted copy count reaches the cell.
          ctl.Text = CleanInputNumber(ctl.Text)
        End If
      End If
    End With
  End Sub
  Private Function CleanInputNumber(ByVal str As String) As String
    Dim pattern As String = "\d+"
    ' The second pattern is the one used. It keeps a leading 1 to 99 or 01 to 09 and drops the
    ' rest: "5" stays "5", "123" becomes "12", "07" stays "07", "12x" becomes "12", and "0", "00"
    ' or "abc" become "".
    pattern = "^([1-9]{1}[0-9]{0,1}|[0]{1}[1-9]{1})"
    Dim reg As New Text.RegularExpressions.Regex(pattern)
    Return reg.Match(str).Value
  End Function

#End Region

  Private Sub UserControl_InitProperties()
    ' Parameter 13008 decides whether the signature column is included, matching the check in
    ' SetGridColumns.
    If Helper.AufParameterAktiv(13008, 0) Then
      GridColumns = GridColumnType.Datei Or GridColumnType.Bemerkung Or GridColumnType.Datum Or GridColumnType.Druck Or GridColumnType.Kopien Or GridColumnType.Signatur
    Else
      GridColumns = GridColumnType.Datei Or GridColumnType.Bemerkung Or GridColumnType.Datum Or GridColumnType.Druck Or GridColumnType.Kopien
    End If

    Form_Load()

    Me.Label2.Visible = True
    Me.ShowAkte = True
    Me.AktenNrControlVisible = True
    Me.ShowFrame = True
    Me.FrameCaption = fraDokumente.Text
    ' The path dictionary is emptied before the command string is applied again, so only the files
    ' it lists remain registered.
    clsEGVPDocumentList.Clear()
    ' Assigning the property to itself runs its setter, which parses the command string and adds
    ' its files.
    Me.CommandString = modPublic.CommandString
    Me.Locked = False

    ' Rows are resized after the documents are added, so the heights fit the filled cells.
    For Each row As DataGridViewRow In Me.grdDokumente.Rows
      Me.grdDokumente.AutoResizeRow(row.Index, DataGridViewAutoSizeRowMode.AllCellsExceptHeader)
    Next
  End Sub

  Private Sub UserControl_Terminate()

  End Sub

  Private Sub EGVP_KeyPress(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs) Handles MyBase.KeyPress
    Dim KeyAscii As Short = CShort(Asc(eventArgs.KeyChar))

        Try
            ' Character code 22 is Ctrl+V. When the clipboard holds files, text or a bitmap, the
            ' paste menu handler runs.
            If (Clipboard.GetDataObject().GetDataPresent(DataFormats.FileDrop) Or
                Clipboard.GetDataObject().GetDataPresent(DataFormats.Text) Or
                Clipboard.GetDataObject().GetDataPresent(DataFormats.Bitmap)) AndAlso
                KeyAscii = 22 Then
                mnuEinfugen_Click(mnuEinfugen, New EventArgs)
            End If
         Catch ex As Exception
         Finally
      ' The character is written back unchanged, and a code of 0 marks the key as handled.
      eventArgs.KeyChar = Chr(KeyAscii)
      If KeyAscii = 0 Then
        eventArgs.Handled = True
      End If

    End Try
  End Sub


  Private Sub EGVP_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
    ' InitRAMain runs first, before anything else in the load uses RARuntime.
    Call InitRAMain()
    ' Turning off the new-row line leaves only the rows created through RowCount.
    Me.grdDokumente.AllowUserToAddRows = False

    ' Read before UserControl_InitProperties so the label is set before any print choice is
    ' evaluated.
    mEAkteOrELO = GetEAkteOrELODescription()

    UserControl_InitProperties()

  End Sub


#Region "Eventhandler"


#Region "Click-Events"

  Private Sub XPSAbschluss1_ButtonClick(ByVal lBtnIndex As Integer)

    Dim sFiles As String = String.Empty
    Dim sDocuments As String = String.Empty
    Dim sBestimmung As String = String.Empty
    Dim sGerichtsAkz As String = String.Empty

    Try
      Select Case lBtnIndex
        ' The first matching case wins: 12 and 11 do nothing, 1 signs, and 8 signs and then, when
        ' m_bSerialized is set, checks the court code before rewriting the message file.
        Case 12, 11
        Case 1 : Call SignDocs()
        Case 8
          Call SignDocs()
          If m_bSerialized Then
            If Len(sGerichtsAkz) = 0 Then
              MsgBox("Gerichtskennzahl fehlt.", MsgBoxStyle.Exclamation, Me.Name)
            Else
              Call DeleteDocumentsPath(XJFilePath, XJFileName, sDocuments)
            End If
          End If
        Case m_lBtnZip
          ' The zip branch works in a scratch folder "Benutzer\<user>\TEMP\<message name without
          ' extension>" under the pool path. It empties or creates that folder, copies the listed
          ' files into it, zips them into a file next to the message, then empties and removes the
          ' folder.
          If m_bSerialized Then
            Dim sPath As String
            Dim sAktennr As String
            Dim sSource As String
            Dim sTarget As String
            Dim sFileName As String
            Dim i As Integer
            Dim sFileList() As String
            Dim oZip As RaZip = Nothing

            sPath = RARuntime.Instance.RAAddBackSlash(RARuntime.Instance.RAPlatz.sPoolPath) & "Benutzer\" & CStr(RARuntime.Instance.RABenutzer.lNummer) & "\TEMP"
            If RARuntime.Instance.RADirExist(sPath) = 0 Then
              Call RARuntime.Instance.RACreatePath(sPath)
            End If
            sPath = RARuntime.Instance.RAAddBackSlash(sPath) & RARuntime.Instance.RAStripExtension(XJFileName)
            Try
              If RARuntime.Instance.RADirExist(sPath) = 0 Then
                Call RARuntime.Instance.RACreatePath(sPath)
              Else
                ' Dir$ with a pattern returns the first match and Dir$() the next one, until ""
                ' ends the loop and every file is deleted.
                sAktennr = Dir$(sPath & "\*.*")
                Do Until Len(sAktennr) = 0
                  Kill(sPath & "\" & sAktennr)
                  sAktennr = Dir$()
                Loop
              End If
              ' sAktennr is reused here as the zip path, formed from the message file path with
              ' RAStripExtension plus ".zip". An older zip is deleted first.
              sAktennr = RARuntime.Instance.RAStripExtension(XJFilePath() & XJFileName) & ".zip"
              If RARuntime.Instance.RAFileExist(sAktennr) <> 0 Then Kill(sAktennr)
              ' The list is ";"-separated. Its first entry is the message file's full path, and
              ' each further entry comes from sDocuments in the ";"-prefixed form that
              ' AddDocuments builds.
              sFileList = Split(XJFilePath() & XJFileName & sDocuments, ";")
              With CType(Me.grdDokumente, Control)
                For i = 0 To UBound(sFileList)
                  sAktennr = Trim(sFileList(i))
                  If Len(sAktennr) > 0 AndAlso RARuntime.Instance.RAFileExist(sAktennr) <> 0 Then
                    sTarget = RARuntime.Instance.RAAddBackSlash(sPath) & RARuntime.Instance.RAStripPath(sAktennr)
                    ' CopyFile fails when the target exists. The folder was emptied above, but two
                    ' listed files with the same name end the branch in the Catch.
                    My.Computer.FileSystem.CopyFile(sAktennr, sTarget)
                  End If
                Next
              End With
              oZip = New RaZip
              Dim v As New List(Of IO.FileInfo)
              Dim d As New IO.DirectoryInfo(sPath)

              v = d.GetFiles.ToList
              ' Every file now in the scratch folder is zipped.
              oZip.Zip(v.ToArray, sAktennr)
              sAktennr = Dir$(sPath & "\*.*")
              Do Until Len(sAktennr) = 0
                Kill(sPath & "\" & sAktennr)
                sAktennr = Dir$()
              Loop
              ' RmDir removes only empty folders, which is why the files are deleted first.
              RmDir(sPath)
              Err.Clear()
            Catch ex As Exception
            End Try
          End If   'm_bSerialized
      End Select

    Catch ex As Exception
    End Try
  End Sub

  ''' <summary>
  ''' Opens the message XML at "&lt;path&gt;\egvp\Nachrichten\&lt;name without
  ''' .xml&gt;\&lt;name&gt;" and cuts each "&lt;xdo:Dateiname&gt;" value that starts with a drive
  ''' path down to its bare file name, then writes the file back.
  ''' "&lt;xdo:Dateiname&gt;C:\a\b\x.pdf&lt;/xdo:Dateiname&gt;" becomes
  ''' "&lt;xdo:Dateiname&gt;x.pdf&lt;/xdo:Dateiname&gt;".
  ''' </summary>
  Private Sub DeleteDocumentsPath(ByVal sXJFilePath As String, ByVal sXJFileName As String, ByVal sDocuments As String)
    Dim iFile As Short
    Dim sFileName As String
    Dim sFileContent As String
    Dim sOldFiles() As String
    Dim i As Integer

    sFileName = StringExtensions.CombinePath(sXJFilePath, "egvp\Nachrichten\" & Replace(sXJFileName, ".xml", "") & "\" & sXJFileName)
    If RARuntime.Instance.RAFileExist(sFileName) <> 0 Then
      iFile = FreeFile()
      FileOpen(iFile, sFileName, OpenMode.Binary, OpenAccess.Read)
      ' A buffer of LOF characters makes FileGet read the whole file in one go.
      sFileContent = Space(LOF(iFile))
      FileGet(iFile, sFileContent, 1)
      FileClose(iFile)
      sOldFiles = Split(sFileContent, "<xdo:Dateiname>")
      For i = LBound(sOldFiles) To UBound(sOldFiles)
        ' "?:\*" matches a segment that begins with a drive letter, a colon and a backslash. Only
        ' segments that also contain the closing tag are changed.
        If sOldFiles(i) Like "?:\*" And InStr(sOldFiles(i), "</xdo:Dateiname>") > 0 Then
          ' Text up to the first backslash is removed until no backslash remains before the
          ' closing tag: "C:\a\b\x.pdf" becomes "a\b\x.pdf", then "b\x.pdf", then "x.pdf".
          Do While InStr(1, Split(sOldFiles(i), "</xdo:Dateiname>")(0), "\") > 0
            sOldFiles(i) = Mid$(sOldFiles(i), InStr(sOldFiles(i), "\") + 1)
          Loop
        End If
      Next
      sFileContent = Join(sOldFiles, "<xdo:Dateiname>")
      ' The old file is deleted before writing because opening it for binary write does not
      ' shorten it, and leftover bytes would otherwise remain after shorter content.
      Kill(sFileName)
      iFile = FreeFile()
      FileOpen(iFile, sFileName, OpenMode.Binary, OpenAccess.Write)
      FilePut(iFile, sFileContent)
      FileClose(iFile)
    End If
  End Sub


#End Region
#End Region


  ''' <summary>
  ''' Returns True at the first row with a file name, and False when the Name column is missing.
  ''' </summary>
  ''' <summary>
  ''' As in EGVP3, signing and writing the message is not migrated to .NET.
  ''' </summary>
  Private Function SignDocs() As Boolean
    Throw New NotImplementedException("Migration unvollständig!")
  End Function

  ''' <summary>
  ''' AddDocuments uses this as its gate before walking the rows.
  ''' </summary>
  Private Function HasDocuments(ByRef grid As galvolin.ui.XPGrid) As Boolean
    Dim ret As Boolean

    For Each row As DataGridViewRow In grid.Rows
      If grid.Columns("Name") IsNot Nothing AndAlso
          Not String.IsNullOrEmpty(DirectCast(row.Cells("Name").Value, String)) Then
        ret = True
        Exit For
      End If
    Next

    Return ret

  End Function


  Private Function GetLaenderKennz(ByVal sValue As String) As String
    ' An empty value or "D" gives "DE" without asking. Any other code opens an input box prefilled
    ' with it, and the user's answer is returned as is, "" on cancel.
    If Len(sValue) = 0 Or sValue = "D" Then
      GetLaenderKennz = "DE"
    Else
        Return InputBox("Länderkennzeichen:", "Eingabe", sValue)
    End If
  End Function
  Private Sub AddCrossReferenzenToBeteiligungen(ByRef beteiligungen As BeteiligungCollection, ByVal referenzen As Dictionary(Of Integer, ReferenzItem))

  End Sub
  ''' <summary>
  ''' Kinds other than Gegner, Entgegengesetzter and Gericht fall through and return the enum
  ''' default 0. AddBeteiligung's "Maske &gt; 0" check then skips the role description.
  ''' </summary>
  Private Function GetMaskeByBeteiligtenArt(eValue As stm.RABeteiligtenArt) As galvolin.common.contracts.XPMasken
    Select Case eValue
      Case stm.RABeteiligtenArt.Gegner : Return galvolin.common.contracts.XPMasken.EGVP_FND_Adressdaten_Gegenseite
      Case stm.RABeteiligtenArt.Entgegengesetzter : Return galvolin.common.contracts.XPMasken.EGVP_FND_Adressdaten_Zeugen
      Case stm.RABeteiligtenArt.Gericht : Return galvolin.common.contracts.XPMasken.EGVP_FND_Adressdaten_Gericht
    End Select
  End Function
  ''' <summary>
  ''' Loads the participant's address and, only when its number is above zero, adds a Beteiligung.
  ''' The ByRef index is incremented and used as both role number and participant number, so numbers
  ''' stay unique across calls that share the index. Returns Nothing when the address number is zero
  ''' or not numeric.
  ''' </summary>
  Private Function AddBeteiligung(ByRef verfahrensDaten As Verfahrensdaten,
          ByRef instanzDaten As Instanzdaten, ByRef aktenbeteiligter As stm.clsAktenbeteiligter,
          ByRef beteiligungsIndex As Integer) As Beteiligung
    Dim adrCls As New stm.AdressenClass
    Dim adresse As New stm.Adresse
    Dim oBeteiligung As Beteiligung = Nothing
    Dim sValue As String
    Dim iOrgIndex As Integer

    With verfahrensDaten
      adrCls.GetAdresse(CStr(aktenbeteiligter.lAdressnummer), adresse, "", "", True, False)
      If Val(adresse.Nr) > 0 Then

        beteiligungsIndex += 1
        oBeteiligung = .BeteiligungCollection.Add

        Dim oRolle As Rolle = oBeteiligung.RolleCollection.Add
        oRolle.Rollennummer = beteiligungsIndex
        oRolle.Nr = beteiligungsIndex

        Dim maskData As New galvolin.ui.RAclsMaskData

        maskData.Maske = GetMaskeByBeteiligtenArt(aktenbeteiligter.lBeteiligtenArt)

        If maskData.Maske > 0 Then
          sValue = RTrim$(aktenbeteiligter.sKennzeichen)
          ' Entries are compared on their first column. On a match, the full entry is read and the
          ' text after the tab becomes the description, so "X<tab>Text" with Kennzeichen "X" gives
          ' "Text". Without a match, the raw Kennzeichen is used.
          With maskData
            .UseOnlyFirstCol = True
            Dim lListCount As Integer
            Dim i As Integer
            lListCount = .ListCount() - 1
            For i = 0 To lListCount
              If StrComp(.List(i), sValue, CompareMethod.Text) = 0 Then
                .UseOnlyFirstCol = False
                sValue = Mid$(.List(i), InStr(.List(i), vbTab) + 1)
                Exit For
              End If
            Next i
          End With
          oRolle.Rollenbezeichnung.Bezeichnung = sValue
        End If


        oRolle.Geschaeftszeichen = aktenbeteiligter.sBetreffzeile1
        ' This value replaces the subject line written just above. File number "12/24" and address
        ' 345 give "12/24;345".
        oRolle.Geschaeftszeichen = Me.AktennrControl1.Aktennummer & ";" & adresse.Nr
        oRolle = Nothing

        With oBeteiligung.Beteiligter
          .Beteiligtennummer = beteiligungsIndex
          ' An AnrSchl value of 4 marks an organisation, and every other value is filled in as a
          ' natural person.
          If Val(adresse.AnrSchl) = 4 Then
            With .Organisation
              .Bezeichnung.Bezeichnung_Aktuell = GetNameAndZusatz(adresse)
              ' The country code may come from a prompt. It is asked once and reused for both the
              ' address and the seat.
              sValue = GetLaenderKennz(adresse.Alkz)
              Dim oAnschrift As T_Anschrift = .AnschriftCollection.Add

              With oAnschrift
                .Anschriftstyp.Value = "Aktuelle Anschrift"
                .Ort = adresse.OrtNam
                .Postleitzahl = adresse.PLZ
                .Hausnummer = GetHausNummer(adresse.Stra)
                .Strasse = GetStrasseOhneHausnummer(adresse.Stra)
                .Staat.Value = sValue
              End With


              Dim oSitz As Sitz = .SitzCollection.Add
              With oSitz
                .Ort = adresse.OrtNam
                .Staat.Value = sValue
              End With

              ' The legal form is resolved through cboRechtsform the same way as the role
              ' description above. Without a match, the raw value is kept.
              sValue = adresse.sRechtsform

              With cboRechtsform
                .UseOnlyFirstCol = True
                Dim lListCount As Integer
                Dim i As Integer
                lListCount = .ListCount() - 1
                For i = 0 To lListCount
                  If StrComp(.List(i), adresse.sRechtsform, CompareMethod.Text) = 0 Then
                    .UseOnlyFirstCol = False
                    sValue = Mid$(.List(i), InStr(.List(i), vbTab) + 1)
                    Exit For
                  End If
                Next i
              End With
              .Rechtsform.Value = sValue
            End With
            ' iOrgIndex stays 0 in this method, so each organisation sets the instance file
            ' reference to its commercial register number.
            If iOrgIndex = 0 Then
              instanzDaten.Aktenzeichen = adresse.HandelRegisterNr
              Dim d As String = adresse.sRechtsform
              Dim e As String = GetNameAndZusatz(adresse)
            End If

            'Bankverbindungen hinzufügen
            With .Organisation
              CopyBankverbindungCollectionFromAdresse(.BankverbindungCollection, adresse)
              CopyTelekommunikationCollectionFromAdresse(.TelekommunikationCollection, adresse)
            End With
          Else
            With .Natuerliche_Person
              Dim oVollerName As Voller_Name = .Voller_NameCollection.Add
              oVollerName.Titel = adresse.sAkademischerTitel
              If Len(adresse.sAkademischerTitel) = 0 Then
                oVollerName.Vorname = adresse.Vor
              Else
                ' The title is removed once from the first name: Vor "Dr. Anna" with title "Dr."
                ' gives "Anna".
                oVollerName.Vorname = Trim(Replace(adresse.Vor, adresse.sAkademischerTitel, Nothing, 1, 1))
              End If
              oVollerName.Nachname = GetNameAndZusatz(adresse)
              If Len(adresse.GNam) > 0 Then
                oVollerName.Geburtsname = adresse.GNam
              End If
              oVollerName = Nothing

              ' Birth data is written only when both a valid date and a place exist.
              If RARuntime.Instance.RAIsDatum(adresse.GDat) And Len(adresse.sGeburtsOrt) > 0 Then
                With .Geburt
                  If RARuntime.Instance.RAIsDatum(adresse.GDat) Then
                    .Geburtsdatum = CDate((adresse.GDat))
                  End If
                  If Len(adresse.sGeburtsOrt) > 0 Then
                    .Geburtsort.Ort = adresse.sGeburtsOrt
                  End If
                End With
              End If
              ' AnrSchl 2 gives "weiblich", and every other value gives "männlich".
              .Geschlecht.Value = IIf(Val(adresse.AnrSchl) = 2, "weiblich", "männlich")
              .Familienstand.Value = ""
              With .AnschriftCollection.Add.T_Anschrift
                .Anschriftstyp.Value = "Aktuelle Anschrift"
                .Ort = adresse.OrtNam
                .Postleitzahl = adresse.PLZ
                .Hausnummer = GetHausNummer(adresse.Stra)
                .Strasse = GetStrasseOhneHausnummer(adresse.Stra)
                .Staat.Value = (GetLaenderKennz(adresse.Alkz))
              End With
              .BerufCollection.Add(adresse.Ber)

              'Bankverbindungen hinzufügen
              CopyBankverbindungCollectionFromAdresse(.BankverbindungCollection, adresse)
              CopyTelekommunikationCollectionFromAdresse(.TelekommunikationCollection, adresse)
            End With
          End If

        End With

        ' The last item of the collection is the one added above.
        oBeteiligung = .BeteiligungCollection(.BeteiligungCollection.Count - 1)
      End If
    End With

    Return oBeteiligung

  End Function

  ''' <summary>
  ''' Adds one entry per filled channel in the order Tel, Tel_2, mobile, mail, fax. Both landline
  ''' fields are typed "Telefon".
  ''' </summary>
  Private Sub CopyTelekommunikationCollectionFromAdresse(ByRef telcoCollection As T_TelekommunikationCollection, ByRef adresse As stm.Adresse)

    If Not String.IsNullOrEmpty(adresse.Tel) Then
      Dim telco As T_Telekommunikation = telcoCollection.Add
      telco.Telekommunikationsart.Value = "Telefon"
      telco.Verbindung = adresse.Tel
    End If
    If Not String.IsNullOrEmpty(adresse.Tel_2) Then
      Dim telco As T_Telekommunikation = telcoCollection.Add
      telco.Telekommunikationsart.Value = "Telefon"
      telco.Verbindung = adresse.Tel_2
    End If
    If Not String.IsNullOrEmpty(adresse.sMobilTelefon) Then
      Dim telco As T_Telekommunikation = telcoCollection.Add
      telco.Telekommunikationsart.Value = "Mobiltelefon"
      telco.Verbindung = adresse.sMobilTelefon
    End If
    If Not String.IsNullOrEmpty(adresse.MAIL) Then
      Dim telco As T_Telekommunikation = telcoCollection.Add
      telco.Telekommunikationsart.Value = "E-Mail"
      telco.Verbindung = adresse.MAIL
    End If
    If Not String.IsNullOrEmpty(adresse.fax) Then
      Dim telco As T_Telekommunikation = telcoCollection.Add
      telco.Telekommunikationsart.Value = "Fax"
      telco.Verbindung = adresse.fax
    End If
  End Sub
  ''' <summary>
  ''' Copies bank name, sort code, holder and account number of each stored bank account.
  ''' </summary>
  Private Sub CopyBankverbindungCollectionFromAdresse(ByRef bankverbindungCollection As T_BankverbindungCollection, ByRef adresse As stm.Adresse)
    If adresse.colBankverbindung.Count > 0 Then
      For bv As Integer = 0 To adresse.colBankverbindung.Count - 1
        Dim bverb As T_Bankverbindung = bankverbindungCollection.Add
        bverb.Bank = adresse.colBankverbindung(bv).sBankname
        bverb.Bankleitzahl = adresse.colBankverbindung(bv).sBankleitzahl
        bverb.Kontoinhaber = adresse.colBankverbindung(bv).sKontoinhaber
        bverb.Kontonummer = adresse.colBankverbindung(bv).sKontonummer
      Next
    End If
  End Sub
  ''' <summary>
  ''' For each row whose Name cell is filled, the cell may hold "main|second". A Dokument is added
  ''' only when the main file's resolved path exists. The Dokument gets the row index as ID, the
  ''' Bemerkung cell as subject and the Datum cell as date. Each primary document stores the
  ''' displayed name, and its full path is appended to pipeSeperatedDocuments as ";&lt;path&gt;",
  ''' the list form that the zip step splits.
  ''' </summary>
  Private Sub AddDocuments(ByRef sendungsDaten As Sendungsdaten, ByRef pipeSeperatedDocuments As String)
    Dim sDocuments As String()
    Dim sFile As String
    Dim wlString As New WL_String()
    Dim fileInfo As IO.FileInfo
    If Me.HasDocuments(grdDokumente) Then
      With sendungsDaten
        For Each row As DataGridViewRow In Me.grdDokumente.Rows
          sFile = If(Me.grdDokumente.Columns("Name") IsNot Nothing,
                     CStr(row.Cells("Name").Value), String.Empty)

          If Not String.IsNullOrEmpty(sFile) Then
            sDocuments = Split(sFile, "|")
            If RARuntime.Instance.RAFileExist(GetFilePathFromFileNameOnCell(sDocuments(0))) Then
              Dim oDokument As Dokument = .XDOMEA.XDOMEA_Daten.DokumentCollection.Add
              Dim oPrimaerdoc As Primaerdokument
              Dim lDokumentDatum As Date
              oDokument.Identifizierung.get_T_Identifizierung.ID = row.Index.ToString
              oDokument.Beschreibung.Betreff = DirectCast(Me.grdDokumente.Rows(row.Index).Cells("Bemerkung").Value, String)
              ' When the cell cannot be parsed, TryParse leaves lDokumentDatum at Date.MinValue.
              Date.TryParse(DirectCast(Me.grdDokumente.Rows(row.Index).Cells("Datum").Value, String), lDokumentDatum)
              oDokument.Beschreibung.Dokumentdatum = lDokumentDatum

              oPrimaerdoc = oDokument.PrimaerdokumentCollection.Add

              oPrimaerdoc.Dateiname = sDocuments(0)

              pipeSeperatedDocuments &= ";" & GetFilePathFromFileNameOnCell(sDocuments(0))

              fileInfo = New IO.FileInfo(oPrimaerdoc.Dateiname)

              ' The format is the extension without its dot, so "Klage.pdf" gives "pdf".
              wlString.Value = fileInfo.Extension.Replace(".", "")
              oPrimaerdoc.Dateiformat = wlString
              oPrimaerdoc.Datum = lDokumentDatum
              oPrimaerdoc = Nothing

              ' A second "|" part adds a second primary document to the same Dokument, with the
              ' same date.
              If UBound(sDocuments) > 0 Then
                oPrimaerdoc = oDokument.PrimaerdokumentCollection.Add
                oPrimaerdoc.Dateiname = sDocuments(1)

                pipeSeperatedDocuments &= ";" & GetFilePathFromFileNameOnCell(sDocuments(1))

                fileInfo = New IO.FileInfo(oPrimaerdoc.Dateiname)
                wlString.Value = fileInfo.Extension.Replace(".", "")
                oPrimaerdoc.Dateiformat = wlString
                oPrimaerdoc.Datum = lDokumentDatum
                oPrimaerdoc = Nothing
              End If
              oDokument = Nothing
            End If

          End If

        Next

      End With
    End If
  End Sub

  ''' <summary>
  ''' Matches displayed names case-insensitively and returns the first match's full path, or Nothing
  ''' when no entry matches.
  ''' </summary>
  Private Function GetFilePathFromFileNameOnCell(ByVal sFileName As String) As String
    Return (From doc In clsEGVPDocumentList
                Where doc.Value.DisplayName.Equals(sFileName, StringComparison.OrdinalIgnoreCase)
                Select doc.Value.FullName).FirstOrDefault
  End Function

  ''' <summary>
  ''' Maps a print choice to DruckZiel flags: the label text gives EAkte, "Drucken" gives Drucker,
  ''' "&lt;label&gt; / Drucken" gives both, and anything else gives None. sValue is ByRef, so a
  ''' filled-in fallback reaches the caller.
  ''' </summary>
  Private Function ToDruckEnum(ByRef sValue As String) As DruckZiel
    'Evaluate fallback settings
    If UsePrintSavePreselections And sValue = String.Empty Then
      If SaveInEAkte And Not sValue.Contains(mEAkteOrELO) And Not sValue.Contains("Drucken") Then
        sValue = mEAkteOrELO
      ElseIf SaveInEAkte And Not sValue.Contains(mEAkteOrELO) And sValue.Contains("Drucken") Then
        sValue = mEAkteOrELO & " / Drucken"

      End If

      If PrintAttachment And Not sValue.Contains("Drucken") And Not sValue.Contains(mEAkteOrELO) Then
        sValue = "Drucken"
      ElseIf PrintAttachment And Not sValue.Contains("Drucken") And sValue.Contains(mEAkteOrELO) Then
        sValue = mEAkteOrELO & " / Drucken"
      End If
    End If
    Select Case sValue
      Case mEAkteOrELO
        Return DruckZiel.EAkte
      Case "Drucken"
        Return DruckZiel.Drucker
      Case mEAkteOrELO & " / Drucken"
        Return DruckZiel.EAkte Or DruckZiel.Drucker
    End Select

    Return DruckZiel.None
  End Function


  ''' <summary>
  ''' Reads the court code from the address note. The text after "Gerichtskennzahl: "
  ''' (case-insensitive) is taken up to the note's first CRLF and trimmed. For "Gerichtskennzahl:
  ''' ABC12" followed by CRLF, the CRLF is at 24, so i = 24 − 19 = 5 and the result is "ABC12".
  ''' Without a CRLF, i is negative and the rest of the note is used.
  ''' </summary>
  Private Function GetGkz(ByVal lAdrNr As Integer) As String
    Dim rrkeys As New RAclsRAKeys
    Dim i As Integer
    Dim Adr As New stm.Adresse
    Dim oAdrCls As New stm.AdressenClass
    Dim sLabel As String
    Dim sGkz As String

    sGkz = String.Empty
    If m_lAdressNr > 0 Then lAdrNr = m_lAdressNr
    If lAdrNr > 0 Then
      oAdrCls.GetAdresse(CStr(lAdrNr), Adr, "", "", True, False)
      If rrkeys.RADebugMessages Then
        MsgBox("GOAdr: " & lAdrNr & " - " & Adr.Notiz, MsgBoxStyle.Information, "Debugmeldung")
      End If
      sLabel = "Gerichtskennzahl: "
      If InStr(1, Adr.Notiz, sLabel, CompareMethod.Text) > 0 Then
        ' Including the text before the label in sLabel makes Len(sLabel) the offset of the code
        ' itself, even when other text precedes the label.
        sLabel = Adr.Notiz.Substring(0, Adr.Notiz.IndexOf(sLabel, 0, StringComparison.OrdinalIgnoreCase)) & sLabel
        i = InStr(1, Adr.Notiz, vbCrLf, CompareMethod.Text) - (Len(sLabel) + 1)
        If i < 1 Then
          i = Len(Adr.Notiz) - Len(sLabel)
        End If

        sGkz = Trim$(Mid$(Adr.Notiz, Len(sLabel) + 1, i))
      End If
    End If

    GetGkz = sGkz

  End Function
#End Region
  Private Sub grdDokumente_EditingControlShowing(sender As Object, e As System.Windows.Forms.DataGridViewEditingControlShowingEventArgs) Handles grdDokumente.EditingControlShowing
    Dim dateiColumn As New DateiColumn
    ' When the file-column editor appears, its button opens the add menu and its text box passes
    ' Delete and Backspace to WipeRow.
    If TypeOf e.Control Is TextBoxWithButtonControl Then
      AddHandler DirectCast(e.Control, TextBoxWithButtonControl).Button.Click, AddressOf btnShowMenu_Click
      AddHandler DirectCast(e.Control, TextBoxWithButtonControl).Textbox.KeyDown, AddressOf DateiColumnOnKeyDown
      Exit Sub
    End If
  End Sub

  Private Sub AddOpenMenuButton()
    If Me.grdDokumente.CurrentCell.ColumnIndex = 0 Then
      Me.grdDokumente.EditMode = DataGridViewEditMode.EditProgrammatically
      Dim btn As New Button
      btn.Name = "btnShowMenu"
      btn.Text = "..."
      btn.Size = New Size(Me.grdDokumente.CurrentCell.Size.Height, Me.grdDokumente.CurrentCell.Size.Height)
      btn.Dock = DockStyle.Right
      If Not Me.grdDokumente.EditingPanel.Controls.ContainsKey(btn.Name) Then
        Me.grdDokumente.EditingPanel.Controls.Add(btn)
        AddHandler btn.Click, AddressOf btnShowMenu_Click
        btn.BringToFront()
      End If
    End If
  End Sub
  Private Sub btnShowMenu_Click(sender As Object, e As EventArgs)
    ' Only buttons captioned "..." open the menu, placed 20 pixels below the button.
    If TypeOf sender Is Button AndAlso
          DirectCast(sender, Button).Text = "..." Then
      ShowMenu(DirectCast(sender, Button), New Point(0, 20))
      Exit Sub
    End If
  End Sub
  Private Sub DateiColumnOnKeyDown(ByVal sender As Object, ByVal e As KeyEventArgs)
    If e.KeyCode = Keys.Delete Or e.KeyCode = Keys.Back Then
      WipeRow(sender, e)
    End If
  End Sub
  ''' <summary>
  ''' Removes the dictionary entry whose displayed name exactly matches the row's Name, clears the
  ''' row's name, description, date and print choice, sends six Tabs to move focus on, and
  ''' recalculates the size.
  ''' </summary>
  Private Sub WipeRow(ByVal sender As Object, ByVal e As KeyEventArgs)
    If e.KeyCode = Keys.Delete Or e.KeyCode = Keys.Back AndAlso
          Not String.IsNullOrEmpty(DirectCast(Me.grdDokumente.CurrentRow.Cells("Name").Value, String)) Then
      Try
        ' If no entry matches, FirstOrDefault gives an empty pair with Key Nothing, Remove throws,
        ' and the Catch ignores it. The name match here is case-sensitive, unlike
        ' GetFilePathFromFileNameOnCell.
        clsEGVPDocumentList.Remove(
          clsEGVPDocumentList.FirstOrDefault(
            Function(kv As KeyValuePair(Of String, clsEGVPDocument)) kv.Value.DisplayName.Equals(Me.grdDokumente.CurrentRow.Cells("Name").Value.ToString)).Key)
      Catch
      End Try

      Me.grdDokumente.CurrentRow.Cells("Name").Value = ""
      Me.grdDokumente.CurrentRow.Cells("Bemerkung").Value = ""
      Me.grdDokumente.CurrentRow.Cells("Datum").Value = Nothing
      Me.grdDokumente.CurrentRow.Cells("Drucken").Value = Nothing

      SendKeys.Send("{TAB}{TAB}{TAB}{TAB}{TAB}{TAB}")
      AktualisiereDocSize()
    End If
  End Sub

  Private Sub grdDokumente_CellValueChanged(sender As Object, e As DataGridViewCellEventArgs) Handles grdDokumente.CellValueChanged
    If e.RowIndex < 0 Then Exit Sub
    Dim cell = Me.grdDokumente(e.ColumnIndex, e.RowIndex)
    With grdDokumente
      ' When a print choice is edited inside a batch of several rows added together, the value is
      ' copied to every row of that batch whose choice is empty. With batch rows 2 to 4 and
      ' "Drucken" set in row 3, rows 2 and 4 receive it.
      If cell.IsInEditMode AndAlso
            .Columns(e.ColumnIndex).Name = "Drucken" And dateiColumn IsNot Nothing AndAlso
            m_iFirstGroupRow <> m_iLastGroupRow And m_iFirstGroupRow > -1 Then
        For i As Integer = m_iFirstGroupRow To m_iLastGroupRow
          ' The copy stops at the first row without a file name.
          If .Item(dateiColumn.Index, i).Value.ToString.Length = 0 Then
            Exit For
          End If
          If Me.grdDokumente(e.ColumnIndex, i).Value Is Nothing OrElse
                   Me.grdDokumente(e.ColumnIndex, i).Value.ToString.Length = 0 Then
            .Item(e.ColumnIndex, i).Value = cell.Value.ToString
          End If
        Next
      End If
    End With
  End Sub
  Private Sub grdDokumente_SortCompare(sender As Object,
                                     e As DataGridViewSortCompareEventArgs) Handles grdDokumente.SortCompare
    ' Try to sort based on the cells in the current column.

    ' Eigener SortCompare für Datumsfelder
    Dim iResult As Integer

    ' Date columns compare parsed dates. A value that is not a date counts as the default Date, so
    ' it sorts before every real date in ascending order.
    If e.Column.GetType Is GetType(DatumColumn) Then
      ' New code to evaluate date string cell entries and compare date values for sorting

      Dim lValue1 As Date = Nothing
      Dim lValue2 As Date = Nothing

      If e.CellValue1 IsNot Nothing AndAlso IsDate(e.CellValue1) Then
        lValue1 = e.CellValue1
      End If
      If e.CellValue2 IsNot Nothing AndAlso IsDate(e.CellValue2) Then
        lValue2 = e.CellValue2
      End If

      If lValue1 = Nothing AndAlso lValue2 = Nothing Then
        iResult = 0
      Else
        iResult = lValue1.CompareTo(lValue2)
      End If
    Else
      ' Other columns compare the ToString texts with culture-sensitive String.CompareTo, and
      ' Nothing is treated as "".
      If e.CellValue1 IsNot Nothing AndAlso e.CellValue2 IsNot Nothing Then
        iResult = e.CellValue1.ToString.CompareTo(e.CellValue2.ToString)
      ElseIf e.CellValue1 IsNot Nothing AndAlso e.CellValue2 Is Nothing Then
        iResult = e.CellValue1.ToString.CompareTo(String.Empty)
      ElseIf e.CellValue1 Is Nothing AndAlso e.CellValue2 IsNot Nothing Then
        iResult = String.Empty.CompareTo(e.CellValue2.ToString)
      Else
        iResult = 0
      End If

    End If

    e.Handled = True  ' Auskommentieren, um die StandardSortierung zu benutzen
    e.SortResult = iResult

  End Sub


  Private Sub grdDokumente_ColumnHeaderMouseClick(sender As Object,
                                                e As DataGridViewCellMouseEventArgs) Handles grdDokumente.ColumnHeaderMouseClick
    ' The grid's SortOrder reflects the last sort on any column. So a header click sorts ascending
    ' unless the previous sort was ascending, even when it was on another column.
    If Me.grdDokumente.SortOrder = Windows.Forms.SortOrder.Descending Or
       Me.grdDokumente.SortOrder = Windows.Forms.SortOrder.None Then
      Me.grdDokumente.Sort(Me.grdDokumente.Columns(e.ColumnIndex), System.ComponentModel.ListSortDirection.Ascending)
    Else
      Me.grdDokumente.Sort(Me.grdDokumente.Columns(e.ColumnIndex), System.ComponentModel.ListSortDirection.Descending)
    End If
  End Sub

  Private Sub EGVP_Resize(sender As System.Object, e As System.EventArgs) Handles Me.Resize
    ' The frame always fills the whole control.
    Me.fraDokumente.Width = Me.Width
    Me.fraDokumente.Height = Me.Height
  End Sub

End Class
