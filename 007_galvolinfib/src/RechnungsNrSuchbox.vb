' A search box control for invoice numbers: a text field with a placeholder, an icon and a search
' button, all inside a custom-drawn border. Focus events on the text field switch the placeholder
' on and off and set the font and colours. Mouse enter and leave events change the background
' shade. Enter or the search button runs showRechnung, which checks the input and reports the
' result in a tooltip and a red flash. Two timers then hide the tooltip and fade the red back to
' white. While the fade runs, setBackcolor does nothing, so hover or focus changes cannot cut it
' short.
Option Explicit On

Imports talrevik.business.fib.Rechnungen
Imports System.Windows.Forms.Layout
Imports talrevik.business.zwangsvollstreckung

Public Class RechnungsNrSuchbox

    Inherits UserControl

    ''' <summary>
    ''' Red is where the error fade starts. Each channel is 127 or 255, so every fade step of 16
    ''' lands exactly on 255 after 8 ticks.
    ''' </summary>
    Private BackcolorEingabeOK As Color = Color.FromArgb(127, 255, 127)
    Private BackcolorEingabeNichtOK As Color = Color.FromArgb(255, 127, 127)

    ''' <summary>
    ''' Background shades for the unfocused control, with and without the mouse over it.
    ''' </summary>
    Private BackcolorMouseOut As Color = Color.FromArgb(225, 225, 225)
    Private BackcolorMouseIn As Color = Color.FromArgb(240, 240, 240)

    Private BackcolorFocus As Color = Color.FromArgb(255, 255, 255)

    Private FontFocus As Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular)
    Private ForecolorFocus As Color = Color.FromArgb(0, 0, 0)
    Private TextFocus As String = String.Empty

    Private FontKeinFocus As Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Italic)
    Private ForecolorKeinFocus As Color = Color.FromArgb(255, 75, 75, 75)
    ''' <summary>
    ''' Placeholder text shown in grey italics while the text field is empty and unfocused; the
    ''' focus handlers compare against it to tell it apart from real input.
    ''' </summary>
    Private TextKeinFocus As String = "Rechnungsnummernsuche"

    ''' <summary>
    ''' t_ToolTipClose hides the error tooltip once; t_Hintergrundfarbe drives the fade back to
    ''' white.
    ''' </summary>
    Private WithEvents t_ToolTipClose As New Timer
    Private WithEvents t_Hintergrundfarbe As New Timer

    Private mMouseOverControl As Boolean
    Private mHatFocus As Boolean

    Private Property MouseOverControl As Boolean
        Get
            Return mMouseOverControl
        End Get
        Set(value As Boolean)
            mMouseOverControl = value
        End Set
    End Property

    ''' <summary>
    ''' True when any of the three child controls has focus. HatFocus, by contrast, tracks only the
    ''' text field.
    ''' </summary>
    Public Overrides ReadOnly Property Focused() As Boolean
        Get
            Return picBildOffenePosten.Focused Or txtRechnungsNr.Focused Or cmdSuchen.Focused
        End Get
    End Property

    Public Property HatFocus As Boolean
        Get
            Return mHatFocus
        End Get
        Set(value As Boolean)
            mHatFocus = value
        End Set
    End Property

    Public Sub New()
        Me.SetStyle(ControlStyles.AllPaintingInWmPaint, True)
        Me.SetStyle(ControlStyles.UserPaint, True)

        InitializeComponent()

        cmdSuchen.BackgroundImageLayout = ImageLayout.Center
        ' The images are embedded resources of this assembly. A wrong resource name gives a null
        ' stream, and Image.FromStream throws on it.
        cmdSuchen.BackgroundImage = Image.FromStream(System.Reflection.Assembly.GetExecutingAssembly().GetManifestResourceStream("galvolin.fib.16x16_view_next.png"), True)
        picBildOffenePosten.SizeMode = PictureBoxSizeMode.CenterImage
        picBildOffenePosten.Image = Image.FromStream(System.Reflection.Assembly.GetExecutingAssembly().GetManifestResourceStream("galvolin.fib.16x16_OffenePosten.png"), True)
        picBildOffenePosten.BackColor = Color.Transparent
        cmdSuchen.BackColor = Color.Transparent
        cmdSuchen.FlatAppearance.MouseOverBackColor = Color.Transparent
        cmdSuchen.FlatAppearance.MouseDownBackColor = Color.Transparent

        ' The tooltip stays for 2.5 s. The fade moves one step every 50 ms, so red reaches white
        ' in about 0.4 s.
        t_ToolTipClose.Interval = 2500
        t_Hintergrundfarbe.Interval = 50
    End Sub

    'Event Handler

    Private Sub RechnungsNrSuchbox_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        setBackcolor()
        setTextfont_And_Textcolor()
    End Sub

    ''' <summary>
    ''' The placeholder is cleared only if the text still matches it exactly, so anything the user
    ''' typed is kept.
    ''' </summary>
    Private Sub RechnungsNrSuchbox_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtRechnungsNr.GotFocus
        HatFocus = True
        If txtRechnungsNr.Text = TextKeinFocus Then
            txtRechnungsNr.Text = String.Empty
        End If
        setBackcolor()
        setTextfont_And_Textcolor()
    End Sub

    ''' <summary>
    ''' An empty field gets the placeholder back. Its font and colour are then set by
    ''' setTextfont_And_Textcolor.
    ''' </summary>
    Private Sub RechnungsNrSuchbox_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtRechnungsNr.LostFocus
        HatFocus = False
        If String.IsNullOrEmpty(txtRechnungsNr.Text) Then
            txtRechnungsNr.Text = TextKeinFocus
        End If
        setBackcolor()
        setTextfont_And_Textcolor()
    End Sub

    ''' <summary>
    ''' Focus goes back to the text field before the search runs. If the field held the placeholder,
    ''' the GotFocus handler has already emptied it, so showRechnung sees "" and asks for a number.
    ''' </summary>
    Private Sub cmdSuchen_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdSuchen.GotFocus
        txtRechnungsNr.Focus()
        showRechnung()
    End Sub

    ''' <summary>
    ''' Registered for the control and every child, so moving between children still counts as
    ''' hovering.
    ''' </summary>
    Private Sub RechnungsNrSuchbox_MouseEnter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.MouseEnter, picBildOffenePosten.MouseEnter, txtRechnungsNr.MouseEnter, cmdSuchen.MouseEnter
        MouseOverControl = True
        setBackcolor()
    End Sub

    Private Sub RechnungsNrSuchbox_MouseLeave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.MouseLeave, picBildOffenePosten.MouseLeave, txtRechnungsNr.MouseLeave, cmdSuchen.MouseLeave
        MouseOverControl = False
        setBackcolor()
    End Sub

    'Helper Functions

    Private Sub setTextfont_And_Textcolor()
        If HatFocus Then
            txtRechnungsNr.Font = FontFocus
            txtRechnungsNr.ForeColor = ForecolorFocus
        Else
            txtRechnungsNr.Font = FontKeinFocus
            txtRechnungsNr.ForeColor = ForecolorKeinFocus
        End If
    End Sub

    ''' <summary>
    ''' Priority: an active fade, then focus (white), then hover.
    ''' </summary>
    Private Sub setBackcolor()
        If Not t_Hintergrundfarbe.Enabled Then
            If HatFocus Then
                txtRechnungsNr.BackColor = BackcolorFocus
                Me.BackColor = BackcolorFocus
            Else
                If MouseOverControl Then
                    txtRechnungsNr.BackColor = BackcolorMouseIn
                    Me.BackColor = BackcolorMouseIn
                Else
                    txtRechnungsNr.BackColor = BackcolorMouseOut
                    Me.BackColor = BackcolorMouseOut
                End If
            End If
        End If
    End Sub

    Private Sub txtRechnungsNr_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtRechnungsNr.KeyPress
        ' Enter searches and Escape leaves the control. Digits 0–9 and backspace pass through.
        ' Every other typed character is swallowed by e.Handled.
        Select Case Asc(e.KeyChar)
            Case 13 'ENTER
                showRechnung()
            Case 27 'ESCAPE
                jumpToNextControl()
            Case 48 To 57
            Case 8
            Case Else
                e.Handled = True
        End Select
    End Sub

    ''' <summary>
    ''' Moves focus to the next sibling by index. If there is none, the indexer throws, the
    ''' exception is caught, and the next sibling of the parent is tried instead.
    ''' </summary>
    Private Sub jumpToNextControl()
        Dim MyIndex As Integer

        ' Am Parent:
        MyIndex = Parent.Controls.IndexOf(Me)
        Try
            Parent.Controls(MyIndex + 1).Focus()
            Exit Sub
        Catch
        End Try

        ' Am Parent.Parent:
        MyIndex = Parent.Parent.Controls.IndexOf(Parent)
        Try
            Parent.Parent.Controls(MyIndex + 1).Focus()
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Every path ends in a red flash and a tooltip. The only difference is the message: empty
    ''' input, 3–7 characters, or any other length (1–2 or more than 7).
    ''' </summary>
    Private Sub showRechnung()
        Dim OpFunktionen As New OPliste.OPFunktionen
        Dim Rechnungsnummer As String = txtRechnungsNr.Text

        If String.IsNullOrEmpty(Rechnungsnummer) Then
            txtRechnungsNr.BackColor = BackcolorEingabeNichtOK
            Me.BackColor = BackcolorEingabeNichtOK
            t_Hintergrundfarbe.Start()

            ToolTip.Show("Bitte geben Sie zuerst eine Rechnungsnummer ein.", txtRechnungsNr, 0)
            t_ToolTipClose.Start()
            Exit Sub
        ElseIf Rechnungsnummer.Length > 2 And Rechnungsnummer.Length <= 7 Then
            Me.BackColor = BackcolorEingabeNichtOK
            t_Hintergrundfarbe.Start()

            ToolTip.Show("Es existriert keine Rechnung mit der eingegebenen Nummer.", txtRechnungsNr, 0)
            t_ToolTipClose.Start()
            Exit Sub
        Else
            txtRechnungsNr.BackColor = BackcolorEingabeNichtOK
            Me.BackColor = BackcolorEingabeNichtOK
            t_Hintergrundfarbe.Start()

            ToolTip.Show("Die Rechnungsnummer muss eine zusammenhängende Zahlenfolge zwischen 3 und 7 Ziffern sein.", txtRechnungsNr, 0)
            t_ToolTipClose.Start()
            Exit Sub
        End If
    End Sub

    ''' <summary>
    ''' Stopping the timer makes the close a one-shot action.
    ''' </summary>
    Private Sub closeToolTip()
        ToolTip.Hide(txtRechnungsNr)
        t_ToolTipClose.Stop()
    End Sub

    Private Sub t_ToolTipClose_Tick(sender As Object, e As EventArgs) Handles t_ToolTipClose.Tick
        closeToolTip()
    End Sub

    Private Sub t_Hintergrundfarbe_Tick(sender As Object, e As EventArgs) Handles t_Hintergrundfarbe.Tick
        ' The fade ends once the background is pure white; the next hover or focus event sets the
        ' normal colour again.
        If Me.BackColor.ToArgb = Color.White.ToArgb Then
            t_Hintergrundfarbe.Stop()
            Exit Sub
        End If

        Dim RotWert As Integer = Me.BackColor.R
        Dim GruenWert As Integer = Me.BackColor.G
        Dim BlauWert As Integer = Me.BackColor.B

        ' Channels below 255 rise by 16. Example: (255,127,127) becomes (255,143,143), and after 8
        ' ticks it is (255,255,255).
        If RotWert < 255 Then RotWert += 16
        If GruenWert < 255 Then GruenWert += 16
        If BlauWert < 255 Then BlauWert += 16

        txtRechnungsNr.BackColor = Color.FromArgb(RotWert, GruenWert, BlauWert)
        Me.BackColor = Color.FromArgb(RotWert, GruenWert, BlauWert)
    End Sub

    'Designer Functions

    Protected Overrides Sub OnPaint(e As PaintEventArgs)
        ' Only the border is drawn; the background comes from BackColor and the child controls.
        SuchboxRenderer.DrawSuchbox(e.Graphics, Me.ClientRectangle)
    End Sub

End Class

Friend Class SuchboxRenderer
    Private Sub New()
    End Sub

    Friend Shared Sub DrawSuchbox(g As Graphics, bounds As Rectangle)
        DrawBorder(g, bounds)
    End Sub

    Private Shared Sub DrawBorder(g As Graphics, borderbounds As Rectangle)
        Dim DunklerRandFarbwert As Color = Color.DimGray
        Dim HellerRandFarbwert As Color = Color.Silver

        Dim BorderWidth As Integer = 1

        ' ControlPaint takes the sides in the order left, top, right, bottom, so left and top are
        ' dark grey and right and bottom are silver. This gives an inset look.
        ControlPaint.DrawBorder(g, borderbounds, _
        DunklerRandFarbwert, BorderWidth,
        ButtonBorderStyle.Solid,
        DunklerRandFarbwert, BorderWidth,
        ButtonBorderStyle.Solid,
        HellerRandFarbwert, BorderWidth,
        ButtonBorderStyle.Solid,
        HellerRandFarbwert, BorderWidth,
        ButtonBorderStyle.Solid
        )
    End Sub
End Class
