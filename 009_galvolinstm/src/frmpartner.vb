''' <summary>
''' Shows partner.rtf from the RAPLATZ.sDatPath folder in a rich text box; Button1 disposes the
''' form.
''' </summary>
Public Class frmpartner
    Private Sub frmpartner_Load(sender As Object, e As EventArgs) Handles Me.Load

        RichTextBox1.LoadFile(RAPLATZ.sDatPath & "\" & "partner.rtf")
    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        Dispose()
    End Sub
End Class
