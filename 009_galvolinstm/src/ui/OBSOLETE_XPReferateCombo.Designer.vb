Namespace ui
    Partial Class OBSOLETE_XPReferateCombo
        Inherits galvolin.ui.XPComfo

        Private Sub InitializeComponent()
            Me.SuspendLayout()
            ' 
            ' OBSOLETE_XPReferateCombo
            ' 
            Me.ResumeLayout(False)
        End Sub
    End Class
End Namespace
