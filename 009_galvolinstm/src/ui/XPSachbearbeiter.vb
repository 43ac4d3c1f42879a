' Implements a text box for entering a Sachbearbeiter shorthand, with a modal pick list as
' fallback. On Validating, it checks whether the text matches a shorthand of the kind chosen by
' SachbearbeiterArt; if none matches and KeinGridbeiLostfocus is off, DisplayAuswahlDialog fills a
' frmGrid with one row per list entry, sorts it and shows it below the control. The
' AfterCommitSelection handler then copies the chosen row's shorthand into Text.
' AuswahlManuellStarten opens the same list on demand. initFrmGrid creates the grid form once, and
' every later opening reuses it.
Imports galvolin.ui
Imports galvolin.common
Imports System.ComponentModel

Namespace ui
    <System.ComponentModel.Description("SELVOLIO NET SachbearbeiterTextBox"),
    System.Drawing.ToolboxBitmap("galvolin.stm.ui.XPSachbearbeiter.bmp")>
    Public Class XPSachbearbeiter

        Const DATAKEY_BASEVALUE As Short = 1

        Public Delegate Sub AuswahlErfolgtEventHandler()

        Public Event AuswahlErfolgt As AuswahlErfolgtEventHandler

        Public Sub New()

            ' This call is required by the Windows Form Designer.
            InitializeComponent()

        End Sub

        ''' <summary>
        ''' Creates the form only once. Later calls keep the same instance, so its WithEvents
        ''' handlers stay attached while its rows are rebuilt on each display.
        ''' </summary>
        Private Sub initFrmGrid()
            If m_gridForm Is Nothing Then
                m_gridForm = New frmGrid(164)
            End If
        End Sub

        ''' <summary>
        ''' When True, a failed validation no longer opens the pick list. AuswahlManuellStarten
        ''' lifts it only while it shows the list.
        ''' </summary>
        Private m_KeinGridbeiLostfocus As Boolean = False
        Private m_bIstTemporaereAdresse As Boolean

        Private m_anzahlgefunden As Integer
        Private m_SachbearbeiterFehlerText As String
        Private m_PoolPath As String
        Private m_LetzteRowInListe As Integer

        Private initialSortColumnIndex As Integer

        ''' <summary>
        ''' This is the column used for sorting the list. The value -1 makes DisplayAuswahlDialog
        ''' load the stored column and direction first.
        ''' </summary>
        Private lastSortColumnIndex As Integer

        Private SortColumnDirection As SortOrder

        Private m_SucheGestartet As Boolean

        Public Enum EnumSachbearbeiterArt
            NormalerSachbearbeiter = 0
            WiedervorlagenSachbearbeiter = 1
            KalenderSachbearbeiter = 2
        End Enum
        ''' <summary>
        ''' Defaults to NormalerSachbearbeiter (0). It picks the shorthand used in validation and in
        ''' the list rows, and so the value written back into Text.
        ''' </summary>
        Private m_SachbearbeiterArt As EnumSachbearbeiterArt


        ''' <summary>
        ''' This single list feeds both SachbearbeiterOK and the rows of the pick list.
        ''' </summary>
        Private sachbearbeiterListe As Sachbearbeiter.colSachbearbeiter = New Sachbearbeiter.colSachbearbeiter(True)

        <System.ComponentModel.Description("Gibt zurück, ob der eingegebene Sachbearbeiter okay ist."), System.ComponentModel.Category("galvolin.ui")>
        Public ReadOnly Property SachbearbeiterOK As Boolean
            Get
                ' True at the first entry whose shorthand of the current kind equals Text exactly.
                ' No match, or an empty list, gives False.
                For Each sb As Sachbearbeiter.clsSachbearbeiter In sachbearbeiterListe
                    Select Case m_SachbearbeiterArt
                        Case EnumSachbearbeiterArt.NormalerSachbearbeiter
                            If Text = sb.AktenSachbearbeiter Then Return True
                        Case EnumSachbearbeiterArt.WiedervorlagenSachbearbeiter
                            If Text = sb.WiedervorlagenSachbearbeiter Then Return True
                        Case EnumSachbearbeiterArt.KalenderSachbearbeiter
                            If Text = sb.KalenderSachbearbeiter Then Return True
                    End Select
                Next
                Return False
            End Get
        End Property

        <System.ComponentModel.Description("Gibt zurück oder legt fest, welche Sachbearbeiter-Kürzel beachtet und angezeigt werden."), System.ComponentModel.Category("galvolin.ui")>
        Public Property SachbearbeiterArt As EnumSachbearbeiterArt
            Get
                Return m_SachbearbeiterArt
            End Get

            Set(ByVal value As EnumSachbearbeiterArt)
                ' The value is stored only when it changes. The rows of the pick list pick up the
                ' new kind at its next opening.
                If m_SachbearbeiterArt <> value Then
                    m_SachbearbeiterArt = value
                End If
            End Set
        End Property

        <System.ComponentModel.Description("Gibt zurück oder legt fest, ob die Schrift fett dargestellt wird."), DefaultValue(False), System.ComponentModel.Category("galvolin.ui")>
        Public Property FontBold As Boolean
            Get
                Return Font.Bold
            End Get

            Set(ByVal value As Boolean)
                ' System.Drawing.Font is immutable, so a bold change, like a size change, installs
                ' a replacement font built by staticFuncs.
                Font = staticFuncs.FontChangeBold(Font, value)
            End Set
        End Property

        <System.ComponentModel.Description("Gibt zurück oder legt fest, die Schriftgröße."), DefaultValue(8.25F), System.ComponentModel.Category("galvolin.ui")>
        Public Property FontSize As Single
            Get
                Return Font.Size
            End Get

            Set(ByVal value As Single)
                Font = staticFuncs.FontChangeSize(Font, value)
            End Set
        End Property

        <System.ComponentModel.Description("Gibt zurück oder legt fest, welcher alternative Poolpfad zu benutzen ist."), DefaultValue(""), System.ComponentModel.Category("galvolin.ui"), Obsolete("Diese Eigenschaft hat keine Funktion.")>
        Public Property AndererPoolPath As String
            Get
                ' Always returns empty text; assigned values are discarded.
                Return String.Empty
            End Get

            Set(ByVal value As String)
            End Set
        End Property

        <DefaultValue(False), System.ComponentModel.Category("galvolin.ui")>
        Public Property KeinGridbeiLostfocus As Boolean
            Get
                Return m_KeinGridbeiLostfocus
            End Get

            Set(ByVal value As Boolean)
                m_KeinGridbeiLostfocus = value
            End Set
        End Property

        Friend WithEvents m_gridForm As frmGrid
        ''' <summary>
        ''' Auswahlliste der Sachbearbeiter anzeigen
        ''' </summary>
        ''' <remarks></remarks>
        Private Sub DisplayAuswahlDialog(ByRef gridForm As frmGrid)

            ' Goes through the shadowing Enabled, so TabStop and the default back colour are
            ' restored as well.
            Enabled = True
            Me.Focus()

            initFrmGrid()

            With gridForm.XpGrid1
                ' Sets up two columns: the shorthand, 60 wide, and "Vorname Name", 255 wide.
                ' Column 0 is what AfterCommitSelection copies back into Text.
                .FormatString = "< SB-Kürzel |< Vorname, Nachname"
                .Columns(0).Width = 60
                .Columns(1).Width = 255

                .Columns(0).ValueType = GetType(String)
                .Columns(1).ValueType = GetType(String)

                ' The rows are rebuilt from sachbearbeiterListe on every opening, so a changed
                ' SachbearbeiterArt shows at the next display.
                .Rows.Clear()

                For Each sb As galvolin.stm.Sachbearbeiter.clsSachbearbeiter In sachbearbeiterListe
                    Select Case m_SachbearbeiterArt
                        Case EnumSachbearbeiterArt.NormalerSachbearbeiter
                            .Rows.Add(New Object() {sb.AktenSachbearbeiter, sb.Vorname & " " & sb.Name})
                        Case EnumSachbearbeiterArt.WiedervorlagenSachbearbeiter
                            .Rows.Add(New Object() {sb.WiedervorlagenSachbearbeiter, sb.Vorname & " " & sb.Name})
                        Case EnumSachbearbeiterArt.KalenderSachbearbeiter
                            .Rows.Add(New Object() {sb.KalenderSachbearbeiter, sb.Vorname & " " & sb.Name})
                    End Select
                Next

                ' Settings are read only while lastSortColumnIndex is -1. A stored index of 0 or
                ' less falls back to initialSortColumnIndex.
                If Me.lastSortColumnIndex = -1 Then
                    lastSortColumnIndex = stm_akten_ui_info_ini.GridSortColumnIndex("SB-Kürzel")
                    If stm_akten_ui_info_ini.GridSortDescending("SB-Kürzel") Then
                        Me.SortColumnDirection = SortOrder.Ascending
                    Else
                        Me.SortColumnDirection = SortOrder.Descending
                    End If

                    If lastSortColumnIndex <= 0 Then
                        lastSortColumnIndex = initialSortColumnIndex
                    End If
                End If

                ' If neither direction is set, the rows keep the order of the list.
                If Me.SortColumnDirection = SortOrder.Ascending Then
                    .Sort(.Columns(lastSortColumnIndex), System.ComponentModel.ListSortDirection.Ascending)
                ElseIf Me.SortColumnDirection = SortOrder.Descending Then
                    .Sort(.Columns(lastSortColumnIndex), System.ComponentModel.ListSortDirection.Descending)
                End If
            End With

            gridForm.Text = "Sachbearbeiter"
            gridForm.Width = 300
            ' Puts the form's top-left corner at the control's bottom-left corner in screen
            ' coordinates. ShowDialog then blocks until the form closes.
            gridForm.Location = PointToScreen(New Point(0, Height))
            gridForm.ShowDialog()
        End Sub

        Private Sub m_gridForm_AfterCommitSelection() Handles m_gridForm.AfterCommitSelection
            ' Copies column 0, the shorthand, not the name. actSelectedRowIndex must point at an
            ' existing row.
            Text = m_gridForm.XpGrid1.Rows(m_gridForm.actSelectedRowIndex).Cells(0).Value.ToString()
        End Sub

        Private Sub m_gridForm_BeforeCommitSelection(ByRef Cancel As Boolean) Handles m_gridForm.BeforeCommitSelection
            ' Every selection is accepted.
            Cancel = False
        End Sub

        ''' <summary>
        ''' Acts only while the pick list is hidden: it clears the error text and, when the control
        ''' is enabled, turns a lone "0" into empty text.
        ''' </summary>
        Private Sub UserControl_ExitFocus()

            initFrmGrid()

            If (Not m_gridForm.Visible) Then
                m_SachbearbeiterFehlerText = String.Empty

                If Me.Enabled AndAlso Me.Text = "0" Then Me.Text = ""
            End If
        End Sub

        ''' <summary>
        ''' Walks the text with the 1-based Mid$ and returns True at the first character outside "0"
        ''' to "9". So "12a" gives True, while "123" and empty text give False.
        ''' </summary>
        Private Function bEnthältBuchstaben(ByVal lsEingabe As String) As Boolean
            Dim lnIndex, lnChar As Integer

            For lnIndex = 1 To Len(lsEingabe)
                lnChar = Asc(Mid$(lsEingabe, lnIndex, 1))
                If lnChar < Asc("0") Or lnChar > Asc("9") Then
                    bEnthältBuchstaben = True
                    Exit Function
                End If
            Next
            bEnthältBuchstaben = False
        End Function


        ''' <summary>
        ''' Saves the flag and clears it, runs the exit-focus cleanup, shows the list modally, then
        ''' restores the saved flag.
        ''' </summary>
        Public Function AuswahlManuellStarten() As Boolean

            Dim savekeinGridbeiLostfocus = m_KeinGridbeiLostfocus : m_KeinGridbeiLostfocus = False
            UserControl_ExitFocus()

            DisplayAuswahlDialog(m_gridForm)

            m_KeinGridbeiLostfocus = savekeinGridbeiLostfocus
        End Function

        ''' <summary>
        ''' Matches column names without regard to case. Returns the first matching index, or -1
        ''' when no column has that name.
        ''' </summary>
        Private Function GetColumnIndex(ByRef grid As XPGrid, ByVal strColumnName As String) As Integer
            Dim xi As Integer

            For xi = 0 To grid.ColumnCount - 1
                If StrComp(grid.Columns(xi).Name, strColumnName, CompareMethod.Text) = 0 Then
                    Return xi
                End If
            Next

            Return -1

        End Function

        Private Sub tbEingabe_KeyDown(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        End Sub

        Private Sub tbEingabe_KeyPress(sender As Object, e As System.Windows.Forms.KeyPressEventArgs) Handles MyBase.KeyPress
        End Sub

        ''' <summary>
        ''' e is never cancelled, so focus still moves on. The list opens modally only for text that
        ''' matches no shorthand.
        ''' </summary>
        Private Sub tbEingabe_Validating(sender As Object, e As System.EventArgs) Handles MyBase.Validating
            If Not SachbearbeiterOK AndAlso Not m_KeinGridbeiLostfocus Then
                Call initFrmGrid()
                Call DisplayAuswahlDialog(m_gridForm)
            End If
        End Sub

        ''' <summary>
        ''' Shadows the base property so that disabling also drops the control from the tab order
        ''' and greys it, and enabling restores the default back colour.
        ''' </summary>
        Public Shadows Property Enabled As Boolean
            Get
                Return MyBase.Enabled
            End Get
            Set(value As Boolean)
                MyBase.Enabled = value
                TabStop = value

                If value Then
                    BackColor = Contracts.DefaultBackcolor
                Else
                    BackColor = System.Drawing.SystemColors.ControlLight
                End If
            End Set
        End Property

    End Class
End Namespace
