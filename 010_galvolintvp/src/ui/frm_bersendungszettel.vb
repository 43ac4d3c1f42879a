' Shows a dialog that collects a file number, a letterhead number and an optional greeting, and
' packs them into one string read through Aufruf once DialogResult is OK. The constructor stores
' the ini path and help file. Load fills the letterhead list, preselects letterhead, greeting and
' checkbox from ini entries, and prefills the file number. The OK handler builds the result and
' writes the checkbox state and chosen greeting back to the same ini file, so the next Load
' restores them. Both Show overloads return without showing anything.
Imports galvolin.common.contracts
Imports galvolin.common.ramain
Imports galvolin.common.xptrace
Imports galvolin.ui


Namespace ui
Public Class frmÜbersendungszettel

    ''' <summary>
    ''' Used only as extra text in the trace output written by the constructor.
    ''' </summary>
    Private sAufrufer As String = String.Empty
    ''' <summary>
    ''' Stays empty on cancel or when no valid letterhead is chosen. Otherwise it holds file number,
    ''' "#", letterhead number and optionally a tab plus the greeting, e.g. "123/24" with letterhead
    ''' 2 and greeting "Gruß" gives "123/24#2" &amp; vbTab &amp; "Gruß".
    ''' </summary>
    Private sErgebnis As String = String.Empty
    Private oXPTrace As XPTrace
    ''' <summary>
    ''' Stays empty if the constructor gets Nothing; every profile read and write in this form
    ''' passes it on.
    ''' </summary>
    Private sIniFile As String = String.Empty
    Private sHelpfile As String


    Public ReadOnly Property Aufruf() As String
        Get

            Return sErgebnis
        End Get
    End Property


    ''' <summary>
    ''' Load overwrites the checkbox from the ini entry, so a value set before the form loads is
    ''' replaced.
    ''' </summary>
    Public Property DDNummerEntfernen() As Boolean
        Get
            Return XpCheckButton1.Checked
        End Get
        Set
            XpCheckButton1.Checked = Value
        End Set
    End Property


    Protected Overridable Overloads Sub Show(ByVal owner As System.Windows.Forms.IWin32Window)

        Return
    End Sub

    Protected Overridable Overloads Sub Show()


        Return
    End Sub


    ''' <summary>
    ''' Only stores arguments and sets up tracing; all control setup is left to Load.
    ''' </summary>
    Sub New(ByVal IniFile As String, Lizenz As Helper.RALizenzModell, ByVal sHilfe As String, Optional ByVal sAufrufInstanz As String = Nothing)

        'dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        If sAufrufInstanz IsNot Nothing Then
            sAufrufer = sAufrufInstanz
        End If

        oXPTrace = New XPTrace(Me.Name, XPtraceAssemblyDebug.XPTracePrintfF3)
        If oXPTrace IsNot Nothing Then
            If oXPTrace.RADebugFlag(XPtraceSysDebug.RADebugFormNew) Then
                oXPTrace.Monitor("New", sAufrufer)
            End If
        End If

        If IniFile IsNot Nothing Then
            sIniFile = IniFile
        End If

        sHelpfile = sHilfe

    End Sub


    ''' <summary>
    ''' Each activation puts the caret into the file number box if it can take focus.
    ''' </summary>
    Private Sub frmÜbersendungszettel_Activated(sender As Object, e As EventArgs) Handles Me.Activated
        If XpTextBox1.Enabled And XpTextBox1.Visible Then
            XpTextBox1.Focus()
        End If
    End Sub

    Private Sub frmÜbersendungszettel_KeyDown(sender As System.Object, e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        If Not sender.GetType() Is GetType(XPButton) Then
            ' Both tests check the same key, since Keys.Enter is 13. Plain Enter moves on like
            ' Tab; Alt+Enter confirms the dialog if OK is enabled.
            If e.KeyCode = 13 Or e.KeyCode = Keys.Enter Then
                If e.Alt Then
                    If XpsAbschluss1.ButtonOKEnabled Then
                        e.Handled = True
                        If oXPTrace.RADebugFlag Then oXPTrace.Monitor("KeyDown before OK")
                        ' The OK handler ignores its arguments, so Nothing is passed for both.
                        XpsAbschluss1_ButtonOKClick(Nothing, Nothing)
                        If oXPTrace.RADebugFlag Then oXPTrace.Monitor("KeyDown after OK")
                    End If
                Else
                    SendKeys.Send("{Tab}") 'Weiterhüpfen auf nächstes Element
                    e.Handled = True
                End If
            End If
        End If
    End Sub


    Private Sub frmÜbersendungszettel_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load

        If oXPTrace.RADebugFlag(XPtraceSysDebug.RADebugFormNew) Then oXPTrace.Monitor("Form.Load")

        XpsAbschluss1.BackColor = Color.White
        XpToolBar1.BackColor = Color.White
        BackColor = Color.White

        'Optik
        Dim iTop As Integer = XpFrame2.Top + XpFrame1.Top
        ' XpFrame2 is moved from inside XpFrame1 onto the form itself. Adding XpFrame1.Top to its
        ' Top keeps it at the same height before XpFrame1 is hidden.
        XpFrame2.Parent = Me
        XpFrame2.Top = iTop
        XpFrame2.Style = XPFameStyle.Abgerundet
        XpFrame2.BackColor = Color.White
        XpFrame1.Visible = False
        Icon = GetActualIconWord(False)

        SetzeRahmenGrau(XpTextBox1, Panel1, Panel2)
        XpCheckButton1.BackColor = Color.White
        ' Nur im Backoffice sind die Menüs aktiv. In der Mobilbox rufen wir folglich diese Dialoge direkt auf.
        If IsRMMobilBox() Then XpToolBar1.Button(BtnIds.btnExtern).Visible = False
        ' Val turns a missing or non-numeric entry into 0, which leaves the box unchecked.
        XpCheckButton1.Checked = Val(RARuntime.Instance.RAGetProfile("Allgemein", "DDNummerAusUzettelEntfernen", "0", sIniFile)) <> 0


        'Liste der Briefköpfe laden

        If oXPTrace.RADebugFlag Then oXPTrace.Monitor("Form.Load", "lies BKs")
        Using o = New clsBKsWW(Me.Name)
            If Not o Is Nothing Then
                ' Items show their Anzeige text while SelectedValue yields BKNr, which the OK
                ' handler writes after the "#".
                ComboBox1.DataSource = New List(Of clsBKsWW.ComboFeldEintrag)(o.LoadBriefkopfNummer)
                ComboBox1.DisplayMember = "Anzeige"
                ComboBox1.ValueMember = "BKNr"
            End If
        End Using

        ' A numeric stored letterhead is selected by value; an empty or non-numeric entry leaves
        ' no selection, which OK then rejects.
        Dim sBK As String = GetIniEntryGgfMobil("Briefkopf", "Briefkopfnummer", "", sIniFile)
        If Not String.IsNullOrEmpty(sBK) Then
            If IsNumeric(sBK) Then
                Dim iBK As Integer = CInt(sBK)
                ComboBox1.SelectedValue = iBK
            Else
                ComboBox1.SelectedIndex = -1
            End If
        Else
            ComboBox1.SelectedIndex = -1
        End If


        'Helpfile
        With RaHelpProvider1
            .HelpNamespace = sHelpfile

            .SetHelpKeyword(Me, "1200") 'Inhaltsverzeichnis
            .SetHelpNavigator(Me, HelpNavigator.TopicId)
            .SetShowHelp(Me, True)
        End With

        'Restliche Optik
        Dim iWert As Integer
        XpCheckButton1.Top = 4
        ' OK starts disabled; setting the file number text near the end of Load raises TextChanged
        ' and enables it again if the prefilled text is not blank.
        XpsAbschluss1.ButtonOKEnabled = False
        XpsAbschluss1.AltEnterButtonID = XPSAbschluss.btnIds.OK

        'Textvorbelegung.

        XpComfo1.ErsterEintragLeer = True
        ComboBox1.AutoCompleteMode = AutoCompleteMode.SuggestAppend
        ComboBox1.AutoCompleteSource = AutoCompleteSource.ListItems

        If Not Label1.Text.Contains("&") Then
            Label1.Text = Label1.Text.Replace("Ad", "&Ad")
        End If
        Label2.Text = Label2.Text.Replace("B", "&B")
        Label3.Text = Label3.Text.Replace("G", "&G")
        If Not Label3.Text.EndsWith(":") Then Label3.Text += ":"

        'TabIndex
        XpFrame1.TabIndex = 0
        XpFrame2.TabIndex = 1
        Label1.TabIndex = 2
        Panel1.TabIndex = 3
        Panel2.TabIndex = 4
        XpTextBox1.TabIndex = 5
        Label2.TabIndex = 6
        ComboBox1.TabIndex = 7
        Label3.TabIndex = 8
        XpComfo1.TabIndex = 9
        XpsAbschluss1.TabIndex = 10
        XpToolBar1.TabStop = True
        XpToolBar1.TabIndex = 11

        XpCheckButton1.TabIndex = 0 'TabIndex

        'War schon mal aktiv. - Default-Wert setzen.

        Dim sGruss As String = RARuntime.Instance.RAGetProfile("Grussformel", "UZettel", "x", sIniFile)
        ' The default "x" marks a missing entry and keeps the current selection. "solleer" selects
        ' index 0, the blank first entry. Any other value selects the first item whose text ends
        ' in a tab plus that greeting. An empty value also selects index 0.
        If Not String.IsNullOrEmpty(sGruss) Then
            If oXPTrace.RADebugFlag Then oXPTrace.Monitor("GF Vorauswahl:", sGruss)
            If sGruss <> "x" Then
                If sGruss = "solleer" Then
                    XpComfo1.SelectedIndex = 0
                Else
                    'Grußformel suchen und setzen
                    iWert = -1
                    For i As Integer = 0 To XpComfo1.Items.Count - 1
                        Dim sZeile As String = DirectCast(XpComfo1.Items(i), XPComfoItem).Text
                        ' Items carry the greeting after a tab, matching what the OK handler cuts
                        ' out after the last tab.
                        If sZeile.EndsWith(vbTab & sGruss) Then
                            iWert = i
                            Exit For
                        End If
                    Next

                    If iWert > -1 Then XpComfo1.SelectedIndex = iWert
                End If
            End If
        Else
            If oXPTrace.RADebugFlag Then oXPTrace.Monitor("GF Vorauswahl:", "KEINE")
            XpComfo1.SelectedIndex = 0
        End If

        ' Prefills the most recent file number; this assignment is what enables OK via
        ' TextChanged.
        XpTextBox1.Text = RARuntime.Instance.RALetzte_Aktennummer_holen

        If oXPTrace.RADebugFlag(XPtraceSysDebug.RADebugFormEvents) Then oXPTrace.Monitor("Form.Load")

    End Sub

    Private Sub XpsAbschluss1_ButtonAbbruchClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles XpsAbschluss1.ButtonAbbruchClick
        sErgebnis = String.Empty
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
    End Sub

    Private Sub XpsAbschluss1_ButtonOKClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles XpsAbschluss1.ButtonOKClick

        If oXPTrace.RADebugFlag Then oXPTrace.Monitor("XpsAbschluss1_ButtonOKClick")

        ' With no selected letterhead the result stays empty and the dialog remains open.
        If ComboBox1.SelectedIndex = -1 Then
            sErgebnis = String.Empty
        Else
            Try
                ' If SelectedValue is Nothing, ToString throws and the catch below turns this into
                ' the same empty result.
                sErgebnis = "#" & ComboBox1.SelectedValue.ToString
            Catch ex As Exception
                If oXPTrace.RADebugFlag(XPtraceSysDebug.RADebugException) Then oXPTrace.Monitor("XpsAbschl1_ButOKClick", "CboBox1.SelValue", ex.Message)
                sErgebnis = String.Empty
            End Try
        End If

        If String.IsNullOrEmpty(sErgebnis) Then
            Helper.NewMsgTip("Auswahl Briefkopf ungültig.", Me.Text)
            If ComboBox1.CanFocus Then
                ComboBox1.Focus()
            End If
            Exit Sub
        End If

        ' The file number goes in front, giving e.g. "123/24#2".
        sErgebnis = XpTextBox1.Text & sErgebnis

        ' The checkbox state is saved as 1 or 0, the form that Load reads back through Val.
        SetIniEntryFromFile("Allgemein", "DDNummerAusUzettelEntfernen", IIf(XpCheckButton1.Checked, 1, 0).ToString, sIniFile)

        Dim sGruss As String = XpComfo1.Text.Trim()

        If sGruss.Length > 0 Then
            ' LastIndexOf gives -1 when there is no tab, so the whole text is kept.
            sGruss = sGruss.Substring(sGruss.LastIndexOf(vbTab) + 1).Trim()

            If sGruss.Length > 0 Then
                sErgebnis &= vbTab & sGruss
            End If
        End If

        If oXPTrace.RADebugFlag Then oXPTrace.Monitor("OK_Click", sErgebnis.Replace(vbTab, "<Tab>"))

        ' An empty greeting is saved as "solleer" rather than an empty string, so the next Load
        ' selects the blank entry instead of treating it as no saved choice.
        If sGruss.Length = 0 Then sGruss = "solleer"
        SetIniEntryFromFile("Grussformel", "UZettel", sGruss, sIniFile)
        Me.DialogResult = Windows.Forms.DialogResult.OK

    End Sub

    Private Sub XpTextBox1_TextChanged(sender As System.Object, e As System.EventArgs) Handles XpTextBox1.TextChanged
        ' OK is usable only while the file number has a non-blank character.
        XpsAbschluss1.ButtonOKEnabled = XpTextBox1.Text.Trim.Length > 0
    End Sub

    Private Sub XpToolBar1_ButtonHilfeClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles XpToolBar1.ButtonHilfeClick
        ' The F1 key is answered by the help provider set up in Load, which opens topic 1200 of
        ' the help file.
        SendKeys.Send("{F1}")
    End Sub

    Private Sub XpToolBar1_ButtonInfoClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles XpToolBar1.ButtonInfoClick
        If HauptmenueGestartet() Then
            Dim oRaKeys = New RAclsRAKeys()
            oRaKeys.RA_Keys(False, New KeyEventArgs(Keys.F1 Or Keys.Control Or Keys.Alt), "32word")
        End If
    End Sub

    ''' <summary>
    ''' Only writes a trace entry; it changes no state and leaves the dialog open.
    ''' </summary>
    Private Sub XpsAbschluss1_ButtonEBriefClick(sender As Object, e As EventArgs) Handles XpsAbschluss1.ButtonEBriefClick
        If oXPTrace.RADebugFlag Then oXPTrace.Monitor("ALT + ENTER Abschluss-Handler")
    End Sub


End Class
End Namespace
