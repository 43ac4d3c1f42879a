' Places a small window beside a control's rectangle and fades it out before it closes. When the
' window initialises, the rectangle is scaled to 96 DPI and the window goes to its right, or to
' its left if it would overrun the screen, and is clamped vertically. Closing takes two passes:
' the first is cancelled and starts the fade, whose completion closes the window.
Imports System.Windows
Imports System.Windows.Media.Animation

Public Class TooltipWindow
    Private closeCompleted As Boolean = False
    Public Property SourceControlRect As Rect = New Rect(0, 0, 0, 0)

    Private Sub Window_Closing(sender As Object, e As ComponentModel.CancelEventArgs) Handles TTWindow.Closing
        If Not closeCompleted Then
            Me.FormFadeOut.Begin()
            ' Cancelling keeps the window visible while the fade-out runs.
            e.Cancel = True
        End If
    End Sub

    ''' <summary>
    ''' The fade-out storyboard of the window's resources.
    ''' </summary>
    Private ReadOnly Property FormFadeOut As Storyboard
        Get
            Return DirectCast(FindResource("FormFadeOut"), Storyboard)
        End Get
    End Property

    Private Sub FormFadeOut_Completed(sender As Object, e As EventArgs)
        ' Set before Close so that Closing lets the second call through instead of starting the
        ' fade again.
        closeCompleted = True
        Me.Close()
    End Sub

    Private Sub TTWindow_SourceInitialized(sender As Object, e As EventArgs) Handles TTWindow.SourceInitialized
        Dim screenlimits = Common.getScreenRect(Me.TTWindow)
        Dim windowdpi = [Async].DpiValue

        If windowdpi > 96 Then
            ' Only above 96 DPI: at 144 DPI, X = 300 becomes 300 * 96 / 144 = 200.
            _SourceControlRect = New Rect(_SourceControlRect.X * 96 / windowdpi,
                                          _SourceControlRect.Y * 96 / windowdpi,
                                          _SourceControlRect.Width * 96 / windowdpi,
                                          _SourceControlRect.Height * 96 / windowdpi)
        End If

        ' x-Position festsetzen
        If _SourceControlRect.X + _SourceControlRect.Width + Me.TTWindow.Width > screenlimits.Width Then
            ' With too little room on the right, the window's right edge is placed at the
            ' control's left edge.
            Me.TTWindow.Left = _SourceControlRect.X - Me.TTWindow.Width
        Else
            Me.TTWindow.Left = _SourceControlRect.X + _SourceControlRect.Width
        End If

        ' y-Position festsetzen
        If _SourceControlRect.Y + Me.TTWindow.DesiredSize.Height > screenlimits.Height Then
            'Bild nur so weit nach oben verschieben, bis es oben rechts an den Bildschirmrand stößt
            Me.TTWindow.Top = Math.Max(screenlimits.Top, screenlimits.Height - Me.TTWindow.DesiredSize.Height)
        Else
            Me.TTWindow.Top = SourceControlRect.Y
        End If
    End Sub
End Class
