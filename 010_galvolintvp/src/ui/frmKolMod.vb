' Lets the user type rows of a text and a number with a unit into a grid, then turns them into
' tab-separated text for the caller: a header line, body lines, an optional sum or net/VAT/total
' block, and a tab position. The caller reads these from the read-only properties after
' DialogResult.OK. ListenText0 and ListenText1 edit columns 1 and 2 of the current grid row,
' column 3 holds the unit and column 0 the row number. Settings and the unit list are read from
' the INI file at Load and written back when the unit box is left and on OK. The bInit flag keeps
' the TextChanged, RowsAdded and SelectionChanged handlers from reacting while code itself changes
' the grid or the boxes.
Imports galvolin.common.ramain.AppExtensions
Imports galvolin.common.xptrace
Imports galvolin.common.contracts
Imports galvolin.common.ramain
Imports galvolin.ui

Namespace ui
Partial Public Class frmKolMod

  ''' <summary>
  ''' Index of the grid row the input boxes write into, set by RowsAdded and the TextChanged
  ''' handlers and used by KeyDown to reselect the new row.
  ''' </summary>
  Private mlAktZeile As Integer
  ''' <summary>
  ''' Once the user agrees to lift the decimal limit, later longer values widen it again without
  ''' asking.
  ''' </summary>
  Private mbAufgehoben As Boolean
  ''' <summary>
  ''' Pipe-delimited unit list with a leading and a trailing "|", e.g. "|EUR|kg|", so the lookup of
  ''' "|" &amp; unit &amp; "|" matches whole entries only.
  ''' </summary>
  Private msVorhandeneEinheiten As String
  Private msLetzteEinheit As String
  ''' <summary>
  ''' Decimal count saved when the VAT box forces 2 decimals; -1 means there is nothing to restore.
  ''' </summary>
  Private mlNachkommaOld As Integer
  Dim oXPTrace As XPTrace
  Private sAufrufer As String = String.Empty                                           ' Inst. for dbg
  Private sIniFile As String = String.Empty
  Private dMaxTab As Single
  ''' <summary>
  ''' Starts True so events raised while the designer builds the form are ignored until Load clears
  ''' it.
  ''' </summary>
  Private bInit As Boolean = True

  '*** Hier die "Schnittstelle":
  Private sÜberschrift As String = String.Empty
  Private sRumpf As String = String.Empty
  Private sSummen As String = String.Empty
  Private sngTabPos As Single = 0.0

  ''' <summary>
  ''' Header line "col1&lt;TAB&gt;col2&lt;CR&gt;"; set by Tabelle only when Check1 is ticked,
  ''' otherwise it stays empty.
  ''' </summary>
  Public ReadOnly Property Überschrift() As String
    Get
      Return sÜberschrift
    End Get
  End Property

  ''' <summary>
  ''' One line per row as text, TAB, formatted amount, space, unit, with CR between lines and no
  ''' trailing CR.
  ''' </summary>
  Public ReadOnly Property Rumpf() As String
    Get
      Return sRumpf
    End Get
  End Property

  ''' <summary>
  ''' Starts with a CR, then either one "Summe" line or net, VAT and total lines; empty when Summe
  ''' is unticked.
  ''' </summary>
  Public ReadOnly Property Summen() As String
    Get
      Return sSummen
    End Get
  End Property

  ''' <summary>
  ''' Assigning Nothing gives an empty window title.
  ''' </summary>
  Public Property Caption As String
    Set(value As String)
      If value IsNot Nothing Then
        Me.Text = value
        Return
      End If
      Me.Text = String.Empty
    End Set
    Get
      Return Me.Text
    End Get
  End Property

  ''' <summary>
  ''' Parsed from txtTab when OK is pressed; stays 0 until then.
  ''' </summary>
  Public ReadOnly Property TabPos() As Single
    Get
      Return sngTabPos
    End Get
  End Property

  Public Sub New(ByVal MaxTab As Single, ByVal sIniDatei As String, ByVal sHilfeDatei As String, Optional ByVal sAufrufInstanz As String = Nothing)
    MyBase.New
    ' Dieser Aufruf ist für den Werkzeug-Designer erforderlich.
    InitializeComponent()
    ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.

    If sAufrufInstanz IsNot Nothing Then
      sAufrufer = sAufrufInstanz
    End If

    ' The trace only logs construction when the instance debug flag is set.
    oXPTrace = New XPTrace(Me.Name, XPtraceAssemblyDebug.XP_ASSEMBLY)
    If Not (oXPTrace Is Nothing) Then
      If oXPTrace.RADebugFlag(XPtraceSysDebug.XP_SYSDEBUG_INST) Then
        oXPTrace.Monitor("New", sAufrufer)
      End If
    End If

    If sIniDatei IsNot Nothing Then
      sIniFile = sIniDatei
    End If

    ' Wegen F1 im Hauptmenü, Hilfe-Setup.
    With RaHelpProvider1
      .HelpNamespace = sHilfeDatei
      .SetHelpNavigator(Me, HelpNavigator.TopicId)
      .SetHelpKeyword(Me, "2300")       ' Nachschlagen-Thema.
      .SetShowHelp(Me, True)
    End With

    dMaxTab = MaxTab

    Me.Icon = GetActualIconWord(False)      ' Das Icon auch als Var. setzen.

    ' At 144 DPI with parameter 60023 active, the form is scaled by 1.3, each listed control's
    ' font grows by 3 points, grid columns fill the width, and Combo1 and ListenText2 are widened
    ' for the larger text.
    If (Me.CreateGraphics.DpiX = 144) AndAlso AufParameterAktiv(60023, 0) Then
      Dim size = New System.Drawing.SizeF(1.3F, 1.3F)
      Scale(size)
      Dim Controls As Control() = {Label1, Label2, Ueberschr0, Ueberschr1, Combo1, ListenText0, ListenText1, ListenText2, Grid1, Check1, Summe, Mwst, lblNachkomma, lblTab0, txtNachkomma, txtTab, lblTab1,
                                   GroupBox1, GroupBox2, GroupBox3, XpsAbschluss1}
      For Each oControl In Controls
        Dim cfont = New Font(oControl.Font.Name, oControl.Font.Size + 3.0F, oControl.Font.Style)
        oControl.Font = cfont
      Next
      Grid1.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
      Combo1.Width += 11
      ListenText2.Width += 13
    End If

    Me.BackColor = Color.White
    Me.GroupBox1.BackColor = Color.White
    Me.GroupBox2.BackColor = Color.White
    Me.GroupBox3.BackColor = Color.White
    Me.Grid1.BackgroundColor = Color.White
    Me.ListenText2.BackColor = Color.White

    'TFS 53654
    'In der mobile Box soll der Menüpunkt Info rausgenommen werden und stattdessen der Menüpunkt AppBeenden eingehangen werden (teilweise umgesetzt).
    If IsRMMobilBox() Then
      ' On the mobile box the help button of the toolbar is hidden.
      XpToolBar1.Button(BtnIds.idHilfe).Visible = False
    End If

  End Sub

  ''' <summary>
  ''' Ticking forces 2 decimals and keeps the old count, e.g. 3 is saved and the box shows 2;
  ''' unticking writes the 3 back while it is still saved.
  ''' </summary>
  Private Sub Mwst_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Mwst.CheckedChanged
    If Mwst.Checked Then
      If Val(txtNachkomma.Text) <> 2 Then
        mlNachkommaOld = CInt(Val(txtNachkomma.Text))
        txtNachkomma.Text = "2"
      End If
    Else
      If mlNachkommaOld > -1 Then
        txtNachkomma.Text = mlNachkommaOld.ToString
      End If
    End If
  End Sub

  ''' <summary>
  ''' Leaving the checkbox drops the saved count, so a later untick keeps the current decimals.
  ''' </summary>
  Private Sub Mwst_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles Mwst.LostFocus
    mlNachkommaOld = -1
  End Sub

  ''' <summary>
  ''' Len of an empty or missing cell value is 0, so only rows that already carry a unit get the new
  ''' one.
  ''' </summary>
  Private Sub Combo1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Combo1.Click
    Dim x As Integer
    For x = 0 To Grid1.Rows.Count - 1
      If Len(Grid1.Rows(x).Cells(3).Value) Then
        Grid1.Rows(x).Cells(3).Value = Combo1.Text
      End If
    Next
    Me.ListenText2.Text = Me.Combo1.Text
  End Sub

  ''' <summary>
  ''' Writes the unit into every row whose unit cell is not Nothing, then persists it: an unknown
  ''' unit is appended to the list and saved as last, e.g. "|EUR|kg|" plus "m" gives "|EUR|kg|m|"; a
  ''' known unit only updates "Letzter" when it changed.
  ''' </summary>
  Private Sub Combo1_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles Combo1.Leave
    Dim x As Integer
    For x = 0 To Grid1.Rows.Count - 1
      If Me.Grid1.Item(3, x).Value IsNot Nothing Then
        Me.Grid1.Item(3, x).Value = Combo1.Text
      End If
    Next
    Me.ListenText2.Text = Me.Combo1.Text
    If Len(Combo1.Text) Then
      If (InStr(msVorhandeneEinheiten, "|" & Combo1.Text & "|") = 0) Then
        msVorhandeneEinheiten = msVorhandeneEinheiten & Combo1.Text & "|"
        SetIniEntryFromFile("Kolonne", "BenDefEinheiten", msVorhandeneEinheiten, sIniFile)
        msLetzteEinheit = Combo1.Text
        SetIniEntryFromFile("Kolonne", "Letzter", Combo1.Text, sIniFile)
      Else
        If (Combo1.Text <> msLetzteEinheit) Then
          msLetzteEinheit = Combo1.Text
          SetIniEntryFromFile("Kolonne", "Letzter", msLetzteEinheit, sIniFile)
        End If
      End If
    End If
  End Sub

  ''' <summary>
  ''' Shift+Alt+Enter acts as OK; other keys outside ListenText1 go to RA_Keys; Enter in ListenText1
  ''' with a non-blank value adds a new row.
  ''' </summary>
  Private Sub frmKolMod_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
    If e.Shift And e.Alt Then
      If e.KeyCode = 13 OrElse e.KeyCode = Keys.Enter Then
        XpsAbschluss1_ButtonOKClick(sender, New System.EventArgs)
      End If
    Else
      If Me.ActiveControl.Name <> "ListenText1" Then
        Dim RAKeys As New RAclsRAKeys
        RAKeys.RA_Keys(True, e, "32WORD")
      Else
        If e.KeyCode = 13 OrElse e.KeyCode = Keys.Enter Then
          If Not String.IsNullOrWhiteSpace(ListenText1.Text) Then
            Grid1.CurrentCell.Selected = False
            Grid1.CurrentRow.Selected = False
            Grid1.Rows.Add()

            bInit = True  ' Sonst wird SelctionChanged aufgerufen, das überschreibt aber unsere Eingabe!
            ' RowsAdded has already moved mlAktZeile to the new row, so this selects the row just
            ' added.
            Grid1.Rows(mlAktZeile).Selected = True
            bInit = False
            e.Handled = True
          End If
        End If
      End If
    End If
  End Sub


  ''' <summary>
  ''' Abort closes without calling Tabelle, so the result properties keep their previous values.
  ''' </summary>
  Private Sub XpsAbschluss1_ButtonAbbruchClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles XpsAbschluss1.ButtonAbbruchClick
    Me.DialogResult = System.Windows.Forms.DialogResult.Abort
    Me.Close()
  End Sub

  ''' <summary>
  ''' Tabelle must run before closing so the properties are filled when the caller sees OK.
  ''' </summary>
  Private Sub XpsAbschluss1_ButtonOKClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles XpsAbschluss1.ButtonOKClick
    Call Tabelle()
    Me.DialogResult = System.Windows.Forms.DialogResult.OK
    Me.Close()
  End Sub

  Private Sub frmKolMod_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
    Dim i As Integer
    Dim sEinheiten() As String
    mlNachkommaOld = -1
    mlAktZeile = 0
    Me.ListenText2.Text = ""
    Me.Grid1.Columns(1).Name = Me.Ueberschr0.Text
    Me.Grid1.Columns(1).HeaderText = Me.Ueberschr0.Text
    Me.Grid1.Columns(2).Name = Me.Ueberschr1.Text
    Me.Grid1.Columns(2).HeaderText = Me.Ueberschr1.Text
    mlAktZeile = 0
    ' Shows 0 here; RowsAdded rewrites the label with the 1-based row number.
    Me.Label2.Text = "&Eingabe der aktuellen Zeile" & mlAktZeile & ":"

    ' Header and sum default to on, VAT to off (an empty string gives Val 0), decimals to 2.
    Check1.Checked = Val(RARuntime.Instance.RAGetProfile("Kolonne", "Ueberschrift", "1", sIniFile)) = 1
    Summe.Checked = Val(RARuntime.Instance.RAGetProfile("Kolonne", "Summe", "1", sIniFile)) = 1
    Mwst.Checked = Val(RARuntime.Instance.RAGetProfile("Kolonne", "MwSt", "", sIniFile)) = 1
    txtNachkomma.Text = Val(RARuntime.Instance.RAGetProfile("Kolonne", "Nachkomma", "2", sIniFile)).ToString
    msLetzteEinheit = RARuntime.Instance.RAGetProfile("Kolonne", "Letzter", "", sIniFile)
    ' With no stored last unit the default list is written to the INI file and EUR is recorded as
    ' last.
    If Len(msLetzteEinheit) > 0 Then
      msVorhandeneEinheiten = RARuntime.Instance.RAGetProfile("Kolonne", "BenDefEinheiten", "|EUR|t|kg|g|km|m|km/h|m²|m³|", sIniFile)
    Else
      msVorhandeneEinheiten = "|EUR|t|kg|g|km|m|km/h|m²|m³|"
      SetIniEntryFromFile("Kolonne", "BenDefEinheiten", msVorhandeneEinheiten, sIniFile)
      SetIniEntryFromFile("Kolonne", "Letzter", "EUR", sIniFile)
      msLetzteEinheit = "EUR"
    End If
    If Len(msVorhandeneEinheiten) > 0 Then
      sEinheiten = Split(msVorhandeneEinheiten, "|")
      ' Splitting "|EUR|t|" gives "", "EUR", "t", ""; running from 1 to UBound-1 skips the empty
      ' first and last parts.
      For i = 1 To UBound(sEinheiten) - 1
        Combo1.Add(sEinheiten(i))
      Next
    End If
    ' The first list entry is selected, not the stored last unit.
    If ListCount(Combo1) > 0 Then
      Combo1.SelectedIndex = 0
    End If
    txtTab.Text = Format(dMaxTab, "0.00")
    Me.ListenText2.Text = Me.Combo1.Text
    ' bInit is cleared before adding the first row so RowsAdded numbers it 1 and focuses
    ' ListenText0.
    bInit = False
    Grid1.Rows.Add()
    Grid1.CurrentRow.Selected = True
  End Sub

  Private Sub ListenText1_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListenText1.TextChanged
    Dim sH As String
    Dim lCount As Integer
    Dim sTest As String
    ' Trailing characters are cut one at a time until the text without minus signs is numeric or
    ' empty, e.g. "12a" becomes "12".
    While (ListenText1.Text.Replace("-", "").Length > 0) AndAlso Not IsNumeric(ListenText1.Text.Replace("-", ""))
      sTest = ListenText1.Text
      ListenText1.Text = sTest.Substring(0, sTest.Length - 1)
    End While
    If Not bInit Then
      ' An empty amount also clears the unit and amount cells of the row.
      mlAktZeile = Grid1.CurrentRow.Index
      If ListenText1.Text <> "" Then
        Grid1.Item(3, mlAktZeile).Value = Combo1.Text
        Me.ListenText2.Text = Me.Combo1.Text
      Else
        Grid1.Item(3, mlAktZeile).Value = ""
        Grid1.Item(2, mlAktZeile).Value = ""
        Me.ListenText2.Text = ""
      End If
      sH = ListenText1.Text
      If Len(sH) > 0 Then
        ' Dots become commas and anything from a second comma on is cut, e.g. "1.2,3" becomes
        ' "1,2".
        sH = Replace(sH, ".", ",")
        lCount = InStr(1, sH, ",")
        If lCount Then
          Dim p = InStr(lCount + 1, sH, ",")
          If p Then
            sH = Microsoft.VisualBasic.Left(sH, p - 1)
            ListenText1.Text = sH
          End If
        End If
        If lCount > 0 Then
          ' Too many decimals when the length passes comma position plus the limit, e.g. "1,234"
          ' with limit 2: 5 > 2+2. Yes raises the limit to 5-2 = 3; No reformats the value to the
          ' allowed decimals.
          If Len(sH) > lCount + Val(txtNachkomma.Text) Then
            Dim iAnswer As MsgBoxResult
            If Not mbAufgehoben Then
              iAnswer = MsgBox("Dieser Wert hat mehr als die angegebenen Nachkommastellen. Soll die Einstellung aufgehoben werden?", _
              MsgBoxStyle.YesNo Or MsgBoxStyle.Question, "SELVOLIO Datenschnittstelle")
            Else
              iAnswer = MsgBoxResult.Yes
            End If
            ListenText1.Focus()
            ListenText1.SelectionLength = 0
            ListenText1.SelectionStart = Len(ListenText1.Text)
            If iAnswer = MsgBoxResult.Yes Then
              mbAufgehoben = True
              txtNachkomma.Text = (Len(sH) - lCount).ToString
            Else
              ListenText1.Text = FormatValue(sH, False)
              ListenText1.SelectionStart = Len(ListenText1.Text)
            End If
          End If
        End If
        Grid1.Item(2, mlAktZeile).Value = FormatValue(sH, False)
        Me.Grid1.Item(3, mlAktZeile).Value = Me.ListenText2.Text
      End If
      ' Column 2 ends up holding the text as it stands in ListenText1; Tabelle formats it when
      ' building output.
      Grid1.Item(2, mlAktZeile).Value = ListenText1.Text
    End If
  End Sub

  ''' <summary>
  ''' Commas become dots because Val only reads a dot as decimal point; the pattern is "0" or "#,#0"
  ''' plus one "0" per decimal, e.g. 2 decimals gives "0.00", and Format applies the current
  ''' culture's separators. On an exception the dot-converted input is returned.
  ''' </summary>
  Private Function FormatValue(ByVal value As String, ByVal ThousandDelimiter As Boolean) As String
    Try
      value = value.Replace(","c, "."c)
      If value = "," Then
        value = "0"
      End If
      Dim sFormat As String

      If ThousandDelimiter Then
        sFormat = "#,#0"
      Else
        sFormat = "0"
      End If

      If Val(txtNachkomma.Text) > 0 Then
        sFormat = sFormat & "." & StrDup(CInt(Val(txtNachkomma.Text)), "0")
      End If
      FormatValue = Format(Val(value), sFormat)
    Catch ex As Exception
      ' problem with chr(160) for thousand separation
      FormatValue = value
    End Try
  End Function

  Private Sub Ueberschr0_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles Ueberschr0.GotFocus
    Ueberschr0.SelectAll()
  End Sub

  Private Sub Ueberschr1_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles Ueberschr1.GotFocus
    Ueberschr1.SelectAll()
  End Sub

  ''' <summary>
  ''' Header text follows the box only after Load; during Load the column names are set directly.
  ''' </summary>
  Private Sub Ueberschr0_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Ueberschr0.TextChanged
    If Not bInit Then
      Me.Grid1.Columns(1).HeaderText = Ueberschr0.Text
    End If
  End Sub

  Private Sub Ueberschr1_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Ueberschr1.TextChanged
    If Not bInit Then
      Me.Grid1.Columns(2).HeaderText = Ueberschr1.Text
    End If
  End Sub

  ''' <summary>
  ''' Same row update as ListenText1 but for the text column and without numeric filtering.
  ''' </summary>
  Private Sub ListenText0_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListenText0.TextChanged
    If Not bInit Then
      mlAktZeile = Grid1.CurrentRow.Index
      If Me.ListenText0.Text <> "" Then
        Me.Grid1.Item(3, mlAktZeile).Value = Me.Combo1.Text
        Me.ListenText2.Text = Me.Combo1.Text
      Else
        Me.Grid1.Item(3, mlAktZeile).Value = ""
        Me.Grid1.Item(2, mlAktZeile).Value = ""
        Me.ListenText2.Text = ""
      End If
      Grid1.Item(1, mlAktZeile).Value = Me.ListenText0.Text
    End If
  End Sub

  ''' <summary>
  ''' For additions not made by the form's own code, clears both boxes, numbers the row 1-based in
  ''' column 0, makes it current and focuses ListenText0; bInit stays True meanwhile so clearing the
  ''' boxes doesn't write into the grid.
  ''' </summary>
  Private Sub Grid1_RowsAdded(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewRowsAddedEventArgs) Handles Grid1.RowsAdded
    If Not bInit Then
      bInit = True
      Me.ListenText0.Text = String.Empty
      Me.ListenText1.Text = String.Empty
      mlAktZeile = e.RowIndex
      Me.Grid1.Item(0, e.RowIndex).Value = (e.RowIndex + 1).ToString
      Grid1.CurrentCell = Grid1.Item(0, e.RowIndex)
      Me.ListenText0.Focus()
      bInit = False
    End If
    Me.Label2.Text = "&Eingabe der aktuellen Zeile" & mlAktZeile + 1 & ":"
  End Sub

  Private Sub frmKolMod_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Shown
    Me.ListenText0.Focus()
  End Sub

  ''' <summary>
  ''' Drops an empty last row, saves the checkbox and decimal settings, then builds the header, body
  ''' and sum strings.
  ''' </summary>
  Private Sub Tabelle()
    Try
      Dim iRow As Integer
      Dim lCount As Integer
      Dim sText As String
      Dim curBetrag As Double
      Dim curMwst As Double
      bInit = True
      ' The last row counts as empty when its text cell is Nothing or both its text and amount are
      ' empty strings.
      If Grid1.Item(1, Grid1.Rows.Count - 1).Value Is Nothing Then
        Grid1.Rows.RemoveAt(Grid1.Rows.Count - 1)
      Else
        If Grid1.Item(1, Grid1.Rows.Count - 1).Value.ToString = String.Empty AndAlso Grid1.Item(2, Grid1.Rows.Count - 1).Value.ToString = String.Empty Then
          Grid1.Rows.RemoveAt(Grid1.Rows.Count - 1)
        End If
      End If
      bInit = False
      SetIniEntryFromFile("Kolonne", "Ueberschrift", CStr(IIf(Check1.Checked = True, "1", "0")), sIniFile)
      SetIniEntryFromFile("Kolonne", "Summe", CStr(IIf(Summe.Checked = True, "1", "0")), sIniFile)
      SetIniEntryFromFile("Kolonne", "MwSt", CStr(IIf(Mwst.Checked = True, "1", "0")), sIniFile)
      SetIniEntryFromFile("Kolonne", "Nachkomma", txtNachkomma.Text, sIniFile)

      ' With no rows left the result properties are not changed.
      If Grid1.Rows.Count > 0 Then
        ' Comma becomes dot because Val only reads dots, e.g. "2,50" gives 2.5.
        txtTab.Text = Replace(txtTab.Text, ",", ".")
        Dim sng As Single = CSng(Val(txtTab.Text))
        sngTabPos = sng
        If Check1.Checked = True Then
          sText = String.Concat(Grid1.Columns(1).HeaderText, Chr(9), Me.Grid1.Columns(2).HeaderText, Chr(13))
          sÜberschrift = sText
        End If
        sText = String.Empty
        For iRow = 0 To Grid1.Rows.Count - 1
          ' Amounts are formatted with thousands grouping; each row keeps its own unit.
          sText = sText & Grid1.Item(1, iRow).Value.ToString & Chr(9) &
                  FormatValue(Grid1.Item(2, iRow).Value.ToString, True) & " " & Grid1.Item(3, iRow).Value.ToString & Chr(13)
        Next
        iRow = sText.LastIndexOf(Chr(13))
        sRumpf = sText.Substring(0, iRow)

        '*** Optional Summe und MwSt einsetzen:
        sText = String.Empty
        If Me.Summe.Checked Then
          curBetrag = 0.0
          sText = Chr(13)
          For iRow = 0 To Grid1.Rows.Count - 1
            '17.08.2022 Stelle geändert da Val nur mit "." nachkommastellen trennt, ist .NET Spezifisch
            Me.Grid1.Item(2, iRow).Value = Me.Grid1.Item(2, iRow).Value.ToString.Replace(",", ".")
            ' Grid values are stored with dots first so Val reads their decimals when summing.
            curBetrag = curBetrag + Val(Grid1.Item(2, iRow).Value)
          Next
          If Me.Mwst.Checked Then
            sText = sText & "Zwischensumme netto" & Chr(9) & FormatValue(curBetrag.ToString, True) & " " & Combo1.Text & Chr(13)
            ' VAT is sum × RADat(2) / 100, rounded to the set decimals through FormatValue and
            ' parsed back so the total adds the rounded VAT, e.g. 10.05 at 19 with 2 decimals:
            ' 1.9095 becomes 1.91, total 11.96.
            curMwst = (curBetrag * Val(RARuntime.Instance.RADat(2))) / 100.0
            curMwst = Val(Replace(FormatValue(curMwst.ToString, False), ",", "."))
            sText = sText & RARuntime.Instance.RADat(2) & "% Mehrwertsteuer" & Chr(9) & FormatValue(curMwst.ToString, True) & " " & Combo1.Text & Chr(13)
            curBetrag = curBetrag + curMwst
            sText = sText & "Gesamtbetrag" & Chr(9) & FormatValue(curBetrag.ToString, True) & " " & Combo1.Text & Chr(13)
          Else
            sText = sText & "Summe" & Chr(9) & FormatValue(curBetrag.ToString, True) & " " & Combo1.Text & Chr(13)
          End If
          ' Only the trailing CR is cut; the leading CR stays in Summen.
          lCount = sText.LastIndexOf(Chr(13))
          sSummen = sText.Substring(0, lCount)
        End If
      End If
    Catch
      ' Any exception while building is passed to GenerateError.
      GenerateError(Nothing)
    End Try
  End Sub

  ''' <summary>
  ''' Loads the current row into the boxes, whose TextChanged handlers write the same values back
  ''' into that row, then trims an empty last row.
  ''' </summary>
  Private Sub Grid1_SelectionChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Grid1.SelectionChanged
    If Not bInit AndAlso (Me.Grid1.CurrentRow IsNot Nothing) Then
      Me.Label2.Text = "&Eingabe der aktuellen Zeile" & Me.Grid1.CurrentRow.Index + 1 & ":"
      Me.ListenText0.Text = IIf(Me.Grid1.CurrentRow.Cells(1).Value Is Nothing, String.Empty, Me.Grid1.CurrentRow.Cells(1).Value).ToString
      Me.ListenText1.Text = IIf(Me.Grid1.CurrentRow.Cells(2).Value Is Nothing, String.Empty, Me.Grid1.CurrentRow.Cells(2).Value).ToString
      Call DeleteEmptyLastRow()
    End If
  End Sub

  ''' <summary>
  ''' With more than one row, the last row is removed when its text or amount cell is Nothing or
  ''' empty, and the new last row is selected.
  ''' </summary>
  Private Sub DeleteEmptyLastRow()
    Dim oRow As DataGridViewRow
    Dim bDelete As Boolean = False
    If Me.Grid1.Rows.Count > 1 Then     ' Eins kann nicht gelöscht werden!
      oRow = Me.Grid1.Rows.Item(Me.Grid1.Rows.Count - 1)
      If oRow.Cells(1).Value Is Nothing Then
        bDelete = True
      ElseIf oRow.Cells(2).Value Is Nothing Then
        bDelete = True
      ElseIf oRow.Cells(1).Value.ToString = String.Empty Then
        bDelete = True
      ElseIf oRow.Cells(2).Value.ToString = String.Empty Then
        bDelete = True
      End If
      If bDelete Then
        Me.Grid1.Rows.Remove(oRow)
        If Me.Grid1.Rows.Count > 0 Then
          Me.Grid1.Rows(Me.Grid1.Rows.Count - 1).Selected = True
        End If
      End If
    End If
  End Sub

  ''' <summary>
  ''' After removal the row now at the same index is selected, else the last row; an emptied grid
  ''' gets a fresh row so input always has a target.
  ''' </summary>
  Private Sub ZeileLöschenToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ZeileLöschenToolStripMenuItem.Click
    Dim iRow As Integer

    If Me.Grid1.CurrentRow IsNot Nothing Then
      iRow = Me.Grid1.CurrentRow.Index
      Me.Grid1.Rows.Remove(Me.Grid1.CurrentRow)
      If iRow <= Me.Grid1.Rows.Count - 1 Then
        Me.Grid1.Rows(iRow).Selected = True
      Else
        If Me.Grid1.Rows.Count > 0 Then
          Me.Grid1.Rows(Me.Grid1.Rows.Count - 1).Selected = True
        Else
          Me.Grid1.Rows.Add()
        End If
      End If
    End If
  End Sub

  ''' <summary>
  ''' Only when the main menu was started, sends Ctrl+Alt+F1 through RA_Keys.
  ''' </summary>
  Private Sub XpToolBar1_ButtonInfoClick(sender As Object, e As EventArgs) Handles XpToolBar1.ButtonInfoClick
    If (HauptmenueGestartet) Then
      Dim RAKeys As New RAclsRAKeys
      RAKeys.RA_Keys(False, New KeyEventArgs(Keys.Control Or Keys.Alt Or Keys.F1), "32word")
    End If
  End Sub

End Class
End Namespace
