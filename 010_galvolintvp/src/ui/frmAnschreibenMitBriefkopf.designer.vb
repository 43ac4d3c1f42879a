Namespace ui
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmAnschreibenMitBriefkopf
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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmAnschreibenMitBriefkopf))
        Me.XpFrame1 = New galvolin.ui.XPFrame()
        Me.XpFrame2 = New galvolin.ui.XPFrame()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.TextBox2 = New System.Windows.Forms.TextBox()
        Me.ComboBox1 = New galvolin.ui.XPComfo()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.TextBox1 = New System.Windows.Forms.TextBox()
        Me.XpsAbschluss1 = New galvolin.ui.XPSAbschluss()
        Me.XpToolBar1 = New galvolin.ui.XPToolBar()
        Me.BarcodeTimer = New System.Windows.Forms.Timer(Me.components)
        Me.RaHelpProvider1 = New Selvolio.Central.Help.RAHelpProvider()
        Me.XpFrame1.SuspendLayout()
        Me.XpFrame2.SuspendLayout()
        Me.SuspendLayout()
        '
        'XpFrame1
        '
        Me.XpFrame1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.XpFrame1.BackColor = System.Drawing.Color.FromArgb(CType(CType(180, Byte), Integer), CType(CType(183, Byte), Integer), CType(CType(202, Byte), Integer))
        Me.XpFrame1.Controls.Add(Me.XpFrame2)
        Me.XpFrame1.Location = New System.Drawing.Point(0, 26)
        Me.XpFrame1.Name = "XpFrame1"
        Me.XpFrame1.ShowCaption = False
        Me.XpFrame1.Size = New System.Drawing.Size(350, 119)
        Me.XpFrame1.Style = galvolin.ui.XPFameStyle.Transparent
        Me.XpFrame1.TabIndex = 2
        Me.XpFrame1.TabStop = False
        '
        'XpFrame2
        '
        Me.XpFrame2.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.XpFrame2.BackColor = System.Drawing.Color.FromArgb(CType(CType(246, Byte), Integer), CType(CType(246, Byte), Integer), CType(CType(246, Byte), Integer))
        Me.XpFrame2.Controls.Add(Me.Panel2)
        Me.XpFrame2.Controls.Add(Me.Panel1)
        Me.XpFrame2.Controls.Add(Me.TextBox2)
        Me.XpFrame2.Controls.Add(Me.ComboBox1)
        Me.XpFrame2.Controls.Add(Me.Label3)
        Me.XpFrame2.Controls.Add(Me.TextBox1)
        Me.XpFrame2.Location = New System.Drawing.Point(6, 6)
        Me.XpFrame2.Name = "XpFrame2"
        Me.XpFrame2.ShowCaption = False
        Me.XpFrame2.Size = New System.Drawing.Size(338, 106)
        Me.XpFrame2.Style = galvolin.ui.XPFameStyle.XPFameFlat
        Me.XpFrame2.TabIndex = 0
        Me.XpFrame2.TabStop = False
        Me.XpFrame2.Text = "XpFrame2"
        '
        'Panel2
        '
        Me.Panel2.Location = New System.Drawing.Point(168, 44)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(85, 22)
        Me.Panel2.TabIndex = 6
        Me.Panel2.Visible = False
        '
        'Panel1
        '
        Me.Panel1.Location = New System.Drawing.Point(47, 47)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Padding = New System.Windows.Forms.Padding(1)
        Me.Panel1.Size = New System.Drawing.Size(77, 15)
        Me.Panel1.TabIndex = 5
        Me.Panel1.Visible = False
        '
        'TextBox2
        '
        Me.TextBox2.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.TextBox2.Location = New System.Drawing.Point(6, 35)
        Me.TextBox2.Multiline = True
        Me.TextBox2.Name = "TextBox2"
        Me.TextBox2.ReadOnly = True
        Me.TextBox2.Size = New System.Drawing.Size(326, 28)
        Me.TextBox2.TabIndex = 2
        Me.TextBox2.TabStop = False
        '
        'ComboBox1
        '
        Me.ComboBox1.AfterEditFindOldEntryInColNr = 0
        Me.ComboBox1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ComboBox1.BorderColor = System.Drawing.Color.FromArgb(CType(CType(142, Byte), Integer), CType(CType(150, Byte), Integer), CType(CType(153, Byte), Integer))
        Me.ComboBox1.DropDownWidth = 300
        Me.ComboBox1.FlatStyle = System.Windows.Forms.FlatStyle.Standard
        Me.ComboBox1.IntegralHeight = False
        Me.ComboBox1.Location = New System.Drawing.Point(74, 69)
        Me.ComboBox1.Margin = New System.Windows.Forms.Padding(0)
        Me.ComboBox1.Name = "ComboBox1"
        Me.ComboBox1.Size = New System.Drawing.Size(261, 21)
        Me.ComboBox1.TabIndex = 4
        Me.ComboBox1.UseOnlyFirstCol = True
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(6, 72)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(52, 13)
        Me.Label3.TabIndex = 3
        Me.Label3.Text = "&Briefkopf:"
        '
        'TextBox1
        '
        Me.TextBox1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TextBox1.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.TextBox1.Location = New System.Drawing.Point(6, 9)
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.Size = New System.Drawing.Size(326, 20)
        Me.TextBox1.TabIndex = 1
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
        Me.XpsAbschluss1.Location = New System.Drawing.Point(0, 146)
        Me.XpsAbschluss1.Name = "XpsAbschluss1"
        Me.XpsAbschluss1.Size = New System.Drawing.Size(350, 35)
        Me.XpsAbschluss1.TabIndex = 5
        Me.XpsAbschluss1.TabStop = False
        Me.XpsAbschluss1.Text = "XpsAbschluss1"
        '
        'XpToolBar1
        '
        Me.XpToolBar1.BackColor = System.Drawing.Color.White
        Me.XpToolBar1.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.XpToolBar1.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel)
        Me.XpToolBar1.ForeColor = System.Drawing.Color.Black
        Me.XpToolBar1.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.XpToolBar1.Location = New System.Drawing.Point(0, 0)
        Me.XpToolBar1.MinimumSize = New System.Drawing.Size(0, 26)
        Me.XpToolBar1.Name = "XpToolBar1"
        Me.XpToolBar1.Padding = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.XpToolBar1.Size = New System.Drawing.Size(350, 26)
        Me.XpToolBar1.TabIndex = 4
        Me.XpToolBar1.Text = "XpToolBar1"
        '
        'BarcodeTimer
        '
        Me.BarcodeTimer.Interval = 500
        '
        'frmAnschreibenMitBriefkopf
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.ClientSize = New System.Drawing.Size(350, 181)
        Me.Controls.Add(Me.XpToolBar1)
        Me.Controls.Add(Me.XpsAbschluss1)
        Me.Controls.Add(Me.XpFrame1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmAnschreibenMitBriefkopf"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Anschreiben mit Briefkopf"
        Me.XpFrame1.ResumeLayout(False)
        Me.XpFrame2.ResumeLayout(False)
        Me.XpFrame2.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents XpFrame1 As galvolin.ui.XPFrame
    Friend WithEvents XpFrame2 As galvolin.ui.XPFrame
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents TextBox1 As System.Windows.Forms.TextBox
    Friend WithEvents ComboBox1 As galvolin.ui.XPComfo
    Friend WithEvents XpsAbschluss1 As galvolin.ui.XPSAbschluss
    Friend WithEvents TextBox2 As System.Windows.Forms.TextBox
    Friend WithEvents XpToolBar1 As galvolin.ui.XPToolBar
    Friend WithEvents BarcodeTimer As System.Windows.Forms.Timer
    Friend WithEvents Panel1 As Panel
    Friend WithEvents Panel2 As Panel
    Friend WithEvents RaHelpProvider1 As Selvolio.Central.Help.RAHelpProvider
End Class

End Namespace
