' Draws a tab-style button from a border panel, an inner filler panel and a centred label, and
' uses TabStop as the flag for the active tab. SetAsActive switches between the inactive look and
' the active look; in the active look the filler sits 1 pixel further in and the text moves up and
' left by 1. Entering the control, by keyboard or by a mouse click that calls Focus, activates it.
' ClickOrEnter is raised only when the button was not active before. The mouse handlers on the
' three child parts recolour the panels and, after a completed click, focus the control.
Namespace SaveControls
Class RATabButton

  Public Event ClickOrEnter(ByVal sender As Object, ByVal e As System.EventArgs)

  ''' <summary>
  ''' Set by Load and Click, and cleared by MouseDown and MouseUp. MouseUp focuses the control only
  ''' if a Click came after the last MouseDown.
  ''' </summary>
  Dim mbClicked As Boolean
#Region "    Konstanten"
  Dim COL_BORDER_FOCUSSED As Color = Color.Black
  Dim COL_BORDER_NONACTIVE As Color = Helper.GetColorRAgrey()
  ''' <summary>
  ''' Both border colours come from the same helper, so active and inactive tabs differ only by
  ''' filler colour and inset.
  ''' </summary>
  Dim COL_BORDER_ACTIVE As Color = Helper.GetColorRAgrey()
  Dim COL_FILL_NORMAL As Color = Color.AliceBlue

  Dim COL_FILL_ACTIVE As Color = Color.LightSkyBlue
  Dim COL_FILL_MOUSEMOVING As Color = Color.SkyBlue
  Dim COL_FILL_MOUSEDOWN As Color = Color.DodgerBlue

