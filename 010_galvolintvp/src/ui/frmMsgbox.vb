Imports galvolin.common.xptrace
Imports galvolin.ui
Imports galvolin.common.contracts
Imports galvolin.common.ramain

Namespace ui
Partial Public Class frmMsgbox

    ''' <summary>
    ''' Holds the caller's answer; it stays empty until one of the click or key handlers writes it.
    ''' </summary>
    Private sInputBoxResultString As String = String.Empty
    Private sAufrufer As String = String.Empty
    Private oXPTrace As XPTrace
    ''' <summary>
    ''' Number of text lines the message box is sized for; CalculateHeight multiplies the measured
    ''' line height by it.
    ''' </summary>
    Private iZeilenAnzahl As Integer = 2

    ''' <summary>
    ''' Passed to RA_Keys for every key that the KeyDown handler does not consume itself.
    ''' </summary>
    Private sAktivator As String = "32WORD"
    ''' <summary>
    ''' Read in Load to choose the link text and in the link click to decide whether to open the
    ''' address, so it must be set before the form is shown.
    ''' </summary>
    Private bDeutschGesetze As Boolean = False
    Private LinkDG As String = "www.deutsche-gesetze.info"

#Region "Properties"
    Public Property Activator() As String
        Get
            Return sAktivator
        End Get
        Set(ByVal value As String)
            sAktivator = value
        End Set
    End Property

    Public Property ZeilenAnzahl() As Integer
        Get
            Return iZeilenAnzahl
        End Get
        Set(ByVal value As Integer)
            ' Negative counts are turned positive (-3 becomes 3), and the form is resized
            ' immediately rather than waiting for Load.
            iZeilenAnzahl = Math.Abs(value)
            CalculateHeight()
        End Set
    End Property

    Public ReadOnly Property InputboxResultString() As String
        Get
            Return sInputBoxResultString
        End Get
    End Property

    Public Property HelpID() As Integer
        Get
            Dim sHelpID As String
            sHelpID = Me.RaHelpProvider1.GetHelpKeyword(Me)

            ' The help provider stores the keyword as text, so Val parses it back into an integer
            ' topic id.
            Return CInt(Val(sHelpID))
        End Get

        Set(ByVal value As Integer)
            Call Me.RaHelpProvider1.SetHelpKeyword(Me, value.ToString)
        End Set
    End Property

    Public Property Caption() As String
        Get
            Return Me.Text
        End Get
        Set(ByVal Value As String)
            Me.Text = Value
        End Set
    End Property

    Public Property InfoPrompt() As String
        Get
            Return Me.TextBox1.Text
        End Get
        Set(ByVal Value As String)
            Me.TextBox1.Text = Value
        End Set
    End Property

    Public Property Link() As String
        Get
            Return Me.LinkLabel1.Text
        End Get
        Set(ByVal Value As String)
            Me.LinkLabel1.Text = Value
            ' Recentered after each text change because the label's width follows its text.
            CenterLabel()
        End Set
    End Property

    Public Property LinkVisible() As Boolean
        Get
            Return Me.LinkLabel1.Visible
        End Get
        Set(ByVal value As Boolean)
            Me.LinkLabel1.Visible = value
        End Set
    End Property

    Public Property DeutschGesetze() As Boolean
        Get
            Return bDeutschGesetze
        End Get
        Set(value As Boolean)
            bDeutschGesetze = value
        End Set
    End Property
