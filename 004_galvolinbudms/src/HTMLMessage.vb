''' <summary>
''' A modal dialog that shows either a web address or an HTML text in its embedded browser.
''' BrowseURL and Browse set m_Browsing while they start the navigation, so the Navigating handler
''' lets that load through. Once the flag is cleared, any further navigation, such as a clicked
''' link, is cancelled, and absolute http or https targets are handed to the shell. Both methods
''' then show the form modally until the OK button closes it.
''' </summary>
Public Class HTMLMessage
    Inherits galvolin.ui.XPForm

    Private m_Browsing As Boolean
    Private WithEvents m_Document As HtmlDocument

    Public Sub New()
        Me.InitializeComponent()
    End Sub

    Private Sub WebBrowser1_Navigating(sender As Object, e As WebBrowserNavigatingEventArgs) Handles WebBrowser1.Navigating
        ' Navigations not started by BrowseURL or Browse never load here; targets with other
        ' schemes or relative addresses are dropped silently.
        If Not m_Browsing Then
            e.Cancel = True
            If e.Url Is Nothing OrElse Not e.Url.IsAbsoluteUri Then Return
            If Not (String.Equals(e.Url.Scheme, Uri.UriSchemeHttp, StringComparison.OrdinalIgnoreCase) OrElse
                    String.Equals(e.Url.Scheme, Uri.UriSchemeHttps, StringComparison.OrdinalIgnoreCase)) Then Return
            Dim p = New ProcessStartInfo(e.Url.OriginalString)
            p.UseShellExecute = True
            p.Verb = "open"
            Process.Start(p)
        End If
    End Sub

    Public Sub BrowseURL(URL As String, Title As String, Optional icon As Drawing.Icon = Nothing, Optional ByVal size As Drawing.Size = Nothing)

        If Not m_Browsing Then
            Try
                m_Browsing = True
                If String.IsNullOrEmpty(URL) Then URL = "about:blank"
                m_Document = Nothing
                ' Omitting size leaves it as Size.Empty (0,0), which keeps the form's current
                ' size.
                If Not size.Equals(Drawing.Size.Empty) Then Me.Size = size
                WebBrowser1.Navigate(URL, False)
                m_Document = WebBrowser1.Document
                Me.Text = Title
                Me.Icon = icon
                ' The flag is cleared before the modal loop so that links clicked in the shown
                ' page take the external path; Finally also clears it if any step throws.
                m_Browsing = False
                Me.ShowDialog()
            Finally
                m_Browsing = False
            End Try
        End If

    End Sub

    Public Sub Browse(HTML As String, Title As String, Optional icon As Drawing.Icon = Nothing, Optional ByVal size As Drawing.Size = Nothing)

        If Not m_Browsing Then
            Try
                m_Browsing = True
                ' An empty text becomes "about:blank"; any other text is placed directly after
                ' "about:".
                If String.IsNullOrEmpty(HTML) Then HTML = "blank"
                m_Document = Nothing
                If Not size.Equals(Drawing.Size.Empty) Then Me.Size = size
                WebBrowser1.Navigate("about:" & HTML, False)
                m_Document = WebBrowser1.Document
                Me.Text = Title
                Me.Icon = icon
                m_Browsing = False
                Me.ShowDialog()
            Finally
                m_Browsing = False
            End Try
        End If

    End Sub


    Private Sub XpsAbschluss1_ButtonOKClick(sender As Object, e As EventArgs) Handles XpsAbschluss1.ButtonOKClick
        Me.Close()
    End Sub
End Class
