' Provides a dialog that edits the stored file-sync filter for one job number and shows that job's
' target path. The job constructor first runs the default constructor, which fills the year
' combos, and then loads every stored filter through clsSyncAkten. The Load event then fills the
' clerk and department lists and restores this job's saved filter into the controls, so
' m_LstFilter must already be loaded by then. On OK the controls are turned into a new
' clsSyncFilter, which replaces any entry with the same job number, and the whole list is written
' back. The csyncAkten event handlers show sync progress on the footer's progress bar.
Imports galvolin.ui

Public Class frmSyncAkten

    ''' <summary>
    ''' All stored filters, not only this job's; OK edits this list in place and writes all of it
    ''' back.
    ''' </summary>
    Private m_LstFilter As List(Of clsSyncFilter)
    ''' <summary>
    ''' Filters store the job number as text, so every lookup compares against m_Jobnummer.ToString.
    ''' </summary>
    Private m_Jobnummer As Integer
    Private m_zielpfad As String

    Private WithEvents csyncAkten As clsSyncAkten

    Public Sub New(Jobnummer As Integer, zielpfad As String)
        ' Runs InitializeComponent and fills the year combos before the labels are set.
        Me.New()
        m_Jobnummer = Jobnummer
        m_zielpfad = zielpfad

        lblZielpfad.Text = m_zielpfad
        lblJobnummer.Text = m_Jobnummer.ToString
        ' Only this constructor sets the list that Load and OK search by job number.
        m_LstFilter = clsSyncAkten.LeseSyncAktenfilter()
    End Sub

    Public Sub New()
        InitializeComponent()
        Dim iVonJg As Integer
        Dim iBisJg As Integer
        Dim lAkten As New clsAktenroutinen
        lAkten.AktenDLL_AktenJahrgängeErmitteln(iVonJg, iBisJg)

        ' Both combos get every year from iVonJg to iBisJg inclusive; for example, a range of 5 to
        ' 7 adds three entries to each.
        For jg As Integer = iVonJg To iBisJg
            cmbVonJahrgang.Items.Add(jg.ToString)
            cmbBisJahrgang.Items.Add(jg.ToString)
        Next
        ' Only the upper combo gets this open-ended entry, and it comes last.
        cmbBisJahrgang.Items.Add("Aktuelles Jahr")

        cmbVonJahrgang.SelectedIndex = 0
        ' The default covers the widest range, from the first year through "Aktuelles Jahr".
        cmbBisJahrgang.SelectedIndex = cmbBisJahrgang.Items.Count - 1
    End Sub


    Private Sub XpsAbschluss1_ButtonAbbruchClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles XpsAbschluss1.ButtonAbbruchClick
        ' DialogResult is set before Dispose so the caller sees Cancel.
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Dispose()
    End Sub

    Private Sub XpsAbschluss1_ButtonOKClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles XpsAbschluss1.ButtonOKClick
        If txtName.Text.Length = 0 Then
            MsgBox("Bitte Jobname eingeben", MsgBoxStyle.Information)
            txtName.Focus()
            Exit Sub
        End If

        ' Blocks a second OK click while the filter list is being rewritten.
        XpsAbschluss1.ButtonOKEnabled = False

        Me.DialogResult = Windows.Forms.DialogResult.OK
        Dim lSyncFilter As New clsSyncFilter
        With lSyncFilter
            '#####################################################################################
            'für Sachbearbeiter
            If cmbSB.Items.Count > 0 Then
                ' Item 0 is the "Alle" entry that Load inserts; when it is checked, the list stays
                ' empty, and Load reads an empty list back as "all".
                If cmbSB.Items(0).Checked = False Then
                    'nicht Alle
                    For Each l As XPComfoItem In cmbSB.GetCheckedItems
                        ' Keeps the code column before the first tab; an item "A7" & Tab & "text"
                        ' stores "A7". Every item that Load builds contains a tab.
                        .lstSachbearbeiter.Add(l.Text.Substring(0, l.Text.IndexOf(ControlChars.Tab)))
                    Next
                End If
            End If
            '#####################################################################################
            'für Referat
            If cmbReferate.Items.Count > 0 Then
                If cmbReferate.Items(0).Checked = False Then
                    'nicht Alle
                    For Each l As XPComfoItem In cmbReferate.GetCheckedItems
                        .lstReferate.Add(l.Text.Substring(0, l.Text.IndexOf(ControlChars.Tab)))
                    Next
                End If
            End If
            .Jobname = txtName.Text
            .vonJahrgang = cmbVonJahrgang.Text
            ' The combo text is stored as it is, so this can be "Aktuelles Jahr" as well as a
            ' year.
            .bisJahrgang = cmbBisJahrgang.Text
            .bMitAbgelegtenAkten = chkMitAbgelegt.Checked
            .bMitNotarakten = chkMitNotarakten.Checked
            .Jobnummer = m_Jobnummer.ToString


            'Mandantenadressauswahl
            If cboAdressen.Items.Count > 0 Then
                For Each it In cboAdressen.Items
                    ' Items are the pairs added by cmdUebernahme_Click, and the key is the address
                    ' number.
                    Dim lItm As KeyValuePair(Of Integer, String) = CType(it, KeyValuePair(Of Integer, String))
                    .lstMandantenAdresse.Add(lItm.Key)
                Next
            Else
                If AdrNr.IsOk AndAlso AdrNr.AdressNummer > 0 Then
                    .lstMandantenAdresse.Add(AdrNr.AdressNummer)
                End If
            End If

        End With
        '#####################################################################################
        'vorhandene löschen und neu schreiben
        If m_LstFilter.FindAll(Function(c As clsSyncFilter) c.Jobnummer = m_Jobnummer.ToString).Count > 0 Then
            m_LstFilter.RemoveAll(Function(c As clsSyncFilter) c.Jobnummer = m_Jobnummer.ToString)
        End If
        m_LstFilter.Add(lSyncFilter)
        clsSyncAkten.SchreibeSyncAktenfilter(m_LstFilter)
        Me.Dispose()

    End Sub

    Private Sub cboSB_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbSB.SelectedIndexChanged, cmbReferate.SelectedIndexChanged
        ' Shared by both multi-select combos, whose item 0 is always "Alle".
        With CType(sender, XPComfo)
            ' Toggling "Alle" copies its checked state to every other item.
            If .SelectedIndex = 0 Then
                For Each itm As XPComfoItem In .Items
                    If itm IsNot .Items(0) Then
                        itm.Checked = .Items(0).Checked
                    End If
                Next
            Else
                Dim i As Integer = 0
                For Each itm As XPComfoItem In .Items
                    If itm IsNot .Items(0) AndAlso itm.Checked Then
                        i += 1
                    End If
                Next
                ' Otherwise "Alle" is checked only when all other items are; with 4 items and 3
                ' others checked, i = 3 = 4 - 1, so it becomes checked.
                .Items(0).Checked = (i = .Items.Count - 1)
            End If
        End With
    End Sub

    Private Sub frmSyncAkten_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        txtName.Focus()
    End Sub

    Private Sub frmSyncAkten_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        ' Enter without Alt or Ctrl moves focus to the next control, as Tab does.
        If Not e.Alt And Not e.Control And e.KeyCode = System.Windows.Forms.Keys.Enter Then
            SendKeys.Send("{Tab}")
        End If

    End Sub

    Private Sub frmSyncAkten_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'für Sachbearbeiter
        With cmbSB
            .MultiSelect = True
            ' Inserted at index 0 so the "Alle" logic and the OK handler find it there.
            .Items.Insert(0, New XPComfoItem("Alle" & ControlChars.Tab & "Aktensachbearbeiter"))
            Dim lSBs As New Sachbearbeiter.colSachbearbeiter
            For Each sb As Sachbearbeiter.clsSachbearbeiter In lSBs
                .Items.Add(New XPComfoItem(sb.AktenSachbearbeiter & ControlChars.Tab & sb.Beschreibung))
                ' The clerk code is also kept in ItemData, besides being the text before the tab.
                CType(.Items(.Items.Count - 1), XPComfoItem).ItemData = sb.AktenSachbearbeiter
            Next
            .SelectedIndex = 0
        End With

        'für Referate
        With cmbReferate
            .MultiSelect = True
            .Items.Insert(0, New XPComfoItem("Alle" & ControlChars.Tab & "Referate"))
            Dim lReferate As New colReferate
            For Each l In lReferate
                ' Departments with an empty description are not offered.
                If l.Kontobezeichnung.Length > 0 Then
                    .Items.Add(New XPComfoItem(l.Referat & ControlChars.Tab & l.Kontobezeichnung))
                    CType(.Items(.Items.Count - 1), XPComfoItem).ItemData = l.Referat
                End If
            Next
            .SelectedIndex = 0
        End With

        ' Only the first saved filter for this job is used to restore the controls.
        Dim lList = m_LstFilter.FindAll(Function(c As clsSyncFilter) c.Jobnummer = m_Jobnummer.ToString)
        If lList.Count > 0 Then
            With lList(0)
                txtName.Text = .Jobname
                chkMitAbgelegt.Checked = .bMitAbgelegtenAkten
                chkMitNotarakten.Checked = .bMitNotarakten

                ' FindString gives -1 for a year not in the list, which leaves the combo with no
                ' selection.
                cmbVonJahrgang.SelectedIndex = cmbVonJahrgang.FindString(.vonJahrgang.ToString)
                cmbBisJahrgang.SelectedIndex = cmbBisJahrgang.FindString(.bisJahrgang.ToString)

                If .lstMandantenAdresse.Count > 0 Then
                    For index As Integer = 0 To .lstMandantenAdresse.Count - 1
                        ' Each saved address is put into AdrNr and added through the same handler
                        ' as a manual pick. The guard in that handler skips any number that AdrNr
                        ' does not accept.
                        AdrNr.AdressNummer = .lstMandantenAdresse(index)
                        cmdUebernahme_Click(New Object, New System.EventArgs)
                    Next
                End If

                ' An empty saved list means "all", matching how OK saves the "Alle" state.
                If .lstReferate.Count = 0 Then
                    cmbReferate.Text = "Alle"
                    cmbReferate.Items(0).Checked = True
                Else
                    For index As Integer = 0 To .lstReferate.Count - 1
                        ' Searches column 0, the code before the tab, for the saved code; codes
                        ' that are not found are ignored.
                        Dim p As Integer = cmbReferate.FindStringCol(0, .lstReferate(index), 0)
                        If p > -1 Then
                            cmbReferate.SelectedIndex = p
                            cmbReferate.Items(p).Checked = True
                        End If

                    Next
                End If

                If .lstSachbearbeiter.Count = 0 Then
                    cmbSB.Text = "Alle"
                    cmbSB.Items(0).Checked = True
                Else
                    For index As Integer = 0 To .lstSachbearbeiter.Count - 1
                        Dim p As Integer = cmbSB.FindStringCol(0, .lstSachbearbeiter(index), 0)
                        If p > -1 Then
                            cmbSB.SelectedIndex = p
                            cmbSB.Items(p).Checked = True
                        End If

                    Next
                End If

            End With
        End If

    End Sub

    Private Sub cmdEntfernen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdEntfernen.Click
        With cboAdressen
            If .SelectedIndex > -1 Then
                ' Removes the selected address and then selects the last remaining one; the remove
                ' button is disabled once the list is empty.
                .Items.RemoveAt(.SelectedIndex)

                If .Items.Count > 0 Then
                    .SelectedIndex = .Items.Count - 1
                Else
                    cmdEntfernen.Enabled = False
                End If
            End If
        End With

    End Sub

    Private Sub AdrNr_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles AdrNr.Validating
        ' The take-over button is enabled and focused only when AdrNr reports a valid entry.
        If AdrNr.IsOk Then
            cmdUebernahme.Enabled = True
            cmdUebernahme.Focus()
        End If
    End Sub

    Private Sub cmdUebernahme_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdUebernahme.Click
        ' Addresses that are not valid or not positive are never added, whether picked by hand or
        ' restored by Load.
        If Not AdrNr.IsOk OrElse AdrNr.AdressNummer <= 0 Then Return


        cmdUebernahme.Enabled = False
        With cboAdressen
            .DisplayMember = "Value"
            ' The key carries the address number used by OK; the Value shows the number and name
            ' through DisplayMember.
            .Items.Add(New KeyValuePair(Of Integer, String)(AdrNr.AdressNummer, AdrNr.Adr.Nr & " " & AdrNr.Adr.Nach_Vorname))
            If .Items.Count > 0 Then .SelectedIndex = .Items.Count - 1
            cmdEntfernen.Enabled = .Items.Count > 0

            .Visible = True
            cmdEntfernen.Visible = True
        End With
        ' Clears AdrNr so the next address can be entered straight away.
        AdrNr.AdressNummer = 0
        AdrNr.Focus()
    End Sub

    Private Sub XpButton1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles XpButton1.Click
        Dim fbd As New FolderBrowserDialog
        fbd.RootFolder = Environment.SpecialFolder.Desktop
        ' The picker opens at the path currently shown; a new choice updates only the label.
        fbd.SelectedPath = lblZielpfad.Text


        fbd.Description = "Wählen Sie bitte einen Ordner aus:"

        If fbd.ShowDialog = Windows.Forms.DialogResult.OK Then
            lblZielpfad.Text = fbd.SelectedPath
        End If

    End Sub

    Private Sub csyncAkten_beendeprogress() Handles csyncAkten.beendeprogress
        ' Hides both the bar and the year status text once syncing ends.
        XpsAbschluss1.ProgBar.Visible = False
        XpsAbschluss1.StatusTextVisible = False
    End Sub

    Private Sub csyncAkten_progress(ByVal AnzahlSyncAkten As Integer) Handles csyncAkten.progress
        ' The count must lie within the range set in csyncAkten_starteprogressJahrgang.
        XpsAbschluss1.ProgBar.Value = AnzahlSyncAkten
    End Sub

    Private Sub csyncAkten_starteprogress() Handles csyncAkten.starteprogress
        XpsAbschluss1.ProgBar.Visible = True
    End Sub

    ''' <summary>
    ''' Each year restarts the bar at 1, with the year's file count as the maximum, and shows the
    ''' year as status text.
    ''' </summary>
    Private Sub csyncAkten_starteprogressJahrgang(ByVal Jahrgang As String, ByVal MaxAnzahlAkten As Integer) Handles csyncAkten.starteprogressJahrgang
        XpsAbschluss1.StatusTextVisible = True
        XpsAbschluss1.StatusText = Jahrgang
        XpsAbschluss1.ProgBar.Maximum = MaxAnzahlAkten
        XpsAbschluss1.ProgBar.Minimum = 1
        XpsAbschluss1.ProgBar.Value = 1
    End Sub
End Class
