Namespace notariat.ui
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmNotUrkundeBemerkung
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmNotUrkundeBemerkung))
        Me.XpsAbschluss1 = New galvolin.ui.XPSAbschluss()
        Me.XpToolBar1 = New galvolin.ui.XPToolBar()
        Me.XpFrame1 = New galvolin.ui.XPFrame()
        Me.XpFrame2 = New galvolin.ui.XPFrame()
        Me.txtBemerkung = New galvolin.ui.XPTextBox()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.XpFrame1.SuspendLayout()
        Me.XpFrame2.SuspendLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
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
        Me.XpsAbschluss1.Location = New System.Drawing.Point(0, 108)
        Me.XpsAbschluss1.Name = "XpsAbschluss1"
        Me.XpsAbschluss1.Size = New System.Drawing.Size(525, 35)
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
        Me.XpToolBar1.Size = New System.Drawing.Size(525, 26)
        Me.XpToolBar1.TabIndex = 1
        Me.XpToolBar1.Text = "XpToolBar1"
        '
        'XpFrame1
        '
        Me.XpFrame1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.XpFrame1.BackColor = System.Drawing.Color.FromArgb(CType(CType(180, Byte), Integer), CType(CType(183, Byte), Integer), CType(CType(202, Byte), Integer))
        Me.XpFrame1.Controls.Add(Me.XpFrame2)
        Me.XpFrame1.Location = New System.Drawing.Point(0, 25)
        Me.XpFrame1.Name = "XpFrame1"
        Me.XpFrame1.Size = New System.Drawing.Size(525, 83)
        Me.XpFrame1.Style = galvolin.ui.XPFameStyle.Abgerundet
        Me.XpFrame1.TabIndex = 2
        Me.XpFrame1.TabStop = False
        Me.XpFrame1.Text = "Dokument speichern"
        '
        'XpFrame2
        '
        Me.XpFrame2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.XpFrame2.BackColor = System.Drawing.Color.FromArgb(CType(CType(246, Byte), Integer), CType(CType(246, Byte), Integer), CType(CType(246, Byte), Integer))
        Me.XpFrame2.Controls.Add(Me.txtBemerkung)
        Me.XpFrame2.Controls.Add(Me.PictureBox1)
        Me.XpFrame2.Location = New System.Drawing.Point(6, 5)
        Me.XpFrame2.Name = "XpFrame2"
        Me.XpFrame2.Size = New System.Drawing.Size(513, 72)
        Me.XpFrame2.Style = galvolin.ui.XPFameStyle.Transparent
        Me.XpFrame2.TabIndex = 0
        Me.XpFrame2.TabStop = False
        Me.XpFrame2.Text = "Bemerkungstext zur Datei"
        '
        'txtBemerkung
        '
        Me.txtBemerkung.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtBemerkung.Location = New System.Drawing.Point(41, 33)
        Me.txtBemerkung.MaxLength = 50
        Me.txtBemerkung.Name = "txtBemerkung"
        Me.txtBemerkung.Size = New System.Drawing.Size(465, 20)
        Me.txtBemerkung.TabIndex = 1
        Me.txtBemerkung.TitleFont = New System.Drawing.Font("Arial", 13.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Pixel)
        '
        'PictureBox1
        '
        Me.PictureBox1.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
        Me.PictureBox1.Location = New System.Drawing.Point(6, 19)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(29, 34)
        Me.PictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PictureBox1.TabIndex = 0
        Me.PictureBox1.TabStop = False
        '
        'frmNotUrkundeBemerkung
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.ClientSize = New System.Drawing.Size(525, 143)
        Me.Controls.Add(Me.XpToolBar1)
        Me.Controls.Add(Me.XpsAbschluss1)
        Me.Controls.Add(Me.XpFrame1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmNotUrkundeBemerkung"
        Me.Text = "Notariat Automatischer Vollzug"
        Me.XpFrame1.ResumeLayout(False)
        Me.XpFrame2.ResumeLayout(False)
        Me.XpFrame2.PerformLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents XpsAbschluss1 As galvolin.ui.XPSAbschluss
    Friend WithEvents XpToolBar1 As galvolin.ui.XPToolBar
    Friend WithEvents XpFrame1 As galvolin.ui.XPFrame
    Friend WithEvents XpFrame2 As galvolin.ui.XPFrame
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents txtBemerkung As galvolin.ui.XPTextBox
End Class
End Namespace
