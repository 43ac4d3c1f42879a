' Implements a WPF message dialog that shows plain text, HTML or a PDF, sizes and places itself
' from SharedProperties and the screen work area, and reports which button closed it. Sizing,
' button visibility, background color and the watcher timers are all set up once in the
' SourceInitialized handler. After each page load, every anchor in the HTML view gets an
' AnchorClick callback that routes the click to OnLinkClicked, whose Boolean result decides
' whether the browser follows the link. Dispatcher timers poll running processes or the foreground
' window, either to close the dialog when its caller ends or to raise it when the parent regains
' focus. SharedProperties is both the input settings and, through Buttons, the output that tells
' the caller whether Retry was chosen.
Imports System.ComponentModel
Imports System.Windows.Controls
Imports Selvolio.Shared.View.Controls
Imports System.Windows
Imports System.Windows.Media.Animation
Imports System.Runtime.InteropServices
Imports System.Windows.Media
Imports mshtml
Imports System.Diagnostics
Imports System.IO
Imports talrevik.central.Routines
Imports System.Windows.Input

Imports Selvolio.Plattform.Lizenzierung
Imports System.Windows.Interop
Imports System.Text.RegularExpressions
Imports galvolin.common.ramain
Imports pdftron
Imports EventArgs = System.EventArgs
Imports Rect = System.Windows.Rect

Partial Public Class DialogWindow
    Inherits RaWindow
    Implements IDisposable

