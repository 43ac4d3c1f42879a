<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class RechnungsNrSuchbox
    Inherits System.Windows.Forms.UserControl

    'UserControl überschreibt den Löschvorgang zum Bereinigen der Komponentenliste.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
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
        Me.components = New System.ComponentModel.Container()
        Me.picBildOffenePosten = New System.Windows.Forms.PictureBox()
        Me.txtRechnungsNr = New System.Windows.Forms.TextBox()
        Me.cmdSuchen = New System.Windows.Forms.Button()
        Me.ToolTip = New System.Windows.Forms.ToolTip(Me.components)
        CType(Me.picBildOffenePosten, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'picBildOffenePosten
        '
        Me.picBildOffenePosten.BackColor = System.Drawing.Color.White
        Me.picBildOffenePosten.Location = New System.Drawing.Point(1, 1)
        Me.picBildOffenePosten.Name = "picBildOffenePosten"
        Me.picBildOffenePosten.Size = New System.Drawing.Size(18, 18)
        Me.picBildOffenePosten.TabIndex = 0
        Me.picBildOffenePosten.TabStop = False
        '
        'txtRechnungsNr
        '
        Me.txtRechnungsNr.Anchor = CType((System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtRechnungsNr.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtRechnungsNr.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtRechnungsNr.Location = New System.Drawing.Point(24, 4)
        Me.txtRechnungsNr.MaxLength = 7
        Me.txtRechnungsNr.Name = "txtRechnungsNr"
        Me.txtRechnungsNr.Size = New System.Drawing.Size(252, 13)
        Me.txtRechnungsNr.TabIndex = 3
        Me.txtRechnungsNr.Text = "Rechnungsnummernsuche"
        '
        'cmdSuchen
        '
        Me.cmdSuchen.Anchor = System.Windows.Forms.AnchorStyles.Right
        Me.cmdSuchen.BackColor = System.Drawing.Color.White
        Me.cmdSuchen.FlatAppearance.BorderColor = System.Drawing.Color.White
        Me.cmdSuchen.FlatAppearance.BorderSize = 0
        Me.cmdSuchen.FlatAppearance.MouseDownBackColor = System.Drawing.Color.White
        Me.cmdSuchen.FlatAppearance.MouseOverBackColor = System.Drawing.Color.White
        Me.cmdSuchen.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmdSuchen.Location = New System.Drawing.Point(281, 1)
        Me.cmdSuchen.Name = "cmdSuchen"
        Me.cmdSuchen.Size = New System.Drawing.Size(18, 18)
        Me.cmdSuchen.TabIndex = 4
        Me.cmdSuchen.TabStop = False
        Me.cmdSuchen.UseVisualStyleBackColor = False
        '
        'ToolTip
        '
        Me.ToolTip.BackColor = System.Drawing.Color.Transparent
        Me.ToolTip.ForeColor = System.Drawing.Color.YellowGreen
        Me.ToolTip.ToolTipIcon = System.Windows.Forms.ToolTipIcon.Info
        Me.ToolTip.ToolTipTitle = "RechnungsNr-Suche"
        '
        'RechnungsNrSuchbox
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.Controls.Add(Me.cmdSuchen)
        Me.Controls.Add(Me.txtRechnungsNr)
        Me.Controls.Add(Me.picBildOffenePosten)
        Me.MaximumSize = New System.Drawing.Size(1000, 20)
        Me.MinimumSize = New System.Drawing.Size(60, 20)
        Me.Name = "RechnungsNrSuchbox"
        Me.Size = New System.Drawing.Size(300, 20)
        CType(Me.picBildOffenePosten, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents picBildOffenePosten As System.Windows.Forms.PictureBox
    Friend WithEvents txtRechnungsNr As System.Windows.Forms.TextBox
    Friend WithEvents cmdSuchen As System.Windows.Forms.Button
    Friend WithEvents ToolTip As System.Windows.Forms.ToolTip

End Class
