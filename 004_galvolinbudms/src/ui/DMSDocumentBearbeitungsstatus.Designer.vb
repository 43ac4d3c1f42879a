Namespace ui
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
<Global.System.Obsolete("DMSDocumentBearbeitungsstatus2 verwenden")> _
Partial Class DMSDocumentBearbeitungsstatus
	Inherits System.Windows.Forms.UserControl

	'UserControl überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
	<System.Diagnostics.DebuggerNonUserCode()> _
	Protected Overrides Sub Dispose(ByVal disposing As Boolean)
		Try
			If disposing AndAlso components IsNot Nothing Then
				If foreColorBrush IsNot Nothing Then
					foreColorBrush.Dispose()
					foreColorBrush = Nothing
				End If
				If BackColorBrush IsNot Nothing Then
					BackColorBrush.Dispose()
					BackColorBrush = Nothing
				End If
				components.Dispose()
			End If
		Finally
			MyBase.Dispose(disposing)
		End Try
	End Sub

	'Wird vom Windows Form-Designer benötigt.
	Private components As System.ComponentModel.IContainer

	'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
	'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
	'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
	<System.Diagnostics.DebuggerStepThrough()> _
	Private Sub InitializeComponent()
		Me.cmbDokStatus = New galvolin.ui.XPComboSimple()
		Me.SuspendLayout()
		'
		'cmbDokStatus
		'
		Me.cmbDokStatus.Dock = System.Windows.Forms.DockStyle.Top
		Me.cmbDokStatus.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
		Me.cmbDokStatus.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
		Me.cmbDokStatus.FormattingEnabled = True
		Me.cmbDokStatus.Location = New System.Drawing.Point(0, 0)
		Me.cmbDokStatus.Name = "cmbDokStatus"
		Me.cmbDokStatus.Size = New System.Drawing.Size(150, 21)
		Me.cmbDokStatus.TabIndex = 0
		'
		'DMSDocumentBearbeitungsstatus
		'
		Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		Me.Controls.Add(Me.cmbDokStatus)
		Me.Name = "DMSDocumentBearbeitungsstatus"
		Me.ResumeLayout(False)

	End Sub
	Friend WithEvents cmbDokStatus As galvolin.ui.XPComboSimple

End Class
End Namespace
