' Provides shared helpers for the dialog windows. They show or collapse the images inside button
' content panels, build the message window's background brush from an image resource in another
' assembly, and compute a window's screen working area in WPF device-independent units.
Imports System.Resources
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media.Imaging
Imports System.Windows.Media
Imports System.Security
Imports System.Management

Friend Class Common

    Friend Shared Function SwitchButtonContent(ByVal buttons As Button(), extended As Boolean) As Boolean
        For Each button In buttons
            ' DirectCast throws if a button's content is something other than a StackPanel; a
            ' button with no content yields Nothing and is skipped.
            Dim content As StackPanel = DirectCast(button.Content, StackPanel)
            If content IsNot Nothing Then
                For Each child As Image In content.Children.OfType(Of Image)()
                    If child IsNot Nothing Then
                        ' The image source is cleared in both modes, and only the visibility
                        ' follows extended.
                        child.Source = Nothing
                        child.Visibility = If(extended, Visibility.Visible, System.Windows.Visibility.Collapsed)
                    End If
                Next
            End If
        Next
        ' The flag is passed back unchanged, so callers can assign the mode they just applied.
        Return extended
    End Function

    Friend Shared Function Meldung_Fenster_Background() As ImageBrush
        Return New ImageBrush With {.ImageSource = Meldung_Fenster_Background_ImageSource}
    End Function

    Friend Shared Function Meldung_Fenster_Background_ImageSource() As BitmapImage
        Dim resourceUri As Uri
        resourceUri = New Uri("/selvolio_general_util_item_icons;component/images/inform_bg.png", UriKind.Relative)
        Dim stream As System.IO.Stream = Application.GetResourceStream(resourceUri).Stream
        Return DialogWindow.ConvertToImage(stream)
    End Function

    ''' <summary>
    ''' Working area of the screen that shows the window, in WPF units.
    ''' </summary>
    Friend Shared Function getScreenRect(ByVal win As Window) As Rect
        ' Screen.FromHandle picks the monitor that holds the window, and WorkingArea leaves out
        ' the taskbar, in device pixels.
        Dim area = Forms.Screen.FromHandle(New Interop.WindowInteropHelper(win).Handle).WorkingArea
        Dim source = PresentationSource.FromVisual(win)
        ' Before the window has a presentation source, the identity matrix keeps the pixel values
        ' as they are. At 144 DPI (150 %) TransformFromDevice divides by 1.5, so a 1920×1040
        ' working area becomes 1280×693.3 units.
        Dim toWpf = If(source Is Nothing OrElse source.CompositionTarget Is Nothing, Matrix.Identity, source.CompositionTarget.TransformFromDevice)
        Return New Rect(toWpf.Transform(New Point(area.Left, area.Top)), toWpf.Transform(New Point(area.Right, area.Bottom)))
    End Function

End Class
