<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmPWD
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
        Me.XpsAbschluss1 = New galvolin.ui.XPSAbschluss()
        Me.XpTextBox1 = New galvolin.ui.XPTextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'XpsAbschluss1
        '
        Me.XpsAbschluss1.AltEnterButtonID = galvolin.ui.XPSAbschluss.btnIds.Ok
        Me.XpsAbschluss1.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.XpsAbschluss1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.XpsAbschluss1.Location = New System.Drawing.Point(0, 140)
        Me.XpsAbschluss1.Name = "XpsAbschluss1"
        Me.XpsAbschluss1.ProgBarValuePostText = Nothing
        Me.XpsAbschluss1.ProgBarValuePreText = Nothing
        Me.XpsAbschluss1.ShowCaption = False
        Me.XpsAbschluss1.Size = New System.Drawing.Size(284, 35)
        Me.XpsAbschluss1.TabIndex = 0
        Me.XpsAbschluss1.TabStop = False
        Me.XpsAbschluss1.Text = "XpsAbschluss1"
        '
        'XpTextBox1
        '
        Me.XpTextBox1.BorderColor = System.Drawing.Color.DarkGray
        Me.XpTextBox1.Location = New System.Drawing.Point(180, 59)
        Me.XpTextBox1.MaxLength = 8
        Me.XpTextBox1.Name = "XpTextBox1"
        Me.XpTextBox1.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.XpTextBox1.Size = New System.Drawing.Size(43, 20)
        Me.XpTextBox1.TabIndex = 1
        Me.XpTextBox1.TitleFont = New System.Drawing.Font("Arial", 13.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Pixel)
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(27, 62)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(140, 13)
        Me.Label2.TabIndex = 3
        Me.Label2.Text = "Passwort für Akte 99999/99"
        '
        'frmPWD
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.ClientSize = New System.Drawing.Size(284, 175)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.XpTextBox1)
        Me.Controls.Add(Me.XpsAbschluss1)
        Me.KeyPreview = True
        Me.Name = "frmPWD"
        Me.Text = "Akte mit Password"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents XpsAbschluss1 As galvolin.ui.XPSAbschluss
    Friend WithEvents XpTextBox1 As galvolin.ui.XPTextBox
    Friend WithEvents Label2 As Windows.Forms.Label
End Class
