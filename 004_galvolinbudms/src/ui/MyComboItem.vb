' A combo item whose ToString returns the base item's Text, so any list shows that text.
Namespace ui
Friend Class MyComboItem
    Inherits galvolin.ui.XPComfoItem

    Public Sub New(ByVal text As String)
        MyBase.New(text)
    End Sub

    Public Overrides Function ToString() As String
        Return MyBase.Text
    End Function
End Class
End Namespace
