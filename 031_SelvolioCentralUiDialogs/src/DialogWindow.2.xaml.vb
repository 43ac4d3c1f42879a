' Code-behind for the window that MessageDialog shows. When loaded, it picks a background image
' from a runtime setting. When activated, it pushes the window to the native topmost z-order if
' shared settings ask for it. It intercepts HTML navigation, so an "action:close" link closes the
' window and "href" links are raised as LinkClicked instead of being followed. The
' _WindowGotClosed flag is set on closing or on any mouse press, and it stops the Activated
' handler from reasserting topmost after that.
Imports Microsoft.Win32
Imports System.ComponentModel
Imports System.IO
Imports System.Windows
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Media.Imaging
Imports System.Windows.Navigation
Imports galvolin.common.ramain

''' <summary>
''' Interaktionslogik für DialogWindow.xaml
''' </summary>
Public Class DialogWindow

    Public _ParentWindow As Window = Nothing
    Public _WindowGotClosed As Boolean = False
    Private _close As Boolean = True


    Public Shadows Property Topmost As Boolean
        Get
            Return MyBase.Topmost
        End Get
        Set(value As Boolean)
            ' Any assignment, True or False, makes the native call that places the window topmost
            ' without activating, moving or resizing it; the getter still reports the base WPF
            ' value.
            OtherExtensions.SetWindowPos(MeldungFenster.Handle, HWNDTOPMOST, 0, 0, 0, 0, SWPNOACTIVATE Or SWPNOLOCATION Or SWPNOSIZE)
        End Set
    End Property

    Private Sub MeldungFenster_Activated(sender As Object, e As EventArgs) Handles MeldungFenster.Activated
        If _WindowGotClosed Then
            Return
        End If
        ' Both the WPF flag and the native z-order are set, so the window stays above other
        ' topmost windows each time it is activated.
        If SharedProperties.Topmost Then
            MyBase.Topmost = True
            OtherExtensions.SetWindowPos(MeldungFenster.Handle, HWNDTOPMOST, 0, 0, 0, 0, SWPNOACTIVATE Or SWPNOLOCATION Or SWPNOSIZE)
        End If
    End Sub

    Private Sub MeldungFenster_Closing(sender As Object, e As CancelEventArgs)
    End Sub

    Private Sub DialogWindow_Loaded(sender As Object, e As RoutedEventArgs)
        ' Entry 5 of the runtime data selects the background: "N" and "L" load their own images,
        ' and any other value uses the shared default from Common.
        Dim NoPic As String = RARuntime.Instance.RADat(5)
        'Bilder:
        Select Case NoPic
            Case "N"
                Me.Background = New ImageBrush With {.ImageSource = ConvertToImage(Application.GetResourceStream(New Uri("/selvolio_general_util_item_icons;component/images/rainfo.png", UriKind.Relative)).Stream)}
            Case "L"
                Me.Background = New ImageBrush With {.ImageSource = ConvertToImage(Application.GetResourceStream(New Uri("/selvolio_general_util_item_icons;component/images/rainfo2.png", UriKind.Relative)).Stream)}
            Case Else
                Me.Background = Common.Meldung_Fenster_Background()
        End Select

        MainImage.Visibility = Visibility.Visible
    End Sub

    Private Sub DialogWindow_Closing(sender As Object, e As CancelEventArgs)
        _WindowGotClosed = True
        If DisplayHtml.Visibility = Visibility.Visible Then
            ' While HTML is shown, a close is cancelled only when _close is False, and _close is
            ' reset to True so the next close attempt goes through.
            e.Cancel = Not _close
            _close = True
        End If
    End Sub

    Private Sub DialogWindow_PreviewMouseDown(sender As Object, e As MouseButtonEventArgs)
        _WindowGotClosed = True
    End Sub

    Private Sub DisplayHtml_Navigating(sender As Object, e As NavigatingCancelEventArgs)
        ' In the Mobile theme, a navigation with no Uri comes from a string being set directly, so
        ' the styled main text is shown in its place.
        If SharedProperties.Theme.Equals(DialogThemes.Mobile) And e.Uri Is Nothing Then
            'detect that the string is set directly and not via navigate
            Dim template As String = StringExtensions.applyStyle(SharedProperties.MainText)
            DisplayHtml.NavigateToString(template)
        Else
            ' Every other navigation is cancelled, so the browser never leaves the shown content.
            e.Cancel = True
            ' With no wildcard characters in the pattern, Like acts as an exact comparison of the
            ' unescaped URI.
            If Uri.UnescapeDataString(e.Uri.ToString) Like "action:close" Then
                MeldungFenster.Close()
                Return
            End If
            ' The URI is split at every colon, and the segment after "href" is raised, so
            ' "x:href:page1" raises "page1"; a target that itself holds a colon is cut at it.
            Dim path As String() = e.Uri.ToString.Split(":")
            If Array.IndexOf(path, "href") > -1 Then
                RaiseEvent LinkClicked(path(Array.IndexOf(path, "href") + 1))
            End If
        End If
    End Sub

    ''' <summary>
    ''' Called by MessageDialog for the Mobile theme.
    ''' </summary>
    Public Sub setDarkTheme()
        MeldungFenster.Background = Brushes.Black
        ibPrimary.BorderBrush = Brushes.Transparent
    End Sub

End Class
