Namespace ui
Partial Class ctrlDKSWegTGL
	Inherits galvolin.bu.dms.ui.ctrlDKSPrefixBase

	Private Sub InitializeComponent()
		Me.SuspendLayout()
		'
		'ctrlDKSWegTGL
		'
		Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
		Me.Name = "ctrlDKSWegTGL"
		Me.ResumeLayout(False)

	End Sub

End Class
End Namespace
