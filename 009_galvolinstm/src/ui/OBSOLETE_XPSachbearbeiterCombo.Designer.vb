Namespace ui
    Partial Class OBSOLETE_XPSachbearbeiterCombo
        Inherits galvolin.ui.XPCombo

        Private Sub InitializeComponent()
            Dim Resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(XPSachbearbeiter))
            Me.SuspendLayout()
            ' 
            ' OBSOLETE_XPSachbearbeiterCombo
            ' 
            Me.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
            Me.ResumeLayout(False)
        End Sub
    End Class
End Namespace