#End Region


  Private mlTextLeft As Integer
  Private mlTextTop As Integer

  ''' <summary>
  ''' With bReset True, the inactive look is restored and TabStop cleared, whatever Enabled is. With
  ''' False, only an enabled button is activated; a disabled one just loses TabStop. The result
  ''' tells whether either look was applied.
  ''' </summary>
  Public Function SetAsActive(ByVal bReset As Boolean) As Boolean
    Dim bNewSelection As Boolean = False
    If bReset = True Or Me.Enabled Then
      bNewSelection = True
      Me.TabStop = Not bReset
      If bReset = True Then
        panBorder.BackColor = COL_BORDER_NONACTIVE
        panFiller.BackColor = COL_FILL_NORMAL
        panFiller.Location = New System.Drawing.Point(1, 1)
        panFiller.Size = New System.Drawing.Size(Width - 2, Height - 2)
        ' mlTextTop and mlTextLeft hold the centred position from CenterText, so the active look
        ' can offset from it and a reset can return to it.
        lblText.Top = mlTextTop

        lblText.Left = mlTextLeft

      Else
        panBorder.BackColor = COL_BORDER_ACTIVE
        panFiller.BackColor = COL_FILL_ACTIVE
        panFiller.Location = New System.Drawing.Point(2, 2)
        panFiller.Size = New System.Drawing.Size(Width - 4, Height - 4)
        lblText.Top = mlTextTop - 1
        lblText.Left = mlTextLeft - 1
      End If
      lblText.ForeColor = Color.Black
    Else
      Me.TabStop = False
    End If
    Return bNewSelection
  End Function

  Public Overrides Property Text() As String
    Get
      Return lblText.Text
    End Get
    Set(ByVal Value As String)
      lblText.Text = Value
      CenterText()
    End Set
  End Property

  Private Sub RATabButton_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
    CenterText()
  End Sub

  Private Sub CenterText()
      ' CInt rounds halves to even. Width 100 with a label 39 wide gives 30.5, so the label goes
      ' at 30; height 24 with a label 13 high gives 5.5, so it goes at 6.
      mlTextLeft = CInt((Width - lblText.Width) / 2)
      mlTextTop = CInt((Height - lblText.Height) / 2)
    lblText.Left = mlTextLeft
    lblText.Top = mlTextTop
  End Sub

  Private Sub RATabButton_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Enter
    ' SetAsActive, called from ClickOrEnterHandler, overwrites this black border with the active
    ' border colour; only the bold font remains as the focus mark.
    panBorder.BackColor = COL_BORDER_FOCUSSED
    MakeFokusVisible(False)
    ClickOrEnterHandler(sender, e)
  End Sub
  Private Sub MakeFokusVisible(ByVal bReset As Boolean)
    Dim lf As Font
    If bReset Then
      lf = New Font(lblText.Font, FontStyle.Regular)
    Else
      lf = New Font(lblText.Font, FontStyle.Bold)
    End If
    lblText.Font = lf
  End Sub


  Private Sub RATabButton_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Leave
    panBorder.BackColor = COL_BORDER_ACTIVE

    MakeFokusVisible(True)
  End Sub

  Private Sub Control_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles lblText.MouseEnter,
                                                                                              panBorder.MouseEnter,
                                                                                              panFiller.MouseEnter
    panFiller.BackColor = COL_FILL_MOUSEMOVING
  End Sub

  Private Sub Control_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles lblText.MouseLeave, panBorder.MouseLeave,
                                                                                              panFiller.MouseLeave
    If Me.TabStop Then
      panFiller.BackColor = COL_FILL_ACTIVE
    Else
      panFiller.BackColor = COL_FILL_NORMAL
    End If
  End Sub


  Private Sub lblText_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lblText.TextChanged
    CenterText()
  End Sub

  Private Sub RATabButton_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
    panBorder.BackColor = COL_BORDER_NONACTIVE
    panFiller.BackColor = COL_FILL_NORMAL
    Me.TabStop = False
    mbClicked = True
    panFiller.Location = New System.Drawing.Point(1, 1)
    panFiller.Size = New System.Drawing.Size(Width - 2, Height - 2)
  End Sub

  Private Sub Control_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lblText.MouseDown,
                                                                                                                panBorder.MouseDown,
                                                                                                                panFiller.MouseDown
    panBorder.BackColor = COL_BORDER_FOCUSSED
    panFiller.BackColor = COL_FILL_MOUSEDOWN
    mbClicked = False
  End Sub

  Private Sub Control_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lblText.MouseUp, panBorder.MouseUp,
                                                                                                              panFiller.MouseUp
    If mbClicked Then
      Me.Focus()
    End If
    mbClicked = False
    ' The focus colour here comes from MouseDown or Enter. It is replaced by the colours for the
    ' current TabStop state, which also ends the pressed fill.
    If panBorder.BackColor = COL_BORDER_FOCUSSED Then
      If Me.TabStop Then
        panBorder.BackColor = COL_BORDER_ACTIVE
        panFiller.BackColor = COL_FILL_ACTIVE
      Else
        panBorder.BackColor = COL_BORDER_NONACTIVE
        panFiller.BackColor = COL_FILL_NORMAL
      End If
    End If
  End Sub

  Private Sub Control_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lblText.Click, panBorder.Click,
                                                                                                       panFiller.Click
    mbClicked = True
  End Sub


  Private Sub ClickOrEnterHandler(ByVal sender As Object, ByVal e As System.EventArgs)
    ' Holds whether the button was already active. An active button is still redrawn in the active
    ' look, but no ClickOrEnter is raised, so re-entering the current tab does not fire the event
    ' again.
    Dim bOldDisabled As Boolean = Me.TabStop
    Me.TabStop = True
    SetAsActive(False)
    If bOldDisabled Then
      Return
    End If

    RaiseEvent ClickOrEnter(sender, e)
  End Sub

  Private Sub panBorder_SizeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles panBorder.SizeChanged
    ' Resizing the border puts the filler back at the 1-pixel inactive inset, even for an active
    ' tab, until SetAsActive runs again.
    panFiller.Location = New System.Drawing.Point(1, 1)
    panFiller.Size = New System.Drawing.Size(panBorder.Width - 2, panBorder.Height - 2)
  End Sub

End Class
End Namespace
