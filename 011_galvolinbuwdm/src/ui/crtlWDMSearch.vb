' A user control that searches the variables held by a WDMClass instance and lists the matches in
' lvwFound with their name, description, type label and the masks that use them. The start button
' walks mWDM.Daten, filters each entry through Suche according to the optWo (where) and optArt
' (how) radio buttons, and fills the list between BeginIsVarInMaskeCheck and EndIsVarInMaskeCheck.
' Double-clicking a row raises OnInsertVar with that row's name, type and description, and the
' print button copies the list into an XPGrid. The WDM property must be set before a search, or
' the start button only shows a message.
Namespace ui
<System.Drawing.ToolboxBitmap("D:\SELVOLIO\Main\Source\Grund\Source\wdm\Resources\WDMSearch.bmp")> _
Public Class crtlWDMSearch
    Inherits System.Windows.Forms.UserControl

    Private Const SM_CYCAPTION As Integer = 4
    Private Const SM_CXDLGFRAME As Integer = 7
    Private Const SM_CYDLGFRAME As Integer = 8
    ''' <summary>
    ''' Data source for every search; the WDM setter stores only the first assignment.
    ''' </summary>
    Private mWDM As WDMClass
    Private mRPrinter As Object
    ''' <summary>
    ''' True only while btnStart_Click is filling the list; btnCancel_Click asks for confirmation
    ''' only when this is set.
    ''' </summary>
    Private mbInSearch As Boolean
    ''' <summary>
    ''' Set by a confirmed cancel; the search loop checks it before each entry and stops with an "*
    ''' Abbruch *" row.
    ''' </summary>
    Private mbCancelSearch As Boolean
    Private m_MinWidth As Single
    Private m_MinHeight As Single
    ''' <summary>
    ''' Human-readable summary of the last search, built from the search text and the selected radio
    ''' buttons.
    ''' </summary>
    Private m_sSuchBeschreibung As String
    ''' <summary>
    ''' Created in New and bound to lvwFound; lvwFound_ColumnClick changes its column and order
    ''' before each re-sort.
    ''' </summary>
    Private oListViewColumnSorter As ListViewComparer

    Public Event OnInsertVar As OnInsertVarEventHandler
    ''' <summary>
    ''' Accepts a value only when its runtime type is exactly the type of the object already held in
    ''' mRPrinter; any other type raises an exception.
    ''' </summary>
    Public WriteOnly Property Printer() As Object
        Set(ByVal Value As Object)
            'ReportSchreiber benötigt eine Instanz der Klasse RPRINTER
            If Value.GetType Is mRPrinter.GetType Then
                mRPrinter = Value
            Else
                Throw New Exception("Typen unverträglich. Object muß vom Typ RPrinter sein.")
            End If
        End Set
    End Property

    Public Property WDM() As WDMClass
        Get
            Return mWDM
        End Get
        Set(ByVal Value As WDMClass)
            ' Once a WDMClass is stored, later assignments are ignored, so the control stays bound
            ' to its first data source.
            If mWDM Is Nothing Then
                mWDM = Value
            End If
        End Set
    End Property
    ''' <summary>
    ''' Expects sSuchText already upper-cased by btnStart_Click; "*" matches everything.
    ''' Descriptions are upper-cased before comparing, but names are compared as they are, so name
    ''' matching depends on case. Example: with optWo0 and optArt0, the text "KUND" matches the
    ''' description "Kundenname" ("KUNDENNAME" contains it), but not the name "kdname".
    ''' </summary>
    Private Function Suche(ByVal WDMVar As WDMDatenClass, ByVal sSuchText As String) As Boolean
        Dim i As Integer
        Suche = False

        If sSuchText = "*" Then
            Suche = True
        Else
            ' optWo0 searches both fields and optWo1 searches only the name; optArt0 is a
            ' substring test (InStr returns a nonzero position on a hit) and optArt1 is an exact
            ' comparison.
            If Me.optWo0.Checked Or Me.optWo1.Checked Then
                If Me.optArt0.Checked Then
                    If InStr(WDMVar.Name, sSuchText) Then
                        Suche = True
                    End If
                Else
                    If Me.optArt1.Checked Then
                        If WDMVar.Name = sSuchText Then
                            Suche = True
                        End If
                    End If
                End If
            End If

            ' optWo0 or optWo2 also tests the description, so with optWo0 a hit in either field is
            ' enough.
            If Me.optWo0.Checked Or Me.optWo2.Checked Then
                If Me.optArt0.Checked Then
                    If InStr(UCase(WDMVar.Beschreibung), sSuchText) Then
                        Suche = True
                    End If
                Else
                    If Me.optArt1.Checked Then
                        If UCase(WDMVar.Beschreibung) = sSuchText Then
                            Suche = True
                        End If
                    End If
                End If
            End If
        End If
    End Function
    Private Sub btnPrint_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnPrint.Click
        Dim test As New galvolin.ui.XPGrid
        Dim sDaten As String = ""
        test.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.AllCells
        test.PrintFitToPageWidth = True

        ' Builds the grid format from the list headers, each written as "< text " and joined by
        ' "|". Example: "< Kurzname |< Beschreibung |< Typ |< Masken ".
        For Each item As ColumnHeader In lvwFound.Columns
            If Not String.IsNullOrEmpty(sDaten) Then sDaten &= "|"
            sDaten &= "< " & item.Text & " "
        Next
        test.FormatString = sDaten

        Dim row As New List(Of String)
        ' One grid row per list item, taking the text of every subitem in order; ToArray hands
        ' each row its own array, so the shared list can be cleared safely.
        For Each item As ListViewItem In lvwFound.Items
            row.Clear()
            For Each column As ListViewItem.ListViewSubItem In item.SubItems
                row.Add(column.Text)
            Next
            test.AddItem(row.ToArray())
        Next

        test.Print()
    End Sub
    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        If mbInSearch Then
            If MsgBox("Wollen Sie die Suche wirklich abbrechen?", _
                MsgBoxStyle.Question Or MsgBoxStyle.YesNo) = _
                MsgBoxResult.Yes Then
                mbCancelSearch = True
            End If
        End If
    End Sub
    Private Sub btnStart_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnStart.Click
        Dim oWDM As WDMDatenClass
        Dim oMask As WDMMaskenClass
        Dim sSuchText As String

        ' The wait cursor is reset at the end of the method on both branches.
        Me.Cursor = Cursors.WaitCursor

        If Not mWDM Is Nothing Then
            mbInSearch = True
            Me.btnStart.Visible = False
            Me.btnCancel.Visible = True

            ' Adds only the missing headers, so the four columns are created on the first search
            ' and reused after that.
            Dim aHeaders() As String = {"Kurzname", "Beschreibung", "Typ", "Masken"}
            While lvwFound.Columns.Count < 4
                lvwFound.Columns.Add(aHeaders(lvwFound.Columns.Count))
            End While

            lvwFound.AutoResizeColumns(ColumnHeaderAutoResizeStyle.HeaderSize)
            lvwFound.Items.Clear()
            ' Kept disabled while filling and re-enabled only when at least one row was found.
            lvwFound.Enabled = False
            sSuchText = UCase(Me.txtSearch.Text)
            mWDM.BeginIsVarInMaskeCheck()
            ' Example: "Gesucht wurde nach dem Begriff KUND im Variablenkurznamen mit exaktem
            ' Wortlaut"; optWo0 adds no field phrase and optArt0 adds no match phrase.
            m_sSuchBeschreibung = "Gesucht wurde nach dem Begriff " & sSuchText _
                & IIf(Me.optWo1.Checked, " im Variablenkurznamen", IIf(Me.optWo2.Checked, " in der Variablenbeschreibung", String.Empty)).ToString _
                & IIf(Me.optArt1.Checked, " mit exaktem Wortlaut", String.Empty).ToString

            For Each oWDM In mWDM.Daten.Values
                If mbCancelSearch = True Then
                    lvwFound.Items.Add("* Abbruch *")
                    Exit For
                End If
                If Suche(oWDM, sSuchText) Then

                    ' Subitem layout: 0 name, 1 description, 2 type label, 3 mask list. Tag keeps
                    ' the raw VarTyp for lvwFound_DoubleClick.
                    With lvwFound.Items.Add(oWDM.Name)
                        .SubItems.Add(oWDM.Beschreibung)
                        .Tag = oWDM.VarTyp
                        .SubItems.Add(String.Empty)

                        'Liste die Typen aus und ersetzt sie durch sichtbares Typkürzel
                        Select Case oWDM.VarTyp
                            ' Maps the variable type to a readable label; any type not listed here
                            ' shows as "Text".
                            Case WDMDatenClass.VARTYPES.VAR_ADRESSE
                                .SubItems(2).Text = "Adressnummer"
                            Case WDMDatenClass.VARTYPES.VAR_CHECKBOX
                                .SubItems(2).Text = "Ja/Nein-Checkbox"
                            Case WDMDatenClass.VARTYPES.VAR_DATUM
                                .SubItems(2).Text = "Datum"
                            Case WDMDatenClass.VARTYPES.VAR_BETRAG
                                .SubItems(2).Text = "Betrag"
                            Case WDMDatenClass.VARTYPES.VAR_IFBEDINGUNG
                                .SubItems(2).Text = "Ja/Nein-Checkbox für Textbausteine"
                            Case Else ' SPRECH INCLUDIERT TEXT sowie unbekannte Kürzel
                                .SubItems(2).Text = "Text"
                        End Select

                        'Variablen, die irgendwo benutzt werden
                        'blau anzeigen
                        If oWDM.Used Then .ForeColor = Color.Blue
                        ' Adds the mask column that is filled just below.
                        .SubItems.Add(String.Empty)
                        ' Non-virtual variables get a comma-separated list of the masks that
                        ' contain them; virtual variables show "unbekannt" instead.
                        If (oWDM.Status And VARSTAT.VIRTUAL) = 0 Then
                            For Each oMask In mWDM.Masken.Values
                                ' Only masks in the same pool as the data collection are checked.
                                If oMask.PoolId = mWDM.Daten.PoolID Then
                                    If mWDM.IsVarInMaske(oWDM.Name, oMask.MaskenId) Then
                                        ' Adds the separator only once the cell already holds a
                                        ' mask name, giving "A, B, C".
                                        If Len(.SubItems(3).Text) Then : .SubItems(3).Text &= ", " : End If
                                        .SubItems(3).Text &= oMask.Name
                                    End If
                                End If
                            Next
                        Else
                            .SubItems(3).Text = "unbekannt"
                        End If
                    End With

                End If
            Next
            mWDM.EndIsVarInMaskeCheck()
            If lvwFound.Items.Count Then
                lvwFound.Enabled = True
                lvwFound.Focus()
                Me.btnCancel.Visible = True
            Else
                MsgBox("Zu dem eingegebenen Suchbegriff wurden keine Variablen gefunden.", MsgBoxStyle.OkOnly Or MsgBoxStyle.Information)
            End If

            mbInSearch = False
            Me.btnCancel.Visible = False
            Me.btnStart.Visible = True
            ' A nonzero item count converts to True, so printing is offered only when rows exist.
            Me.btnPrint.Visible = lvwFound.Items.Count
        Else
            MsgBox("Keine Verbindung zur Datenbank", MsgBoxStyle.OkOnly)
        End If

        ' Refits the columns to their headers after the rows are added.
        lvwFound.AutoResizeColumns(ColumnHeaderAutoResizeStyle.HeaderSize)
        Me.Cursor = Cursors.Default
    End Sub
    Private Sub crtlWDMSearch_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown

        ' RA_Keys turns the key event into a command code; 1 starts a search, but only if the
        ' start button is enabled, and 2 runs the cancel logic.
        Select Case New galvolin.common.ramain.RAclsRAKeys().RA_Keys(False, e)

            Case 1 'Förderung: STRG-RETURN = F2
                e.Handled = True
                If Me.btnStart.Enabled Then Call btnStart_Click(sender, New System.EventArgs)

            Case 2 'Förderung: STRG-ESC = F4
                e.Handled = True
                Call btnCancel_Click(sender, New System.EventArgs)

            Case Else
                ' A plain Return is swallowed and turned into Tab on text boxes and radio buttons,
                ' so Enter moves to the next field; Shift+Return passes through.
                If e.KeyCode = Keys.Return And Not e.Shift Then
                    e.Handled = True 'Chr(13) nicht weiterleiten
                    If TypeOf Me.ActiveControl Is galvolin.ui.XPTextBox Then
                        System.Windows.Forms.SendKeys.Send("{Tab}")
                    ElseIf TypeOf Me.ActiveControl Is galvolin.ui.XPRadioButton Then
                        System.Windows.Forms.SendKeys.Send("{Tab}")
                    End If
                End If

        End Select

    End Sub
    Private Sub crtlWDMSearch_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress
        ' Drops the Enter character that follows the Return handled in KeyDown, so it does not
        ' reach the text box.
        If e.KeyChar = Chr(13) And TypeOf Me.ActiveControl Is galvolin.ui.XPTextBox Then e.Handled = True
    End Sub
    Private Sub lvwFound_ColumnClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles lvwFound.ColumnClick
        ' Every click flips the order, even on a different column. Example: sorted ascending on
        ' column 0, clicking column 1 sorts it descending.
        Dim myListView As ListView = Me.lvwFound

        ' Die Anzahl der nach der Spaltennummer zu sortierenden Spalte festsetzen.
        Me.oListViewColumnSorter.SortColumn = e.Column

        ' Die Liste neu sortieren.
        Me.oListViewColumnSorter.SortOrder = CInt(IIf(Me.oListViewColumnSorter.SortOrder = SortOrder.Ascending, SortOrder.Descending, SortOrder.Ascending))
        CType(sender, ListView).Sort()
    End Sub
    Public Sub New()

        InitializeComponent()


        ' Die Spaltensortierung festlegen.
        Me.oListViewColumnSorter = New ListViewComparer(lvwFound)


        ' When this application parameter is active, the control, its frames and the start button
        ' use a white background.
        If BE_Lib.AufParameterAktiv(60024) Then
            Me.BackColor = Color.White

            Me.frBegriff.BackColor = Color.White
            Me.frSucheIn.BackColor = Color.White
            Me.frArt.BackColor = Color.White
            Me.XpFrame1.BackColor = Color.White

            Me.btnStart.BackColor = Color.White
            Me.btnStart.FlatAppearance.BorderColor = Color.Black

        End If

    End Sub
    Private Sub lvwFound_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles lvwFound.DoubleClick
        ' Acts on the first selected row; Tag holds the VARTYPES value stored during the search,
        ' and subitem 1 is the description.
        If lvwFound.SelectedItems.Count Then
            With lvwFound.SelectedItems(0)
                RaiseEvent OnInsertVar(Me, New InsertVarEventArgs(.Text, CType(.Tag, WDMDatenClass.VARTYPES), .SubItems(1).Text))
            End With
        End If
    End Sub
    Private Sub optArt_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optArt1.CheckedChanged, optArt0.CheckedChanged
        ' The radio buttons only refresh the start button; a search still needs non-empty text.
        Me.btnStart.Enabled = Len(Me.txtSearch.Text) <> 0
    End Sub
    Private Sub optWo_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optWo2.CheckedChanged, optWo1.CheckedChanged, optWo0.CheckedChanged
        ' Same rule as the other handlers: start is enabled only when the search box holds text.
        Me.btnStart.Enabled = Len(Me.txtSearch.Text) <> 0
    End Sub
    Private Sub txtSearch_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtSearch.KeyDown
        ' Ctrl+A selects the whole search text.
        If e.KeyCode = Keys.A And e.Control Then
            With Me.txtSearch
                .SelectionStart = 0
                .SelectionLength = Len(.Text)
            End With
        End If
    End Sub
    Private Sub txtSearch_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtSearch.KeyPress
        ' Chr(1) is the character Ctrl+A produces; suppressing it stops it from reaching the text
        ' box after the selection in txtSearch_KeyDown.
        If e.KeyChar = Chr(1) Then e.Handled = True
    End Sub
    Private Sub txtSearch_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSearch.TextChanged
        Me.btnStart.Enabled = Len(Me.txtSearch.Text) <> 0
    End Sub
    ''' <summary>
    ''' Event data for OnInsertVar: the chosen variable's name, type and description, fixed when it
    ''' is created.
    ''' </summary>
    Public Class InsertVarEventArgs
        Inherits System.EventArgs

        Dim sVarName As String
        Dim iVarType As WDMDatenClass.VARTYPES
        Dim sBeschreibung As String
        ReadOnly Property VarName() As String
            Get
                Return sVarName
            End Get
        End Property
        ReadOnly Property VarType() As WDMDatenClass.VARTYPES
            Get
                Return iVarType
            End Get
        End Property
        ReadOnly Property Beschreibung() As String
            Get
                Return sBeschreibung
            End Get
        End Property

        Public Sub New(ByVal sVariable As String, ByVal iType As WDMDatenClass.VARTYPES, ByVal sBez As String)
            sVarName = sVariable
            iVarType = iType
            sBeschreibung = sBez
        End Sub

    End Class
    Private Sub crtlWDMSearch_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        ' Splits the width, minus a 12-pixel margin, into two equal frames with a 4-pixel gap.
        ' Example: Width 412 gives 400 and a half of 200; frArt starts 204 to the right of
        ' frSucheIn, and frBegriff spans 404.
        Dim myWidth = Me.Width - 12
        Dim tempwidth As Int32

        tempwidth = myWidth / 2

        '        Suchen in
        Me.frSucheIn.Width = tempwidth


        '       Suchart
        Me.frArt.Left = Me.frSucheIn.Left + tempwidth + 4
        Me.frArt.Width = tempwidth

        ' Suchbegriff
        tempwidth = Me.frArt.Left + Me.frArt.Width - Me.frSucheIn.Left
        ' frBegriff and the list frame span both upper frames.
        Me.frBegriff.Width = tempwidth

        ' Listview
        Me.XpFrame1.Width = Me.frBegriff.Width
        ' Buttons
        Me.btnCancel.Top = Me.XpFrame1.Top + 8 + Me.XpFrame1.Height
        Me.btnPrint.Top = Me.btnCancel.Top
        Me.btnStart.Top = Me.btnCancel.Top
    End Sub

    ''' <summary>
    ''' Handler signature for OnInsertVar, raised from lvwFound_DoubleClick.
    ''' </summary>
    Public Delegate Sub OnInsertVarEventHandler(ByVal sender As Object, ByVal e As crtlWDMSearch.InsertVarEventArgs)

End Class
End Namespace
