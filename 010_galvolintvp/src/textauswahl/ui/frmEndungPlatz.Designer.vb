Namespace textauswahl.ui
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmEndungPlatz
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmEndungPlatz))
        Me.XpsAbschluss1 = New galvolin.ui.XPSAbschluss()
        Me.XpToolBar1 = New galvolin.ui.XPToolBar()
        Me.XpFrame1 = New galvolin.ui.XPFrame()
        Me.OptPlatz3 = New galvolin.ui.XPRadioButton()
        Me.OptPlatz2 = New galvolin.ui.XPRadioButton()
        Me.OptPlatz1 = New galvolin.ui.XPRadioButton()
        Me.OptPlatz0 = New galvolin.ui.XPRadioButton()
        Me.XpFrame2 = New galvolin.ui.XPFrame()
        Me.OptFall3 = New galvolin.ui.XPRadioButton()
        Me.OptFall2 = New galvolin.ui.XPRadioButton()
        Me.OptFall1 = New galvolin.ui.XPRadioButton()
        Me.OptFall0 = New galvolin.ui.XPRadioButton()
        Me.XpFrame3 = New galvolin.ui.XPFrame()
        Me.OptAP1 = New galvolin.ui.XPRadioButton()
        Me.OptAP0 = New galvolin.ui.XPRadioButton()
        Me.XpFrame4 = New galvolin.ui.XPFrame()
        Me.OptGK1 = New galvolin.ui.XPRadioButton()
        Me.OptGK0 = New galvolin.ui.XPRadioButton()
        Me.lblEndung = New System.Windows.Forms.Label()
        Me.RaHelpProvider1 = New Selvolio.Central.Help.RAHelpProvider()
        Me.XpFrame1.SuspendLayout()
        Me.XpFrame2.SuspendLayout()
        Me.XpFrame3.SuspendLayout()
        Me.XpFrame4.SuspendLayout()
        Me.SuspendLayout()
        '
        'XpsAbschluss1
        '
        Me.XpsAbschluss1.BackColor = System.Drawing.Color.White
        Me.XpsAbschluss1.CausesValidation = False
        Me.XpsAbschluss1.CheckBoxDruckenChecked = False
        Me.XpsAbschluss1.CheckBoxDruckenVisible = False
        Me.XpsAbschluss1.CheckBoxEAkteChecked = False
        Me.XpsAbschluss1.CheckBoxEAkteVisible = False
        Me.XpsAbschluss1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.XpsAbschluss1.Location = New System.Drawing.Point(0, 222)
        Me.XpsAbschluss1.Name = "XpsAbschluss1"
        Me.XpsAbschluss1.Size = New System.Drawing.Size(350, 35)
        Me.XpsAbschluss1.TabIndex = 0
        Me.XpsAbschluss1.TabStop = False
        Me.XpsAbschluss1.Text = "XpsAbschluss1"
        '
        'XpToolBar1
        '
        Me.XpToolBar1.BackColor = System.Drawing.Color.White
        Me.XpToolBar1.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel)
        Me.XpToolBar1.ForeColor = System.Drawing.Color.Black
        Me.XpToolBar1.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.XpToolBar1.Location = New System.Drawing.Point(0, 0)
        Me.XpToolBar1.MinimumSize = New System.Drawing.Size(0, 26)
        Me.XpToolBar1.Name = "XpToolBar1"
        Me.XpToolBar1.Padding = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.XpToolBar1.Size = New System.Drawing.Size(350, 26)
        Me.XpToolBar1.TabIndex = 1
        Me.XpToolBar1.Text = "XpToolBar1"
        '
        'XpFrame1
        '
        Me.XpFrame1.Controls.Add(Me.OptPlatz3)
        Me.XpFrame1.Controls.Add(Me.OptPlatz2)
        Me.XpFrame1.Controls.Add(Me.OptPlatz1)
        Me.XpFrame1.Controls.Add(Me.OptPlatz0)
        Me.XpFrame1.Location = New System.Drawing.Point(12, 34)
        Me.XpFrame1.Name = "XpFrame1"
        Me.XpFrame1.Size = New System.Drawing.Size(129, 154)
        Me.XpFrame1.Style = galvolin.ui.XPFameStyle.Abgerundet
        Me.XpFrame1.TabIndex = 2
        Me.XpFrame1.TabStop = False
        Me.XpFrame1.Text = "Art des Platzhalters"
        '
        'OptPlatz3
        '
        Me.OptPlatz3.AutoSize = True
        Me.OptPlatz3.Location = New System.Drawing.Point(6, 120)
        Me.OptPlatz3.Name = "OptPlatz3"
        Me.OptPlatz3.Size = New System.Drawing.Size(119, 19)
        Me.OptPlatz3.TabIndex = 3
        Me.OptPlatz3.Text = "Pronomen-Endung"
        Me.OptPlatz3.UseVisualStyleBackColor = True
        '
        'OptPlatz2
        '
        Me.OptPlatz2.AutoSize = True
        Me.OptPlatz2.Location = New System.Drawing.Point(6, 84)
        Me.OptPlatz2.Name = "OptPlatz2"
        Me.OptPlatz2.Size = New System.Drawing.Size(121, 19)
        Me.OptPlatz2.TabIndex = 2
        Me.OptPlatz2.Text = "Substantiv-Endung"
        Me.OptPlatz2.UseVisualStyleBackColor = True
        '
        'OptPlatz1
        '
        Me.OptPlatz1.AutoSize = True
        Me.OptPlatz1.Location = New System.Drawing.Point(6, 50)
        Me.OptPlatz1.Name = "OptPlatz1"
        Me.OptPlatz1.Size = New System.Drawing.Size(119, 19)
        Me.OptPlatz1.TabIndex = 1
        Me.OptPlatz1.Text = "Personalpronomen"
        Me.OptPlatz1.UseVisualStyleBackColor = True
        '
        'OptPlatz0
        '
        Me.OptPlatz0.AutoSize = True
        Me.OptPlatz0.Checked = True
        Me.OptPlatz0.Location = New System.Drawing.Point(6, 19)
        Me.OptPlatz0.Name = "OptPlatz0"
        Me.OptPlatz0.Size = New System.Drawing.Size(60, 19)
        Me.OptPlatz0.TabIndex = 0
        Me.OptPlatz0.TabStop = True
        Me.OptPlatz0.Text = "Artikel"
        Me.OptPlatz0.UseVisualStyleBackColor = True
        '
        'XpFrame2
        '
        Me.XpFrame2.Controls.Add(Me.OptFall3)
        Me.XpFrame2.Controls.Add(Me.OptFall2)
        Me.XpFrame2.Controls.Add(Me.OptFall1)
        Me.XpFrame2.Controls.Add(Me.OptFall0)
        Me.XpFrame2.Location = New System.Drawing.Point(137, 34)
        Me.XpFrame2.Name = "XpFrame2"
        Me.XpFrame2.Size = New System.Drawing.Size(71, 154)
        Me.XpFrame2.Style = galvolin.ui.XPFameStyle.Abgerundet
        Me.XpFrame2.TabIndex = 3
        Me.XpFrame2.TabStop = False
        Me.XpFrame2.Text = "Fall"
        '
        'OptFall3
        '
        Me.OptFall3.AutoSize = True
        Me.OptFall3.Location = New System.Drawing.Point(6, 120)
        Me.OptFall3.Name = "OptFall3"
        Me.OptFall3.Size = New System.Drawing.Size(59, 19)
        Me.OptFall3.TabIndex = 3
        Me.OptFall3.Text = "4. Fall"
        Me.OptFall3.UseVisualStyleBackColor = True
        '
        'OptFall2
        '
        Me.OptFall2.AutoSize = True
        Me.OptFall2.Location = New System.Drawing.Point(6, 84)
        Me.OptFall2.Name = "OptFall2"
        Me.OptFall2.Size = New System.Drawing.Size(59, 19)
        Me.OptFall2.TabIndex = 2
        Me.OptFall2.Text = "3. Fall"
        Me.OptFall2.UseVisualStyleBackColor = True
        '
        'OptFall1
        '
        Me.OptFall1.AutoSize = True
        Me.OptFall1.Location = New System.Drawing.Point(6, 50)
        Me.OptFall1.Name = "OptFall1"
        Me.OptFall1.Size = New System.Drawing.Size(59, 19)
        Me.OptFall1.TabIndex = 1
        Me.OptFall1.Text = "2. Fall"
        Me.OptFall1.UseVisualStyleBackColor = True
        '
        'OptFall0
        '
        Me.OptFall0.AutoSize = True
        Me.OptFall0.Checked = True
        Me.OptFall0.Location = New System.Drawing.Point(6, 19)
        Me.OptFall0.Name = "OptFall0"
        Me.OptFall0.Size = New System.Drawing.Size(59, 19)
        Me.OptFall0.TabIndex = 0
        Me.OptFall0.TabStop = True
        Me.OptFall0.Text = "1. Fall"
        Me.OptFall0.UseVisualStyleBackColor = True
        '
        'XpFrame3
        '
        Me.XpFrame3.Controls.Add(Me.OptAP1)
        Me.XpFrame3.Controls.Add(Me.OptAP0)
        Me.XpFrame3.Location = New System.Drawing.Point(205, 34)
        Me.XpFrame3.Name = "XpFrame3"
        Me.XpFrame3.Size = New System.Drawing.Size(134, 79)
        Me.XpFrame3.Style = galvolin.ui.XPFameStyle.Abgerundet
        Me.XpFrame3.TabIndex = 4
        Me.XpFrame3.TabStop = False
        Me.XpFrame3.Text = "Aktiv / Passiv"
        '
        'OptAP1
        '
        Me.OptAP1.AutoSize = True
        Me.OptAP1.Location = New System.Drawing.Point(6, 50)
        Me.OptAP1.Name = "OptAP1"
        Me.OptAP1.Size = New System.Drawing.Size(62, 19)
        Me.OptAP1.TabIndex = 1
        Me.OptAP1.Text = "Passiv"
        Me.OptAP1.UseVisualStyleBackColor = True
        '
        'OptAP0
        '
        Me.OptAP0.AutoSize = True
        Me.OptAP0.Checked = True
        Me.OptAP0.Location = New System.Drawing.Point(6, 19)
        Me.OptAP0.Name = "OptAP0"
        Me.OptAP0.Size = New System.Drawing.Size(55, 19)
        Me.OptAP0.TabIndex = 0
        Me.OptAP0.TabStop = True
        Me.OptAP0.Text = "Aktiv"
        Me.OptAP0.UseVisualStyleBackColor = True
        '
        'XpFrame4
        '
        Me.XpFrame4.Controls.Add(Me.OptGK1)
        Me.XpFrame4.Controls.Add(Me.OptGK0)
        Me.XpFrame4.Location = New System.Drawing.Point(204, 99)
        Me.XpFrame4.Name = "XpFrame4"
        Me.XpFrame4.Size = New System.Drawing.Size(134, 84)
        Me.XpFrame4.Style = galvolin.ui.XPFameStyle.Abgerundet
        Me.XpFrame4.TabIndex = 5
        Me.XpFrame4.TabStop = False
        Me.XpFrame4.Text = "Groß- / Kleinschreibung"
        '
        'OptGK1
        '
        Me.OptGK1.AutoSize = True
        Me.OptGK1.Checked = True
        Me.OptGK1.Location = New System.Drawing.Point(6, 50)
        Me.OptGK1.Name = "OptGK1"
        Me.OptGK1.Size = New System.Drawing.Size(90, 19)
        Me.OptGK1.TabIndex = 1
        Me.OptGK1.TabStop = True
        Me.OptGK1.Text = "Anfang klein"
        Me.OptGK1.UseVisualStyleBackColor = True
        '
        'OptGK0
        '
        Me.OptGK0.AutoSize = True
        Me.OptGK0.Location = New System.Drawing.Point(6, 15)
        Me.OptGK0.Name = "OptGK0"
        Me.OptGK0.Size = New System.Drawing.Size(89, 19)
        Me.OptGK0.TabIndex = 0
        Me.OptGK0.Text = "Anfang groß"
        Me.OptGK0.UseVisualStyleBackColor = True
        '
        'lblEndung
        '
        Me.lblEndung.AutoSize = True
        Me.lblEndung.Location = New System.Drawing.Point(15, 203)
        Me.lblEndung.Name = "lblEndung"
        Me.lblEndung.Size = New System.Drawing.Size(49, 13)
        Me.lblEndung.TabIndex = 6
        Me.lblEndung.Text = "<@a1A>"
        '
        'frmEndungPlatz
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.ClientSize = New System.Drawing.Size(350, 257)
        Me.Controls.Add(Me.lblEndung)
        Me.Controls.Add(Me.XpFrame4)
        Me.Controls.Add(Me.XpFrame3)
        Me.Controls.Add(Me.XpFrame2)
        Me.Controls.Add(Me.XpFrame1)
        Me.Controls.Add(Me.XpToolBar1)
        Me.Controls.Add(Me.XpsAbschluss1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmEndungPlatz"
        Me.Text = "Platzhalter für Artikel / Pronomen / Endungen"
        Me.XpFrame1.ResumeLayout(False)
        Me.XpFrame1.PerformLayout()
        Me.XpFrame2.ResumeLayout(False)
        Me.XpFrame2.PerformLayout()
        Me.XpFrame3.ResumeLayout(False)
        Me.XpFrame3.PerformLayout()
        Me.XpFrame4.ResumeLayout(False)
        Me.XpFrame4.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents XpsAbschluss1 As galvolin.ui.XPSAbschluss
    Friend WithEvents XpToolBar1 As galvolin.ui.XPToolBar
    Friend WithEvents XpFrame1 As galvolin.ui.XPFrame
    Friend WithEvents OptPlatz1 As galvolin.ui.XPRadioButton
    Friend WithEvents OptPlatz0 As galvolin.ui.XPRadioButton
    Friend WithEvents OptPlatz3 As galvolin.ui.XPRadioButton
    Friend WithEvents OptPlatz2 As galvolin.ui.XPRadioButton
    Friend WithEvents XpFrame2 As galvolin.ui.XPFrame
    Friend WithEvents OptFall0 As galvolin.ui.XPRadioButton
    Friend WithEvents OptFall3 As galvolin.ui.XPRadioButton
    Friend WithEvents OptFall2 As galvolin.ui.XPRadioButton
    Friend WithEvents OptFall1 As galvolin.ui.XPRadioButton
    Friend WithEvents XpFrame3 As galvolin.ui.XPFrame
    Friend WithEvents OptAP1 As galvolin.ui.XPRadioButton
    Friend WithEvents OptAP0 As galvolin.ui.XPRadioButton
    Friend WithEvents XpFrame4 As galvolin.ui.XPFrame
    Friend WithEvents OptGK1 As galvolin.ui.XPRadioButton
    Friend WithEvents OptGK0 As galvolin.ui.XPRadioButton
    Friend WithEvents lblEndung As System.Windows.Forms.Label
    Friend WithEvents RaHelpProvider1 As Selvolio.Central.Help.RAHelpProvider
End Class
End Namespace
