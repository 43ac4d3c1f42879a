''' <summary>
''' Form that sets its pictures' height to 30 each time it is shown or hidden.
''' </summary>
Public Class frmSchriftfeldansicht
    Inherits System.Windows.Forms.Form

    Private Function frmSchriftfeld_Count() As Integer
        Dim i As Integer = 0
        For Each pic As PictureBox In Me.Controls.OfType(Of PictureBox)()
            i += 1
        Next
        Return i
    End Function

    Private Sub frmSchriftfeldansicht_VisibleChanged(sender As Object, e As EventArgs) Handles Me.VisibleChanged
        ' Controls are indexed by position up to the PictureBox count, so the PictureBoxes must
        ' come first in Controls. Any other control in that range makes CType throw an
        ' InvalidCastException.
        For i = 0 To frmSchriftfeld_Count() - 1
            CType(Me.Controls(i), PictureBox).Height = 30
        Next
    End Sub
End Class
