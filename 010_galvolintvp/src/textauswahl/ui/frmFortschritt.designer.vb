Namespace textauswahl.ui
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> Partial Class frmFortschritt
    Inherits System.Windows.Forms.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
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
        Me.XpFrame1 = New galvolin.ui.XPFrame
        Me.XpButton1 = New galvolin.ui.XPButton
        Me.Label1 = New System.Windows.Forms.TextBox
        Me.ProgressBar1 = New System.Windows.Forms.ProgressBar
        Me.XpFrame1.SuspendLayout()
        Me.SuspendLayout()
        '
        'XpFrame1
        '
        Me.XpFrame1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.XpFrame1.Controls.Add(Me.XpButton1)
        Me.XpFrame1.Controls.Add(Me.Label1)
        Me.XpFrame1.Controls.Add(Me.ProgressBar1)
        Me.XpFrame1.Location = New System.Drawing.Point(6, 13)
        Me.XpFrame1.Name = "XpFrame1"
        Me.XpFrame1.Size = New System.Drawing.Size(337, 131)
        Me.XpFrame1.Style = galvolin.ui.XPFameStyle.Transparent
        Me.XpFrame1.TabIndex = 0
        Me.XpFrame1.TabStop = False
        Me.XpFrame1.Text = "Konvertierung"
        '
        'XpButton1
        '
        Me.XpButton1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.XpButton1.Cursor = System.Windows.Forms.Cursors.AppStarting
        Me.XpButton1.FlatAppearance.BorderColor = System.Drawing.Color.Black
        Me.XpButton1.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel)
        Me.XpButton1.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.XpButton1.Location = New System.Drawing.Point(242, 93)
        Me.XpButton1.Name = "XpButton1"
        Me.XpButton1.Size = New System.Drawing.Size(89, 25)
        Me.XpButton1.StandardButtonType = galvolin.ui.XPButton.BtnStdType.Abbruch
        Me.XpButton1.TabIndex = 2
        Me.XpButton1.Text = "Abbruch"
        Me.XpButton1.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.XpButton1.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label1.BackColor = System.Drawing.SystemColors.Control
        Me.Label1.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.Label1.Location = New System.Drawing.Point(8, 74)
        Me.Label1.Name = "Label1"
        Me.Label1.ReadOnly = True
        Me.Label1.Size = New System.Drawing.Size(323, 13)
        Me.Label1.TabIndex = 1
        '
        'ProgressBar1
        '
        Me.ProgressBar1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ProgressBar1.Location = New System.Drawing.Point(7, 36)
        Me.ProgressBar1.Name = "ProgressBar1"
        Me.ProgressBar1.Size = New System.Drawing.Size(324, 23)
        Me.ProgressBar1.TabIndex = 0
        '
        'frmFortschritt
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.ClientSize = New System.Drawing.Size(350, 154)
        Me.Controls.Add(Me.XpFrame1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Name = "frmFortschritt"
        Me.Text = "Konvertierungsfortschritt"
        Me.XpFrame1.ResumeLayout(False)
        Me.XpFrame1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents XpFrame1 As galvolin.ui.XPFrame
    Friend WithEvents ProgressBar1 As System.Windows.Forms.ProgressBar
    Friend WithEvents Label1 As System.Windows.Forms.TextBox
    Friend WithEvents XpButton1 As galvolin.ui.XPButton
End Class
End Namespace