#Region "Fields"

    ''' <summary>
    ''' Button wurde geklickt
    ''' </summary>
    ''' <remarks></remarks>
    Dim _buttonclicked As Boolean = False

    ''' <summary>
    ''' Das 32RA Programm, das diesen Dialog aufruft
    ''' </summary>
    ''' <remarks></remarks>
    Dim _32RaProcess As Process = Nothing

    ''' <summary>
    ''' Das Parentfenster, dessen Status an den BeaDialog weitergegeben werden soll
    ''' </summary>
    ''' <remarks></remarks>
    Dim _parentPtr As IntPtr = IntPtr.Zero
    ''' <summary>
    ''' Process name of the application that was in the foreground when an asynchronously shown
    ''' dialog was set up. It is also the Tag that makes parenWatcher_Tick run in its
    ''' process-watching mode, and it is shown by Ctrl+D.
    ''' </summary>
    Dim _parentAppName As String = String.Empty

    ''' <summary>
    ''' Der zu beobachtende Parent wird beim Löschen wieder aus der Globaldatei (dialog.ini) entfernt.
    ''' </summary>
    ''' <remarks></remarks>
    Dim _parentsaved As Boolean = False

    ''' <summary>
    ''' Only flips to True in Dispose(Boolean); no resources are released there.
    ''' </summary>
    Private disposedValue As Boolean


    ''' <summary>
    ''' Returns the handle of the window that currently has the user's focus. It is used both to
    ''' capture the parent window and to detect when that parent is active again.
    ''' </summary>
    <DllImport("user32.dll", SetLastError:=True)> _
    Private Shared Function GetForegroundWindow() As IntPtr
    End Function

    ''' <summary>
    ''' Fills lpdwProcessId (ByRef) with the id of the process owning hWnd; getCurrentAppName uses
    ''' only that out value and ignores the returned thread id.
    ''' </summary>
    <DllImport("user32.dll")> _
    Private Shared Function GetWindowThreadProcessId(ByVal hWnd As IntPtr, ByRef lpdwProcessId As IntPtr) As IntPtr
    End Function


    ''' <summary>
    ''' Read through its backing field _StayTopmost in the Activated handler; when True, activation
    ''' leaves Topmost as it is.
    ''' </summary>
    Friend Property StayTopmost As Boolean = False ' Fenster laufend in den Vordergrund holen

    ''' <summary>
    ''' Defaults to True; ContentRendered sets it again and makes the window its own DataContext, so
    ''' XAML bindings to this property resolve only for windows with ResizeMode.CanResize.
    ''' </summary>
    Public Shared ReadOnly IsWindowResizableProperty As DependencyProperty = DependencyProperty.Register("IsWindowResizable", GetType(Boolean), GetType(DialogWindow), New PropertyMetadata(True))

    Public Property IsWindowResizable As Boolean
        Get
            Return CBool(GetValue(IsWindowResizableProperty))
        End Get
        Set(value As Boolean)
            SetValue(IsWindowResizableProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' The LoadCompleted handler is attached here rather than with Handles, so anchor wiring runs
    ''' for every navigation of DisplayHtml, including the FAQ refreshes.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        AddHandler DisplayHtml.LoadCompleted, AddressOf DisplayHtml_LoadCompleted
    End Sub

#End Region

#Region "Gui events"
    ''' <summary>
    ''' One handler serves OK, Cancel and Retry. SharedProperties.Buttons is overwritten as the
    ''' result channel: Retry leaves DialogResult unset and reports Retry, while OK and Cancel
    ''' report Default with DialogResult True or False.
    ''' </summary>
    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles btnCancel.Click, btnOK.Click, btnRetry.Click
        ' Read in the Closing handler: when a button closed the dialog, the abort flag written to
        ' Dialog.ini is "N" instead of "J".
        _buttonclicked = True
        If sender Is btnRetry Then
            SharedProperties.Buttons = DialogButtons.Retry
        Else
            SharedProperties.Buttons = DialogButtons.Default
            Me.DialogResult = Not sender Is btnCancel
        End If
        Me.Close()
    End Sub

    Private Sub btnDetails_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles btnDetails.Click
        ' The button acts as "Details" only while its tooltip or content still reads "Details".
        ' OnAnimationCompleted relabels it "Senden", so later clicks do not expand the panel
        ' again.
        If Equals(btnDetails.ToolTip, "Details") Or Equals(btnDetails.Content, "Details") Then
            ' Freezing the default row at its current pixel height makes all extra window height
            ' go to the star-sized expandable row. Otherwise the star rows would share it.
            rowDefault.Height = New GridLength(rowDefault.ActualHeight, GridUnitType.Pixel)
            rowSplitter.Height = New GridLength(20)
            rowExpandable.Height = New GridLength(1, GridUnitType.Star)
            DetailSeparator.Visibility = Windows.Visibility.Visible
            ' Grows the window by the details text height plus the 20-pixel splitter row set just
            ' above. For example, a 300-pixel window with 120 pixels of details animates to 440
            ' over 0.4 s.
            Dim myAnimation As New DoubleAnimation With _
             {
              .From = Me.ActualHeight,
              .To = Me.ActualHeight + DetailsText.DesiredSize.Height + 20,
              .Duration = TimeSpan.FromSeconds(0.4)
             }
            AddHandler myAnimation.Completed, AddressOf OnAnimationCompleted
            Me.BeginAnimation(HeightProperty, myAnimation)
        End If
    End Sub 'btnDetails_Click


    Private Sub OnAnimationCompleted(ByVal sender As Object, ByVal e As EventArgs)
        ' Whether runtime data entry 249 contains "I" decides the form of the button: a text
        ' button labelled "Senden", or an icon button using the mail image in Tag with "Senden"
        ' only as its tooltip.
        If RARuntime.Instance.RADat(249).Contains("I") Then
            btnDetails.Content = "Senden"
        Else
            btnDetails.Content = ""
            btnDetails.Tag = "/Selvolio.Central.Ui.Dialogs;component/Resources/mail48.png"
            btnDetails.Padding = btnOK.Padding
            btnDetails.ToolTip = "Senden"
        End If
    End Sub 'OnAnimationCompleted

    Friend Sub setDarkTheme()
    End Sub

    Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposedValue Then
        End If
        Me.disposedValue = True
    End Sub

#Region " IDisposable Support "
    ' Für das korrekte Disposing-Muster (IDisposable) fügt Visual Basic diesen Code hinzu.
    Public Overloads Sub Dispose() Implements IDisposable.Dispose
        ' Ändern Sie diesen Code nicht. Platzieren Sie den Disposing-Code
        ' in der Dispose(disposing As Boolean)-Methode.
        Dispose(True)
        ' Any failure while the image stream is read leaves bufno as computed and is not caught
        ' here.
        GC.SuppressFinalize(Me)
    End Sub
#End Region


    ''' <summary>
    ''' Each activation drops Topmost unless StayTopmost or SharedProperties.TopMost asks to keep
    ''' it. The parent watcher then sets it again only when needed, and the OK button takes keyboard
    ''' focus.
    ''' </summary>
    Private Sub DialogWindow_Activated(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Activated
        If Not _StayTopmost And Not SharedProperties.TopMost Then Me.Topmost = False

        If btnOK.Focusable Then btnOK.Focus()
    End Sub

    Private Sub DialogWindow_ContentRendered(sender As Object, e As EventArgs) Handles Me.ContentRendered
        Try
            ' A PDF loaded into the web browser is refreshed once after the first render. Any
            ' failure while the document is inspected is swallowed so that rendering continues.
            If Not DisplayHtml.Document Is Nothing AndAlso Not DisplayHtml.Source Is Nothing AndAlso IO.Path.GetExtension(DisplayHtml.Source.OriginalString).Equals(".pdf") Then
                DisplayHtml.Refresh()
            End If
        Catch

        End Try

        If Me.ResizeMode = ResizeMode.CanResize Then
            Me.DataContext = Me
            Me.IsWindowResizable = True
        End If
    End Sub

    ''' <summary>
    ''' Escape closes without going through a button, so _buttonclicked stays False and, when the
    ''' special checkbox is shown, the dialog is recorded as aborted. F5 only re-renders FAQ content
    ''' (see RefreshWebbrowser).
    ''' </summary>
    Private Sub DialogWindow_KeyDown(sender As Object, e As System.Windows.Input.KeyEventArgs) Handles Me.KeyDown
        If e.Key.Equals(Input.Key.Escape) Then
            e.Handled = True
            Me.Close()
        ElseIf e.Key.Equals(Input.Key.F5) Then
            RefreshWebbrowser()
        End If
    End Sub

    ''' <summary>
    ''' Runs on SourceInitialized, before the window is shown. The steps build on each other: first
    ''' the content-based height, then WindowRect, then explicit Left/Top/Width/Height/MaxHeight
    ''' with centering, then clamping to the work area, then buttons, color and watcher timers.
    ''' </summary>
    Private Sub DialogWindow_Loaded(sender As Object, e As EventArgs) Handles Me.SourceInitialized
        ' Vorgabe ermitteln und Rahmendekoration (Kopf/Leiste)-Höhe ermitteln
        Dim SystemBorder As FrameworkElement = VisualTreeHelper.GetChild(Me, 0)
        ' The frame decoration is the difference between the window height and the height of its
        ' first visual child. That height is added back to the content height when the window is
        ' sized.
        Dim frameDeckoration As Double = Me.Height - SystemBorder.ActualHeight

        ' Groesse der Arbeitsoberflaeche
        Dim rectWork As Rect = getScreenRect(Me)
        ' The work area is kept in a field. All placement below uses the local rectWork.
        _workarea = rectWork

        '  PDF-Viewer konfigurieren
        If Not String.IsNullOrEmpty(_DisplayPdf) Then
            RaPdfViewer.CurrentDocument = _DisplayPdf
            RaPdfViewer.Visibility = Windows.Visibility.Visible

            'TextselectTool aktivieren
            RaPdfViewer.ToolManager.CreateTool(pdftron.PDF.Tools.ToolManager.ToolType.e_text_select, Nothing, True)
        End If

        ' Fenster je nach Parametern skalieren sofern kein 
        ' absolutes Pixeldefiniertes Fenster übergeben wurde.
        If DisplayHtml.Visibility = Windows.Visibility.Visible OrElse RaPdfViewer.Visibility = Windows.Visibility.Visible Then
            ' HTML or PDF content takes the decoration, 60 pixels, the bottom row, the browser's
            ' desired height and 5 pixels. This is clamped to MaxHeight, raised to MinHeight and
            ' finally capped at the work-area height. When both the height and width fill the work
            ' area, the window is pinned to the origin.
            Me.Height = Math.Min(rectWork.Height, Math.Max(Math.Min(frameDeckoration + 60 + rowBottom.Height.Value + DisplayHtml.DesiredSize.Height + 5, Me.MaxHeight), Me.MinHeight))
            If Me.Height.Equals(rectWork.Height) Then
                If Me.Width.Equals(rectWork.Width) Then
                    Me.Left = 0
                    Me.Top = 0
                End If
            End If
        Else
            ' Same formula for plain text, using the main and hint text heights. For example, 30 +
            ' 60 + 50 + 100 + 20 + 5 = 265 pixels, kept within MinHeight..MaxHeight. Because the
            ' Max is applied last, MinHeight wins if it exceeds MaxHeight. The window is then
            ' centered vertically in the work area.
            Me.Height = Math.Max(Math.Min(frameDeckoration + 60 + rowBottom.Height.Value + MainText.DesiredSize.Height + HintText.DesiredSize.Height + 5, Me.MaxHeight), Me.MinHeight)
            Me.Top = rectWork.Top + (rectWork.Height - Me.Height) / 2
        End If

        ' A non-empty WindowRect overrides all four individual position and size settings.
        If Not SharedProperties.WindowRect.Equals(Rect.Empty) Then
            SharedProperties.Left = SharedProperties.WindowRect.Left
            SharedProperties.Top = SharedProperties.WindowRect.Top
            SharedProperties.Width = SharedProperties.WindowRect.Width
            SharedProperties.Height = SharedProperties.WindowRect.Height
        End If

        ' NaN marks an unset value. Double.Equals treats NaN as equal to NaN (unlike the =
        ' operator), so these checks detect "not given" reliably.
        If Not SharedProperties.Left.Equals(Double.NaN) Then
            Me.WindowStartupLocation = WindowStartupLocation.Manual
            Me.Left = SharedProperties.Left
        End If

        If Not SharedProperties.Top.Equals(Double.NaN) Then
            Me.WindowStartupLocation = WindowStartupLocation.Manual
            Me.Top = SharedProperties.Top
        End If

        If Not SharedProperties.Width.Equals(Double.NaN) Then
            ' A given width also becomes the minimum width, so the user cannot shrink the window
            ' below it. The window is centered on each axis that has no explicit position.
            Me.MinWidth = SharedProperties.Width
            Me.Width = SharedProperties.Width

            ' Zentrieren, wenn nicht expliziet gegeben
            If SharedProperties.Left.Equals(Double.NaN) Then
                Me.Left = rectWork.Left + (rectWork.Width - Me.Width) / 2
            End If
            If SharedProperties.Top.Equals(Double.NaN) Then
                Me.Top = rectWork.Top + (rectWork.Height - Me.Height) / 2
            End If
        End If

        If Not SharedProperties.Height.Equals(Double.NaN) Then
            ' Same as for width. Top is recentered here because the height has just changed, which
            ' can move the window relative to the earlier centering.
            Me.MinHeight = SharedProperties.Height
            Me.Height = SharedProperties.Height

            ' Zentrieren, wenn nicht expliziet gegeben
            If SharedProperties.Left.Equals(Double.NaN) Then
                Me.Left = rectWork.Left + (rectWork.Width - Me.Width) / 2
            End If
            If SharedProperties.Top.Equals(Double.NaN) Then
                Me.Top = rectWork.Top + (rectWork.Height - Me.Height) / 2
            End If
        End If

        ' Only the maximum is applied; the current height is not clamped here. The window is
        ' recentered when no Top was given.
        If Not SharedProperties.MaxHeight.Equals(Double.NaN) Then
            ' nur relevant, wenn oben definiert wurde, wo es hinsoll und wie breit es ist
            Me.MaxHeight = SharedProperties.MaxHeight
            If SharedProperties.Top.Equals(Double.NaN) Then
                Me.Top = rectWork.Top + (rectWork.Height - Me.Height) / 2
            End If

        End If

        ' Final clamp to the work area. For example, a 2000-pixel-wide window on a 1920-pixel work
        ' area gets Left = work-area left and Width = MinWidth = 1920. An oversized height is
        ' handled the same way with Top.
        If Me.Top < rectWork.Top OrElse Me.Left < rectWork.Left OrElse Me.Height > rectWork.Height OrElse Me.Width > rectWork.Width Then
            Me.WindowStartupLocation = WindowStartupLocation.Manual
            ' Größe auf Arbeitsfläche begrenzen
            If Me.Left < rectWork.Left Then
                Me.Left = rectWork.Left
            End If

            If Me.Width > rectWork.Width Then
                Me.Left = rectWork.Left
                Me.MinWidth = rectWork.Width
                Me.Width = rectWork.Width
            End If

            If Me.Top < rectWork.Top Then
                Me.Top = rectWork.Top
            End If

            If Me.Height > rectWork.Height Then
                Me.Top = rectWork.Top
                Me.MinHeight = rectWork.Height
                Me.Height = rectWork.Height
            End If
        End If

        ' Retry und Cancel-Button einblenden
        If Not Equals(SharedProperties.Buttons, DialogButtons.Default) Then
            ' DialogButtons is used as bit flags: each of Retry and Cancel is shown when its bit
            ' is set, and its grid column is widened from collapsed to 102 pixels.
            If (SharedProperties.Buttons And DialogButtons.Retry) = DialogButtons.Retry Then
                If Not btnRetry.Content Is Nothing AndAlso btnRetry.Content.ToString().ToLower().Equals("wiederholen") Then
                    btnRetry.ToolTip = "Wiederholen"
                End If
                btnRetry.Visibility = Windows.Visibility.Visible
                RetryColumn.Width = New GridLength(102, GridUnitType.Pixel)
            End If

            If (SharedProperties.Buttons And DialogButtons.Cancel) = DialogButtons.Cancel Then
                ' Cancel gets the tooltip "Abbruch" only when it has no content, which is the
                ' icon-only form of the button.
                btnCancel.ToolTip = If(btnCancel.Content Is Nothing, "Abbruch", Nothing)
                btnCancel.Visibility = Windows.Visibility.Visible
                CancelColumn.Width = New GridLength(102, GridUnitType.Pixel)
            End If
        End If

        ' Hintergrundfarbe neu setzen
        If Not String.IsNullOrEmpty(SharedProperties.Backcolor) Then
            ' Backcolor is any string that ColorConverter accepts, such as a named or #-hex color.
            ' The same brush is then shared by the OK and Cancel buttons.
            grdMain.Background = New Windows.Media.SolidColorBrush(System.Windows.Media.ColorConverter.ConvertFromString(SharedProperties.Backcolor))
            btnCancel.Background = grdMain.Background
            btnOK.Background = grdMain.Background
        End If

        ' Sofern ohne Modalität--> dann automatisches beenden, wenn 32ra beendet wurde
        If Async.IsAsyncShown() Then
            ' Fenster Anzeigen
            Me.ShowInTaskbar = True
            ' Checks for any process named 32ra, regardless of session; the 5-second tick later
            ' checks only the current session.
            Dim RaProcess As Process = (From p In Process.GetProcessesByName("32ra") Select p).FirstOrDefault

            If RaProcess IsNot Nothing Then
                ' Überwachung starten falls 32ra vorhanden
                Dim dispatcherTimer As New System.Windows.Threading.DispatcherTimer()
                AddHandler dispatcherTimer.Tick, AddressOf dispatcherTimer_Tick
                ' The dialog closes itself within about 5 seconds after 32ra ends in the current
                ' session.
                dispatcherTimer.Interval = New TimeSpan(0, 0, 5)
                dispatcherTimer.Start()

                ' Ermitteln, welche parent-Anwendung aus das beeaDialog Aufgerufen hat
                _parentAppName = getCurrentAppName()

                ' The parent is taken from the current foreground process. One specific export
                ' application is replaced by the parent name already stored in Dialog.ini, so the
                ' dialog follows that stored parent instead.
                If Not String.IsNullOrEmpty(_parentAppName) Then
                    If _parentAppName.Equals("talrevik.business.fib.export") Then
                        _parentAppName = RARuntime.Instance.RAGetProfile("System", "Parent", String.Empty, "Dialog.ini")
                    End If

                    ' Only parents whose name starts with "32" and that run in this session are
                    ' saved to Dialog.ini and watched. The Tag on the 1-second timer selects the
                    ' process-watching mode of parenWatcher_Tick, and _parentsaved makes Closing
                    ' clear the entry again.
                    If _parentAppName.StartsWith("32") AndAlso ProcessIsRunning(_parentAppName & ".exe") Then
                        ' Parentname schreiben
                        RARuntime.Instance.RAPutProfile("System", "Parent", _parentAppName, "Dialog.ini")
                        _parentsaved = True
                        Dim dispatcherTimer2 As New System.Windows.Threading.DispatcherTimer() With {.Tag = _parentAppName}
                        AddHandler dispatcherTimer2.Tick, AddressOf parenWatcher_Tick
                        dispatcherTimer2.Interval = New TimeSpan(0, 0, 1)
                        dispatcherTimer2.Start()
                    End If
                End If
            End If
        Else
            ' Fenster Anzeigen
            Me.ShowInTaskbar = True

            ' Falls nicht modal und nicht dringend sollte er immer in den
            ' Vordergrund kommen, wenn das Parentfenster aktiv wird!
            _parentPtr = GetForegroundWindow()
            ' Non-async mode watches a window handle instead of a process. The untagged timer
            ' makes parenWatcher_Tick raise the dialog whenever this window becomes foreground
            ' again.
            If Not _parentPtr.Equals(IntPtr.Zero) Then
                Dim dispatcherTimer2 As New System.Windows.Threading.DispatcherTimer()
                AddHandler dispatcherTimer2.Tick, AddressOf parenWatcher_Tick
                dispatcherTimer2.Interval = New TimeSpan(0, 0, 1)
                dispatcherTimer2.Start()
            End If
        End If

    End Sub

    ''' <summary>
    ''' Returns the process name of the foreground window's owner. It returns an empty string when
    ''' any step fails, for example when there is no foreground window or the process has already
    ''' exited.
    ''' </summary>
    Private Function getCurrentAppName() As String
        Dim AppName As String = String.Empty
        Dim pid As IntPtr
        Try
            Dim _foreWindow As IntPtr = GetForegroundWindow()
            Dim tid As IntPtr = GetWindowThreadProcessId(_foreWindow, pid)
            ' The IntPtr filled by the API call is passed to GetProcessById through an implicit
            ' conversion to Integer.
            AppName = Process.GetProcessById(pid).ProcessName
        Catch
            ' Keine korrekte ID
        End Try
        Return AppName
    End Function
#End Region

#Region "32RA Watcher"
    ''' <summary>
    ''' Stops its own timer before closing so that no further ticks run against a closed window.
    ''' </summary>
    Private Sub dispatcherTimer_Tick(sender As Object, e As EventArgs)
        If Not ProcessIsRunning("32ra.exe") Then
            CType(sender, System.Windows.Threading.DispatcherTimer).Stop()
            Me.Close()
        End If
    End Sub

    ''' <summary>
    ''' Accepts a name with or without ".exe" and counts only processes in the current session. If
    ''' the lookup throws, it reports True, so a failed check never closes the dialog.
    ''' </summary>
    Private Function ProcessIsRunning(processname As String) As Boolean
        Dim bRunning As Boolean = True
        Try
            Dim processlist As Process() = Process.GetProcessesByName(System.IO.Path.GetFileNameWithoutExtension(processname))

            If processlist.Length > 0 Then
                Dim mySession As Integer = Process.GetCurrentProcess().SessionId
                bRunning = processlist.Where(Function(p) p.SessionId.Equals(mySession)).Any
            Else
                bRunning = False
            End If
        Catch ex As Exception
            ' Fehler platzhalter
        End Try
        Return bRunning
    End Function
#End Region

#Region "Windowhandling"

#Region "Navigation/Weblinks/Downloads etc."
    ' Handle Click-Events in Toolbar
    Public Function OnLinkClicked(ByVal [element] As HTMLAnchorElement) As Boolean
        ' OnLinkClicked returns False to cancel the browser's navigation and True to let it follow
        ' the link. The checks run in order, and the first branch that returns decides the
        ' outcome.
        If SharedProperties.ExecuteHyperlinks AndAlso [element].href.StartsWith("file://", StringComparison.CurrentCultureIgnoreCase) Then
            System.Diagnostics.Process.Start([element].href)
            Return False
        ElseIf SharedProperties.SecondWindowContent.Length > 0 AndAlso [element].href.Contains("Weitere Anzeigen") Then
            ' The "Weitere Anzeigen" popup is built once with its own browser showing
            ' SecondWindowContent. Later clicks only reopen it at the mouse, and StaysOpen False
            ' closes it on an outside click.
            If _popupList Is Nothing Then

                _popupList = New System.Windows.Controls.Primitives.Popup With {.Placement = Primitives.PlacementMode.Mouse, .Focusable = True,
                                                                                .StaysOpen = False, .IsOpen = False, .Width = 400, .Height = 300, .AllowsTransparency = False,
                                                                                .HorizontalAlignment = Windows.HorizontalAlignment.Center,
                                                                                .PopupAnimation = Primitives.PopupAnimation.Slide}

                Dim newWebbrowser As New WebBrowser()

                Dim InfoBorder As New Border With {.BorderBrush = Brushes.LightGray, .BorderThickness = New Thickness(1), .Child = newWebbrowser}

                _popupList.Child = InfoBorder
                grdMain.Children.Add(_popupList)

                newWebbrowser.NavigateToString(SharedProperties.SecondWindowContent)
            End If

            _popupList.IsOpen = True

            Return False
        End If

        ' Linkklick raisen für eventconsumer. Die andern müssen handlen, und verantwortlichkeit übernehmen
        RaiseEvent LinkClicked([element].href)

        ' Ausklammern dateienlinks innerhalb selvolio
        If ([element].href.StartsWith("file:///[SELVOLIONET]/") OrElse [element].href.StartsWith("file:///[WINEXE]/")) Then
            Dim myfile As String = [element].href.Substring("file:///".Length)

            If myfile.StartsWith("[SELVOLIONET]/") Then
                ' /7 oder /Shared
                myfile = myfile.Replace("[SELVOLIONET]/", RARuntime.Instance.RAPlatz.sNETProgramDir & "\")
            ElseIf myfile.StartsWith("[WINEXE]/") Then
                myfile = myfile.Replace("[WINEXE]/", RARuntime.Instance.RAPlatz.sExePath & "\")
            End If

            ' Falls Mit Argument: Dateipfad über alles hinaus
            Dim sArguments As String = String.Empty
            SplitFileAndArgs(myfile, sArguments)

            If File.Exists(myfile) Then
                ' Falls Topmost erzwungen
                If Topmost AndAlso chkDoNotShow.Visibility = System.Windows.Visibility.Hidden AndAlso _
                    btnDoNotShow.Visibility = Windows.Visibility.Hidden AndAlso
                     btnOK.Visibility = Windows.Visibility.Visible AndAlso btnOK.IsEnabled Then
                    btnOK_Click(btnOK, New RoutedEventArgs())
                End If

                Process.Start(myfile, sArguments)

            End If

            Return False
        End If

        ' Link bloß notieren, wenn dokugestütztes, geführtes Beanotdialog
        If SharedProperties.LinkInfoText.Length > 0 Then
            txtLinkInfo.Text = SharedProperties.LinkInfoText
            popupLinkInfo.IsOpen = True

            If Not _clickedlinks.Contains([element].href) Then
                _clickedlinks &= (If(_clickedlinks.Length > 0, "|", "")) & [element].href
            End If
        ElseIf [element].href.StartsWith("http://") OrElse [element].href.StartsWith("https://") Then
            ' Spezielle Links behandeln
            If [element].target.ToLower.Contains("blank") Then
                Process.Start([element].href)
                Return False
            End If
        End If

        ' Eigenes Event, um zu signalisieren, dass ein Link geklickt wurde. reserviert
        ' für fib-FAQ, dort solls ein Refresh geben!!
        If SharedProperties.SpecialType.ToLower.Equals("faq") AndAlso Not String.IsNullOrEmpty(_WebbrowserContent) Then
            ' FAQ dialogs re-render their HTML after any link that was allowed to navigate.
            RefreshWebbrowser()
        End If

        ' True means the browser proceeds with its normal navigation.
        Return True

    End Function

    ''' <summary>
    ''' Schedules a one-shot 1-second timer that reloads WebbrowserContent into DisplayHtml. The
    ''' timer is a local variable and does not touch the myClickWaitTimer field used by the
    ''' Space-key logic. Each call schedules its own reload.
    ''' </summary>
    Private Sub RefreshWebbrowser()
        If SharedProperties.SpecialType.ToLower.Equals("faq") AndAlso Not String.IsNullOrEmpty(_WebbrowserContent) Then
            Dim myClickWaitTimer As New System.Windows.Threading.DispatcherTimer
            AddHandler myClickWaitTimer.Tick, AddressOf ondispatcherTimer_Tick
            myClickWaitTimer.Interval = TimeSpan.FromMilliseconds(1000)
            myClickWaitTimer.Start()
        End If
    End Sub

    ''' <summary>
    ''' HTML shown as a string; non-empty content together with SpecialType "faq" enables the
    ''' delayed refreshes.
    ''' </summary>
    Friend Property WebbrowserContent As String = String.Empty
    ''' <summary>
    ''' Path of a PDF that the SourceInitialized handler hands to the PDF viewer and makes visible.
    ''' </summary>
    Friend Property DisplayPdf As String = String.Empty
    Private Sub ondispatcherTimer_Tick(sender As Object, e As EventArgs)
        CType(sender, System.Windows.Threading.DispatcherTimer).Stop()

        ' Navigating to the string fires LoadCompleted again, which re-attaches the link handlers
        ' to the fresh document.
        DisplayHtml.NavigateToString(Me._WebbrowserContent)
        DisplayHtml.InvalidateVisual()

    End Sub

    ''' <summary>
    ''' Splits progfile in place into a program path and arguments. The first marker type found in
    ''' the order "%20/M:", " /M:", "%20/", " /", "%20-", " -" decides the split at its first
    ''' occurrence. For example, "C:\p\app.exe%20/M:42" gives progfile "C:\p\app.exe" and args
    ''' "/M:42". When nothing matches, args keeps the caller's value.
    ''' </summary>
    Private Sub SplitFileAndArgs(ByRef progfile As String, ByRef args As String)
        Dim sArgStart As String = String.Empty

        ' Falls Mit Argument: Dateipfad über alles hinaus
        If progfile.Contains("%20/M:") Then
            sArgStart = "%20/M:"
        ElseIf progfile.Contains(" /M:") Then
            sArgStart = " /M:"
        ElseIf progfile.Contains("%20/") Then
            sArgStart = "%20/"
        ElseIf progfile.Contains(" /") Then
            sArgStart = " /"
        ElseIf progfile.Contains("%20-") Then
            sArgStart = "%20-"
        ElseIf progfile.Contains(" -") Then
            sArgStart = " -"
        End If

        If sArgStart.Length > 0 Then
            ' The argument part keeps its leading switch character. %20 is decoded to a space and
            ' the leading blanks are trimmed.
            args = progfile.Substring(progfile.IndexOf(sArgStart)).Replace("%20", " ").TrimStart()
            progfile = progfile.Substring(0, progfile.IndexOf(sArgStart))
        Else
            ' Datei und Argumente trennen bei statischen Programmen
            Dim sProgfile As String = "startnet.exe"
            ' Without a switch marker, arguments are split off only after the two known program
            ' names. For example, "C:\x\startnet.exe%20job" gives "C:\x\startnet.exe" and "job". A
            ' space is looked for before %20, and only after the program name, so spaces earlier
            ' in the path are kept.
            Dim index = progfile.IndexOf(sProgfile)

            If index >= 0 Then
                Dim beginArgumentsAt = index + sProgfile.Length
                index = progfile.IndexOf(" ", beginArgumentsAt)

                If index = -1 Then
                    index = progfile.IndexOf("%20", beginArgumentsAt)
                End If

                If index >= 0 Then
                    args = progfile.Substring(index).Replace("%20", " ").Trim()
                    progfile = progfile.Substring(0, index)
                End If
            End If

            ' Datei und Argumente trennen bei statischen Programmen
            sProgfile = "32sndmsg.exe"
            ' This runs on progfile as possibly shortened by the startnet.exe check above, so a
            ' path that contains both names is split at the first match.
            index = progfile.IndexOf(sProgfile)

            If index >= 0 Then
                Dim beginArgumentsAt = index + sProgfile.Length
                index = progfile.IndexOf(" ", beginArgumentsAt)

                If index = -1 Then
                    index = progfile.IndexOf("%20", beginArgumentsAt)
                End If

                If index >= 0 Then
                    args = progfile.Substring(index).Replace("%20", " ").Trim()
                    progfile = progfile.Substring(0, index)
                End If
            End If
        End If

    End Sub


#End Region

#End Region

#Region "ParentWindow-Handle-Watcher"

    Private _workarea As Rect = Rect.Empty
    ''' <summary>
    ''' Modifier checks use exact equality, so combinations such as Ctrl+Shift match none of these
    ''' shortcuts. With Alt held, WPF reports Enter in SystemKey rather than Key.
    ''' </summary>
    Private Sub DialogWindow_PreviewKeyDown(sender As Object, e As KeyEventArgs) Handles Me.PreviewKeyDown
        If e.KeyboardDevice.Modifiers = ModifierKeys.Alt Then
            If e.SystemKey.Equals(Input.Key.Return) AndAlso btnOK.Visibility = Windows.Visibility.Visible AndAlso btnOK.IsEnabled Then
                btnOK_Click(btnOK, New RoutedEventArgs())
            End If
        ElseIf e.KeyboardDevice.Modifiers = ModifierKeys.Shift Then
            If e.Key.Equals(Input.Key.F3) Then
                e.Handled = True
                MessageBox.Show(SharedProperties.ToString, "Dialogeinstellungen", MessageBoxButton.OK, MessageBoxImage.Information)
            End If
        ElseIf e.KeyboardDevice.Modifiers = ModifierKeys.Control Then
            If e.Key.Equals(Input.Key.D) Then
                MessageBox.Show("Parent: " & _parentAppName, "Debugmeldung", MessageBoxButton.OK, MessageBoxImage.Information)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Becomes True once the parent has lost focus. This means the dialog is forced topmost only
    ''' when the parent comes back, not on the first ticks while the parent is still foreground.
    ''' </summary>
    Dim _ActiveWindowHasChanged As Boolean = False
    ''' <summary>
    ''' Has two modes, chosen by the timer Tag. When the Tag equals the parent name, the dialog
    ''' closes once no process of that name exists. Without a matching Tag, it raises the dialog
    ''' when the captured parent window is foreground and otherwise drops Topmost unless
    ''' SharedProperties.TopMost forces it. Errors are ignored, so the timer keeps running.
    ''' </summary>
    Private Sub parenWatcher_Tick(sender As Object, e As EventArgs)
        Try
            ' Falls Dialog Modal zur Anwendung ist, soll sich das 
            ' Fenster anpassen und verkleinern wie die Elterntherande -
            ' sofern: Alle durch-drop-Optionen greifen, also wenn nicht nur notified

            If Not CType(sender, System.Windows.Threading.DispatcherTimer).Tag Is Nothing AndAlso
                CType(sender, System.Windows.Threading.DispatcherTimer).Tag.Equals(_parentAppName) Then
                ' Falls vorgesehene 32Ra-Anwendung Shared-DLL (talrevik.central.Dialogs)nicht schon 
                ' durch Aufrufparameter an den Dialog, vorher abgefangen wurde
                ' nur aufgrund Send)-Status des Parentfensters!
                If (From p In Process.GetProcessesByName(_parentAppName) Select p).FirstOrDefault Is Nothing Then
                    ' Anwendung nicht mehr laufend
                    CType(sender, System.Windows.Threading.DispatcherTimer).Stop()
                    Me.Close()
                End If
            Else

                If GetForegroundWindow().Equals(_parentPtr) Then
                    If _ActiveWindowHasChanged Then
                        Me.TopMost = True
                    End If

                Else
                    If Not SharedProperties.TopMost Then Me.TopMost = False
                    _ActiveWindowHasChanged = True
                End If
            End If

        Catch ex As Exception
        End Try
    End Sub

#End Region


#Region "FAQ: Prioritätsmanager aktualisieren"
    ''' <summary>
    ''' Pipe-separated hrefs clicked in a guided dialog. A link already contained in the string is
    ''' not added again.
    ''' </summary>
    Dim _clickedlinks As String = String.Empty
    ''' <summary>
    ''' Clears the stored ClickedLinks for guided dialogs at load, so the ini file reflects only
    ''' this showing. DialogWindow_Closed writes the new list only when at least one link was
    ''' clicked.
    ''' </summary>
    Private Sub DialogWindow_Loaded1(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' Dokugestütze Geführte Nachrichten - bereits angeklickte Links löschen
        If SharedProperties.LinkInfoText.Length > 0 Then
            If RARuntime.Instance.RAGetProfile("Actions", "ClickedLinks", String.Empty, SharedProperties.IniFile).Length > 0 Then
                RARuntime.Instance.RAPutProfile("Actions", "ClickedLinks", String.Empty, SharedProperties.IniFile)
            End If
        End If
    End Sub

    Private Sub DialogWindow_Closed(sender As Object, e As EventArgs) Handles Me.Closed
        If _clickedlinks.Length > 0 Then
            RARuntime.Instance.RAPutProfile("Actions", "ClickedLinks", _clickedlinks, SharedProperties.IniFile)
        End If
    End Sub
#End Region


#Region "Multilinks/Linkösung"
    ''' <summary>
    ''' Built on the first "Weitere Anzeigen" click and added to grdMain; it stays Nothing until
    ''' then.
    ''' </summary>
    Private _popupList As System.Windows.Controls.Primitives.Popup
#End Region


#Region "Icons"

    ''' <summary>
    ''' Opens the system menu just below the custom title icon. The offset is the non-client frame
    ''' thickness plus 28 pixels down from the window's top-left corner.
    ''' </summary>
    Private Sub SystemMenuIcon_MouseDown(sender As Object, e As MouseButtonEventArgs)
        Dim frame As System.Windows.Thickness = Microsoft.Windows.Shell.SystemParameters2.Current.WindowNonClientFrameThickness

        ' an der Position des Icons das Systemmenü anzeigen
        Microsoft.Windows.Shell.SystemCommands.ShowSystemMenu(Me, New System.Windows.Point(Me.Left + frame.Left, Me.Top + frame.Top + 28))
    End Sub

    Private Sub CloseWindowIcon_MouseUp(sender As Object, e As MouseButtonEventArgs)
        ' The action depends on the Image's Name. The empty "CloseButton" case leaves the Select
        ' and reaches Close; every other unknown name exits without closing.
        Select Case CType(sender, System.Windows.Controls.Image).Name
            Case "MinimizeButton"
                Me.WindowState = System.Windows.WindowState.Minimized
                Exit Sub
            Case "MaximizeButton"
                If Me.WindowState.Equals(Windows.WindowState.Maximized) Then
                    Me.WindowState = System.Windows.WindowState.Normal
                Else
                    Me.WindowState = System.Windows.WindowState.Maximized
                End If
                Exit Sub
            Case "CloseButton"
            Case Else
                Exit Sub
        End Select
        Me.Close()
    End Sub

#End Region


#Region "Dialog Closer"


    Private Sub DialogWindow_Closing(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        ' Removes the Parent entry written by the async setup, so a later dialog does not pick up
        ' a stale parent from Dialog.ini.
        If _parentsaved Then
            ' Beenden
            RARuntime.Instance.RAPutProfile("System", "Parent", String.Empty, "Dialog.ini")
        End If

        If SpecialCheckbox.Visibility = Windows.Visibility.Visible Then
            ' "N" is written when a button closed the dialog and "J" for any other way, such as
            ' Escape, the close icon or a watcher timer.
            RARuntime.Instance.RAPutProfile("BeaMessage", "Aborted", If(_buttonclicked, "N", "J"), "Dialog.ini")
        End If
    End Sub
#End Region

#Region "Youtube & Downloads"
    ''' <summary>
    ''' The first page whose file name matches the "ah" plus four digits PDF pattern. It is set only
    ''' once and is the page the browser returns to after external links.
    ''' </summary>
    Dim _firstUri As Uri = Nothing
    Private Sub DisplayHtml_Navigating(sender As Object, e As Navigation.NavigatingCancelEventArgs) Handles DisplayHtml.Navigating
        If Not e.Uri Is Nothing AndAlso Not String.IsNullOrEmpty(e.Uri.OriginalString) Then
            ' Youtube-Links nach Abschluss des Videos als extern behandeln
            If Not _firstUri Is Nothing Then
                ' Once such a PDF has been shown, http(s) navigation to either checked host is
                ' cancelled. The browser goes back to the PDF and the link opens in the default
                ' browser instead.
                If e.Uri.IsAbsoluteUri AndAlso (e.Uri.Scheme.Equals(Uri.UriSchemeHttp) OrElse e.Uri.Scheme.Equals(Uri.UriSchemeHttps)) AndAlso
                    (e.Uri.OriginalString.Contains("youtube.com") OrElse e.Uri.OriginalString.Contains("docs-portal.example")) Then
                    e.Cancel = True
                    DisplayHtml.Navigate(_firstUri)
                    System.Diagnostics.Process.Start(e.Uri.AbsoluteUri)
                    Exit Sub
                End If
            End If

            ' Download-Dialog -->Ah-nummern als PDF 
            If _firstUri Is Nothing AndAlso Regex.IsMatch(IO.Path.GetFileName(e.Uri.OriginalString).ToLower, "ah\d{4}.pdf") Then
                _firstUri = e.Uri
            End If
        End If
    End Sub
#End Region

#Region "CheckboxVisibility and Autotrigger"
    Private Sub btnOK_PreviewKeyDown(sender As Object, e As System.Windows.Input.KeyEventArgs) Handles btnOK.PreviewKeyDown
        ' When the "do not show" button is visible, Space on OK is delayed. The first press starts
        ' a 500 ms timer that confirms. A second press within that time also ticks the checkbox
        ' first, so a double Space confirms with "do not show" set.
        If e.Key = Input.Key.Space AndAlso btnOK.IsEnabled AndAlso btnDoNotShow.IsVisible Then
            If Not myClickWaitTimer Is Nothing AndAlso myClickWaitTimer.IsEnabled Then
                ' Checkbox aktivieren
                e.Handled = True
                chkDoNotShow.IsChecked = True

            ElseIf myClickWaitTimer Is Nothing Then
                e.Handled = True
                ' This DispatcherTimer constructor starts the timer immediately with
                ' SpaceKeyWaitTimer_Tick as its handler.
                myClickWaitTimer = New System.Windows.Threading.DispatcherTimer(TimeSpan.FromMilliseconds(500), System.Windows.Threading.DispatcherPriority.Background, New EventHandler(AddressOf SpaceKeyWaitTimer_Tick), System.Windows.Threading.Dispatcher.CurrentDispatcher)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Non-Nothing only between the first Space press and the timer tick; the Space handler uses
    ''' this to tell a second press from a first.
    ''' </summary>
    Dim myClickWaitTimer As System.Windows.Threading.DispatcherTimer = Nothing
    Private Sub SpaceKeyWaitTimer_Tick(ByVal sender As Object, ByVal e As EventArgs)
        ' The timer is cleared before OK is clicked, so a later Space starts a fresh wait.
        myClickWaitTimer.Stop()
        myClickWaitTimer = Nothing
        btnOK_Click(btnOK, New RoutedEventArgs())
    End Sub

    Private Sub btnDoNotShow_Click(sender As Object, e As RoutedEventArgs) Handles btnDoNotShow.Click
        chkDoNotShow.IsChecked = True
        btnOK_Click(btnOK, New RoutedEventArgs)
    End Sub
#End Region

#Region "Links, images and screen"
    ''' <summary>
    ''' Raised by OnLinkClicked with the raw href for each link that gets past the file and popup
    ''' branches.
    ''' </summary>
    Public Delegate Sub LinkClickedEventHandler(href As String)
    Public Event LinkClicked As LinkClickedEventHandler

    ''' <summary>
    ''' Every link of a loaded page goes through OnLinkClicked; a link that it handles itself does not navigate.
    ''' </summary>
    Private Sub DisplayHtml_LoadCompleted(sender As Object, e As Navigation.NavigationEventArgs)
        ' The document and its anchors are handled late-bound as Object. Only anchors present when
        ' loading completes get the handler.
        Dim document As Object = DisplayHtml.Document
        If document Is Nothing Then Return
        For Each anchor As Object In document.getElementsByTagName("a")
            anchor.onclick = New AnchorClick(Me, anchor)
        Next
    End Sub

    ''' <summary>
    ''' The click handler that the page calls for one link (its default member); its answer lets the link navigate.
    ''' </summary>
    <ComVisible(True)>
    Public Class AnchorClick
        Private ReadOnly _window As DialogWindow
        Private ReadOnly _anchor As HTMLAnchorElement

        Friend Sub New(window As DialogWindow, anchor As HTMLAnchorElement)
            _window = window
            _anchor = anchor
        End Sub

        <DispId(0)>
        Public Function Invoke() As Boolean
            ' False from OnLinkClicked cancels the browser's default navigation for this anchor.
            Return _window.OnLinkClicked(_anchor)
        End Function
    End Class

    Private Shared Function getScreenRect(win As Window) As Rect
        ' Gives the work-area rectangle that the SourceInitialized handler uses for sizing,
        ' centering and clamping.
        Return Common.getScreenRect(win)
    End Function

    ''' <summary>
    ''' Copies the entire stream into a memory stream in chunks and decodes it as a bitmap. Setting
    ''' both decode sizes forces a 570 by 577 pixel image whatever the source aspect ratio is, and
    ''' color profiles are ignored.
    ''' </summary>
    Public Shared Function ConvertToImage(ByVal buf As Stream) As ImageSource
        Dim bufno As Integer
        Dim bi As New Media.Imaging.BitmapImage()
        bi.BeginInit()
        ' The buffer holds the whole stream when its length fits an Integer, else 1024 bytes. A
        ' 5000-byte stream gives bufno 5001 and a 5002-element array.
        If buf.Length < Integer.MaxValue Then
            bufno = buf.Length + 1
        Else
            bufno = 1024
        End If
        Dim Buffer(bufno) As Byte

        Using im As New MemoryStream()
            With bi
                .CreateOptions = Media.Imaging.BitmapCreateOptions.IgnoreColorProfile
                Dim iRead As Integer = buf.Read(Buffer, 0, bufno)
                Do While (iRead > 0)
                    im.Write(Buffer, 0, iRead)
                    iRead = buf.Read(Buffer, 0, bufno)
                Loop
                .StreamSource = im
                .DecodePixelHeight = 577
                .DecodePixelWidth = 570
                .EndInit()
            End With
            Return bi
        End Using
    End Function
#End Region

End Class
