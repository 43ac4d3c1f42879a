Namespace ui
''' <summary>
''' Nachrichten im Stil von Sidebar des MS Office "eintrudeln".
''' </summary>
''' <remarks>
''' - Ein einfacher Aufruf kann wie folgt aussehen
'''   <code>
'''       Using m As New SliderMessage
'''            m.Content.Controls.Add(New Label With {.Text = "Hey... SliderMessage...", .Dock = DockStyle.Fill})
'''            m.BindClick()
'''            m.ShowMessage()
'''       End Using
'''   </code>
''' </remarks>
Partial Public Class SliderMessage
    Declare Function RedrawWindow Lib "user32.dll" (ByVal hWnd As IntPtr, ByRef lprcUpdate As Rectangle, ByVal hrgnUpdate As IntPtr, ByVal flags As Integer) As Integer
    Public Const RDW_INVALIDATE As Integer = &H1

    ''' <summary>
    ''' Set by ShowMessage and never cleared in this class. After the first ShowMessage, every later
    ''' ShowMessage, BindClick and UnBindClick returns INUSE, so clicks have to be bound before the
    ''' message is shown.
    ''' </summary>
    Private _inAction As Boolean = False ' Threadsicherheit
    Private _SyncObj As New Object()     ' Hilfsobject für Monitor
    ''' <summary>
    ''' Goes from NONE to POPUP on Load, to WAIT once fully opaque, and to FADE after the waiting
    ''' period or Hiding. It returns to NONE just before Close.
    ''' </summary>
    Private _State As ShowMessageDirection = ShowMessageDirection.ShowMessageDirection_NONE
    Private _XPTrace As New common.xptrace.XPTrace("SliderMessage", common.contracts.XPtraceAssemblyDebug.SysSliderMessage)
    ''' <summary>
    ''' Point passed to ShowMessage. If either coordinate is negative, the primary screen is used
    ''' instead of the screen containing the point.
    ''' </summary>
    Private _X As Integer
    Private _Y As Integer
    Private _clickBind As Boolean = False

    Private Const ERROR_BADVALUE As String = "Wert muss positiv und nicht Null sein!"

    Public Sub New()
        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
    End Sub

    Public Enum ShowMessageResult As Short
        ShowMessageResult_OK
        ShowMessageResult_INUSE
        ShowMessageResult_LOCKED
    End Enum

    Public Enum ShowMessageDirection As Short
        ShowMessageDirection_NONE
        ShowMessageDirection_WAIT
        ShowMessageDirection_POPUP
        ShowMessageDirection_FADE
    End Enum

#Region " eigenes Event-Handling für Aufrufer "
    Public Event OnClick(ByVal sender As Object, ByVal e As ClickEventArgs)
    Public Event OnFinish As EventHandler
#End Region

#Region " Overloading: einige Base-Definitionen löschen "
    ''' <summary>
    ''' Overloading
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks>Sie dürfen nicht aufgerufen werden!</remarks>
    <Obsolete("Bitte ShowMessage() benutzen")>
    Protected Overridable Shadows Function ShowDialog() As DialogResult
        ' Protected and Shadows, so code holding a SliderMessage reference cannot open it modally
        ' and bypass the positioning and fade in ShowMessage.
        Return MyBase.ShowDialog()
    End Function

    ''' <summary>
    ''' Overloading
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks>Sie dürfen nicht aufgerufen werden!</remarks>
    <Obsolete("Bitte ShowMessage() benutzen")>
    Protected Overridable Shadows Function ShowDialog(owner As System.Windows.Forms.IWin32Window) As DialogResult
        Return MyBase.ShowDialog(owner)
    End Function

    ''' <summary>
    ''' Overloading
    ''' </summary>
    ''' <remarks>Sie dürfen nicht aufgerufen werden!</remarks>
    Protected Overridable Overloads Sub Show(owner As System.Windows.Forms.IWin32Window)
        MyBase.Show(owner)
    End Sub

    ''' <summary>
    ''' Overloading
    ''' </summary>
    ''' <remarks>Sie dürfen nicht aufgerufen werden!</remarks>
    Protected Overridable Overloads Sub Show()
        ' ShowMessage calls this overload after setting Opacity and Location. It cannot be reached
        ' from outside through a SliderMessage reference.
        MyBase.Show()
    End Sub
#End Region

