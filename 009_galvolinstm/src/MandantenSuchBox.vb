Imports System.ComponentModel
Imports System.Drawing.Drawing2D
Imports galvolin.common.ramain

''' <summary>
''' Eine Suchbox um nach Mandanten zu suchen.
''' Suche wird durch ENTER oder den Suchbutton ausgeloest.
''' </summary>
Public Class MandantenSuchBox

#Region "Members, Properties"
    ''' <summary>
	''' Die Hintergrundfarbe wenn ENTER bei der Eingabe gedrueckt wird UND die Eingabe NICHT LEER ist.
	''' </summary>
    Private BackcolorEingabeOK As Color = Color.FromArgb(&H7F, &HFF, &H7F)
	''' <summary>
	''' Die Hintergrundfarbe wenn ENTER bei der Eingabe gedrueckt wird UND die Eingabe LEER ist.
	''' </summary>
    Private BackcolorEingabeNichtOK As Color = Color.FromArgb(&HFF, &H7F, &H7F)
	''' <summary>
	''' Die Standard Hintergrundfarbe.
	''' </summary>
    Private BackcolorLoad As Color = Color.FromArgb(225, 225, 225)
	''' <summary>
	''' Die Hintergrundfarbe, wenn der MouseOver auf dem Control ist.
	''' </summary>
    Private backcolorMouseOver As Color = Color.FromArgb(240, 240, 240)
	''' <summary>
	''' Die Hintergrundfarbe, wenn das Control den Focus hat.
	''' </summary>
    Private BackcolorHatFocus As Color = Color.White
    ''' <summary>
    ''' Wenn die Textbox keinen Focus oder Text hat.
    ''' </summary>
    Private TextKeinFocus As String = "Mandantensuche"
	''' <summary>
	''' Die Zeit, nach welcher das Tool-Tip geschlossen wird.
	''' </summary>
    Private WithEvents t_ToolTipClose As New Timer
	''' <summary>
	''' Die Zeit, die bestimmt mit welche Geschwindigkeit die Hintergrundfarbe zurueck gesetzt wird.
	''' </summary>
    Private WithEvents t_Backcolor As New Timer
	''' <summary>
	''' Ob die Maus im Child-Control ist.
	''' </summary>
    Private mMouseOverControl As Boolean

	''' <summary>
	''' Ob der Text gerade editiert wird.
	''' </summary>
    Private mHatFocus As Boolean

	''' <summary>
	''' Ob eines der Child-Controls den Focus hat.
	''' </summary>
    Public Overrides ReadOnly Property Focused As Boolean
        Get
            ' Reports focus held by any of the child controls.
            Return PicMandanten.Focused Or TextBox.Focused Or ButtonSuchen.Focused
        End Get
    End Property
	Public Property HatFocus() As Boolean
        Get
			Return mHatFocus
        End Get
        Set(Value As Boolean)
			mHatFocus = Value
        End Set
    End Property
#End Region

#Region "Private Methods"
	Private Sub setTextmitFocus()
		Me.TextBox.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.TextBox.ForeColor = System.Drawing.SystemColors.ControlText
	End Sub
	Private Sub setTextohneFocus()
		Me.TextBox.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		Me.TextBox.ForeColor = System.Drawing.SystemColors.ControlDark
	End Sub
	Private Sub TextBox_GotFocus(sender As Object, e As System.EventArgs) Handles TextBox.GotFocus
        HatFocus = True
		' Typed text that equals the placeholder is treated as the placeholder and cleared.
		If TextBox.Text = Me.TextKeinFocus Then TextBox.Clear()
		Me.setBackColor()
		Me.setTextmitFocus()
	End Sub

	Private Sub TextBox_LostFocus(sender As Object, e As System.EventArgs) Handles TextBox.LostFocus
        HatFocus = False
        If String.IsNullOrEmpty(TextBox.Text) Then TextBox.Text = Me.TextKeinFocus
        Me.setBackColor()
        Me.setTextohneFocus()
    End Sub

    Private Sub TextBox_KeyPress(sender As Object, e As KeyPressEventArgs) Handles TextBox.KeyPress
        ' Enter is character 13. Marking it handled keeps it out of the text box.
        If Asc(e.KeyChar) = 13 Then
            e.Handled = True
            ShowFenster()
        End If
    End Sub

	Private Sub ShowFenster()
		' Only an empty string is refused. Text of only spaces still starts the search.
		If String.IsNullOrEmpty(TextBox.Text) Then
			Me.setBackcolorNichtOK()
			ToolTip.Show("Bitte geben Sie zuerst einen Suchtext ein.", TextBox)
			t_ToolTipClose.Start()
		Else
			Me.setBackcolorOK()
			Process.Start(
				System.IO.Path.Combine(RARuntime.Instance.RAAddBackSlash(RARuntime.Instance.RAPlatz.sExePath), "32AGRM.EXE"),
				"/Suchtext:||" & TextBox.Text.Replace("""", "") & "||")
		End If
	End Sub

    Private Sub setBackcolorOK()
        TextBox.BackColor = Me.BackcolorEingabeOK
        Me.BackColor = Me.BackcolorEingabeOK
        t_Backcolor.Start()
    End Sub

    Private Sub setBackcolorNichtOK()
        TextBox.BackColor = Me.BackcolorEingabeNichtOK
        Me.BackColor = Me.BackcolorEingabeNichtOK
        t_Backcolor.Start()
    End Sub

	Private Sub MandantenSuchBox_Load(sender As Object, e As System.EventArgs) Handles Me.Load
		setBackColor()
		TextBox.Text = TextKeinFocus
	End Sub

	Private Sub t_Backcolor_Tick(sender As Object, e As System.EventArgs) Handles t_Backcolor.Tick
		' Fades the flash colour back to white. Each tick adds 16 to every channel below 255, so
		' every start channel must be 255 minus a multiple of 16, or FromArgb would get a value
		' above 255. Example: 127 reaches 255 after eight ticks.
		If Me.BackColor.ToArgb = Color.White.ToArgb Then
			' Stop the timer first, because setBackColor does nothing while the timer is enabled.
			t_Backcolor.Stop()
			Me.setBackColor()
		Else
			Dim R, G, B As Integer
			R = Me.BackColor.R
			G = Me.BackColor.G
			B = Me.BackColor.B
			If R < 255 Then R += 16
			If G < 255 Then G += 16
			If B < 255 Then B += 16
			TextBox.BackColor = Color.FromArgb(R, G, B)
			Me.BackColor = Color.FromArgb(R, G, B)
		End If
	End Sub

	Private Sub setBackColor()
		' While a flash is fading, focus and mouse changes leave the colour alone, and the last
		' tick applies the state colour. Focus wins over mouse-over, which wins over the default.
		If Not t_Backcolor.Enabled = True Then
			If HatFocus = True Then
				TextBox.BackColor = Me.BackcolorHatFocus
				Me.BackColor = Me.BackcolorHatFocus
			ElseIf Me.MouseOverControl = True Then
				TextBox.BackColor = Me.backcolorMouseOver
				Me.BackColor = Me.backcolorMouseOver
			Else
				TextBox.BackColor = Me.BackcolorLoad
				Me.BackColor = Me.BackcolorLoad
			End If
		End If
	End Sub

    Private Sub ButtonSuchen_GotFocus(sender As Object, e As EventArgs) Handles ButtonSuchen.GotFocus
        ' Focusing the text box first clears the placeholder, so an untouched box counts as empty
        ' below.
        TextBox.Focus()
        ShowFenster()
    End Sub

	Private Property MouseOverControl() As Boolean
        Get
            Return mMouseOverControl
        End Get
        Set(value As Boolean)
			mMouseOverControl = value
        End Set
    End Property

    Private Sub TextBox_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.MouseEnter, TextBox.MouseEnter, PicMandanten.MouseEnter, ButtonSuchen.MouseEnter
		Me.MouseOverControl = True
		Me.setBackColor()
	End Sub

	Private Sub TextBox_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.MouseLeave, TextBox.MouseLeave, TextBox.MouseLeave, PicMandanten.MouseLeave, ButtonSuchen.MouseLeave
        Me.MouseOverControl = False
		Me.setBackColor()
	End Sub

	Private Sub closeToolTip()
		ToolTip.Hide(TextBox)
		t_ToolTipClose.Stop()
	End Sub

	Private Sub t_ToolTipClose_Tick(sender As Object, e As System.EventArgs) Handles t_ToolTipClose.Tick
		closeToolTip()
	End Sub

    ''' <summary>
    ''' Custom Paint.
    ''' </summary>
    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        ' MyBase.OnPaint is not called, so Paint handlers are not raised.
        SuchboxRenderer.DrawSuchbox(e.Graphics, Me.ClientRectangle)
    End Sub

#End Region

#Region "Public Methods"
    Public Sub New()

        ' The control paints itself in WM_PAINT without a separate background erase.
        Me.SetStyle(ControlStyles.AllPaintingInWmPaint, True)
        Me.SetStyle(ControlStyles.UserPaint, True)
		' Dieser Aufruf ist fuer den Designer erforderlich.
        InitializeComponent()
		' The fade timer keeps the default interval of 100 ms, so a full fade of eight ticks takes
		' about 0.8 s.
		t_ToolTipClose.Interval = 2500
	End Sub
#End Region

End Class
