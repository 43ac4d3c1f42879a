' Implements a small input dialog in which the user enters a document reference made of digits,
' optionally split into two parts by a slash, and can tick a box to insert the result into a
' document. Key presses in the text box are filtered as they are typed. The OK handler normalises
' the text into InputboxResultString. The caller sets Eingabezeile before showing the form and
' reads InputboxResultString and DokumentEinfügen after DialogResult.OK; Abort leaves the result
' empty. When the trace object's debug flag is set, lifecycle events are logged together with the
' calling instance name.
Imports galvolin.tvp.ui
Imports galvolin.common.contracts
Imports galvolin.common.ramain

Namespace ui
Public Class frmDruckdateiLaden
    Private sInputboxResultString As String = String.Empty
    Private bInit As Boolean = True
    ''' <summary>
    ''' Created once in the constructor; each event handler checks it for Nothing before logging.
    ''' </summary>
    Private oXPTrace As common.xptrace.XPTrace
    Private sAufrufInstanz As String = String.Empty

#Region "Newkonstruktor"
    ''' <summary>
    ''' Leaving sAufufer as Nothing keeps sAufrufInstanz empty, so trace entries then carry an empty
    ''' instance name. A Nothing help file leaves the help namespace unset, but the context keyword
    ''' and navigator are still registered.
    ''' </summary>
    Public Sub New(ByVal sHilfedatei As String, Optional sAufufer As String = Nothing)
        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()
        '18.09.2018: Aufrufinstanz (MDI Child Form) (SWE011849) 
        If Not (sAufufer Is Nothing) Then
            sAufrufInstanz = sAufufer
        End If
        ' Add any initialization after the InitializeComponent() call.
        oXPTrace = New common.xptrace.XPTrace(Me.Name, XPtraceAssemblyDebug.xpAssemblyDruckdateiLaden)
        If Not (oXPTrace Is Nothing) Then
            If (oXPTrace.RADebugFlag(XPtraceSysDebug.xpIFUserDebug)) Then oXPTrace.Monitor("New", sAufrufInstanz)
        End If
        ' Hilfedatei anmelden (wenn vorhanden)
        If Not sHilfedatei Is Nothing Then RaHelpProvider1.HelpNamespace = sHilfedatei
        ' Kontexthilfeeinträge setzen
        With RaHelpProvider1
            .SetHelpKeyword(Me, "3700")
            .SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.TopicId)
            .SetShowHelp(Me, True)
        End With

    End Sub
#End Region

#Region "Props"
    Public WriteOnly Property Eingabezeile() As String
        Set(ByVal Value As String)
            ' A Nothing value becomes an empty string, so the text box is never assigned Nothing.
            TextBox1.Text = IIf(Value Is Nothing, String.Empty, Value).ToString
        End Set
    End Property

    Public ReadOnly Property InputboxResultString() As String
        Get
            Return sInputboxResultString
        End Get
    End Property

    Public ReadOnly Property DokumentEinfügen() As Boolean
        Get
            Return XpCheckButton1.Checked
        End Get
    End Property

