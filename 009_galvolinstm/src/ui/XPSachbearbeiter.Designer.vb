Namespace ui
    Partial Class XPSachbearbeiter
        Inherits galvolin.ui.XPTextBox

        'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich
        'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
        'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
        Private Sub InitializeComponent()
            Dim Resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(XPSachbearbeiter))
            Me.SuspendLayout()
            ' 
            ' XPSachbearbeiter
            ' 
            Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(208, Byte), Integer))
            Me.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
            Me.Size = New System.Drawing.Size(200, 20)
            Me.ResumeLayout(False)
        End Sub
    End Class

End Namespace
