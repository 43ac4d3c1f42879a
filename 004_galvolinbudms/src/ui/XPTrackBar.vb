' Implements a horizontal track-bar user control that draws its own tick marks, thumb bitmap and
' focus rectangle, and takes input from the keyboard, mouse drags and two repeat buttons. The
' keyboard, drag and button paths change the value through the Value property, which clamps to
' Min..Max and either raises ValueChanged at once or, while m_bDoNotRaiseChanged is set, records a
' pending change for the mouse-up handlers to raise. m_rcSliderRange is recomputed by
' SetSliderRangeRectangle on resize and on every paint. GetFactor, GetValueRectangle and
' ValueFromX use it to map values to pixels and back. The repeat buttons pass their direction to
' tmrClick through its Tag, and the timer keeps stepping the value until the button is released.
Imports galvolin.common.contracts
Imports galvolin.common.ramain

Namespace ui
    Public Class XPTrackBar
        Public Enum EnumTickStyle
            ets_BottomRight
            ets_TopLeft
            ets_Both
            ets_NoTicks
        End Enum
        Public Enum EnumTextPosition
            etp_AboveLeft
            etp_BelowRight
        End Enum

        Private Const m_clSliderWidth As Integer = 16
        ''' <summary>
        ''' Pixel width of the thumb bitmap, taken from the resource in the constructor; half of it
        ''' is used to inset the slider range so the thumb stays inside the control at Min and Max.
        ''' </summary>
        Private m_lSliderWidth As Integer
        Private m_lValue As Integer = 0
        Private m_lMin As Integer = 0
        Private m_lMax As Integer = 10
        Private m_lLargeChange As Integer = 5
        Private m_lSmallChange As Integer = 1
        Private m_lTickFrequency As Integer = 1
        Private m_TickStyle As EnumTickStyle = EnumTickStyle.ets_Both
        Private m_TextPosition As EnumTextPosition = EnumTextPosition.etp_AboveLeft
        Private m_Text As String = String.Empty
        Private m_ptParent As POINTAPI
        Private m_bFirstClick As Boolean = False
        Private m_bHideSlider As Boolean
        Private m_ToolTextBox As Object
        Private m_bMouseDn As Boolean
        Private m_ptMouseStart As Point
        ''' <summary>
        ''' Horizontal band the thumb centre travels along: value Min maps to its Left and Max to
        ''' its Right.
        ''' </summary>
        Private m_rcSliderRange As Rectangle
        ''' <summary>
        ''' While True, the Value setter does not raise ValueChanged but sets m_bValueChanged, so a
        ''' drag or a held button can report one change when the mouse is released.
        ''' </summary>
        Private m_bDoNotRaiseChanged As Boolean
        ''' <summary>
        ''' Pending-change flag set by the Value setter while events are deferred, and cleared when
        ''' ValueChanged is finally raised.
        ''' </summary>
        Private m_bValueChanged As Boolean
        Private m_ButtonsVisible As Boolean
        Private m_bNeedsToRaiseEventChange As Boolean
        Public Event ValueChanged As EventHandler
        Public Shadows Event Click As EventHandler
        Public Shadows Event Scroll As EventHandler
        ''' <summary>
        ''' Modifier state from the last key event; a left click with Shift, Ctrl or Alt held does
        ''' not start a drag.
        ''' </summary>
        Private m_bShiftControlAlt As Boolean
        ''' <summary>
        ''' Set by OnPreviewKeyDown when the key is not one the control uses; OnLeave then skips the
        ''' base Leave handling.
        ''' </summary>
        Private m_LooseFocus As Boolean

        Public Sub New()
            InitializeComponent()
            ' The Tag doubles as a direction index: ButtonClick turns 0 into a step of
            ' -SmallChange and 1 into +SmallChange.
            Panel1.Tag = 0
            Panel2.Tag = 1
            m_lSliderWidth = My.Resources.Slider.Width
        End Sub

        ''' <summary>
        ''' Starts auto-repeat for a held button. Capturing the mouse makes sure the panel gets
        ''' MouseUp even if the pointer leaves it. The first tick waits 250 ms per KeyboardDelay
        ''' unit plus one, so setting 0 gives 250 ms and setting 3 gives 1000 ms. If the setting
        ''' can't be read, lDelay stays 0.
        ''' </summary>
        Private Sub Button_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs) Handles Panel1.MouseDown, Panel2.MouseDown
            Tools.clsDebug().Trace(XPtraceSysDebug.MethodEntry, "Button_MouseDown", "XPTrackBar, " & If(CInt(CType(sender, Panel).Tag) = 0, "[-]", "[+]"))
            Try
                tmrClick.Enabled = False
                CType(sender, Panel).Capture = True
                m_bFirstClick = True
                tmrClick.Tag = CType(sender, Panel).Tag
                Dim lDelay As Integer = 0
                Try
                    lDelay = SystemInformation.KeyboardDelay
                Catch
                End Try
                tmrClick.Interval = 250 * (lDelay + 1)
                tmrClick.Enabled = True
            Catch ex As Exception
                Tools.ErrorMessage(ex, True)
            Finally
                Tools.clsDebug().Trace(XPtraceSysDebug.MethodExit, "Button_MouseDown", "XPTrackBar")
            End Try
        End Sub

        ''' <summary>
        ''' Stops the repeat and always applies one more step. That step raises ValueChanged itself
        ''' if it moves the value. If it does not, for example because the value is already at a
        ''' limit, a change left pending by the timer ticks is raised here instead.
        ''' </summary>
        Private Sub Button_MouseUp(ByVal sender As Object, ByVal e As MouseEventArgs) Handles Panel1.MouseUp, Panel2.MouseUp
            Tools.clsDebug().Trace(XPtraceSysDebug.MethodEntry, "Button_MouseUp", "XPTrackBar," & If(CInt(CType(sender, Panel).Tag) = 0, "[-]", "[+]"))
            Try
                tmrClick.Enabled = False
                CType(sender, Panel).Capture = False
                ButtonClick(CInt(CType(sender, Panel).Tag))
                If m_bValueChanged Then
                    m_bValueChanged = False
                    If m_bNeedsToRaiseEventChange Then
                        RaiseEvent ValueChanged(Me, EventArgs.Empty)
                    End If
                End If
                m_bFirstClick = False
            Catch ex As Exception
                Tools.ErrorMessage(ex, True)
            Finally
                Tools.clsDebug().Trace(XPtraceSysDebug.MethodExit, "Button_MouseUp", "XPTrackBar")
            End Try
        End Sub

        Private Sub ButtonClick(ByVal Index As Integer)
            ' 2 * Index - 1 gives -1 for the minus panel (Tag 0) and +1 for the plus panel (Tag
            ' 1). With Value 9, SmallChange 1 and Max 10, the plus button gives Min(Max(10, Min),
            ' 10) = 10.
            Value = Math.Min(Math.Max(Value + (2 * Index - 1) * m_lSmallChange, Min), Max)
            Me.Refresh()
        End Sub

        Public Property Max() As Integer
            Get
                Return m_lMax
            End Get
            Set(ByVal value As Integer)
                m_lMax = value
                m_lMin = Math.Min(m_lMin, m_lMax)
                m_lValue = Math.Min(m_lValue, m_lMax)
                Me.Refresh()
            End Set
        End Property

        Public Property Min() As Integer
            Get
                Return m_lMin
            End Get
            Set(ByVal value As Integer)
                m_lMin = value
                m_lMax = Math.Max(m_lMin, m_lMax)
                m_lValue = Math.Max(m_lMin, m_lValue)
                Me.Refresh()
            End Set
        End Property

        Public Property Value() As Integer
            Get
                Return m_lValue
            End Get
            Set(ByVal value As Integer)
                Dim lOldValue As Integer
                Dim bRefresh As Boolean = (lOldValue = m_lValue)
                lOldValue = m_lValue
                ' Out-of-range input is clamped rather than rejected: with Min 0 and Max 10,
                ' setting 15 stores 10.
                m_lValue = Math.Min(m_lMax, Math.Max(m_lMin, value))
                If lOldValue <> m_lValue Then
                    Tools.EA_DeBug("value LET", CStr(lOldValue) & " | " & CStr(value) & " => " & CStr(m_lValue), "Event: " & CStr(m_bDoNotRaiseChanged))
                    ' During a drag or button repeat the change is only recorded. Otherwise
                    ' ValueChanged is raised straight away and any older pending flag is cleared.
                    If m_bDoNotRaiseChanged Then
                        m_bValueChanged = True
                        m_bNeedsToRaiseEventChange = True
                    Else
                        m_bValueChanged = False
                        RaiseEvent ValueChanged(Me, EventArgs.Empty)
                    End If
                End If
                If bRefresh Then
                    Me.Refresh()
                End If
            End Set
        End Property

        ''' <summary>
        ''' Fraction of the range covered by lValue, 0.0 at Min and 1.0 at Max. With Min 0, Max 10
        ''' and value 5 it gives 0.5. The Max(1, ...) keeps the divisor non-zero when Min equals
        ''' Max.
        ''' </summary>
        Private Function GetFactor(ByVal lValue As Integer) As Double
            Return (lValue - m_lMin) / Math.Max(1, m_lMax - m_lMin)
        End Function

        Public ReadOnly Property GetNumTicks() As Integer
            Get
                ' Integer division, so a partial last interval is dropped: range 0..10 with
                ' frequency 3 gives 3. TickFrequency is kept at 1 or more by its setter, so this
                ' never divides by zero.
                Return (m_lMax - m_lMin) \ m_lTickFrequency
            End Get
        End Property

        Public Property LargeChange() As Integer
            Get
                Return m_lLargeChange
            End Get
            Set(ByVal value As Integer)
                ' Step sizes and tick frequency are forced to at least 1, so key presses always
                ' move and the tick loop always advances.
                m_lLargeChange = Math.Max(1, value)
                Me.Refresh()
            End Set
        End Property

        Public Property SmallChange() As Integer
            Get
                Return m_lSmallChange
            End Get
            Set(ByVal value As Integer)
                m_lSmallChange = Math.Max(1, value)
                Me.Refresh()
            End Set
        End Property

        Public Property TickFrequency() As Integer
            Get
                Return m_lTickFrequency
            End Get
            Set(ByVal value As Integer)
                m_lTickFrequency = Math.Max(1, value)
                Me.Refresh()
            End Set
        End Property

        Public Property TickStyle() As EnumTickStyle
            Get
                Return m_TickStyle
            End Get
            Set(ByVal value As EnumTickStyle)
                m_TickStyle = value
                Me.Refresh()
            End Set
        End Property

        Public Property TextPosition() As EnumTextPosition
            Get
                Return m_TextPosition
            End Get
            Set(ByVal value As EnumTextPosition)
                m_TextPosition = value
                Me.Refresh()
            End Set
        End Property

        Public Property ButtonsVisible() As Boolean
            Get
                Return m_ButtonsVisible
            End Get
            Set(ByVal value As Boolean)
                m_ButtonsVisible = value
                Me.SuspendLayout()
                Panel1.Visible = value
                Panel2.Visible = value
                Me.ResumeLayout(True)
                Me.Refresh()
            End Set
        End Property

        Protected Overrides Sub OnTextChanged(ByVal e As EventArgs)
            MyBase.OnTextChanged(e)
            ' The tooltip is shown again with the new text only when m_ToolTextBox is set;
            ' otherwise it is hidden.
            ShowToolTip(m_ToolTextBox IsNot Nothing, -1)
        End Sub

        ''' <summary>
        ''' Empty text always hides the tooltip. When X is 0 or more, the tip is placed at that X,
        ''' either 1.5 font heights above the slider range or 2 pixels below it, depending on
        ''' TextPosition. When X is negative, ToolTip.Show places it.
        ''' </summary>
        Private Sub ShowToolTip(ByVal bShow As Boolean, Optional ByVal X As Integer = -1)
            If Len(Text) = 0 Then
                bShow = False
            End If
            If bShow Then
                If X >= 0 Then
                    Dim Y As Integer
                    Select Case TextPosition
                        Case EnumTextPosition.etp_AboveLeft
                            Y = m_rcSliderRange.Top - CInt(1.5 * MyBase.Font.GetHeight())
                        Case Else
                            Y = m_rcSliderRange.Bottom + 2
                    End Select
                    ToolTip1.Show(Text, Me, X, Y)
                    Exit Sub
                End If
                ToolTip1.Show(Text, Me)
                Exit Sub
            End If
            ToolTip1.Hide(Me)
        End Sub

        Protected Overrides Sub OnPreviewKeyDown(ByVal e As PreviewKeyDownEventArgs)
            Tools.EA_DeBug("OnPreviewKeyDown")
            MyBase.OnPreviewKeyDown(e)
            m_LooseFocus = False
            ' Left/Down and minus keys step down and Up/Right and plus keys step up by
            ' SmallChange. PageDown (Keys.Next) and PageUp (Keys.Prior) move by LargeChange. The
            ' Value setter clamps every result to the range.
            Select Case e.KeyCode
                Case Keys.Left, Keys.Down, Keys.Subtract, Keys.OemMinus
                    Value = Value - m_lSmallChange
                    Me.Refresh()
                Case Keys.Up, Keys.Right, Keys.Add, Keys.Oemplus
                    Value = Value + m_lSmallChange
                    Me.Refresh()
                Case Keys.Next
                    Value = Value - m_lLargeChange
                    Me.Refresh()
                Case Keys.Prior
                    Value = Value + m_lLargeChange
                    Me.Refresh()
                Case Else
                    ' Any other key marks the control as allowed to give up focus, which OnLeave
                    ' reads.
                    m_LooseFocus = True
            End Select
            m_bShiftControlAlt = e.Shift Or e.Control Or e.Alt
        End Sub

        Protected Overrides Sub OnLeave(ByVal e As EventArgs)
            ' Base Leave handling, and with it the Leave event, runs only when no key has been
            ' previewed yet or the last previewed key was one of the stepping keys.
            If Not m_LooseFocus Then
                MyBase.OnLeave(e)
                m_LooseFocus = False
            End If
        End Sub

        Protected Overrides Sub OnLostFocus(ByVal e As EventArgs)
            MyBase.OnLostFocus(e)
            Tools.EA_DeBug("OnLostFocus")
            ' Focus changes repaint so that PaintControl adds or removes the focus rectangle.
            Me.Refresh()
        End Sub

        Protected Overrides Sub OnGotFocus(ByVal e As EventArgs)
            MyBase.OnGotFocus(e)
            Me.Refresh()
        End Sub

        Protected Overrides Sub OnKeyUp(ByVal e As KeyEventArgs)
            MyBase.OnKeyUp(e)
            m_bShiftControlAlt = e.Shift Or e.Control Or e.Alt
        End Sub

        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            MyBase.OnPaint(e)
            PaintControl(e)
        End Sub

        ''' <summary>
        ''' Smallest integer n with n * dDivisor &gt;= dValue. CLng rounds to nearest, so a low
        ''' result is bumped by one. Ceil(7, 5): 1.4 rounds to 1, and 5 &lt; 7 gives 2. Ceil(13, 5):
        ''' 2.6 rounds to 3, and 15 &gt;= 13 keeps 3.
        ''' </summary>
        Private Function Ceil(ByVal dValue As Double, ByVal dDivisor As Double) As Double
            Dim dResult As Double = CLng(dValue / dDivisor)
            If dResult * dDivisor < dValue Then
                dResult += 1
            End If
            Return dResult
        End Function

        Private Function GetValueRectangle(ByVal lValue As Integer, ByVal bSlider As Boolean) As Rectangle
            Dim rc As Rectangle
            ' Pixel X for lValue along the slider range. With range Left 8, Width 184 and factor
            ' 0.5, lX = 100.
            Dim lX As Integer = m_rcSliderRange.Left + CInt(m_rcSliderRange.Width * GetFactor(lValue))
            ' Without bSlider only the X position matters, carried in a zero-sized rectangle. With
            ' bSlider it is the thumb bitmap's box, centred on lX horizontally and in the client
            ' area vertically.
            If Not bSlider Then
                rc = New Rectangle(lX, 0, 0, 0)
            Else
                Dim bmpSlider As Bitmap = My.Resources.Slider
                rc = New Rectangle(lX - m_lSliderWidth \ 2, (Me.ClientSize.Height - bmpSlider.Height) \ 2, m_lSliderWidth, bmpSlider.Height)
            End If
            Return rc
        End Function

        Private Sub PaintControl(ByVal e As PaintEventArgs)
            Dim rc As Rectangle, rcButtons As Rectangle
            Dim lHeight As Integer, lLeft As Integer, lTick As Integer, lTop As Integer, lBottom As Integer
            Try
                ' The whole client area is repainted from scratch, and the range rectangle is
                ' recomputed first so painting follows the current size and button visibility.
                e.Graphics.Clear(Me.BackColor)
                lHeight = 0
                SetSliderRangeRectangle()
                If m_TickStyle <> EnumTickStyle.ets_NoTicks Then
                    ' Ticks are inset by an eighth of the range height. BottomRight draws from the
                    ' middle down, TopLeft from the top down to the middle, and Both draws almost
                    ' the full height.
                    Dim lOffset As Integer = (m_rcSliderRange.Bottom - m_rcSliderRange.Top) \ 8
                    Select Case m_TickStyle
                        Case EnumTickStyle.ets_Both
                            lTop = m_rcSliderRange.Top + lOffset
                            lBottom = m_rcSliderRange.Bottom - lOffset
                        Case EnumTickStyle.ets_BottomRight
                            lTop = (m_rcSliderRange.Top + m_rcSliderRange.Bottom) \ 2
                            lBottom = m_rcSliderRange.Bottom - lOffset
                        Case EnumTickStyle.ets_TopLeft
                            lTop = m_rcSliderRange.Top + lOffset
                            lBottom = (m_rcSliderRange.Top + m_rcSliderRange.Bottom) \ 2
                    End Select
                    ' Ticks sit on multiples of TickFrequency from the first one at or above Min
                    ' up to Max. With Min 3, Max 20 and frequency 5 they are drawn at 5, 10, 15
                    ' and 20.
                    For lTick = CInt(Ceil(m_lMin, m_lTickFrequency) * m_lTickFrequency) To m_lMax Step m_lTickFrequency
                        rc = GetValueRectangle(lTick, False)
                        e.Graphics.DrawLine(Pens.Black, rc.Left, lTop, rc.Left, lBottom)
                    Next
                End If
                rc = GetValueRectangle(m_lMin, False)
                lLeft = rc.Left
                rc = GetValueRectangle(m_lMax, False)
                rc.Width = rc.Left + 2 - lLeft
                rc.X = lLeft
                rc.Y = (m_rcSliderRange.Bottom + m_rcSliderRange.Top - lHeight) \ 2
                rc.Height = lHeight
                rc = New Rectangle(m_rcSliderRange.Left, (m_rcSliderRange.Height - lHeight) \ 2, m_rcSliderRange.Width, lHeight)
                e.Graphics.FillRectangle(New SolidBrush(Me.BackColor), rc)
                ControlPaint.DrawBorder3D(e.Graphics, rc, Border3DStyle.Adjust Or Border3DStyle.Sunken)
                If Me.Focused Then
                    ' rcButtons is left at its default empty value, so the focus rectangle covers
                    ' the slider range widened by one pixel on the left and two on the right.
                    Dim rcFocus As Rectangle = m_rcSliderRange
                    rcFocus.X = rcButtons.Left + m_rcSliderRange.Left - 1
                    rcFocus.Width = rcButtons.Right + m_rcSliderRange.Right + 2 - rcFocus.X
                    ControlPaint.DrawFocusRectangle(e.Graphics, rcFocus)
                End If
                ' m_bHideSlider lets a paint skip the thumb image.
                If Not m_bHideSlider Then
                    rc = GetSliderRectangle()
                    e.Graphics.DrawImage(My.Resources.Slider, rc)
                End If
            Catch ex As Exception
                Tools.ErrorMessage(ex, True)
            End Try
        End Sub

        Private Function GetSliderRectangle() As Rectangle
            Dim rc As Rectangle = GetValueRectangle(m_lValue, True)
            Return rc
        End Function

        Private Sub SetSliderRangeRectangle()
            ' The band is as tall as the buttons or the thumb bitmap, whichever is taller, and is
            ' centred vertically.
            Dim lHeight As Integer = Math.Max(Panel1.Height, My.Resources.Slider.Height)
            With m_rcSliderRange
                ' The range is inset by half a thumb width on each side, so the thumb fits at both
                ' ends. With no buttons, a 200-pixel-wide control and a 16-pixel thumb, X = 8 and
                ' Width = 184, so the thumb spans 0..16 at Min and 184..200 at Max. With buttons,
                ' the same inset is taken from the gap between Panel1 and Panel2.
                If m_ButtonsVisible Then
                    .X = Panel1.Right + m_lSliderWidth \ 2
                    .Width = Panel2.Left - Panel1.Right - m_lSliderWidth
                Else
                    .X = m_lSliderWidth \ 2
                    .Width = Me.ClientSize.Width - m_lSliderWidth
                End If
                .Y = (Me.ClientSize.Height - lHeight) \ 2
                .Height = lHeight
            End With
        End Sub

        Protected Overrides Sub OnSizeChanged(ByVal e As EventArgs)
            MyBase.OnSizeChanged(e)
            SetSliderRangeRectangle()
            Me.Refresh()
        End Sub

        ''' <summary>
        ''' Containment test built on RARuntime's RABetween for each axis against the rectangle's
        ''' edges.
        ''' </summary>
        Private Function PtInRectangleangle(ByVal pt As Point, ByVal rc As Rectangle) As Boolean
            Dim bResult As Boolean = RARuntime.Instance.RABetween(pt.X, rc.Left, rc.Right) And RARuntime.Instance.RABetween(pt.Y, rc.Top, rc.Bottom)
            Return bResult
        End Function

        Private Function PtInRectangleangle2(ByVal X As Integer, ByVal Y As Integer, ByVal rc As Rectangle) As Boolean
            Dim bResult As Boolean = RARuntime.Instance.RABetween(X, rc.Left, rc.Right) And RARuntime.Instance.RABetween(Y, rc.Top, rc.Bottom)
            Return bResult
        End Function

        Protected Overrides Sub OnMouseDown(ByVal e As MouseEventArgs)
            MyBase.OnMouseDown(e)
            ' m_bMouseDn is set for any plain left click, so moving the mouse afterwards drags the
            ' value even if the press missed the thumb. Only a press on the thumb captures the
            ' mouse and shows the tooltip at the thumb.
            If e.Button = MouseButtons.Left AndAlso Not m_bShiftControlAlt Then
                m_bMouseDn = True
                If PtInRectangleangle2(e.X, e.Y, GetSliderRectangle()) Then
                    m_ptMouseStart.X = e.X
                    m_ptMouseStart.Y = e.Y
                    Me.Capture = True
                    Dim rc As Rectangle = GetValueRectangle(m_lValue, False)
                    ShowToolTip(True, rc.Left)
                    Me.Refresh()
                End If
            End If
        End Sub

        ''' <summary>
        ''' Inverse of GetFactor: the offset into the range is clamped to 0..1, scaled to Max - Min
        ''' and rounded by CInt. With Left 8, Right 192, Min 0 and Max 10, X = 100 gives 92 / 184 =
        ''' 0.5, so the value is 5. Any X left of the range gives Min.
        ''' </summary>
        Private Function ValueFromX(ByVal X As Integer) As Integer
            Dim lValue As Integer = m_lMin + CInt(Math.Min(1.0, Math.Max(0.0, (X - m_rcSliderRange.Left) / Math.Max(1, m_rcSliderRange.Right - m_rcSliderRange.Left))) * (m_lMax - m_lMin))
            Return lValue
        End Function

        Protected Overrides Sub OnMouseMove(ByVal e As MouseEventArgs)
            Try
                MyBase.OnMouseMove(e)
                If m_bMouseDn Then
                    Dim lOldValue As Integer = Value
                    ' Events are deferred during the drag, so listeners get Scroll on each move
                    ' and a single ValueChanged on mouse-up.
                    m_bDoNotRaiseChanged = True
                    Value = ValueFromX(e.X)
                    If Not lOldValue.Equals(m_lValue) Then
                        Dim rc As Rectangle
                        RaiseEvent Scroll(Me, EventArgs.Empty)
                        m_bDoNotRaiseChanged = False
                        m_bHideSlider = True
                        ' Only the old and new thumb boxes are invalidated, and Update paints them
                        ' at once so the thumb follows the pointer without repainting the whole
                        ' control.
                        rc = GetValueRectangle(lOldValue, True)
                        Me.Invalidate(rc, False)
                        m_bHideSlider = False
                        rc = GetValueRectangle(m_lValue, True)
                        ShowToolTip(True, rc.Left)
                        Tools.EA_DeBug("OnMouseMove", "XPTrackBar", "Invalidate", m_bHideSlider.ToString(), rc.ToString())
                        Me.Invalidate(rc, False)
                        Me.Update()
                    End If
                End If
            Catch ex As Exception
                Tools.ErrorMessage(ex, True)
            End Try
        End Sub

        Protected Overrides Sub OnMouseUp(ByVal e As MouseEventArgs)
            MyBase.OnMouseUp(e)
            Dim bScrolled As Boolean
            ' Releasing inside the slider range sets the value from the release X and counts as a
            ' scroll. Releasing outside it keeps the last dragged value.
            If m_bMouseDn AndAlso PtInRectangleangle2(e.X, e.Y, m_rcSliderRange) Then
                Value = ValueFromX(e.X)
                bScrolled = True
            End If
            ShowToolTip(False, -1)
            Me.Refresh()
            m_bMouseDn = False
            Me.Capture = False
            If bScrolled Then
                RaiseEvent Scroll(Me, EventArgs.Empty)
            End If
            ' Raises the ValueChanged left pending by the drag, after capture is released and
            ' Scroll has fired.
            If m_bValueChanged Then
                m_bValueChanged = False
                RaiseEvent ValueChanged(Me, EventArgs.Empty)
            End If
        End Sub

        Private Sub tmrClick_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles tmrClick.Tick
            ' The static bInTick flag stops a tick from running while an earlier one is still
            ' inside ButtonClick.
            Static bInTick As Boolean
            Dim lInterval As Integer = SystemInformation.KeyboardSpeed
            If Not bInTick Then
                bInTick = True
                ' KeyboardSpeed 0 would divide by zero, so 50 is used and gives a 20 ms repeat. A
                ' speed of 31 gives 1000 \ 31 = 32 ms.
                If lInterval = 0 Then
                    lInterval = 50
                End If
                lInterval = 1000 \ lInterval
                ' The first tick after a press switches to DoubleClickTime as a second pause, and
                ' later ticks use the keyboard repeat rate.
                If m_bFirstClick Then
                    tmrClick.Interval = SystemInformation.DoubleClickTime
                    m_bFirstClick = False
                Else
                    tmrClick.Interval = lInterval
                End If
                m_bDoNotRaiseChanged = True
                Try
                    ' Changes made by the timer are deferred, so a held button raises ValueChanged
                    ' only when Button_MouseUp runs. If the Tag can't be converted, the step falls
                    ' back to the minus direction.
                    ButtonClick(CInt(tmrClick.Tag))
                Catch
                    ButtonClick(0)
                End Try
                m_bDoNotRaiseChanged = False
                bInTick = False
            End If
        End Sub

        ''' <summary>
        ''' Passes straight through to the base Text, which ShowToolTip displays.
        ''' </summary>
        Public Shadows Property Text() As String
            Get
                Return MyBase.Text
            End Get
            Set(ByVal value As String)
                MyBase.Text = value
            End Set
        End Property
    End Class
End Namespace
