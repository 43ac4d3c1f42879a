''' <summary>
''' Test dialog of the E-Porto checkout: shows the SOAP request in TextBox1 for editing before it is
''' sent; OK takes the edited text.
''' </summary>
Public Class FormTest
    Inherits Form

    Friend WithEvents TextBox1 As New TextBox With {.Multiline = True, .ScrollBars = ScrollBars.Both, .WordWrap = False, .Dock = DockStyle.Fill}
    Private ReadOnly btnOK As New Button With {.Text = "OK", .DialogResult = DialogResult.OK, .Dock = DockStyle.Right}
    Private ReadOnly btnAbbruch As New Button With {.Text = "Abbrechen", .DialogResult = DialogResult.Cancel, .Dock = DockStyle.Right}

    Public Sub New()
        Dim leiste As New Panel With {.Dock = DockStyle.Bottom, .Height = 30}
        leiste.Controls.Add(btnOK)
        leiste.Controls.Add(btnAbbruch)
        Me.Controls.Add(TextBox1)
        Me.Controls.Add(leiste)
        Me.Text = "Internetmarke - Anfrage"
        Me.Size = New Size(800, 600)
        Me.AcceptButton = btnOK
        Me.CancelButton = btnAbbruch
    End Sub
End Class
