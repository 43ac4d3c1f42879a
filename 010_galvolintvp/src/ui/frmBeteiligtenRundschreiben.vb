' Modal dialog that collects the settings for a circular letter to all participants: a letterhead
' number, a three-line subject, a text-module file and a closing formula. A caller passes current
' values ByRef to ZeigeMaskeFuerRundschreiben, which prefills the subject boxes, remembers the
' letterhead number and shows the form modally. Load fills the letterhead combo and wires Enter
' handlers that clear a placeholder subject, and Shown then preselects the remembered number. The
' OK handler stores the results in fields, which ZeigeMaskeFuerRundschreiben copies back.
' FormClosing unwires the handlers and maps any result other than OK or Abort to Ignore.
Imports galvolin.common.ramain
Imports System.ComponentModel
Imports galvolin.common.contracts
Imports System.Windows.Forms
Imports Selvolio.Central.Trace
Imports Selvolio.Central.Help

Namespace ui
Public Class frmBeteiligtenRundschreiben
    ''' <summary>
    ''' Load uses this text to preselect the combo; because it starts empty, Load reads it from the
    ''' ini entry Briefkopf/Briefkopfnummer.
    ''' </summary>
    Protected sBriefkopfNummer As String = String.Empty
    Protected sNotarBetreff1 As String = String.Empty
    Protected sNotarBetreff2 As String = String.Empty
    ''' <summary>
    ''' Only stored and returned through SternBAktiv; no logic in this form reads it.
    ''' </summary>
    Protected bSternBAktiv As Boolean = False
    Protected IniFile As String = String.Empty
    ''' <summary>
    ''' True while the subject boxes hold the hint text rather than a real subject; the first Enter
    ''' into any subject box clears it, and the OK handler then returns an empty subject.
    ''' </summary>
    Protected bBetreffIstInfo As Boolean = False
    ''' <summary>
    ''' Filled by the OK handler and copied back to the caller's ByRef arguments only when the
    ''' dialog ends with OK.
    ''' </summary>
    Protected smBetreff As String = String.Empty
    Protected smTextbaustein As String = String.Empty
    Protected smGruss As String = String.Empty
    ''' <summary>
    ''' -1 means the Shown handler makes no preselection.
    ''' </summary>
    Protected iBKNr As Integer = -1

    ''' <summary>
    ''' Forwards to the base ShowDialog; ZeigeMaskeFuerRundschreiben opens the form through this
    ''' overload.
    ''' </summary>
    Protected Shadows Overridable Function ShowDialog() As System.Windows.Forms.DialogResult
        Return MyBase.ShowDialog()
    End Function

    Protected Shadows Overridable Function ShowDialog(ByVal owner As System.Windows.Forms.IWin32Window) As System.Windows.Forms.DialogResult
        Return MyBase.ShowDialog(owner)
    End Function

    ''' <summary>
    ''' Empty body, so calling this overload through this class never displays the form.
    ''' </summary>
    Protected Shadows Overridable Sub Show(ByVal owner As System.Windows.Forms.IWin32Window)
    End Sub

    Protected Shadows Overridable Sub Show()
    End Sub

    Property SternBAktiv As Boolean
        Get
            Return bSternBAktiv
        End Get
        Set(value As Boolean)
            bSternBAktiv = value
        End Set
    End Property
    Property NotarBetreff As String
        Get
            Return sNotarBetreff1
        End Get
        Set(ByVal Value As String)
            ' IIf evaluates both branches and returns Object, hence the ToString; a Nothing value
            ' is stored as an empty string.
            sNotarBetreff1 = IIf(Value Is Nothing, String.Empty, Value).ToString
        End Set
    End Property
    Property NotarBetreff2 As String
        Get
            Return sNotarBetreff2
        End Get
        Set(ByVal Value As String)
            sNotarBetreff2 = IIf(Value Is Nothing, String.Empty, Value).ToString
        End Set
    End Property

    ''' <summary>
    ''' Returns the combo's list position, not the letterhead number that
    ''' ZeigeMaskeFuerRundschreiben hands back through vlBkNr.
    ''' </summary>
    ReadOnly Property lBkNr As Integer
        Get
            Return cbBriefkopfnummer.SelectedIndex
        End Get
    End Property
    ReadOnly Property sBetreff As String
        Get
            Return smBetreff
        End Get
    End Property
    ReadOnly Property sTextbaustein As String
        Get
            Return smTextbaustein
        End Get
    End Property
    ReadOnly Property sGrussformel As String
        Get
            Return smGruss
        End Get
    End Property


    Public Sub New(ByVal sIniFile As String)
        'Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        'Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
        If Not sIniFile Is Nothing Then IniFile = sIniFile

    End Sub

    ''' <summary>
    ''' In: current letterhead number and pipe-separated subject. Out, only on OK: the selected
    ''' letterhead number, the subject, and the text-module and closing text taken from the two
    ''' combos.
    ''' </summary>
    Public Shadows Function ZeigeMaskeFuerRundschreiben(ByRef vlBkNr As Integer, ByRef vsBetreff As String,
                                                        ByRef vsTextBS As String, ByRef vsGF As String,
                                                        Optional ByRef vbEAkte As Boolean = False) As DialogResult
        Dim erg As DialogResult
        Dim Betreffzeilen() As String

        Try
            ' A Nothing subject throws here and ends in the Catch block, so the method returns
            ' Ignore.
            If vsBetreff.Length = 0 Then
                ' The hint holds two pipes, so it splits into exactly three lines and fills all
                ' three boxes.
                vsBetreff = "<es wird der Betreff des jeweiligen Beteiligten|verwendet, falls nicht hier ein gemeinsamer|Betreff für alle Schreiben eingetragen wird>"
                bBetreffIstInfo = True
            Else
                bBetreffIstInfo = False
            End If

            vsBetreff = Replace(vsBetreff, "??", "")
            Betreffzeilen = Split(vsBetreff, "|")
            ' Only a subject with exactly two pipes fills the boxes; for example "A|B" gives
            ' UBound 1 and the boxes keep their designer text.
            If UBound(Betreffzeilen) = 2 Then
                TextBox1.Text = Betreffzeilen(0)
                TextBox2.Text = Betreffzeilen(1)
                TextBox3.Text = Betreffzeilen(2)
            End If


            ' Kept in a field because the combo has no items until Load runs; Shown applies it
            ' afterwards.
            iBKNr = vlBkNr
            erg = ShowDialog()
            ' On any other result, vsBetreff still holds the value changed above (hint inserted or
            ' "??" removed), while the other ByRef arguments stay unchanged.
            If erg = System.Windows.Forms.DialogResult.OK Then
                ' SelectedValue is the BKNr member of the selected entry, because Load sets
                ' ValueMember to "BKNr".
                vlBkNr = CInt(Val(cbBriefkopfnummer.SelectedValue))
                vsBetreff = smBetreff
                vsTextBS = smTextbaustein
                vsGF = smGruss
            End If

        Catch ex As Exception
            erg = System.Windows.Forms.DialogResult.Ignore
        End Try
        Return erg
    End Function

    Private Sub XpToolBar1_ButtonInfoClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles XpToolBar1.ButtonInfoClick
        'Hilfe
        If Helper.HauptmenueGestartet() Then
            Dim RAKeys As New RAclsRAKeys
            Dim sHelpImageInfo As String = "32word"
            ' Simulates Ctrl+Alt+F1 so that RA_Keys opens help with the given image info.
            Dim ke As New KeyEventArgs(Keys.Control Or Keys.Alt Or Keys.F1)
            Call RAKeys.RA_Keys(False, ke, sHelpImageInfo)
        End If
    End Sub

    ''' <summary>
    ''' A second handler for the same event appears further down; both set Abort, one closing and
    ''' one hiding the form.
    ''' </summary>
    Private Sub XpsAbschluss1_ButtonAbbruchClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles XpsAbschluss1.ButtonAbbruchClick
        Me.DialogResult = System.Windows.Forms.DialogResult.Abort
        Me.Close()
    End Sub

    Private Sub frmBeteiligtenRundschreiben_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        If cbBriefkopfnummer.Enabled Then cbBriefkopfnummer.Focus()
    End Sub

    Private Sub frmBeteiligtenRundschreiben_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        RemoveHandler TextBox1.Enter, AddressOf TextBox_Enter
        RemoveHandler TextBox2.Enter, AddressOf TextBox_Enter
        RemoveHandler TextBox3.Enter, AddressOf TextBox_Enter
        ' For example, closing through the window's close box leaves Cancel, which becomes Ignore,
        ' so the caller only ever sees OK, Abort or Ignore from a normal close.
        If Me.DialogResult <> System.Windows.Forms.DialogResult.OK And Me.DialogResult <> System.Windows.Forms.DialogResult.Abort Then
            Me.DialogResult = System.Windows.Forms.DialogResult.Ignore
        End If
    End Sub

    ''' <summary>
    ''' The type checks are exact, so a control derived from TextBox or ComboBox does not match;
    ''' both comparisons test character 13, so only Enter is turned into Tab.
    ''' </summary>
    Private Sub frmBeteiligtenRundschreiben_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress
        '-Abfangen des Return-Codes; TAB-Taste wird durch RETURN ersetzt
        If _
           (Me.ActiveControl.GetType Is GetType(TextBox) Or
           Me.ActiveControl.GetType Is GetType(ComboBox) Or
           Me.ActiveControl.GetType Is GetType(galvolin.ui.XPCombo)) And
           (e.KeyChar = Convert.ToChar(13) Or
           e.KeyChar = Convert.ToChar(13)) Then
            System.Windows.Forms.SendKeys.Send("{TAB}")
            e.Handled = True
        End If

    End Sub

    Private Sub frmBeteiligtenRundschreiben_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        lblBriefkopfPfad.Text = String.Empty

        If sBriefkopfNummer = "0" Or sBriefkopfNummer = "" Then
            sBriefkopfNummer = Helper.GetIniEntryGgfMobil("Briefkopf", "Briefkopfnummer", "", IniFile)
        End If

        Dim cbf As List(Of clsBKsWW.ComboFeldEintrag)
        Using bk As New clsBKsWW(Nothing)
            ' The entries are copied into a new list so that the combo keeps them after the Using
            ' block disposes clsBKsWW.
            cbf = New List(Of clsBKsWW.ComboFeldEintrag)(bk.LoadBriefkopfNummer)
        End Using
        cbBriefkopfnummer.DataSource = cbf
        cbBriefkopfnummer.DisplayMember = "Anzeige"
        cbBriefkopfnummer.ValueMember = "BKNr"

        ' FindString matches the start of the display text and returns -1 when nothing matches,
        ' which leaves the combo without a selection; any change raises SelectedIndexChanged,
        ' which updates the path label.
        cbBriefkopfnummer.SelectedIndex = cbBriefkopfnummer.FindString(sBriefkopfNummer)
        cbBriefkopfnummer.DropDownWidth = cbBriefkopfnummer.Width * 6

        AddHandler TextBox1.Enter, AddressOf TextBox_Enter
        AddHandler TextBox2.Enter, AddressOf TextBox_Enter
        AddHandler TextBox3.Enter, AddressOf TextBox_Enter

        ' Application parameter 60024 chooses both the icon variant and the flat white look.
        Me.Icon = Helper.GetActualIconWord(Not Helper.AufParameterAktiv(60024, 0))
        If Helper.AufParameterAktiv(60024, 0) Then
            Me.XpFrame1.BackColor = Color.White
            cbBriefkopfnummer.FlatStyle = FlatStyle.Flat
            cbBriefkopfnummer.BackColor = Color.White
            XpButton1.BackColor = Color.White
            XPComboKB.BackColor = Color.White
            XpComboGF.BackColor = Color.White
            If Helper.IsRMMobilBox Then
                XpToolBar1.Button(galvolin.ui.BtnIds.Drucken).Visible = False
            End If
        End If

        ' The help file path is built from the help directory; topic 2600 is shown via TopicId.
        RaHelpProvider1.HelpNamespace = RARuntime.Instance.RAAddBackSlash(RARuntime.Instance.RAPlatz.sHelpPath) & _
        "hd-wnprn.chm"

        Dim HPROV As RAHelpProvider = RaHelpProvider1
        HPROV.SetHelpKeyword(Me, "2600")
        HPROV.SetHelpNavigator(Me, HelpNavigator.TopicId)
        HPROV.SetShowHelp(Me, True)

    End Sub

    Private Sub XPSAbschluss1_ButtonOKClick() Handles XpsAbschluss1.ButtonOKClick
        If bBetreffIstInfo Then
            smBetreff = String.Empty
        Else
            ' Three empty boxes join to "||", which becomes empty so that each participant's own
            ' subject is used.
            smBetreff = TextBox1.Text & "|" & TextBox2.Text & "|" & TextBox3.Text
            If smBetreff = "||" Then smBetreff = String.Empty
        End If
        ' Both combos may show a description before the file name; only the part after the last
        ' tab or space is returned.
        smTextbaustein = GetLastPart(XPComboKB.Text)
        smGruss = GetLastPart(XpComboGF.Text)

        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Hide()
    End Sub

    ''' <summary>
    ''' Uses the last tab if there is one, otherwise the last space, otherwise the whole text.
    ''' Example: "Gruss\tMfG" gives tab position 5, Substring(5) is "\tMfG", and Trim returns "MfG";
    ''' "A B" with no tab gives " B", which trims to "B".
    ''' </summary>
    Private Function GetLastPart(ByVal sText As String) As String
        Dim lTabPos As Integer
        Dim erg As String = String.Empty
        lTabPos = sText.LastIndexOf(vbTab)
        If lTabPos < 0 Then
            lTabPos = sText.LastIndexOf(Space(1))
            If lTabPos >= 0 Then
                erg = sText.Substring(lTabPos).Trim()
            ElseIf lTabPos < 0 Then
                erg = sText
            End If
        End If
        If lTabPos >= 0 Then erg = sText.Substring(lTabPos).Trim()
        Return erg
    End Function

    Private Sub XpsAbschluss1_ButtonAbbruchClick() Handles XpsAbschluss1.ButtonAbbruchClick
        Me.DialogResult = System.Windows.Forms.DialogResult.Abort
        Me.Hide()
    End Sub

    Private Sub cbBriefkopfNummer_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cbBriefkopfnummer.SelectedIndexChanged
        Dim tmp As String
        ' If the text has no space, IndexOf gives -1, so Substring(0) keeps the whole text;
        ' InStrRev gives 0 when there is no tab, so Mid keeps everything. Example: "3
        ' Kanzlei\tC:\bk3.rtf" gives "C:\bk3.rtf".
        tmp = cbBriefkopfnummer.Text.Substring(cbBriefkopfnummer.Text.IndexOf(Space(1)) + 1).Trim
        tmp = Mid(tmp, InStrRev(tmp, vbTab) + 1)
        If tmp.Length > 0 Then
            lblBriefkopfPfad.Text = tmp
        Else
            ' With no path part in the entry, the label shows the default letterhead file under
            ' the pool path.
            lblBriefkopfPfad.Text = RARuntime.Instance.RAAddBackSlash(RARuntime.Instance.RAPlatz.sPoolPath).ToUpper + "STANDARD\BK" + CStr(cbBriefkopfnummer.Items(cbBriefkopfnummer.SelectedIndex)) + ".RTF"
        End If
    End Sub

    Private Sub TextBox_Enter(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Clears all three hint lines only once; after that, entering a box keeps what the user
        ' typed.
        If bBetreffIstInfo Then
            TextBox1.Clear()
            TextBox2.Clear()
            TextBox3.Clear()
            bBetreffIstInfo = False
        End If
    End Sub

    Private Sub XpButton1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles XpButton1.Click
        With OpenFileDialog1
            .AddExtension = True                                                                'Endung "*.RTF" anfügen, wenn kein Dateityp angegeben wird
            .AutoUpgradeEnabled = True
            .CheckFileExists = True                                                             'Bedingung: Datei existiert
            .CheckPathExists = True                                                             'Bedingung: Pfad existiert
            .DefaultExt = "*.rtf"                                                               'Standarddateinamenserweiterung
            .FileName = String.Empty
            .FilterIndex = 0
            .Filter = "RTF-Dokumente (*.rtf)|*.rtf|Word für Windows Dokumente (*.doc)|*.doc|Word für Windows Dokumente (*.docx)|*.docx|Alle Dateien (*.*)|*.*"
            .InitialDirectory = RARuntime.Instance.RAAddBackSlash(RARuntime.Instance.RAPlatz.sPoolPath) & RARuntime.Instance.RADat(236) 'anzuzeigendes Verzeichnis
            .Multiselect = False                                                                'Mehrfachauswahl verboten
            .RestoreDirectory = True                                                            'Ursprung wiederherstellen
            .Title = "Textbausteindatei auswählen"
            .ValidateNames = True                                                               'Validierung der Dateinamen
            If .ShowDialog() = DialogResult.OK Then
                ' The chosen file goes to the top of the text-module combo and is selected, so the
                ' OK handler takes its last part.
                XPComboKB.Insert(0, .FileName)
                XPComboKB.SelectedIndex = 0
            End If
        End With
    End Sub

    Private Sub frmBeteiligtenRundschreiben_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        ' Shown runs after Load has filled the combo; FindString picks the first entry whose text
        ' starts with the number, so "1" can also match an entry starting with "10".
        If iBKNr >= 0 Then
            cbBriefkopfnummer.SelectedIndex = cbBriefkopfnummer.FindString(iBKNr.ToString)
        End If
    End Sub
End Class
End Namespace
