Friend Class HiddenForm

    Private Sub HiddenForm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Off-screen, so the Show in the constructor does not flash a window.
        Left = -100000
        Top = -100000
    End Sub

    Public Sub New(ByVal NewControl As Windows.Forms.Control)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call.
        ShowInTaskbar = False
        If NewControl IsNot Nothing Then
            Controls.Add(NewControl)
        End If
        ' Showing once creates the window and its handles, including NewControl's. Hiding right
        ' after keeps it out of sight.
        MyBase.Show()
        Me.Visible = False
    End Sub

End Class