#Region " Properties "
    ''' <summary>
    ''' Das Panel, in welches der Inhalt der Nachricht gelegt wird.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property Content() As Panel
        Get
            Return ContentPanel
        End Get
    End Property

    ''' <summary>
    ''' Der Interval des Timers zum Verschieben des Rechtecks
    ''' </summary>
    ''' <param name="value">Der zu setzende Wert</param>
    ''' <value>Timing in ms</value>
    ''' <remarks></remarks>
    Public Property SliderTiming() As Integer
        Get
            Return SlidingTimer.Interval
        End Get
        Set(ByVal value As Integer)
            ' Only negative values are rejected; anything else goes to the timer unchanged. This
            ' is the pause in milliseconds between two slide steps, not the total duration.
            If value >= 0 Then
                SlidingTimer.Interval = value
            Else
                Throw New Exception(ERROR_BADVALUE)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Das Timeout welches entschieden das "Dauersein" der Nachricht, also das volle Ausfahren,
    ''' festlegt, dauert.
    ''' </summary>
    ''' <value>Wartezeit bis zum "Einfahren" des Rechtecks</value>
    ''' <remarks></remarks>
    Public Property WaitingPeriod() As Integer
        Get
            Return WaitingTimer.Interval
        End Get
        Set(ByVal value As Integer)
            ' Time in milliseconds the message stays fully visible; the designer default is 5000.
            If value >= 0 Then
                WaitingTimer.Interval = value
            Else
                Throw New Exception(ERROR_BADVALUE)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Der Status des Rechtecks - welchen Interval-Typ benutzt der Timer gerade?
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property Status() As ShowMessageDirection
        Get
            Return _State
        End Get
    End Property
