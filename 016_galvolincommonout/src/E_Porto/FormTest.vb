Namespace E_Porto
    ''' <summary>
    ''' Test dialog of the e-postage requests (parameter 283 "MK713t"): shows the request text in
    ''' TextBox1 for editing; OK sends the edited text.
    ''' </summary>
    Public Class FormTest
        Inherits Form

        Public WithEvents TextBox1 As New TextBox With {.Multiline = True, .ScrollBars = ScrollBars.Both, .Dock = DockStyle.Fill, .WordWrap = False}
        Private ReadOnly _buttons As New FlowLayoutPanel With {.Dock = DockStyle.Bottom, .FlowDirection = FlowDirection.RightToLeft, .AutoSize = True}
        Private ReadOnly _ok As New Button With {.Text = "OK", .DialogResult = DialogResult.OK}
        Private ReadOnly _cancel As New Button With {.Text = "Abbrechen", .DialogResult = DialogResult.Cancel}

        Public Sub New()
            Text = "Internetmarke - Anfrage"
            Size = New Size(800, 600)
            _buttons.Controls.Add(_cancel)
            _buttons.Controls.Add(_ok)
            Controls.Add(TextBox1)
            Controls.Add(_buttons)
            AcceptButton = _ok
            CancelButton = _cancel
        End Sub
    End Class
End Namespace
