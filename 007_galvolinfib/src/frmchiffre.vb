''' <summary>
''' Small dialog whose caller reads DialogResult: the OK button or Enter in the text box yields OK,
''' while the cancel button, Escape or the window's close box yield Cancel. Hiding instead of
''' closing keeps the form instance alive after it returns. The window icon is built from the lock
''' resource on load.
''' </summary>
Friend Class frmchiffre

    Private Sub XpsAbschluss1_ButtonOKClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles XpsAbschluss1.ButtonOKClick

        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Hide()

    End Sub

    Private Sub XpTextBox1_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles XpTextBox1.KeyPress
        'Enter keys (13)
        If Asc(e.KeyChar) = 13 Then
            ' Enter reuses the OK handler, so both paths set the same result.
            XpsAbschluss1_ButtonOKClick(sender, e)

        End If

    End Sub

    Private Sub frmchiffre_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing

        ' Only closing started by the user sets Cancel; other close reasons leave DialogResult
        ' unchanged.
        If e.CloseReason = CloseReason.UserClosing Then
            'Closing formby clicking on [x] in right upper corner
            'Cancel dialog result
            Me.DialogResult = Windows.Forms.DialogResult.Cancel
        End If
    End Sub
    Private Sub frmchiffre_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode.Equals(Keys.Escape) Then
            'Escape hides form and gives dialog result
            Me.DialogResult = Windows.Forms.DialogResult.Cancel
            Me.Hide()
        End If
    End Sub

    Private Sub frmchiffre_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.Icon = System.Drawing.Icon.FromHandle(My.Resources.lock.GetHicon)
    End Sub

    Private Sub XpsAbschluss1_ButtonAbbruchClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles XpsAbschluss1.ButtonAbbruchClick
        Me.DialogResult = Windows.Forms.DialogResult.Cancel

        Me.Hide()
    End Sub
End Class
