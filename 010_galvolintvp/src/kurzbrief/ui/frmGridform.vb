Option Strict Off
Option Explicit On

Imports galvolin.common.contracts
Imports galvolin.stm
Imports galvolin.tvp.starttextverarbeitung

Namespace kurzbrief.ui
''' <summary>
''' Formular zur Anzeige und Auswahl der Namsdateien zum Einlesen
''' </summary>
''' <remarks></remarks>
Public Class frmGridform

  Private sAufrufer As String = String.Empty
  Private oXPTrace As common.xptrace.XPTrace

  ''' <summary>
  ''' Neue Instanz erzeigen 
  ''' </summary>
  ''' <param name="sAufrufInstanz">Herkunft des Formenaufrufs</param>
  ''' <remarks></remarks>
  Public Sub New(Optional ByVal sAufrufInstanz As String = Nothing)
    MyBase.New()

    'Dieser Aufruf ist für den Designer erforderlich.
    Me.InitializeComponent()
    ' Passing Nothing keeps the empty string, so the trace never gets Nothing as the caller.
    If (Not sAufrufInstanz Is Nothing) Then
      Me.sAufrufer = sAufrufInstanz
    End If

    'Trace an Initialooptionen anpassen
    Me.oXPTrace = New common.xptrace.XPTrace(Me.Name, common.contracts.XPtraceAssemblyDebug.IsEins)
    If oXPTrace.RADebugFlag(common.contracts.XPtraceSysDebug.IsTH) Then
      oXPTrace.Monitor("New", sAufrufer)
    End If

  End Sub

  ''' <summary>
  '''  Einblenden der Aktenlangbezeichnungsspalte durch Drücken von F2
  ''' </summary>
  Private Sub aktenlangbezeichnung_zusätzlich_anzeigen()

    Me.Cursor = Cursors.WaitCursor
    With list1
      ' Column 5 is hidden by the designer; F2 shows it and maximises the form to make room.
      .Columns(5).HeaderText = "Aktenlangbezeichnung"
      .Columns(5).Visible = True
      .AutoResizeColumn(5, DataGridViewAutoSizeColumnMode.AllCells)
    End With
    Me.WindowState = FormWindowState.Maximized
    Me.Cursor = Cursors.Default

  End Sub

  ''' <summary>
  '''  Grid Formular laden und Aktennummernliste im Grid einstellen
  ''' </summary>
  ''' <param name="sender"></param>
  ''' <param name="e"></param>
  Private Sub frmGridform_Load(ByVal sender As System.Object, _
      ByVal e As System.EventArgs) Handles Me.Load

    ' automatisch die Spaltengröße anpassen
    list1.AutoResizeColumns(DataGridViewAutoSizeColumnsMode.AllCells)

    ' Einlesen der Namsdateien und Einstellen im Listbox
    Call LeseNamDateien(AktAktennr)
    ' Rows end up ordered by the hidden long designation column, not in the order they were read.
    list1.Sort(list1.Columns(5), System.ComponentModel.ListSortDirection.Ascending)
    ' An empty result, including an empty file number, still shows one notice row, so the grid is
    ' never empty when the dialog opens.
    If list1.RowCount = 0 Then
      list1.Rows.Add("Keine Akte gefunden")
    End If

    list1.Visible = True
    list1.SelectionMode = DataGridViewSelectionMode.FullRowSelect
    list1.CurrentCell = list1.CurrentRow.Cells(4)

  End Sub

  Private Sub list1_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles list1.DoubleClick
    ' Hide rather than Close keeps the form and its grid selection for the caller to read.
    Me.Hide()
  End Sub

  ''' <summary>
  '''  Pfeiltaste an listbox übergeben und Funktionstasten abarbeiten
  ''' </summary>
  ''' <param name="sender"></param>
  ''' <param name="e"></param>
  ''' <remarks></remarks>
  Private Sub list1_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles list1.KeyDown

    ' Alle mit der Strg Offensichtlich abgefangen !!!!!!!!!
    If e.KeyCode = Keys.F4 Then
      ' Zum ersten Eintrag springen
      If list1.RowCount > 0 Then
        ' ESC and F4 select the first row before closing, so the caller gets the first entry; TAB
        ' and ENTER keep the current row.
        list1.Rows(0).Selected = True
      End If
      list1_DoubleClick(sender, EventArgs.Empty)
    End If

    If e.KeyCode = Keys.Tab Then
      list1_DoubleClick(sender, EventArgs.Empty)
    End If

    If e.KeyCode = Keys.F2 Then
      aktenlangbezeichnung_zusätzlich_anzeigen()
    End If

  End Sub

  ''' <summary>
  ''' Enter Taste abfangen 
  ''' </summary>
  ''' <param name="sender"></param>
  ''' <param name="e"></param>
  ''' <remarks></remarks>
  Private Sub list1_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles list1.KeyPress
    Select Case e.KeyChar
      Case Chr(13)
        e.Handled = True
        list1_DoubleClick(sender, EventArgs.Empty)
      Case Chr(27)
        ' Zum ersten Eintrag springen
        If list1.RowCount > 0 Then
          list1.Rows(0).Selected = True
        End If
        list1_DoubleClick(sender, EventArgs.Empty)
    End Select
  End Sub

  Private Sub LeseNamDateien(ByVal AktenNummer As String)

    Dim colNameKlamm As Collection = Nothing
    Dim i As Integer
    Dim sNam As String
    Dim oNamSuchErgebnis As colNamSuche = Nothing

    Try
      colNameKlamm = New Collection
      If Not String.IsNullOrEmpty(AktenNummer) Then
        Dim oAkten As New clsAktenroutinen
        If oXPTrace.RADebugFlag Then
          oXPTrace.Monitor("LeseNamDateien", "AktenNummer: " & AktenNummer)
        End If
        ' Wie viele Dateien konnten gelesen werden?
        ' alle Dateien von der entsprechenden Akte einlesen
        If oAkten.AktenDLL_LeseNamDateien(AktenNummer, oNamSuchErgebnis, True) Then
          For i = 1 To oNamSuchErgebnis.Count
            sNam = oNamSuchErgebnis(i).sZeile
            ' A file number that appears twice makes this keyed Add throw, which jumps to the
            ' Catch below and stops reading, so later entries are not listed.
            colNameKlamm.Add(oNamSuchErgebnis(i).sAktenNr, oNamSuchErgebnis(i).sAktenNr, , )
            list1.AddItem(sNam)
            list1.CurrentCell = list1.Rows(list1.RowCount - 1).Cells(0)
          Next
        End If
        ' The same variable receives the second lookup's result, so it is cleared first.
        oNamSuchErgebnis = Nothing
        ' alle Dateien aus Komentierte Listen mit zufügen
        If oAkten.AktenDLL_LeseNamDateien("*g " & AktenNummer, oNamSuchErgebnis, True) Then
          For i = 1 To oNamSuchErgebnis.Count
            colNameKlamm(oNamSuchErgebnis(i).sAktenNr).ToString()
          Next
        End If
      Else
        If oXPTrace.RADebugFlag Then
          oXPTrace.Monitor("LeseNamDateien", "Feld Aktennummer leer")
        End If
      End If
    Catch ex As Exception
      ' Errors are only traced when this flag is set; otherwise they are swallowed and the rows
      ' added before the error stay in the grid.
      If oXPTrace.RADebugFlag(common.contracts.XPtraceSysDebug.IsVier) Then
        oXPTrace.Monitor("LeseNamDateien", "Fehler", ex.Message, ex.StackTrace)
        Try
          sNam = oNamSuchErgebnis(i).sZeile
          list1.AddItem(sNam)
          list1.CurrentCell = list1.Rows(list1.RowCount - 1).Cells(0)
        Catch
        End Try
      End If
    End Try

    oNamSuchErgebnis = Nothing
    colNameKlamm = Nothing

  End Sub

End Class
End Namespace
