' Shows the case files found for a search term in a grid dialog and passes the row the user picks
' back through Auswahl. The constructor stores the term and the help settings. Load restores the
' view (with or without filed files) from the user registry, reads the matches into
' colGefundeneAkten and fills List1 from that collection. The two view menu items refill the grid
' from the same collection without reading again. A hidden column holds a numeric sort key per
' row, so clicking the file number header sorts by year, running number and sub-number rather than
' by text; bInit is shared by Load, RowEnter and the menu handlers to mute their reactions while
' the form changes its own state.
Option Strict On
Option Explicit On

Imports System.Windows.Forms
Imports Selvolio.Common.Extensions
Imports Selvolio.Controls
Imports galvolin.common.contracts
Imports galvolin.selvolio.routines
Imports galvolin.stm


Namespace ui
Public Class frmAktenZuNamen
#Region " Windows Form Designer generated code "

#End Region

    ''' <summary>
    ''' Holds the file number (column 1) of the row last entered after Load finished, and is cleared
    ''' again by Cancel.
    ''' </summary>
    Public ReadOnly Property Auswahl() As String
        Get
            Return msAkte
        End Get
    End Property

#Region " Constructors "

    ' 28.01.09 Sortierung nach Aktennummer (Jahr, Laufende Nummer) ermöglichen
    Private Const mksSortierungNachAkte As String = "SORTAKTE"
    Private Const mksSpalteAktennummer As String = "Aktennr"

    ''' <summary>
    ''' sAufrufInstanz replaces the empty caller name only when it is given; the shown code uses it
    ''' only for the trace output.
    ''' </summary>
    Public Sub New(ByVal sHilfeDatei As String, ByVal sHilfeIndex As String, ByVal sSuchBegriff As String, Optional ByVal sAufrufInstanz As String = Nothing)
        MyBase.New()

        InitializeComponent()

        If sAufrufInstanz IsNot Nothing Then
            sAufrufer = sAufrufInstanz
        End If

        oXPTrace = New common.xptrace.XPTrace("frmGridForm", common.contracts.XPtraceAssemblyDebug.xpmAKTSUCH)

        If oXPTrace.RADebugFlag(XPtraceSysDebug.xpmMonitor) Then
            oXPTrace.Monitor("New", sAufrufer)
        End If

        If sSuchBegriff IsNot Nothing Then
            ' A term that starts with "/" is rewritten before it is stored for the lookup in Load,
            ' e.g. "/123" becomes "*g123"; a Nothing term leaves sName empty.
            If sSuchBegriff.StartsWith("/") Then
                sSuchBegriff = "*g" & sSuchBegriff.Substring(1)
            End If
            sName = sSuchBegriff
        End If

        ' Binds F1 help for the whole form to the topic id sHilfeIndex in the help file
        ' sHilfeDatei.
        With RaHelpProvider1
            .HelpNamespace = sHilfeDatei
            .SetHelpNavigator(Me, HelpNavigator.TopicId)
            .SetHelpKeyword(Me, sHilfeIndex)
            .SetShowHelp(Me, True)
        End With
    End Sub
#End Region


