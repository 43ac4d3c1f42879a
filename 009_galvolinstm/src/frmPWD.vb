' Password prompt for the record in sAkte: the caller sets sAkte and sPasswort before showing it,
' then reads DialogResult, which is OK on a match and Cancel on abort.
Imports galvolin.ui
Public Class frmPWD
    Public sAkte As String
    Public sPasswort As String

    Private Sub frmPWD_Activated(sender As Object, e As EventArgs) Handles Me.Activated
        Me.Label2.Text = "Passwort für Akte: " & sAkte
    End Sub

    Private Sub XpsAbschluss1_ButtonAbbruchClick(sender As Object, e As EventArgs) Handles XpsAbschluss1.ButtonAbbruchClick
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub XpsAbschluss1_ButtonOKClick(sender As Object, e As EventArgs) Handles XpsAbschluss1.ButtonOKClick
        ' The typed text must equal sPasswort after RADecodier; on a mismatch the dialog stays
        ' open with focus back on the box.
        If XpTextBox1.Text <> galvolin.common.ramain.RARuntime.Instance.RADecodier(sPasswort) Then
            MsgBox("Falsches Passwort", MsgBoxStyle.Information + MsgBoxStyle.OkOnly, "Akte mit Passwort")
            XpTextBox1.Focus()
            GoTo AUS
        Else
            Me.DialogResult = System.Windows.Forms.DialogResult.OK
            Me.Close()
            GoTo AUS
        End If
AUS:
    End Sub
End Class
