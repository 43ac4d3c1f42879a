' Lets the user pick one or more documents and the metadata needed to store them against a case
' file, then saves them through an ELO object. A caller can assign ELOData before the form loads,
' because OnLoad runs LoadData, which copies any preset values into the controls and locks the
' fields that already have a value. Entering a valid file number runs Aktendaten_einlesen, which
' fills the read-only case details and enables OK. OK runs Speichern_ELO, which validates the
' input, writes the controls back into ELOData and calls Save, and the dialog closes with OK only
' when Save returns a positive value.
Imports galvolin.common.ramain
Imports galvolin.common.tools
Imports galvolin.common.contracts
Imports galvolin.ui
Imports galvolin.bu.dms.Data

Public Class ELOSaveDialog : Inherits XPForm

    ''' <summary>
    ''' Created empty in the constructor, so LoadData can read its members even when the caller
    ''' never assigns ELOData.
    ''' </summary>
    Private _ELOData As ELO
    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call.
        _ELOData = New ELO

    End Sub

    Protected Overrides Sub OnLoad(e As EventArgs)
        MyBase.OnLoad(e)
        ' OK stays disabled until a case file has been read in by Aktendaten_einlesen.
        XpsAbschluss1.ButtonOKEnabled = False

        XPTextBox1.Text = RARuntime.Instance.RAPlatz.sPoolPath 'Poolname
        With RA_Aktenkennzeichen1 'Selektionsliste Aktenkennzeichen
            ' The first entry of the list is replaced by a blank code and a tab followed by
            ' "Ohne".
            If .Items.Count >= 1 Then .Items(0) = " " + vbTab + "Ohne"
            .MultiSelect = True
            .Ziffernwahl = False
        End With
        LoadData()
    End Sub

    Private Sub LoadData()
        ' A preset file number is loaded right away and the number field is locked. A preset
        ' object with an empty number leaves the field editable, and a Nothing Aktennummer leaves
        ' it as it is.
        If Not ELOData.Aktennummer Is Nothing Then
            If Not String.IsNullOrEmpty(ELOData.Aktennummer.Akte) Then
                AktNr.Aktennummer = ELOData.Aktennummer.Akte
                Aktendaten_einlesen(AktNr.Aktennummer)
                AktNr.Enabled = False
            Else
                AktNr.Enabled = True
            End If
        End If

        With cmbBemerkung
            .Enabled = True
            lblBemerkung.Enabled = True
            .BackColor = SystemColors.Window
            If String.IsNullOrEmpty(ELOData.Bemerkung) Then
                ' With no preset remark, the default text carries the current date and time, for
                ' example "Eingefügt am " followed by the local date and time.
                .Text = "Eingefügt am " & Now()
            Else
                ' A remark not yet in the list is added and shown; an exact match found at index i
                ' >= 0 changes nothing here.
                Dim i As Integer = .FindStringExact(ELOData.Bemerkung)
                If i < 0 Then
                    .Add(ELOData.Bemerkung)
                    .Text = ELOData.Bemerkung
                End If
            End If
        End With
        ' The sender/recipient and dictation fields below follow the same rule: a preset value is
        ' shown read-only with the Control colour, and an empty one stays editable.
        With txtAbsEmpf
            If String.IsNullOrEmpty(ELOData.AbsenderEmpfaenger) Then
                .Enabled = True
                .BackColor = SystemColors.Window
            Else
                .Enabled = False
                .BackColor = SystemColors.Control
            End If
            .Text = ELOData.AbsenderEmpfaenger
        End With

        InitializeCombo(cmbRubrik, ELOData.Rubrik)
        InitializeCombo(cmbSchlagwort, ELOData.Schlagwort)

        With txtDiktat
            If String.IsNullOrEmpty(ELOData.Diktatzeichen) Then
                .Enabled = True
                .BackColor = SystemColors.Window
            Else
                .Enabled = False
                .BackColor = SystemColors.Control
            End If
            .Text = ELOData.Diktatzeichen
        End With
        ' Date is a value type, so comparing with Nothing tests against its default value; an
        ' unset date falls back to today without a time part.
        If ELOData.Date <> Nothing Then
            Datum1.Value = ELOData.Date
        Else
            Datum1.Value = Date.Now.Date
        End If

        ' The single-line If runs both statements after Else, so with no preset files both the
        ' text and the Tag are cleared.
        If Not ELOData.Files Is Nothing Then SetFiles(ELOData.Files) Else txtDatei.Text = Nothing : txtDatei.Tag = Nothing

        'Aktenkennzeichen
        RA_Aktenkennzeichen1.BackColor = Color.FromKnownColor(KnownColor.Control)

        'WebAkte
        With chkWebAkte
            ' The web-file option is shown only when the setting is on. A preset SaveToWebAkte of
            ' True is shown checked and cannot be unchecked.
            If Main.Settings.WebAkte = True Then
                frameWebAkte.Visible = True
                If ELOData.SaveToWebAkte = True Then
                    .Checked = True : .Enabled = False
                Else
                    .Checked = False : .Enabled = True
                End If
            Else
                frameWebAkte.Visible = False
            End If
        End With

    End Sub

    Public Property ELOData As ELO
        Get
            Return _ELOData
        End Get
        Set(value As ELO)
            _ELOData = value
        End Set
    End Property
    Private Sub AktNr_auswahlerfolgt() Handles AktNr.AuswahlErfolgt
        With AktNr
            ' AktenNrOk 1 means a usable number, so the case is read in, and 2 leaves the entry
            ' untouched. Any other value shows the error text, clears the number and returns focus
            ' to the field.
            Select Case .AktenNrOk
                Case 1
                    Aktendaten_einlesen(.Aktennummer)
                Case 2
                    Exit Sub
                Case Else
                    RARuntime.Instance.RAMsgBoxEx(.AktenFehlerText, MsgBoxStyle.Information, "Aktennummerneingabe")
                    .Aktennummer = String.Empty
                    If .CanFocus And Not .Focused Then .Focus()
            End Select
        End With
    End Sub

    Private Sub AktNr_Change() Handles AktNr.TextChanged
        ' Any edit of the number clears the details shown for the previous case and disables OK
        ' until a number is accepted again.
        Leersetzen()
        XpsAbschluss1.ButtonOKEnabled = False
    End Sub

    Private Sub AktNr_LostFocus() Handles AktNr.Leave
        ' Leaving an empty field does nothing, so the user can move on without being shown an
        ' error message.
        If String.IsNullOrEmpty(AktNr.Aktennummer) Then
            Exit Sub
        End If
        AktNr_auswahlerfolgt()
    End Sub

    Private Sub cmdSuche_Click() Handles cmdSuche.Click
        Try
            With Dateiauswahl
                .Title = "Zu übernehmendes Dokument auswählen"
                .InitialDirectory = RARuntime.Instance.RAPlatz.sDatPath
                .FilterIndex = 0
                .FileName = Nothing : .Multiselect = True
                ' Picking files is handled in Dateiauswahl_FileOk, which fires only when the user
                ' confirms the selection.
                .ShowDialog()
            End With
        Catch ex As Exception
            ErrorMessageWithMessagebox(ex)
        End Try
    End Sub

    Private _raKeys As New RAclsRAKeys()
    Protected Overrides Sub OnKeyDown(e As System.Windows.Forms.KeyEventArgs)
        ' RA_Keys maps the key to 1 for OK and 2 for Cancel; Button(1) and Button(0) of the
        ' closing bar are given focus before their handlers run.
        Select Case _raKeys.RA_Keys(True, e)
            Case 1
                Dim btn As XPButton = XpsAbschluss1.Button(1)
                If Not btn.Focus And btn.CanFocus Then btn.Focus()
                XPSAbschluss1_ButtonOKClick()
            Case 2
                Dim btn As XPButton = XpsAbschluss1.Button(0)
                If Not btn.Focus And btn.CanFocus Then btn.Focus()
                XPSAbschluss1_ButtonAbbruchClick()
        End Select
        ' Alt and Ctrl pressed together are marked handled before the base class sees the key.
        If e.Alt And e.Control Then
            e.Handled = True
        End If

        MyBase.OnKeyDown(e)
    End Sub
    Private Sub txtAbsEmpf_GotFocus()
        With txtAbsEmpf
            .SelectedText = .Text
        End With
    End Sub
    Private Sub txtDiktat_GotFocus()
        With txtDiktat
            .SelectedText = .Text
        End With
    End Sub

    Private Sub XPSAbschluss1_ButtonAbbruchClick() Handles XpsAbschluss1.ButtonAbbruchClick
        DialogResult = DialogResult.Cancel : Close()
    End Sub
    Private Sub XPSAbschluss1_ButtonOKClick() Handles XpsAbschluss1.ButtonOKClick
        Try
            ' Close runs only when the save succeeded. On failure the dialog stays open with the
            ' user's input intact.
            If Speichern_ELO() Then DialogResult = DialogResult.OK : Close()
        Catch ex As Exception
            ErrorMessage(ex, True)
            If Not txtDatei.Focused And txtDatei.CanFocus Then txtDatei.Focus()
        End Try
    End Sub
    Private Sub Leersetzen()
        XPTextBox2.Text = Nothing : XPTextBox3.Text = Nothing : XPTextBox4.Text = Nothing
        XPTextBox5.Text = Nothing : XPTextBox6.Text = Nothing : XPTextBox8.Text = Nothing
        XPTextBox9.Text = Nothing : betragGegenstandswert.Value = 0.0R : AktenbeteiligteNeu.ClearTree()
    End Sub
    Private Sub Aktendaten_einlesen(sAktenNummer As String)
        ' All case details are read from a new Aktennummer built from the entered number.
        Dim aNR As New Aktennummer(sAktenNummer)

        XPTextBox3.Text = Nothing : XpsAbschluss1.ButtonOKEnabled = True
        XPTextBox4.Text = aNR.AktenKurzInfo

        With aNR
            ' Case types not listed leave XPTextBox2 empty, since Leersetzen cleared it when the
            ' number changed.
            Select Case .AktenTyp
                Case stm.AktenTyp.pRAAkte : XPTextBox2.Text = "Rechtsanwaltsakte"
                Case stm.AktenTyp.pNotariatsakte : XPTextBox2.Text = "Notarakte"
                Case stm.AktenTyp.pInsolvenz : XPTextBox2.Text = "Insolvenzakte"
                Case stm.AktenTyp.pSchlichtung : XPTextBox2.Text = "Schlichtungsakte"
            End Select
            XPTextBox3.Text = .AktenBezeichnungKurz : XPTextBox4.Text = .AktenBezeichnungLang
            ' The Referat number is padded to two digits, so 5 is shown as "05".
            XPTextBox8.Text = .Referat.ToString("00") : XPTextBox9.Text = .Referatbezeichnung
            betragGegenstandswert.Value = .Gegenstandswert

            With RA_Aktenkennzeichen1
                ' koknr counts along with the For Each loop to give SetItemChecked the index. Each
                ' list entry whose text is contained in the case's Aktenkennzeichen gets checked.
                Dim koknr As Int32 = 0
                For Each tx In .Items
                    If aNR.Aktenkennzeichen.Contains(tx.ToString) Then
                        .SetItemChecked(koknr, True, True, False)
                    End If
                    koknr += 1
                Next
            End With

            XPTextBox5.Text = .AktenSachbearbeiter
            XPTextBox6.Text = .AktenSachbearbeiterBezeichnung
        End With
        AktenbeteiligteNeu.ClearTree()
        ' The participant tree is rebuilt for the case, with pVertreter toggled off the pAlle flag
        ' set through Xor.
        AktenbeteiligteNeu.BeteiligteAnzeigen(aNR.clsAkte, galvolin.stm.ui.XPABTree.eBeteiligtenArten.pAlle Xor galvolin.stm.ui.XPABTree.eBeteiligtenArten.pVertreter)
    End Sub
    Private Function Speichern_ELO() As Boolean
        clsDebug.Trace(XPtraceSysDebug.pGenericMethodCallWithParam, "Speichern_ELO")
        Try
            ' The checks run in order: first a file number, then a selected document. Each failure
            ' shows a message, moves focus to the field to fix and returns False without saving.
            If String.IsNullOrEmpty(AktNr.Aktennummer) Then
                RARuntime.Instance.RAMsgBoxEx("Sie haben keine Akte ausgewählt. Geben Sie bitte eine Aktennummer ein.", "Fehleingabe", MessageBoxIcon.Exclamation, MessageBoxButtons.OK)
                If Not AktNr.Focused And AktNr.CanFocus Then AktNr.Focus()
                Return False
            ElseIf String.IsNullOrEmpty(txtDatei.Text) Or txtDatei.Tag Is Nothing Then
                RARuntime.Instance.RAMsgBoxEx("Sie haben kein Dokument ausgewählt. Bitte wählen Sie ein Dokument aus.", "Fehleingabe", MessageBoxIcon.Exclamation, MessageBoxButtons.OK)
                If Not cmdSuche.Focused And cmdSuche.CanFocus Then cmdSuche.Focus()
                Return False
            Else
                ELOData.Aktennummer = New Aktennummer(AktNr.Aktennummer)
                ELOData.Bemerkung = cmbBemerkung.Text
                ELOData.AbsenderEmpfaenger = txtAbsEmpf.Text
                ELOData.Schlagwort = cmbSchlagwort.Text
                ELOData.Rubrik = cmbRubrik.Text
                ' The Tag holds the full paths chosen in the file dialog, while the text box only
                ' shows the file names.
                ELOData.Files = CType(txtDatei.Tag, String())
                ELOData.Diktatzeichen = txtDiktat.Text
                ELOData.Date = Datum1.Value

                'Pool
                ELOData.ShortPoolName = XPTextBox1.Text

                'WebAkte
                If frameWebAkte.Visible = True AndAlso chkWebAkte.Visible = True Then
                    ELOData.SaveToWebAkte = chkWebAkte.Checked
                Else
                    ELOData.SaveToWebAkte = False
                End If

                ' Save returning zero or less counts as failure and keeps the dialog open.
                If ELOData.Save > 0 Then
                    Return True
                Else
                    Return False
                End If
            End If
        Catch ex As Exception
            ErrorMessage(ex, True)
            Return False
        Finally
            clsDebug.Trace(XPtraceSysDebug.pGenericMethodCallWithParamEnd, "Speichern_ELO")
        End Try
    End Function
    ''' <summary>
    ''' Pre-selects the first item whose text contains the given value and then locks the combo. An
    ''' empty value, or one that matches no item, leaves the combo enabled.
    ''' </summary>
    Private Sub InitializeCombo(combo As XPComfo, text As String)
        With combo
            .Enabled = True : lblRubrik.Enabled = True : .BackColor = SystemColors.Window
            If String.IsNullOrEmpty(text) Then Exit Sub
            For Each item In .Items
                If item.ToString.Contains(text) Then
                    .SelectedItem = item
                    .Enabled = False : .BackColor = SystemColors.Control
                    Exit For
                End If
            Next
        End With
    End Sub

    Private Sub Dateiauswahl_FileOk(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles Dateiauswahl.FileOk

        'Dateiname Tag übergeben
        If Dateiauswahl.FileNames.Length > 0 Then
            SetFiles(Dateiauswahl.FileNames)
        Else
            txtDatei.Tag = Nothing
            txtDatei.Text = Nothing
        End If

    End Sub

    Private Sub SetFiles(fileNames As String())
        ' Builds a display line of file names only, each followed by the culture's list separator.
        ' With separator ";" the paths C:\a\x.pdf and C:\b\y.doc give "x.pdf;y.doc;", ending with
        ' a separator.
        Dim nameText As New System.Text.StringBuilder(500)
        For Each file In fileNames
            If file.Length > 0 Then
                nameText.Append(String.Format("{0}{1}", IO.Path.GetFileName(file), My.Application.Culture.TextInfo.ListSeparator))
            End If
        Next
        ' Empty names are left out of the display text but kept in the Tag array that
        ' Speichern_ELO passes on as Files.
        txtDatei.Tag = fileNames
        txtDatei.Text = nameText.ToString()
    End Sub
End Class
