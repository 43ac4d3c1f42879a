''' <summary>
''' A search box control that takes a search text and starts an external program with that text as
''' its argument, giving colour feedback along the way. Focus and mouse handlers record state in
''' HatFocus and MouseOverControl, and setBackColor turns that state into the resting background. On
''' Enter, or when the button gets focus, ShowFenster checks the text, flashes green or red, and
''' starts a timer that fades the flash to white before the resting colour returns. OnPaint leaves
''' the drawing to SuchboxRenderer, which draws only a border.
''' </summary>
Public Class GegnerSuchBox
  Inherits System.Windows.Forms.UserControl

  ''' <summary>
  ''' The flash colours keep one channel at 255 and the others at 127, so the fade in
  ''' t_Backcolor_Tick reaches white in exactly eight steps of 16.
  ''' </summary>
  Private BackcolorEingabeOK As Color = Color.FromArgb(CType(CType(127, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(127, Byte), Integer))
  Private BackcolorEingabeNichtOK As Color = Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(127, Byte), Integer), CType(CType(127, Byte), Integer))
  Private BackcolorLoad As Color = Color.FromArgb(CType(CType(225, Byte), Integer), CType(CType(225, Byte), Integer), CType(CType(225, Byte), Integer))
  Private backcolorMouseOver As Color = Color.FromArgb(CType(CType(240, Byte), Integer), CType(CType(240, Byte), Integer), CType(CType(240, Byte), Integer))
  Private BackcolorHatFocus As Color = Color.White
  ''' <summary>
  ''' Placeholder shown in italic grey while the box is empty and unfocused; the focus handlers
  ''' compare against it, so typing this exact text is treated as empty.
  ''' </summary>
  Private TextKeinFocus As String = "Gegnersuche"

  ''' <summary>
  ''' Hides the empty-input tooltip after the 2500 ms interval set in the constructor.
  ''' </summary>
  Private WithEvents t_ToolTipClose As New System.Windows.Forms.Timer
  Private WithEvents t_Backcolor As New System.Windows.Forms.Timer

  Private mMouseOverControl, mHatFocus As Boolean

  Private Property MouseOverControl As Boolean
    Get
      Return mMouseOverControl
    End Get
    Set(value As Boolean)
      mMouseOverControl = value
    End Set
  End Property

  ''' <summary>
  ''' Reports focus as true when any of the three child controls holds it, since the user control
  ''' itself rarely does.
  ''' </summary>
  Public Overrides ReadOnly Property Focused As Boolean
    Get
      Return PicGegner.Focused Or TextBox.Focused Or ButtonSuchen.Focused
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

  Private Sub setTextmitFocus()
    TextBox.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    TextBox.ForeColor = System.Drawing.SystemColors.ControlText
  End Sub

  Private Sub setTextohneFocus()
    TextBox.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    TextBox.ForeColor = System.Drawing.SystemColors.ControlDark
  End Sub

  Private Sub TextBox_GotFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBox.GotFocus
    HatFocus = True
    ' Removes the placeholder so typing starts in an empty box; text the user entered stays.
    If TextBox.Text = TextKeinFocus Then
      TextBox.Clear()
    End If
    setBackColor()
    setTextmitFocus()
  End Sub

  Private Sub TextBox_LostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBox.LostFocus
    HatFocus = False
    ' Puts the placeholder back only when nothing was typed.
    If String.IsNullOrEmpty(TextBox.Text) Then TextBox.Text = TextKeinFocus
    setBackColor()
    setTextohneFocus()
  End Sub

  Private Sub TextBox_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox.KeyPress
    ' Character code 13 is Enter; marking it handled keeps the text box from processing the key
    ' itself.
    If Asc(e.KeyChar) = 13 Then
      e.Handled = True
      ShowFenster()
    End If
  End Sub

  Private Sub ShowFenster()
    If String.IsNullOrEmpty(TextBox.Text) Then
      setBackcolorNichtOK()
      ToolTip.Show("Bitte geben Sie zuerst einen Suchtext ein.", TextBox)
      t_ToolTipClose.Start()
      Exit Sub
    Else
      setBackcolorOK()
      ' The executable path is the runtime's exe directory plus a trailing backslash, and the
      ' search text is wrapped between double bars in the /Suchtext: argument.
      System.Diagnostics.Process.Start(System.IO.Path.Combine(common.ramain.RARuntime.Instance.RAAddBackSlash(common.ramain.RARuntime.Instance.RAPlatz.sExePath), "32AGRG.EXE"), "/Suchtext:||" & TextBox.Text & "||")
    End If
  End Sub

  Private Sub setBackcolorOK()
    TextBox.BackColor = BackcolorEingabeOK
    Me.BackColor = BackcolorEingabeOK
    t_Backcolor.Start()
  End Sub

  Private Sub setBackcolorNichtOK()
    TextBox.BackColor = BackcolorEingabeNichtOK
    Me.BackColor = BackcolorEingabeNichtOK
    t_Backcolor.Start()
  End Sub

  Private Sub GegnerSuchBox_Load(sender As Object, e As System.EventArgs) Handles Me.Load
    setBackColor()
    TextBox.Text = TextKeinFocus
  End Sub

  Private Sub t_Backcolor_Tick(sender As System.Object, e As System.EventArgs) Handles t_Backcolor.Tick
    ' The fade ends at pure white: stop first, because setBackColor does nothing while this timer
    ' is enabled.
    If Me.BackColor.ToArgb = Color.White.ToArgb Then
      t_Backcolor.Stop()
      setBackColor()
      Exit Sub
    Else
      Dim r As Integer = Me.BackColor.R
      Dim g As Integer = Me.BackColor.G
      Dim b As Integer = Me.BackColor.B
      ' Starting from 127, a channel rises 127, 143 … 255; a channel already at 255 is left alone.
      If r < 255 Then r = r + 16
      If g < 255 Then g = g + 16
      If b < 255 Then b = b + 16

      TextBox.BackColor = Color.FromArgb(r, g, b)
      Me.BackColor = Color.FromArgb(r, g, b)
    End If
  End Sub

  Private Sub setBackColor()
    ' Skipped during a fade so focus or mouse changes don't cut the flash short; the last tick
    ' restores the resting colour.
    If t_Backcolor.Enabled = True Then
      Exit Sub
    Else
      ' Priority order: focus (white), then mouse hover (light grey), then the idle grey.
      If HatFocus = True Then
        TextBox.BackColor = BackcolorHatFocus
        Me.BackColor = BackcolorHatFocus
      Else
        If MouseOverControl = True Then
          TextBox.BackColor = backcolorMouseOver
          Me.BackColor = backcolorMouseOver
        Else
          TextBox.BackColor = BackcolorLoad
          Me.BackColor = BackcolorLoad
        End If
      End If
    End If
  End Sub

  Private Sub ButtonSuchen_GotFocus(sender As Object, e As System.EventArgs) Handles ButtonSuchen.GotFocus
    ' Focus moves to the text box first, clearing a placeholder, so an untouched box is seen as
    ' empty and gets the red flash and tooltip.
    TextBox.Focus()
    ShowFenster()
  End Sub

  Private Sub TextBox_MouseEnter(sender As Object, e As System.EventArgs) Handles TextBox.MouseEnter, Me.MouseEnter, PicGegner.MouseEnter, ButtonSuchen.MouseEnter
    MouseOverControl = True
    setBackColor()
  End Sub

  Private Sub TextBox_MouseLeave(sender As Object, e As System.EventArgs) Handles TextBox.MouseLeave, TextBox.MouseLeave, Me.MouseLeave, PicGegner.MouseLeave, ButtonSuchen.MouseLeave
    MouseOverControl = False
    setBackColor()
  End Sub

  Private Sub closeToolTip()
    ToolTip.Hide(TextBox)
    t_ToolTipClose.Stop()
  End Sub

  Private Sub t_ToolTipClose_Tick(sender As System.Object, e As System.EventArgs) Handles t_ToolTipClose.Tick
    closeToolTip()
  End Sub

  ''' <summary>
  ''' The base paint is not called, so only the border is drawn over the background.
  ''' </summary>
  Protected Overrides Sub OnPaint(e As System.Windows.Forms.PaintEventArgs)
    SuchboxRenderer.DrawSuchbox(e.Graphics, Me.ClientRectangle)
  End Sub

  Public Sub New()
    ' With these styles the control paints itself through OnPaint instead of the system drawing
    ' it.
    Me.SetStyle(ControlStyles.AllPaintingInWmPaint, True)
    Me.SetStyle(ControlStyles.UserPaint, True)

    ' Dieser Aufruf ist für den Designer erforderlich.
    InitializeComponent()

    ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
    t_ToolTipClose.Interval = 2500
  End Sub
End Class

Friend Class SuchboxRenderer
  ''' <summary>
  ''' The private constructor allows only the shared methods to be used.
  ''' </summary>
  Private Sub New()
  End Sub

  Friend Shared Sub DrawSuchbox(g As Graphics, bounds As Rectangle)
    DrawBorder(g, bounds)
  End Sub

  Private Shared Sub DrawBorder(g As Graphics, borderbounds As Rectangle)
    Dim borderThickness As Integer = 1

    ' ControlPaint takes the sides in the order left, top, right, bottom, so the darker grey is on
    ' top and left and silver on right and bottom.
    ControlPaint.DrawBorder(g, borderbounds,
                  Color.DimGray, borderThickness, ButtonBorderStyle.Solid,
                  Color.DimGray, borderThickness, ButtonBorderStyle.Solid,
                  Color.Silver, borderThickness, ButtonBorderStyle.Solid,
                  Color.Silver, borderThickness, ButtonBorderStyle.Solid)
  End Sub
End Class