#End Region

    ''' <summary>
    ''' Anzeigen des Rechtecks.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks>Wird gleich bei Benutzung nach Hinzufügen der Nachricht gerufen.</remarks>
    Public Function ShowMessage(Optional ByVal X As Integer = -1, Optional ByVal Y As Integer = -1) As ShowMessageResult
        ShowMessage = ShowMessageResult.ShowMessageResult_OK
        If Not _inAction Then
            ' TryEnter does not wait. If another thread holds the lock, the call returns LOCKED at
            ' once instead of blocking.
            If Threading.Monitor.TryEnter(_SyncObj) Then
                _X = X
                _Y = Y
                _inAction = True
                ' Unsichtbar machen, sonst sieht der User schonmal kurz das Rechteck, welches an Position 0,0 gezeichnet wird.
                ' Wird aber noch am Design benbötigt wegen MouseOver-Events
                Opacity = 0
                Location = DetermineStartPosition()   ' Außerhalb des Monitors erfolgt ein "init" des Fensters in die obere linke Ecke, sichtbar als Bildschirmaufbau.
                ' StartPosition is Manual in the designer, so Show keeps the Location set above.
                ' The first Show raises Load, which starts the fade-in.
                Show()
                Threading.Monitor.Exit(_SyncObj)
            Else
                ShowMessage = ShowMessageResult.ShowMessageResult_LOCKED
            End If
        Else
            ShowMessage = ShowMessageResult.ShowMessageResult_INUSE
        End If

    End Function

    ''' <summary>
    ''' Puts the form in the bottom right corner, one pixel inside the edge. Example: on a 1920x1080
    ''' screen with the designer size 184x162, X = 1920 - 184 - 1 = 1735 and Y = 1080 - 162 - 1 =
    ''' 917.
    ''' </summary>
    Private Function DetermineStartPosition() As Point
        DetermineStartPosition = New Point
        If _X < 0 Or _Y < 0 Then
            ' Without a point, the full screen bounds are used. With a point, the working area of
            ' the screen containing it is used.
            Dim bnd As Rectangle = Screen.PrimaryScreen.Bounds
            DetermineStartPosition.X = bnd.Left + bnd.Width - Width - 1
            DetermineStartPosition.Y = bnd.Top + bnd.Height - Height - 1
        Else
            Dim bnd As Rectangle = Screen.GetWorkingArea(New Point(_X, _Y))
            DetermineStartPosition.X = bnd.Left + bnd.Width - Width - 1
            DetermineStartPosition.Y = bnd.Top + bnd.Height - Height - 1
        End If
    End Function

    Private Sub SliderMessage_FormClosed(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed

        If _clickBind Then
            UnBindClick()
            _clickBind = False
        End If
        ' Raised on every close, whether the slide-out finished or the form was closed some other
        ' way.
        RaiseEvent OnFinish(Me, EventArgs.Empty)

    End Sub

    Private Sub SliderMessage_FormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        ' Both timers are stopped so that no tick runs against a closing form.
        SlidingTimer.Stop()
        WaitingTimer.Stop()
        If _XPTrace.RADebugFlag(common.contracts.XPtraceSysDebug.SysPrintEnde) Then
            _XPTrace.Monitor("FormClosing", "Ende")
        End If
    End Sub

    Private Sub SliderMessage_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If _XPTrace.RADebugFlag(common.contracts.XPtraceSysDebug.SysPrint) Then
            _XPTrace.Monitor("Load", "Start")
        End If
        ' Load is raised only once per form instance, so this start happens once per
        ' SliderMessage.
        _State = ShowMessageDirection.ShowMessageDirection_POPUP
        SlidingTimer.Start()
    End Sub

    Private Sub SlidingTimer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SlidingTimer.Tick

        Dim setNewInterval As Boolean = False
        Dim currentState As New Rectangle(Location, Size)

        ' Stopped first and restarted only when setNewInterval is set. Ticks cannot pile up while
        ' this handler sleeps, and a finished phase leaves the timer off.
        SlidingTimer.Stop()
        If _State = ShowMessageDirection.ShowMessageDirection_POPUP Then
            ' Each step adds 0.01, so fading in from 0 takes about 100 ticks. With the 10 ms sleep
            ' per tick, it lasts at least about a second whatever SliderTiming is.
            Opacity = Opacity + 0.01
            If Opacity = 1 Then
                _State = ShowMessageDirection.ShowMessageDirection_WAIT
                WaitingTimer.Start()
            Else
                ' etwas abbremsen
                Threading.Thread.Sleep(10)
                setNewInterval = True
            End If

        ElseIf _State = ShowMessageDirection.ShowMessageDirection_FADE Then
            ' Slides down 3 pixels per tick until the top edge passes the bottom of the screen.
            ' Example: from the start position with height 162, that is 163 pixels, about 55
            ' ticks.
            Top = Top + 3
            If _Y < 0 Or _X < 0 Then
                If Top > (Screen.PrimaryScreen.Bounds.Top + Screen.PrimaryScreen.Bounds.Height) Then
                    ' Anzeige beenden
                    _State = ShowMessageDirection.ShowMessageDirection_NONE
                    Me.Close()
                Else
                    setNewInterval = True
                End If
            Else
                If Top > (Screen.GetWorkingArea(New Point(_X, _Y)).Top + Screen.GetWorkingArea(New Point(_X, _Y)).Height) Then
                    ' Anzeige beenden
                    _State = ShowMessageDirection.ShowMessageDirection_NONE
                    Me.Close()
                Else
                    setNewInterval = True
                End If

            End If
        Else
            ' Ticks in NONE or WAIT are only traced, and the timer stays stopped.
            If _XPTrace.RADebugFlag(common.contracts.XPtraceSysDebug.SysPrintError) Then
                _XPTrace.Monitor("SlidingTimer", "Falscher Status!", _State.ToString)
            End If
        End If

        If setNewInterval Then
            SlidingTimer.Start()
        End If

    End Sub

    Private Sub WaitingTimer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles WaitingTimer.Tick

        ' Ticks outside WAIT are ignored. The timer is stopped on the first valid tick, so the
        ' waiting period runs out once.
        If _State = ShowMessageDirection.ShowMessageDirection_WAIT Then
            WaitingTimer.Stop()
            _State = ShowMessageDirection.ShowMessageDirection_FADE
            SlidingTimer.Start()
        End If

    End Sub

    ''' <summary>
    ''' sender is the leaf control that was clicked, not the panel. Control.MouseButtons reads the
    ''' button state at the moment the handler runs.
    ''' </summary>
    Private Sub ContentPanel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ContentPanel.Click
        ' um auf das Panel reagieren zu können muss dem haengenden Control das Click-Event gegeben werden.
        RaiseEvent OnClick(Me, New ClickEventArgs(CType(sender, Control), Control.MouseButtons))
    End Sub

    ''' <summary>
    ''' Durchlauf der Eigenschaft <see cref="galvolin.tvp.ui.SliderMessage.Content"/> und Anhängen des OnClick-Events.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks>Kann mehrfach aufgerufen werden, es wird immer die Eigenschaft <see cref="galvolin.tvp.ui.SliderMessage.Content"/> durchsucht.</remarks>
    Public Function BindClick(Optional ByVal Ctrl As Control = Nothing) As ShowMessageResult
        Dim t As Control
        BindClick = ShowMessageResult.ShowMessageResult_OK
        If Not _inAction Then
            Dim cnt As Integer
            Dim lckRes As ShowMessageResult
            ' Das Heraustragen aller Handler
            If _clickBind Then
                cnt = 0
                ' Retries while UnBindClick reports a busy lock and gives up after the eleventh
                ' attempt. The last result is then returned and nothing is bound.
                Do
                    lckRes = UnBindClick()
                    cnt += 1
                Loop Until lckRes = ShowMessageResult.ShowMessageResult_OK Or cnt > 10
            Else
                lckRes = ShowMessageResult.ShowMessageResult_OK
            End If
            BindClick = lckRes
            If BindClick = ShowMessageResult.ShowMessageResult_OK Then
                ' Recursive calls enter the same Monitor again on the same thread, which succeeds
                ' because Monitor locks are reentrant. Each call releases its own entry.
                If Threading.Monitor.TryEnter(_SyncObj) Then
                    If Ctrl Is Nothing Then
                        Ctrl = ContentPanel
                    End If
                    ' Only controls without children get the handler. A container with children is
                    ' searched but not bound itself, and each call adds the handler to every leaf
                    ' again.
                    For Each t In Ctrl.Controls
                        If t.Controls.Count > 0 Then
                            BindClick = BindClick(t)
                            If Not BindClick = ShowMessageResult.ShowMessageResult_OK Then
                                Exit For
                            End If
                        Else
                            AddHandler t.Click, AddressOf Me.ContentPanel_Click
                        End If
                    Next
                    Threading.Monitor.Exit(_SyncObj)
                Else
                    BindClick = ShowMessageResult.ShowMessageResult_LOCKED
                End If
            End If
        Else
            BindClick = ShowMessageResult.ShowMessageResult_INUSE
        End If
    End Function

    ''' <summary>
    ''' Durchlauf der Eigenschaft <see cref="galvolin.tvp.ui.SliderMessage.Content"/>, für diese Elemente werden etwaige OnClick-Events entfernt.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks>Kann mehrfach aufgerufen werden, es wird immer die Eigenschaft <see cref="galvolin.tvp.ui.SliderMessage.Content"/> durchsucht.</remarks>
    Protected Function UnBindClick(Optional ByVal Ctrl As Control = Nothing) As ShowMessageResult
        Dim t As Control
        UnBindClick = ShowMessageResult.ShowMessageResult_OK
        If Not _inAction Then
            If Threading.Monitor.TryEnter(_SyncObj) Then
                If Ctrl Is Nothing Then
                    Ctrl = ContentPanel
                End If
                For Each t In Ctrl.Controls
                    If t.Controls.Count > 0 Then
                        UnBindClick = UnBindClick(t)
                        If Not UnBindClick = ShowMessageResult.ShowMessageResult_OK Then
                            Exit For
                        End If
                    Else
                        RemoveHandler t.Click, AddressOf Me.ContentPanel_Click
                    End If
                Next
                Threading.Monitor.Exit(_SyncObj)
            Else
                UnBindClick = ShowMessageResult.ShowMessageResult_LOCKED
            End If
        Else
            UnBindClick = ShowMessageResult.ShowMessageResult_INUSE
        End If
    End Function

    Private Function RefreshContent(Optional ByVal Ctrl As Control = Nothing) As ShowMessageResult
        Dim t As Control
        RefreshContent = ShowMessageResult.ShowMessageResult_OK
        If Threading.Monitor.TryEnter(_SyncObj) Then
            If Ctrl Is Nothing Then
                Ctrl = ContentPanel
            End If
            For Each t In Ctrl.Controls
                If t.Controls.Count > 0 Then
                    RefreshContent = RefreshContent(t)
                    If RefreshContent <> ShowMessageResult.ShowMessageResult_OK Then
                        Exit For
                    End If
                Else
                    t.Invalidate()
                End If
                Application.DoEvents()
            Next
            Threading.Monitor.Exit(_SyncObj)
        Else
            RefreshContent = ShowMessageResult.ShowMessageResult_LOCKED
        End If
    End Function

    ''' <summary>
    ''' Nachricht ausblenden und löschen. Zu benutzen für einen manuellen Abbruch.
    ''' </summary>
    Public Sub Hiding()
        ' Does nothing while already sliding out. During the fade-in it skips the rest of the fade
        ' by jumping to full opacity, then slides down as at a normal end.
        If _State <> ShowMessageDirection.ShowMessageDirection_FADE Then
            WaitingTimer.Stop()
            _State = ShowMessageDirection.ShowMessageDirection_FADE
            Me.Opacity = 1
            SlidingTimer.Start()
        End If
    End Sub

End Class
End Namespace
