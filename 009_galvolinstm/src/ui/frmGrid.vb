' Modal picker form around a grid: a cell click, Enter or the OK button commits the chosen row
' through itemSelected, which raises BeforeCommitSelection (can veto) and then
' AfterCommitSelection before closing. Callers read bAbbruch after the form closes, and read the
' committed row via GetSelectedRowIndex or GetActNum. When the grid's first row carries a special
' marker value, isit makes the confirm paths close at once without committing a row. A per-user
' registry value decides whether rows drawn in abgelegt_color are shown, and each toggle writes it
' back.
Imports System.Drawing.Printing
Imports Microsoft.Win32
Imports galvolin.ui
Imports galvolin.common.ramain

Namespace ui
    Partial Friend Class frmGrid

        ''' <summary>
        ''' Raised with the new index already in actSelectedRowIndex, so handlers can inspect the
        ''' candidate row; setting Cancel to True restores the previous index and keeps the form
        ''' open.
        ''' </summary>
        Friend Event BeforeCommitSelection(ByRef Cancel As Boolean)
        Friend Event AfterCommitSelection()

        ''' <summary>
        ''' Set to True once the form is shown; only the commit paths reset it to False, so a close
        ''' through Abbruch, the window frame or a vetoed selection leaves it True.
        ''' </summary>
        Friend bAbbruch As Boolean
        Private mlLastSort As Integer
        ''' <summary>
        ''' -1 means no row committed yet; itemSelected falls back to this value when a selection is
        ''' vetoed.
        ''' </summary>
        Friend lastSelectedRowIndex As Integer = -1
        Friend actSelectedRowIndex As Integer = -1

        Private helpID As Integer = 200

        ''' <summary>
        ''' Rows whose DefaultCellStyle.ForeColor equals this exact colour are the ones
        ''' showAbgelegte hides or shows; rows with any other colour are never touched.
        ''' </summary>
        Public Shared abgelegt_color As Color = Color.FromArgb(255, 128, 0)

        Friend Sub New()
            MyBase.New()

            ' Formular-Designer erfordert diesen Aufruf.
            InitializeComponent()

            ' Initialisierungen hinzufügen.
            initCtrl()
        End Sub

        ''' <summary>
        ''' Same as the default constructor but overrides the help topic id (default 200) used in
        ''' frmGrid_Load.
        ''' </summary>
        Friend Sub New(ByVal newHelpID As Integer)
            MyBase.New()

            ' Formular-Designer erfordert diesen Aufruf.
            InitializeComponent()

            helpID = newHelpID

            ' Initialisierungen hinzufügen.
            initCtrl()
        End Sub

        Protected Overrides Sub OnShown(ByVal e As System.EventArgs)
            MyBase.OnShown(e)

            bAbbruch = True
        End Sub

        Protected Overrides Sub OnCreateControl()
            MyBase.OnCreateControl()
            ' hier ist das Handle des Control-Objekts erzeugt worden
            ' --> man kann sicher ein MessageBox etc. anzeigen

        End Sub

        Private Sub initCtrl()


            XpToolBar1.DochMitIcons = True
            XpToolBar1.Button(BtnIds.den_Neue_Seite).Visible = False


            ' Builds a per-user path such as <sPoolPath>\Benutzer\<lNummer>\Akte.ini from the
            ' runtime's pool path and user number.
            _iniFilePath = RARuntime.Instance.RAPlatz.sPoolPath + "\Benutzer\" + CStr(RARuntime.Instance.RABenutzer.lNummer) + "\Akte.ini"

        End Sub


        ''' <summary>
        ''' Wired to CellClick, so it runs on every single click; a header click gives RowIndex -1,
        ''' which itemSelected's range check ignores.
        ''' </summary>
        Private Sub XpGrid1_CellDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles XpGrid1.CellClick

            If isit() Then
                bAbbruch = False
                Me.Close()
                Return
            End If

            itemSelected(e.RowIndex)
        End Sub

        Private Sub XpGrid1_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles XpGrid1.KeyPress

            ' Only Enter is handled, and only when the grid has rows.
            If XpGrid1.RowCount > 0 AndAlso e.KeyChar = vbCr Then

                If isit() Then
                    Me.Close()
                    Return
                End If

                If XpGrid1.SelectedRows.Count > 0 Then

                    itemSelected(XpGrid1.SelectedRows.Item(0).Index)

                End If


            End If


        End Sub

        Private Sub itemSelected(ByVal index As Integer)

            Dim cancel As Boolean = False

            ' Out-of-range indexes do nothing and keep the form open.
            If index >= 0 And index < XpGrid1.RowCount Then
                actSelectedRowIndex = index

                RaiseEvent BeforeCommitSelection(cancel)

                If cancel = True Then
                    actSelectedRowIndex = lastSelectedRowIndex
                    Return
                End If

                ' The candidate becomes the committed row only after no handler vetoed it.
                lastSelectedRowIndex = actSelectedRowIndex

                RaiseEvent AfterCommitSelection()

                bAbbruch = False
                Me.Close()
            End If

        End Sub


        Friend Function GetSelectedRowIndex() As Integer

            Return actSelectedRowIndex

        End Function

        ''' <summary>
        ''' Returns the integer in column col of the committed row, or -1 when no row is committed
        ''' or the text is not a valid integer.
        ''' </summary>
        Friend Function GetActNum(col As Integer) As Integer

            Dim id As Integer = -1

            If actSelectedRowIndex >= 0 And actSelectedRowIndex < XpGrid1.RowCount Then
                Integer.TryParse(XpGrid1.Rows(actSelectedRowIndex).Cells(col).Value.ToString, id)
            End If

            Return id

        End Function

        Private Sub frmGrid_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

            ' Binds F1 help on this form to a topic id in the help file, taken from helpID.
            HelpProvider1.HelpNamespace = RAPLATZ.sHelpPath + "\hd-a.chm"
            HelpProvider1.SetHelpNavigator(Me, HelpNavigator.TopicId)
            HelpProvider1.SetHelpKeyword(Me, helpID.ToString)


        End Sub

        Private Sub frmGrid_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown

            If e.KeyData = Keys.F3 Then
                'In die Suche gehen
                XpGrid1.IsInGrid()
            End If

        End Sub

        Private Sub SuchenToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuSuchen.Click
            XpGrid1.IsInGrid(True)
        End Sub

        Private Sub DruckenToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuDrucken.Click
            XpGrid1.Print()
        End Sub

        Private _iniFilePath As String

        Private _abgelegte_anzeigen As Boolean

        Private Sub AbgelegteToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuAbgelegte.Click
            showAbgelegte(Not _abgelegte_anzeigen)
        End Sub

        ''' <summary>
        ''' Persists the new setting, updates the menu icon (1 = shown, 0 = hidden) and sets Visible
        ''' on each row drawn in abgelegt_color.
        ''' </summary>
        Private Sub showAbgelegte(value As Boolean)

            _abgelegte_anzeigen = value

            write_abgelegte_anzeigen(value)

            If _abgelegte_anzeigen Then
                mnuAbgelegte.ImageIndex = 1
            Else
                mnuAbgelegte.ImageIndex = 0
            End If

            For Each row As DataGridViewRow In XpGrid1.Rows
                If row.DefaultCellStyle.ForeColor = abgelegt_color Then
                    row.Visible = value
                End If
            Next
        End Sub


        ' Mehrfamilienakte #WI622
        Private wichtiger_col_index As Integer = 0

        ''' <summary>
        ''' True only when the grid has rows, more than one column, and the cell in column
        ''' wichtiger_col_index of row 0 converts to the Long 2000000000000; a failed conversion is
        ''' swallowed and yields False.
        ''' </summary>
        Private Function isit() As Boolean

            If XpGrid1 IsNot Nothing AndAlso XpGrid1.RowCount > 0 AndAlso XpGrid1.ColumnCount > 1 Then
                Try
                    Return (CLng(XpGrid1.Rows(0).Cells(wichtiger_col_index).Value) = 2000000000000)
                Catch ex As Exception
                End Try
            End If

            Return False

        End Function

        ''' <summary>
        ''' Runs after OnShown has set bAbbruch; applies the stored visibility setting before
        ''' auto-sizing, so column widths are computed with hidden rows left out.
        ''' </summary>
        Private Sub frmGrid_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown

            XpGrid1.CellBorderStyle = System.Windows.Forms.DataGridViewCellBorderStyle.None

            showAbgelegte(read_abgelegte_anzeigen())

            ' With the marker row present there is nothing to search, so the search menu is
            ' disabled.
            If isit() Then
                mnuSuchen.Enabled = False
            End If

            XpGrid1.AutoResizeColumns(System.Windows.Forms.DataGridViewAutoSizeColumnsMode.AllCells)

            XpGrid1.Focus()

        End Sub

        ''' <summary>
        ''' A missing key or a stored "2" (also the default when the value is absent) give False;
        ''' only "1" gives True.
        ''' </summary>
        Private Function read_abgelegte_anzeigen() As Boolean

            Dim key As RegistryKey

            key = Registry.CurrentUser.OpenSubKey("Software\SELVOLIO\SELVOLIO\Akten-OCX")
            If key IsNot Nothing Then
                Return (key.GetValue("AbgelegteAkten", "2").ToString = "1")
            Else
                Return False
            End If

        End Function

        Private Sub write_abgelegte_anzeigen(value As Boolean)

            Dim key As RegistryKey
            Dim rvalue As String
            ' CreateSubKey opens the key or creates it, so the first toggle also creates the
            ' registry path.
            key = Registry.CurrentUser.CreateSubKey("Software\SELVOLIO\SELVOLIO\Akten-OCX")

            If key IsNot Nothing Then
                If value Then
                    rvalue = "1"
                Else
                    rvalue = "2"
                End If
                key.SetValue("AbgelegteAkten", rvalue, RegistryValueKind.String)
            End If
        End Sub

        ''' <summary>
        ''' Same confirm logic as Enter in the grid, but the marker-row path also clears bAbbruch.
        ''' </summary>
        Private Sub XpsAbschluss1_ButtonOKClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles XpsAbschluss1.ButtonOKClick

            If isit() Then

                bAbbruch = False
                Me.Close()
                Return
            End If

            If XpGrid1.SelectedRows.Count > 0 Then

                itemSelected(XpGrid1.SelectedRows.Item(0).Index)

            End If


        End Sub

        Private Sub XpsAbschluss1_ButtonAbbruchClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles XpsAbschluss1.ButtonAbbruchClick

            Me.Close()

        End Sub

        Private m_bHideInMouseUp As Boolean
        Private Sub XpGrid1_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles XpGrid1.KeyDown

            ' Only unmodified arrow keys are remapped; Shift, Ctrl or Alt combinations keep the
            ' grid's default behaviour.
            If (e.Alt = False And e.Control = False And e.Shift = False) Then

                '----------------------------------------------------------------------------
                '   Tastenkombinationen (mit MouseClick-Hack):
                '
                '   Pfeiltaste-Rechts:   ein Eintrag nach unten (und anklicken)
                '   Pfeiltaste-Links:    ein Eintrag nach oben (und anklicken)
                '----------------------------------------------------------------------------
                Select Case True
                    Case e.KeyCode = Keys.Left
                        ' <= Aktennr. vermindern
                        e.Handled = True
                        ' Suppressing the original key stops the grid from also moving between
                        ' columns, so only the synthetic Up keystroke takes effect.
                        e.SuppressKeyPress = True
                        System.Windows.Forms.SendKeys.Send("{UP}")

                    Case e.KeyCode = Keys.Right
                        ' => Aktennr. erhöhen
                        e.Handled = True
                        e.SuppressKeyPress = True
                        ' Right is turned into a Down keystroke sent to the focused grid, moving
                        ' the current row one down; Left does the same upward.
                        System.Windows.Forms.SendKeys.Send("{DOWN}")
                End Select
            End If
        End Sub

    End Class

End Namespace
