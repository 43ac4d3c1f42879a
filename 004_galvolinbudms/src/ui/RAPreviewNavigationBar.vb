' Drives an RAPreview from a bar of page buttons, a page-number text box and a zoom trackbar.
' Assigning PreviewControl links the preview and this bar to each other. After a page change or a
' FileLoaded event, InitControls reads the preview's zero-based ActivePage and CountPages back
' into the controls. Because of that, the preview stays the only source of page state.
Imports galvolin.common.ramain

Namespace ui
Public Class RAPreviewNavigationBar

    Private WithEvents m_RAPreview As RAPreview
    Public Property PreviewControl() As RAPreview
        Get
            Return m_RAPreview
        End Get
        Set(ByVal value As RAPreview)
            If m_RAPreview IsNot Nothing AndAlso m_RAPreview.PreviewNavigationBar IsNot Me Then
                m_RAPreview.PreviewNavigationBar = Nothing
            End If

            If m_RAPreview IsNot value Then
                m_RAPreview = value

                ' The back-reference is set only when it differs, so an existing link is left
                ' alone.
                If m_RAPreview IsNot Nothing AndAlso m_RAPreview.PreviewNavigationBar IsNot Me Then
                    m_RAPreview.PreviewNavigationBar = Me
                End If
            End If

            Call InitControls()
        End Set
    End Property

    ''' <summary>
    ''' Shows the page one-based. For example, ActivePage 2 with 5 pages gives "3 / 5" with all
    ''' buttons enabled. An empty preview (ActivePage -1, 0 pages) clamps to 0 and gives "0 / 0"
    ''' with all buttons disabled.
    ''' </summary>
    Private Sub InitControls()
        If m_RAPreview IsNot Nothing Then
            Dim AcPage As Integer = m_RAPreview.ActivePage
            Dim AcFile As Integer = m_RAPreview.CountPages

            If AcPage < 0 Then
                AcPage = 0
            End If

            If AcFile > 0 Then
                AcPage += 1
            End If

            txtPageOfPages.Text = String.Format("{0} / {1}", AcPage.ToString, AcFile.ToString)

            btnFirstPage.Enabled = AcPage > 1
            btnLastPage.Enabled = AcPage < AcFile
            ' Next and Previous share the First and Last boundary tests, so they can never step
            ' past either end.
            btnNextPage.Enabled = btnLastPage.Enabled
            btnPrevPage.Enabled = btnFirstPage.Enabled

            XpTrackBar1.Value = CInt(m_RAPreview.Zoom)
        End If
    End Sub

    Private Sub m_RAPreview_FileLoaded(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_RAPreview.FileLoaded
        Call InitControls()
    End Sub

    Private Sub btnFirstPage_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnFirstPage.Click
        If m_RAPreview IsNot Nothing Then
            m_RAPreview.ActivePage = 0
            Call InitControls()
        End If
    End Sub

    Private Sub btnLastPage_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnLastPage.Click
        If m_RAPreview IsNot Nothing Then
            ' The last page's zero-based index is one less than the count.
            m_RAPreview.ActivePage = m_RAPreview.CountPages - 1
            Call InitControls()
        End If
    End Sub

    Private Sub btnNextPage_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNextPage.Click
        If m_RAPreview IsNot Nothing Then
            ' There is no range check here, because the button is disabled on the last page.
            m_RAPreview.ActivePage += 1
            Call InitControls()
        End If
    End Sub

    Private Sub btnPrevPage_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPrevPage.Click
        If m_RAPreview IsNot Nothing Then
            m_RAPreview.ActivePage -= 1
            Call InitControls()
        End If
    End Sub

    ''' <summary>
    ''' Accepts the box's own "3 / 5" format or a bare number. The text is cut at the first space,
    ''' and a non-number parses to 0, which the range check rejects. If the page is out of range or
    ''' unchanged, the label is not rebuilt and keeps the trimmed text.
    ''' </summary>
    Private Sub PageEntered()
        txtPageOfPages.Text = txtPageOfPages.Text.Trim()

        Dim LeerIndex As Integer = txtPageOfPages.Text.IndexOf(" ")

        If LeerIndex >= 0 Then
            txtPageOfPages.Text = RALeft(txtPageOfPages.Text, LeerIndex).Trim
        End If

        Dim Page As Integer = txtPageOfPages.Text.RAToInteger(0)

        If m_RAPreview IsNot Nothing AndAlso _
           Page <= m_RAPreview.CountPages AndAlso _
           Page > 0 AndAlso _
           m_RAPreview.ActivePage <> Page - 1 Then
            m_RAPreview.ActivePage = Page - 1
            Call InitControls()
        End If
    End Sub

    Private Sub txtPageOfPages_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPageOfPages.LostFocus
        PageEntered()
    End Sub

    Private Sub XpTrackBar1_Scroll(ByVal sender As Object, ByVal e As System.EventArgs) Handles XpTrackBar1.Scroll
        ' Scroll only updates the caption, and ValueChanged applies the zoom.
        XpTrackBar1.Text = XpTrackBar1.Value.ToString & "%"
    End Sub

    Private Sub XpTrackBar1_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles XpTrackBar1.ValueChanged
        If m_RAPreview IsNot Nothing Then
            m_RAPreview.Zoom = XpTrackBar1.Value
        End If

    End Sub

    Private Sub txtPageOfPages_PreviewKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.PreviewKeyDownEventArgs) Handles txtPageOfPages.PreviewKeyDown
        If e.KeyCode = Keys.Enter Or e.KeyCode = Keys.Return Then
            PageEntered()
        End If
    End Sub
End Class
End Namespace