#End Region

    Public Sub New(ByVal sHilfeDatei As String, Optional ByVal sAufrufInstanz As String = Nothing)
        MyBase.New()

        'Dieser Aufruf ist für den Windows Form-Designer erforderlich.
        InitializeComponent()

        'Farbe des Textfeldes muß der Farbe des XPFrame entsprechen
        Me.TextBox1.BackColor = Me.XpFrame2.BackColor

        If sAufrufInstanz IsNot Nothing Then
            sAufrufer = sAufrufInstanz
        End If
        ' Tracing is created per form and only writes the "New" entry, with the caller's id, when
        ' the DL_NEW debug flag is on.
        oXPTrace = New XPTrace(Me.Name, XPtraceAssemblyDebug.DL_NEW_OBJECT)

        If (oXPTrace IsNot Nothing) Then
            If (oXPTrace.RADebugFlag(XPtraceSysDebug.DL_NEW)) Then
                oXPTrace.Monitor("New", sAufrufer)
            End If
        End If

        With Me.RaHelpProvider1
            .HelpNamespace = sHilfeDatei
            ' With TopicId navigation, the keyword stored by HelpID is used as the topic number
            ' inside the given help file.
            .SetHelpNavigator(Me, HelpNavigator.TopicId)
            .SetShowHelp(Me, True)
        End With
    End Sub

    ' erzeugt standard Msgbox und ersetzt deren Buttons
    Public Sub New(ByVal sHilfeDatei As String, ByVal sButtons() As String, Optional ByVal sAufrufInstanz As String = Nothing)
        MyBase.New()

        'Dieser Aufruf ist für den Windows Form-Designer erforderlich.
        InitializeComponent()

        'Farbe des Textfeldes muß der Farbe des XPFrame entsprechen
        Me.TextBox1.BackColor = Me.XpFrame2.BackColor

        If sAufrufInstanz IsNot Nothing Then
            sAufrufer = sAufrufInstanz
        End If
        oXPTrace = New XPTrace(Me.Name, XPtraceAssemblyDebug.DL_NEW_OBJECT)

        If (oXPTrace IsNot Nothing) Then
            If (oXPTrace.RADebugFlag(XPtraceSysDebug.DL_NEW)) Then
                oXPTrace.Monitor("New", sAufrufer)
            End If
        End If

        With Me.RaHelpProvider1
            .HelpNamespace = sHilfeDatei
            .SetHelpNavigator(Me, HelpNavigator.TopicId)
            .SetShowHelp(Me, True)
        End With

        ' Abbruch Button vorgeben
        MyBase.CancelButton = Me.XpsAbschluss1.Button(XPSAbschluss.btnIds.idAbbruch)

        ' The Cancel button assigned just above is one of the buttons that ReplaceButtons hides.
        Call ReplaceButtons(sButtons)
    End Sub

    Public Sub SetDefaultToOK()
        MyBase.AcceptButton = Me.XpsAbschluss1.Button(XPSAbschluss.btnIds.idOK)
    End Sub

    Public Sub ReplaceButtons(ByVal sBtns() As String)
        ' Nothing leaves the standard OK and Cancel buttons in place, but an empty array hides
        ' both and adds none.
        If sBtns IsNot Nothing Then
            ' Alle MessageBox Buttons löschen
            Me.XpsAbschluss1.ButtonCancelVisible = False
            Me.XpsAbschluss1.ButtonOKVisible = False

            ' neue Buttons einfügen
            For Each s As String In sBtns
                ' Each label becomes a user button wired to ButtonClick, in array order.
                Call Me.XpsAbschluss1.Add(XPButton.BtnStdType.User, True, True, s, Nothing, AddressOf Me.ButtonClick)
            Next
        End If
    End Sub

    Private Sub CalculateHeight()
        Dim oSize As System.Drawing.SizeF
        Dim oGraph As System.Drawing.Graphics

        ' Reading Handle forces the window handle to exist, so this also works when called from
        ' the ZeilenAnzahl setter before the form is shown.
        oGraph = Graphics.FromHwnd(CType(Me.Handle, IntPtr))
        oSize = oGraph.MeasureString("Gg", Me.TextBox1.Font, Me.TextBox1.Width)
        ' Example: "Gg" measuring 15.3 high with 2 lines gives CInt(30.6 + 0.5) = 31; a 26-high
        ' box makes delta 5, so the form grows by 5 and the box keeps its top position.
        Dim newHeight As Integer = CInt((oSize.Height * Me.iZeilenAnzahl) + 0.5)
        Dim delta As Integer = newHeight - Me.TextBox1.Height
        Me.Height += delta
        Me.TextBox1.Height = newHeight
    End Sub

    Private Sub CenterLabel()
        ' Example: frame width 300 and label width 120 put the left edge at 90.
        LinkLabel1.Left = CInt((Me.XpFrame2.Width - LinkLabel1.Width) / 2)
    End Sub

    Private Sub frmMsgbox_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        ' Shift+Alt+Return counts as OK, while Shift+Alt with any other key, including Escape,
        ' falls through to RA_Keys.
        If e.Shift And e.Alt Then
            If e.KeyCode = Keys.Return Then
                XpsAbschluss1_ButtonOKClick(sender, EventArgs.Empty)
                Exit Sub
            End If
        Else
            If e.KeyCode = Keys.Escape Then
                XpsAbschluss1_ButtonAbbruchClick(sender, EventArgs.Empty)
                Exit Sub
            End If
            If e.KeyCode = Keys.Return Then
                XpsAbschluss1_ButtonOKClick(sender, EventArgs.Empty)
                Exit Sub
            End If
        End If

        ' Unhandled keys are forwarded with the activator so shortcuts still work while the dialog
        ' has focus.
        Dim sender1 As New RAclsRAKeys
        sender1.RA_Keys(False, e, sAktivator)
    End Sub

    Private Sub frmMsgbox_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress
        ' Typing j or n answers the dialog like OK or Cancel; other characters are ignored here.
        If e.KeyChar = "j" OrElse e.KeyChar = "J" Then
            XpsAbschluss1_ButtonOKClick(sender, New EventArgs)
        ElseIf e.KeyChar = "n" OrElse e.KeyChar = "N" Then
            XpsAbschluss1_ButtonAbbruchClick(sender, New EventArgs)
        End If
    End Sub

    Private Sub frmMsgbox_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Load always replaces the label text, so a value set through Link before the form loads
        ' is overwritten.
        LinkLabel1.Text = "office.microsoft.com/germany/downloads"
        If Me.bDeutschGesetze Then
            LinkLabel1.Text = LinkDG
        End If
        CalculateHeight()
        CenterLabel()
        ' These are reassigned on every load, whatever buttons the constructor or ReplaceButtons
        ' left.
        MyBase.CancelButton = Me.XpsAbschluss1.Button(XPSAbschluss.btnIds.idAbbruch)
        MyBase.AcceptButton = Me.XpsAbschluss1.Button(XPSAbschluss.btnIds.idOK)
        'übernehmen der einheitlichen ICON-Definition von TALREVIK
        Me.Icon = GetActualIconWord(True)

    End Sub

    Private Sub LinkLabel1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles LinkLabel1.Click
        ' The link answers with OK, and the address is also opened only in DeutschGesetze mode;
        ' otherwise the caller receives it in the result string.
        sInputBoxResultString = "http://" + LinkLabel1.Text
        If bDeutschGesetze Then
            Call Process.Start(sInputBoxResultString)
        End If
        MyBase.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Hide()
    End Sub

    Private Sub XpsAbschluss1_ButtonAbbruchClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles XpsAbschluss1.ButtonAbbruchClick
        sInputBoxResultString = String.Empty
        MyBase.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Hide()
    End Sub

    Private Sub XpsAbschluss1_ButtonOKClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles XpsAbschluss1.ButtonOKClick
        sInputBoxResultString = "1"
        MyBase.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Hide()
    End Sub

    Private Sub XpToolBar1_ButtonInfoClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles XpToolBar1.ButtonInfoClick
        ' The help shortcut is only triggered when HauptmenueGestartet returns true.
        If HauptmenueGestartet() Then
            Dim sender1 As New RAclsRAKeys

            Dim e1 As KeyEventArgs
            ' Builds a synthetic Ctrl+Alt+F1 key press and routes it through RA_Keys with a fixed
            ' activator instead of sAktivator.
            Dim oKeys = Keys.F1 Or Keys.Control Or Keys.Alt
            e1 = New KeyEventArgs(oKeys)
            Dim sender2 = "32word"
            sender1.RA_Keys(False, e1, sender2)
        End If
    End Sub

    Private Sub frmMsgbox_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Shown
        ' Pulls the dialog to the front and gives it focus so the key handlers receive input at
        ' once.
        Me.BringToFront()
        Me.Activate()
        Me.Focus()
    End Sub

    Private Sub ButtonClick(ByVal sender As Object, ByVal e As EventArgs)
        ' Strips the type prefix from the button's ToString output, leaving only its label;
        ' "galvolin.ui.XPButton, Text: Ja" becomes "Ja".
        sInputBoxResultString = sender.ToString.Replace("galvolin.ui.XPButton, Text: ", String.Empty).Trim()
        ' Custom buttons leave DialogResult as None, so callers tell them apart by the result
        ' string.
        MyBase.DialogResult = System.Windows.Forms.DialogResult.None
        Me.Hide()
    End Sub

End Class
End Namespace