#Region "Declares"
    Private sAufrufer As String = String.Empty
    Private oXPTrace As common.xptrace.XPTrace
    Private msAkte As String = String.Empty
    Private sName As String = String.Empty
    ''' <summary>
    ''' True while Load fills the grid and while a menu handler sets the other item. This keeps
    ''' RowEnter from recording rows as they are added, and stops the two CheckedChanged handlers
    ''' from setting each other in a loop.
    ''' </summary>
    Private bInit As Boolean = False
    ''' <summary>
    ''' Result of the last read. It is Nothing after a failed or thrown read, which leaves the grid
    ''' empty; a view change reuses it without reading again.
    ''' </summary>
    Private colGefundeneAkten As colNamSuche = Nothing
#End Region 

    Private Sub frmAktenZuNamen_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Dim registry As common.ramain.RAclsRegistry = New common.ramain.RAclsRegistry()
        ' Stores 1 for the view with filed files and 2 for the view without; AnsichtenModus treats
        ' any value other than 1 as without.
        Dim iAnsicht As Int32 = 2
        If MitAbgelegtenAktenToolStripMenuItem.Checked Then
            iAnsicht = 1
        End If
        registry.Company = "SELVOLIO"
        registry.ProductName = "SELVOLIO"
        registry.WriteUserInformationLong("Akten-OCX", "AbgelegteAkten", iAnsicht)
        colGefundeneAkten = Nothing
    End Sub

    Private Sub frmAktenZuNamen_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown

    End Sub

    Private Sub frmAktenZuNamen_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress
        ' Enter accepts the current row exactly like a double click; Handled stops any further
        ' handling of the key.
        If e.KeyChar = Chr(13) Then
            List1_DoubleClick(sender, EventArgs.Empty)
            e.Handled = True
        End If
    End Sub

    Private Sub frmGridform_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Set before AnsichtenModus so that checking a menu item there does not refill the grid
        ' before any data has been read, and kept set while the rows are added.
        bInit = True

        Me.Icon = Helper.GetActualIconWord(True)

        AnsichtenModus()

        ' 28.01.09 Sortierung nach Aktennummer (Jahr, Laufende Nummer) ermöglichen

        ' eine weitere Spalte bauen, um darin zunächst die Aktennummern anders (nämlich leichter sortierbar) abzulegen

        ' diese für den User unsichtbar machen
        Dim i As Int32 = List1.Columns.Add(mksSortierungNachAkte, " ")
        ' The key column stays 2 pixels wide and AdjustColumnWidth skips it when auto sizing, so
        ' the user effectively cannot see it.
        With List1.Columns(i)
            .AutoSizeMode = DataGridViewAutoSizeColumnMode.None
            .MinimumWidth = 2
            .Width = 2
        End With

        ' sowie die Aktennummer-Spalte eigenhändig (und nicht per vorprogrammierter Sortierung) sortieren
        List1.Columns(mksSpalteAktennummer).SortMode = DataGridViewColumnSortMode.Programmatic

        ' Reused as the column index for the RowEnter call at the end of Load.
        i = 0
        '31.01.14-HR-SD-312
        lesenamdateienNEU(sName)
        ' The read must come first, because AktualisiereListe only displays what the read put into
        ' colGefundeneAkten.
        AktualisiereListe()

        If List1.Rows.Count > 0 Then
            List1.Rows(0).Selected = True
        End If

        bInit = False

        ' With bInit cleared, this call records the file number of the first row in msAkte.
        ' RowEnter events raised during the fill were ignored, so without this call the first row
        ' could not be accepted without moving the selection first.
        Dim args As DataGridViewCellEventArgs = New DataGridViewCellEventArgs(i, 0)
        List1_RowEnter(sender, args)
    End Sub

#Region "Methods"

    Private Sub AnsichtenModus()
        Dim registry As common.ramain.RAclsRegistry = New common.ramain.RAclsRegistry()

        registry.Company = "SELVOLIO"
        registry.ProductName = "SELVOLIO"

        Dim i As Int32
        ' i stays 0 when nothing is stored, which selects the view without filed files.
        registry.QueryUserInformationLong("Akten-OCX", "AbgelegteAkten", i)
        If i = 1 Then
            MitAbgelegtenAktenToolStripMenuItem.Checked = True
        Else
            OhneAbgelegteAktenToolStripMenuItem.Checked = True
        End If
    End Sub

    ''' <summary>
    ''' A false return or an exception leaves colGefundeneAkten as Nothing. The cursor reset follows
    ''' the Try block, so it runs in both cases.
    ''' </summary>
    Private Sub lesenamdateienNEU(ByVal AktenNummer As String)
        Dim ret As Boolean = False

        Try
            Cursor = Cursors.WaitCursor

            If oXPTrace.RADebugFlag(XPtraceSysDebug.xpmMonitor) Then
                oXPTrace.Monitor("lesenamdateienNEU")
            End If

            Dim oDLL As stm.clsAktenroutinen = New stm.clsAktenroutinen

            ret = oDLL.AktenDLL_LeseNamDateien(AktenNummer, colGefundeneAkten, True)
            If Not ret Then
                colGefundeneAkten = Nothing
            End If

        Catch ex As System.Exception
            If oXPTrace.RADebugFlag(XPtraceSysDebug.xpmError) Then
                oXPTrace.Monitor("lesenamdateienNEU", ex.Message)
            End If
            modMain.GenerateError("lesenamdateienNEU")
            colGefundeneAkten = Nothing
        End Try

        Cursor = Cursors.Default

        If oXPTrace.RADebugFlag(XPtraceSysDebug.xpmTrace) Then
            oXPTrace.Monitor("lesenamdateienNEU", ret.ToString)
        End If
    End Sub

    ' 28.01.09 Sortierung nach Aktennummer (Jahr, Laufende Nummer) ermöglichen
    Private Sub AktualisiereListe()
        ' Clearing first means a refill after a view change replaces the rows instead of appending
        ' copies of them.
        Try
            Cursor = Cursors.WaitCursor
            ' ## 23.04.2014 Bugfix
            List1.Rows.Clear()
            ' ## 23.04.2014 Bugfix ende
            Dim s As String
            Dim i As Int32
            If colGefundeneAkten IsNot Nothing Then
                ' Only Load adds the key column, so rows get the extra key field only when that
                ' column exists; otherwise the line is added unchanged.
                Dim blnSortAkte As Boolean = List1.ColumnExists(mksSortierungNachAkte)
                Dim blnAbgelegt As Boolean

                Dim sysAbgelegteAkten As Boolean = MitAbgelegtenAktenToolStripMenuItem.Checked

                For i = 0 To colGefundeneAkten.Count - 1
                    blnAbgelegt = colGefundeneAkten.Item(i).bAbgelegt
                    ' Filed entries are skipped unless the with-filed view is checked; unfiled
                    ' entries always show.
                    If sysAbgelegteAkten Or Not blnAbgelegt Then
                        Dim oGrid As galvolin.ui.XPGrid = Me.List1
                        ' sZeile is tab-separated, with the file number in its second field. For a
                        ' second field of "87/08-1", the key "2008000087001" is appended as one
                        ' more tab field, which fills the key column, the last one added.
                        s = colGefundeneAkten.Item(i).sZeile

                        If blnSortAkte Then
                            ' 20.02.09 Bug 18649 Spalten der markierten Zeile funktionieren nicht
                            oGrid.AddItem(s & ControlChars.Tab & GetSortierungFuerAktennummer(Split(s, ControlChars.Tab)(1)))


                        Else

                            ' 20.02.09 Bug 18649 Spalten der markierten Zeile funktionieren nicht
                            oGrid.AddItem(s)
                        End If
                        ' The row just added is the last row, so its cells are colored red to mark
                        ' the file as filed.
                        If (blnAbgelegt) Then
                            ' 20.02.09 Bug 18656 Abgelegte Akten in roter Schrift darstellen
                            For Each Cell As DataGridViewCell In oGrid.Rows(oGrid.RowCount - 1).Cells
                                Cell.Style.ForeColor = Color.Red
                            Next
                        End If
                        oGrid = Nothing
                    End If
                Next
            End If

            ' Runs even when nothing was read, so the column widths are reset after every refill.
            AdjustColumnWidth()

        Catch ex As System.Exception
            If oXPTrace.RADebugFlag(XPtraceSysDebug.xpmError) Then
                oXPTrace.Monitor("AktualisiereListe", ex.Message)
            End If
            modMain.GenerateError("AktualisiereListe")
        End Try

        Cursor = Cursors.Default
    End Sub

    ' 28.01.09 Sortierung nach Aktennummer (Jahr, Laufende Nummer) ermöglichen
    ' Sortierschlüssel der Aktennummer 87/08-1: Jahr, laufende Nummer, Unternummer
    Private Function GetSortierungFuerAktennummer(ByVal sAktennummer As String) As String
        ' Builds a 13-digit key: a four-digit year, a six-digit running number and a three-digit
        ' sub-number, so a plain text sort orders by year first. For "87/08-1": running number 87
        ' gives "000087", sub-number 1 gives "001", year 08 becomes 2008, and the result is
        ' "2008000087001". Without "-", as in "12/95", the sub-number is 0 and the year is 1995,
        ' giving "1995000012000".
        Dim nummer As Integer
        Dim IndexSchraeg As Integer = sAktennummer.IndexOf("/")
        ' No slash, or a slash in the first position, yields 13 zeros, which sorts before every
        ' parsed key because those start with 19 or 20.
        If IndexSchraeg > 0 Then
            nummer = GetValueAsInteger(sAktennummer.Substring(0, IndexSchraeg))
            GetSortierungFuerAktennummer = Format(nummer, "000000") ' laufende Nummer auf gleiche Breite

            sAktennummer = sAktennummer.Substring(IndexSchraeg + 1)

            If sAktennummer.Contains("-") Then
                Dim IndexMinus As Integer = sAktennummer.IndexOf("-")
                ' The part after "-" is the sub-number; cutting it off leaves only the year in
                ' sAktennummer.
                nummer = GetValueAsInteger(sAktennummer.Substring(IndexMinus + 1))
                sAktennummer = sAktennummer.Substring(0, IndexMinus)
            Else
                nummer = 0
            End If

            GetSortierungFuerAktennummer &= Format(nummer, "000") ' Nummer auf gleiche Breite

            nummer = GetValueAsInteger(sAktennummer)
            ' Two-digit years above 69 map to 19xx and the rest to 20xx, e.g. 95 becomes 1995 and
            ' 08 becomes 2008.
            If nummer > 69 Then
                nummer += 1900 ' Jahr um 1900 erweitern
            Else
                nummer += 2000 ' Jahr um 2000 erweitern
            End If
            ' The year is prepended last so that it leads the key, ahead of the running number and
            ' sub-number built above.
            GetSortierungFuerAktennummer = Format(nummer, "0000") & GetSortierungFuerAktennummer

        Else
            GetSortierungFuerAktennummer = StrDup(13, "0")
        End If
    End Function

    ''' <summary>
    ''' Val reads the leading digits and ignores the rest, e.g. "08" gives 8 and "1a" gives 1. If
    ''' CInt overflows, the exception is logged and the function returns 0, its default result.
    ''' </summary>
    Private Function GetValueAsInteger(ByVal sValue As String) As Int32
        Try
            GetValueAsInteger = CInt(Val(sValue))
        Catch ex As Exception
            If oXPTrace.RADebugFlag(XPtraceSysDebug.xpmError) Then
                oXPTrace.Monitor("frmAktenZuNamen", "GetValueAsInteger", ex.Message)
            End If
        End Try
    End Function

    ''' <summary>
    ''' Every visible column sizes to its content, and the long description column then takes the
    ''' remaining width.
    ''' </summary>
    Private Sub AdjustColumnWidth()
        For Each Column As DataGridViewColumn In List1.Columns
            If Column.Name <> mksSortierungNachAkte Then
                Column.AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
            End If
        Next

        ' Bug 34992 Spalte Aktenlangbezeichnung in der Auswahlliste (Namen, Akten etc.) zu breit und überlappt
        Aktenlangbezeichnung.AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
    End Sub

    ''' <summary>
    ''' Entering any cell selects its whole row; header cells have a negative row index and are
    ''' skipped.
    ''' </summary>
    Private Sub List1_CellEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles List1.CellEnter
        If e.RowIndex >= 0 Then
            List1.Rows(e.RowIndex).Selected = True
        End If
    End Sub

    ''' <summary>
    ''' Accepts msAkte as it stands; the OK button and the Enter key both route here.
    ''' </summary>
    Private Sub List1_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles List1.DoubleClick
        DialogResult = DialogResult.OK
        Me.Close()
    End Sub

    Private Sub List1_RowEnter(sender As Object, e As DataGridViewCellEventArgs) Handles List1.RowEnter
        If Not bInit Then
            ' 28.01.09 Sortierung nach Aktennummer (Jahr, Laufende Nummer) ermöglichen
            msAkte = CStr(List1.Rows(e.RowIndex).Cells(1).Value)
        End If
    End Sub

    ''' <summary>
    ''' Clearing msAkte means a caller reading Auswahl after Cancel gets an empty string.
    ''' </summary>
    Private Sub XpsAbschluss1_ButtonAbbruchClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles XpsAbschluss1.ButtonAbbruchClick
        msAkte = String.Empty
        DialogResult = DialogResult.Cancel
        Me.Close()


    End Sub

    Private Sub XpsAbschluss1_ButtonOKClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles XpsAbschluss1.ButtonOKClick
        Call List1_DoubleClick(sender, e)
    End Sub

    Private Sub frmAktenZuNamen_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Shown
        Me.BringToFront()
        Me.Activate()
        Me.Focus()
    End Sub

    ''' <summary>
    ''' Checking one view item unchecks the other. Setting bInit around that change keeps the other
    ''' item's handler from reacting, so each user click refills the grid once.
    ''' </summary>
    Private Sub OhneAbgelegteAktenToolStripMenuItem_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles OhneAbgelegteAktenToolStripMenuItem.CheckedChanged
        If Not bInit Then
            bInit = True
            MitAbgelegtenAktenToolStripMenuItem.Checked = Not OhneAbgelegteAktenToolStripMenuItem.Checked
            bInit = False

            AktualisiereListe()
        End If
    End Sub

    Private Sub MitAbgelegtenAktenToolStripMenuItem_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MitAbgelegtenAktenToolStripMenuItem.CheckedChanged
        If Not bInit Then
            bInit = True
            OhneAbgelegteAktenToolStripMenuItem.Checked = Not MitAbgelegtenAktenToolStripMenuItem.Checked
            bInit = False

            AktualisiereListe()
        End If
    End Sub

    ''' <summary>
    ''' Acts only when Helper reports that the main menu was started; it then passes Ctrl+Alt+F1
    ''' with the key value "32word" to RA_Keys.
    ''' </summary>
    Private Sub XpToolBar1_ButtonInfoClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles XpToolBar1.ButtonInfoClick
        If Helper.HauptmenueGestartet() Then
            Dim cls As New galvolin.common.ramain.RAclsRAKeys
            Dim sKeyWert As String = "32word"
            cls.RA_Keys(False, New System.Windows.Forms.KeyEventArgs(Keys.Control Or Keys.Alt Or Keys.F1), sKeyWert)
        End If
    End Sub

    ''' <summary>
    ''' The file number column is sorted programmatically, so the grid leaves clicks on its header
    ''' to this handler, which sorts by the hidden key column with a toggled direction. Clicks on
    ''' other headers are left to the grid, and the glyph on the file number header is cleared.
    ''' </summary>
    Private Sub List1_ColumnHeaderMouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellMouseEventArgs) Handles List1.ColumnHeaderMouseClick
        Dim NewSortOrder As SortOrder = SortOrder.Ascending
        Try
            If List1.ColumnExists(mksSortierungNachAkte) Then
                ' 29.01.09 Sortierung nach Aktennummer (Jahr, Laufende Nummer) ermöglichen
                If e.ColumnIndex = List1.Columns(mksSpalteAktennummer).Index Then
                    ' nach Aktenummer sortieren

                    ' sortieren nach der speziellen Sortierspalte
                    Dim sortDirection As System.ComponentModel.ListSortDirection
                    If oXPTrace.RADebugFlag() Then oXPTrace.Monitor("List1_ColHeadMouseClk", "sortier nach Akte")

                    ' welche Sortierung
                    Dim SortCol As DataGridViewColumn = List1.SortedColumn
                    ' Only a current ascending sort on the key column turns into descending; any
                    ' other state, including a sort by another column, starts ascending.
                    If SortCol IsNot Nothing AndAlso SortCol.Index = List1.Columns(mksSortierungNachAkte).Index Then

                        ' nach welcher Spalte?
                        If oXPTrace.RADebugFlag() Then oXPTrace.Monitor("List1_ColHeadMouseClk", "ist nach Akte sortiert")
                        If List1.SortOrder = SortOrder.Ascending Then
                            ' toggeln
                            If oXPTrace.RADebugFlag() Then oXPTrace.Monitor("List1_ColHeadMouseClk", "ist aufsteigend")
                            NewSortOrder = SortOrder.Descending
                        Else
                            If oXPTrace.RADebugFlag() Then oXPTrace.Monitor("List1_ColHeadMouseClk", "ist absteigend")
                        End If
                    End If

                    If NewSortOrder = SortOrder.Ascending Then
                        sortDirection = System.ComponentModel.ListSortDirection.Ascending
                    Else
                        sortDirection = System.ComponentModel.ListSortDirection.Descending
                    End If

                    If oXPTrace.RADebugFlag() Then oXPTrace.Monitor("List1_ColHeadMouseClk", "sortier neu " & sortDirection.ToString)
                    ' Sorting the hidden key instead of the displayed text puts "87/08" before
                    ' "100/08", and a 2008 file after a 1995 file.
                    List1.Sort(List1.Columns(mksSortierungNachAkte), sortDirection)

                Else
                    If oXPTrace.RADebugFlag() Then oXPTrace.Monitor("List1_ColHeadMouseClk", "sortier automatisch")
                    NewSortOrder = SortOrder.None
                End If

                ' Sortierrichtungs-Icon in den Spalten setzen
                List1.Columns(mksSpalteAktennummer).HeaderCell.SortGlyphDirection = NewSortOrder
            End If

            ' 28.01.09 Ende

        Catch ex As Exception
            ' Sorting errors are only traced; the user gets no message and the grid keeps its
            ' previous order.
            If oXPTrace.RADebugFlag(XPtraceSysDebug.xpmError) Then
                oXPTrace.Monitor("List1_ColHeadMouseClk", "Sortieren", ex.Message)
            End If
        End Try
    End Sub

#End Region

End Class
End Namespace