#End Region

    Private Sub frmDruckdateiLaden_Activated(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Activated
        ' bInit makes the focus and trace steps run only on the first activation, not each time
        ' the form is reactivated.
        If bInit Then
            If TextBox1.Enabled Then TextBox1.Focus()
            '
            bInit = False
            '18.09.2018: Aufrufinstanz (MDI Child Form) (SWE011849) 
            If Not (oXPTrace Is Nothing) Then
                If (oXPTrace.RADebugFlag) Then oXPTrace.Monitor("Activated", sAufrufInstanz)
            End If
        End If
    End Sub

    Private Sub frmDruckdateiLaden_FormClosed(ByVal sender As Object, ByVal e As FormClosedEventArgs) Handles MyBase.FormClosed
        '18.09.2018: Aufrufinstanz (MDI Child Form) (SWE011849) 
        If Not (oXPTrace Is Nothing) Then
            If (oXPTrace.RADebugFlag) Then oXPTrace.Monitor("Closed", sAufrufInstanz)
        End If
    End Sub

    Private Sub frmDruckdateiLaden_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        sInputboxResultString = String.Empty
        ' Icon setzen
        Me.Icon = Helper.GetActualIconWord(False)
        XpCheckButton1.Checked = False
        'Krampfhaft
        Me.XpsAbschluss1.BackColor = Color.White
        Me.XpToolBar1.BackColor = Color.White
        Me.BackColor = Color.White
        'Checkbox '<in Dokument einfügen>' links da oben drauflegen ;-)
        Dim iTop As Integer = XpFrame2.Top + XpFrame1.Top
        XpFrame2.Parent = Me
        XpFrame2.Top = iTop
        XpFrame2.Style = galvolin.ui.XPFameStyle.Transparent
        XpFrame2.BackColor = Color.White
        XpFrame1.Visible = False
        Helper.SetzeRahmenGrau(TextBox1, Panel1, Panel2)
        TextBox2.BackColor = Color.White
        Me.XpCheckButton1.BackColor = Color.White
        'Button Info ausblenden, wenn es sich um die Mobilbox handelt <Fall: 7874>
        If Helper.IsRMMobilBox Then XpToolBar1.Button(galvolin.ui.BtnIds.idHilfe).Visible = False
        'Fall: 7287 Checkbutton < in Dokument einfügen > etwas aufpumpen
        If Aufpumpen(XpCheckButton1, TextBox1.Width) Then XpCheckButton1.Top = XpCheckButton1.Top - 7

    End Sub

#Region "Aufmöbeln"
    'Bezeichnungsfelder<Checkbutton> etwas aufpumpen
    Private Function Aufpumpen(ByRef oXPchkBox As galvolin.ui.XPCheckButton, ByVal iBreite As Integer) As Boolean
        With oXPchkBox
            .AutoSize = False
            .FlatStyle = FlatStyle.Flat
            .BoxTextSpacing = 5
            ' A width of zero or less leaves the current width unchanged.
            If iBreite > 0 Then .Width = iBreite + 5
        End With
        Return True
    End Function
#End Region

    Private Sub TextBox1_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBox1.GotFocus
        TextBox1.SelectAll()
    End Sub

    Private Sub TextBox1_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox1.KeyPress
        Call frmDruckdateiLaden_KeyPress(sender, e)
    End Sub

    Private Sub TextBox1_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBox1.TextChanged
        ' OK is enabled only while the text has a non-whitespace character.
        XpsAbschluss1.ButtonOKEnabled = Not String.IsNullOrWhiteSpace(TextBox1.Text)
    End Sub
    Private Sub XpsAbschluss1_ButtonAbbruchClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles XpsAbschluss1.ButtonAbbruchClick
        sInputboxResultString = String.Empty
        Me.DialogResult = Windows.Forms.DialogResult.Abort
        Me.Close()
    End Sub
    Private Sub XpsAbschluss1_ButtonOKClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles XpsAbschluss1.ButtonOKClick
        Dim sSql As String
        Dim sLeft As String
        Dim sRight As String
        Dim nPos As Integer
        ' Backslashes become slashes, and only the first slash splits the text. Each non-empty
        ' part gets a leading D if it lacks one. For example, " 123\45 " gives "D123/D45", "D7"
        ' stays "D7", "12/" gives "D12", and "1/2/3" gives "D1/D2/3". An empty text still yields
        ' "D".
        sSql = TextBox1.Text.Trim()
        sSql = sSql.Replace("\", "/")
        '
        nPos = sSql.IndexOf("/")
        If nPos >= 0 Then
            sLeft = sSql.Substring(0, nPos)
            sRight = sSql.Substring(nPos + 1, sSql.Length - nPos - 1)
        Else
            sLeft = sSql
            sRight = String.Empty
        End If
        '
        If Not sLeft.StartsWith("D") Then sLeft = "D" + sLeft
        If sRight.Length > 0 Then
            If Not sRight.StartsWith("D") Then sRight = "D" + sRight
        End If
        '
        sInputboxResultString = sLeft
        If sRight.Length > 0 Then sInputboxResultString += "/" + sRight
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub ComboBox1_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
        Call frmDruckdateiLaden_KeyPress(sender, e)
    End Sub

    ''' <summary>
    ''' Only a sender whose exact type is TextBox is filtered, because GetType Is does not match
    ''' subclasses.
    ''' </summary>
    Private Sub frmDruckdateiLaden_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles MyBase.KeyPress

        If sender.GetType Is GetType(TextBox) Then
            ' Enter is turned into a Tab so focus moves on instead of the key reaching the box.
            If e.KeyChar = Convert.ToChar(13) OrElse e.KeyChar = Convert.ToChar(Keys.Return) Then
                SendKeys.Send("{TAB}")
                e.Handled = True
                Exit Sub
            End If

            Select Case e.KeyChar
                ' Slash, backslash, d, D, minus and backspace pass through, and a lowercase d is
                ' turned into D. Any other character outside '0' to '9' is swallowed.
                Case Convert.ToChar("\"), Convert.ToChar("/"), Convert.ToChar("d"), Convert.ToChar("D"), Convert.ToChar("-"), Convert.ToChar(8)
                    If Convert.ToChar(e.KeyChar) = Convert.ToChar("d") Then e.KeyChar = Convert.ToChar("D")
                Case Is < Convert.ToChar(48), Is > Convert.ToChar(57)
                    e.Handled = True
            End Select
            Exit Sub
        End If
    End Sub


    Private Sub frmDruckdateiLaden_Shown(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Shown
        '18.09.2018: Aufrufinstanz (MDI Child Form) (SWE011849) 
        If Not (oXPTrace Is Nothing) Then
            If (oXPTrace.RADebugFlag) Then oXPTrace.Monitor("Shown", sAufrufInstanz)
        End If
        ' setzt das Formular in der z-Order ganz nach oben <VS2005>
        Me.BringToFront()
        Me.Activate()
        Me.Focus()
    End Sub

    Private Sub XpToolBar1_ButtonInfoClick(ByVal sender As Object, ByVal e As EventArgs) Handles XpToolBar1.ButtonInfoClick
        'fall:6448 Hilfeaufruf
        If Helper.HauptmenueGestartet() Then
            Dim oKeys As New RAclsRAKeys
            oKeys.RA_Keys(False, New System.Windows.Forms.KeyEventArgs(System.Windows.Forms.Keys.F1 Or System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.Alt), "32word")
        End If
    End Sub

#Region "Show-Überladungen"
    ''' <summary>
    ''' Calls to Show made from inside this class or a subclass bind to these empty overloads rather
    ''' than the base Form.Show.
    ''' </summary>
    Protected Overridable Overloads Sub Show(ByVal owner As IWin32Window)

    End Sub
    Protected Overridable Overloads Sub Show()

    End Sub
#End Region
End Class
End Namespace
