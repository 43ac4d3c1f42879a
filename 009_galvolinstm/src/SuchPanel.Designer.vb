<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SuchPanel
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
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

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.XpFrame5 = New galvolin.ui.XPFrame()
        Me.XpCheckButton6 = New galvolin.ui.XPCheckButton()
        Me.XpFrame4 = New galvolin.ui.XPFrame()
        Me.XpCheckButton7 = New galvolin.ui.XPCheckButton()
        Me.XpTextBox5 = New galvolin.ui.XPTextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.XpTextBox4 = New galvolin.ui.XPTextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.XpCheckButton1 = New galvolin.ui.XPCheckButton()
        Me.XpFrame3 = New galvolin.ui.XPFrame()
        Me.XpCheckButton3 = New galvolin.ui.XPCheckButton()
        Me.XpCheckButton2 = New galvolin.ui.XPCheckButton()
        Me.XpFrame2 = New galvolin.ui.XPFrame()
        Me.TextBox1 = New System.Windows.Forms.TextBox()
        Me.XpRadioButton2 = New galvolin.ui.XPRadioButton()
        Me.XpRadioButton1 = New galvolin.ui.XPRadioButton()
        Me.XpCheckButton5 = New galvolin.ui.XPCheckButton()
        Me.XpCheckButton4 = New galvolin.ui.XPCheckButton()
        Me.XpFrame5.SuspendLayout()
        Me.XpFrame4.SuspendLayout()
        Me.XpFrame3.SuspendLayout()
        Me.XpFrame2.SuspendLayout()
        Me.SuspendLayout()
        '
        'XpFrame5
        '
        Me.XpFrame5.BackColor = System.Drawing.Color.Transparent
        Me.XpFrame5.Controls.Add(Me.XpCheckButton6)
        Me.XpFrame5.Location = New System.Drawing.Point(2, 256)
        Me.XpFrame5.Name = "XpFrame5"
        Me.XpFrame5.Size = New System.Drawing.Size(365, 28)
        Me.XpFrame5.TabIndex = 26
        Me.XpFrame5.TabStop = False
        '
        'XpCheckButton6
        '
        Me.XpCheckButton6.AutoSize = True
        Me.XpCheckButton6.Location = New System.Drawing.Point(6, 6)
        Me.XpCheckButton6.Name = "XpCheckButton6"
        Me.XpCheckButton6.Size = New System.Drawing.Size(95, 17)
        Me.XpCheckButton6.TabIndex = 18
        Me.XpCheckButton6.Text = "Suche in D&MS"
        Me.XpCheckButton6.UseVisualStyleBackColor = True
        '
        'XpFrame4
        '
        Me.XpFrame4.BackColor = System.Drawing.Color.White
        Me.XpFrame4.Controls.Add(Me.XpCheckButton7)
        Me.XpFrame4.Controls.Add(Me.XpTextBox5)
        Me.XpFrame4.Controls.Add(Me.Label5)
        Me.XpFrame4.Controls.Add(Me.XpTextBox4)
        Me.XpFrame4.Controls.Add(Me.Label4)
        Me.XpFrame4.Controls.Add(Me.XpCheckButton1)
        Me.XpFrame4.Location = New System.Drawing.Point(2, 178)
        Me.XpFrame4.Name = "XpFrame4"
        Me.XpFrame4.Size = New System.Drawing.Size(365, 78)
        Me.XpFrame4.TabIndex = 25
        Me.XpFrame4.TabStop = False
        '
        'XpCheckButton7
        '
        Me.XpCheckButton7.AutoSize = True
        Me.XpCheckButton7.Location = New System.Drawing.Point(24, 52)
        Me.XpCheckButton7.Name = "XpCheckButton7"
        Me.XpCheckButton7.Size = New System.Drawing.Size(127, 17)
        Me.XpCheckButton7.TabIndex = 17
        Me.XpCheckButton7.Text = "Mit a&bgelegten Akten"
        Me.XpCheckButton7.UseVisualStyleBackColor = True
        '
        'XpTextBox5
        '
        Me.XpTextBox5.BorderColor = System.Drawing.Color.DarkGray
        Me.XpTextBox5.Location = New System.Drawing.Point(167, 26)
        Me.XpTextBox5.MaxLength = 2
        Me.XpTextBox5.Name = "XpTextBox5"
        Me.XpTextBox5.Size = New System.Drawing.Size(22, 20)
        Me.XpTextBox5.TabIndex = 16
        Me.XpTextBox5.TitleFont = New System.Drawing.Font("Arial", 13.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Pixel)
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(135, 29)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(26, 13)
        Me.Label5.TabIndex = 15
        Me.Label5.Text = " &bis:"
        '
        'XpTextBox4
        '
        Me.XpTextBox4.BorderColor = System.Drawing.Color.DarkGray
        Me.XpTextBox4.Location = New System.Drawing.Point(107, 26)
        Me.XpTextBox4.MaxLength = 2
        Me.XpTextBox4.Name = "XpTextBox4"
        Me.XpTextBox4.Size = New System.Drawing.Size(22, 20)
        Me.XpTextBox4.TabIndex = 14
        Me.XpTextBox4.TitleFont = New System.Drawing.Font("Arial", 13.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Pixel)
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(24, 29)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(75, 13)
        Me.Label4.TabIndex = 13
        Me.Label4.Text = "Jahrgang &von:"
        '
        'XpCheckButton1
        '
        Me.XpCheckButton1.AutoSize = True
        Me.XpCheckButton1.Checked = True
        Me.XpCheckButton1.CheckState = System.Windows.Forms.CheckState.Checked
        Me.XpCheckButton1.Location = New System.Drawing.Point(6, 6)
        Me.XpCheckButton1.Name = "XpCheckButton1"
        Me.XpCheckButton1.Size = New System.Drawing.Size(99, 17)
        Me.XpCheckButton1.TabIndex = 12
        Me.XpCheckButton1.Text = "&Suche in Akten"
        Me.XpCheckButton1.UseVisualStyleBackColor = True
        '
        'XpFrame3
        '
        Me.XpFrame3.Controls.Add(Me.XpCheckButton3)
        Me.XpFrame3.Controls.Add(Me.XpCheckButton2)
        Me.XpFrame3.Location = New System.Drawing.Point(2, 125)
        Me.XpFrame3.Name = "XpFrame3"
        Me.XpFrame3.Size = New System.Drawing.Size(365, 52)
        Me.XpFrame3.TabIndex = 24
        Me.XpFrame3.TabStop = False
        '
        'XpCheckButton3
        '
        Me.XpCheckButton3.AutoSize = True
        Me.XpCheckButton3.Location = New System.Drawing.Point(24, 26)
        Me.XpCheckButton3.Name = "XpCheckButton3"
        Me.XpCheckButton3.Size = New System.Drawing.Size(143, 17)
        Me.XpCheckButton3.TabIndex = 11
        Me.XpCheckButton3.Text = "Mit &Gerichtsorteadressen"
        Me.XpCheckButton3.UseVisualStyleBackColor = True
        '
        'XpCheckButton2
        '
        Me.XpCheckButton2.AutoSize = True
        Me.XpCheckButton2.Checked = True
        Me.XpCheckButton2.CheckState = System.Windows.Forms.CheckState.Checked
        Me.XpCheckButton2.Location = New System.Drawing.Point(5, 6)
        Me.XpCheckButton2.Name = "XpCheckButton2"
        Me.XpCheckButton2.Size = New System.Drawing.Size(115, 17)
        Me.XpCheckButton2.TabIndex = 10
        Me.XpCheckButton2.Text = "Suche in &Adressen"
        Me.XpCheckButton2.UseVisualStyleBackColor = True
        '
        'XpFrame2
        '
        Me.XpFrame2.Controls.Add(Me.TextBox1)
        Me.XpFrame2.Controls.Add(Me.XpRadioButton2)
        Me.XpFrame2.Controls.Add(Me.XpRadioButton1)
        Me.XpFrame2.Controls.Add(Me.XpCheckButton5)
        Me.XpFrame2.Controls.Add(Me.XpCheckButton4)
        Me.XpFrame2.Location = New System.Drawing.Point(2, 3)
        Me.XpFrame2.Name = "XpFrame2"
        Me.XpFrame2.Size = New System.Drawing.Size(365, 120)
        Me.XpFrame2.TabIndex = 23
        Me.XpFrame2.TabStop = False
        '
        'TextBox1
        '
        Me.TextBox1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TextBox1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TextBox1.ForeColor = System.Drawing.SystemColors.ControlDark
        Me.TextBox1.Location = New System.Drawing.Point(6, 3)
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.Size = New System.Drawing.Size(354, 20)
        Me.TextBox1.TabIndex = 12
        Me.TextBox1.Text = "Suchbegriff 2"
        '
        'XpRadioButton2
        '
        Me.XpRadioButton2.AutoSize = True
        Me.XpRadioButton2.Location = New System.Drawing.Point(6, 49)
        Me.XpRadioButton2.Name = "XpRadioButton2"
        Me.XpRadioButton2.Size = New System.Drawing.Size(178, 17)
        Me.XpRadioButton2.TabIndex = 11
        Me.XpRadioButton2.Text = "Suchbegriff 1 &oder Suchbegriff 2"
        Me.XpRadioButton2.UseVisualStyleBackColor = True
        '
        'XpRadioButton1
        '
        Me.XpRadioButton1.AutoSize = True
        Me.XpRadioButton1.Checked = True
        Me.XpRadioButton1.Location = New System.Drawing.Point(6, 26)
        Me.XpRadioButton1.Name = "XpRadioButton1"
        Me.XpRadioButton1.Size = New System.Drawing.Size(175, 17)
        Me.XpRadioButton1.TabIndex = 10
        Me.XpRadioButton1.TabStop = True
        Me.XpRadioButton1.Text = "Suchbegriff 1 &und Suchbegriff 2"
        Me.XpRadioButton1.UseVisualStyleBackColor = True
        '
        'XpCheckButton5
        '
        Me.XpCheckButton5.AutoSize = True
        Me.XpCheckButton5.Location = New System.Drawing.Point(6, 95)
        Me.XpCheckButton5.Name = "XpCheckButton5"
        Me.XpCheckButton5.Size = New System.Drawing.Size(144, 17)
        Me.XpCheckButton5.TabIndex = 9
        Me.XpCheckButton5.Text = "&Nur ganzes Wort suchen"
        Me.XpCheckButton5.UseVisualStyleBackColor = True
        '
        'XpCheckButton4
        '
        Me.XpCheckButton4.AutoSize = True
        Me.XpCheckButton4.Location = New System.Drawing.Point(6, 72)
        Me.XpCheckButton4.Name = "XpCheckButton4"
        Me.XpCheckButton4.Size = New System.Drawing.Size(180, 17)
        Me.XpCheckButton4.TabIndex = 8
        Me.XpCheckButton4.Text = "Groß-/&Kleinschreibung beachten"
        Me.XpCheckButton4.UseVisualStyleBackColor = True
        '
        'SuchPanel
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.Controls.Add(Me.XpFrame5)
        Me.Controls.Add(Me.XpFrame4)
        Me.Controls.Add(Me.XpFrame3)
        Me.Controls.Add(Me.XpFrame2)
        Me.DoubleBuffered = True
        Me.Name = "SuchPanel"
        Me.Size = New System.Drawing.Size(370, 284)
        Me.XpFrame5.ResumeLayout(False)
        Me.XpFrame5.PerformLayout()
        Me.XpFrame4.ResumeLayout(False)
        Me.XpFrame4.PerformLayout()
        Me.XpFrame3.ResumeLayout(False)
        Me.XpFrame3.PerformLayout()
        Me.XpFrame2.ResumeLayout(False)
        Me.XpFrame2.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents XpFrame5 As galvolin.ui.XPFrame
    Friend WithEvents XpCheckButton6 As galvolin.ui.XPCheckButton
    Friend WithEvents XpFrame4 As galvolin.ui.XPFrame
    Friend WithEvents XpCheckButton7 As galvolin.ui.XPCheckButton
    Friend WithEvents XpTextBox5 As galvolin.ui.XPTextBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents XpCheckButton1 As galvolin.ui.XPCheckButton
    Friend WithEvents XpFrame3 As galvolin.ui.XPFrame
    Friend WithEvents XpCheckButton3 As galvolin.ui.XPCheckButton
    Friend WithEvents XpCheckButton2 As galvolin.ui.XPCheckButton
    Friend WithEvents XpFrame2 As galvolin.ui.XPFrame
    Friend WithEvents XpCheckButton5 As galvolin.ui.XPCheckButton
    Friend WithEvents XpCheckButton4 As galvolin.ui.XPCheckButton
    Friend WithEvents XpRadioButton2 As galvolin.ui.XPRadioButton
    Friend WithEvents XpRadioButton1 As galvolin.ui.XPRadioButton
    Friend WithEvents TextBox1 As System.Windows.Forms.TextBox
    Friend WithEvents XpTextBox4 As galvolin.ui.XPTextBox

End Class
