Namespace ui
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmÜbersendungszettel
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmÜbersendungszettel))
        Me.XpsAbschluss1 = New galvolin.ui.XPSAbschluss()
        Me.XpToolBar1 = New galvolin.ui.XPToolBar()
        Me.XpFrame1 = New galvolin.ui.XPFrame()
        Me.XpFrame2 = New galvolin.ui.XPFrame()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.XpComfo1 = New galvolin.ui.XPComfo()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.ComboBox1 = New System.Windows.Forms.ComboBox()
        Me.XpTextBox1 = New galvolin.ui.XPTextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.XpCheckButton1 = New galvolin.ui.XPCheckButton()
        Me.RaHelpProvider1 = New Selvolio.Central.Help.RAHelpProvider()
        Me.XpFrame1.SuspendLayout()
        Me.XpFrame2.SuspendLayout()
        Me.SuspendLayout
        '
        'XpsAbschluss1
        '
        Me.XpsAbschluss1.BackColor = System.Drawing.Color.White
        Me.XpsAbschluss1.CausesValidation = false
        Me.XpsAbschluss1.CheckBoxDruckenChecked = false
        Me.XpsAbschluss1.CheckBoxDruckenVisible = false
        Me.XpsAbschluss1.CheckBoxEAkteChecked = false
        Me.XpsAbschluss1.CheckBoxEAkteVisible = false
        Me.XpsAbschluss1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.XpsAbschluss1.Location = New System.Drawing.Point(0, 167)
        Me.XpsAbschluss1.Name = "XpsAbschluss1"
        Me.XpsAbschluss1.Size = New System.Drawing.Size(372, 35)
        Me.XpsAbschluss1.TabIndex = 0
        Me.XpsAbschluss1.TabStop = false
        Me.XpsAbschluss1.Text = "XpsAbschluss1"
        '
        'XpToolBar1
        '
        Me.XpToolBar1.BackColor = System.Drawing.Color.White
        Me.XpToolBar1.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.XpToolBar1.Font = New System.Drawing.Font("Microsoft Sans Serif", 12!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel)
        Me.XpToolBar1.ForeColor = System.Drawing.Color.Black
        Me.XpToolBar1.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.XpToolBar1.Location = New System.Drawing.Point(0, 0)
        Me.XpToolBar1.MinimumSize = New System.Drawing.Size(0, 26)
        Me.XpToolBar1.Name = "XpToolBar1"
        Me.XpToolBar1.Padding = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.XpToolBar1.Size = New System.Drawing.Size(372, 26)
        Me.XpToolBar1.TabIndex = 1
        Me.XpToolBar1.Text = "XpToolBar1"
        '
        'XpFrame1
        '
        Me.XpFrame1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right,System.Windows.Forms.AnchorStyles)
        Me.XpFrame1.BackColor = System.Drawing.Color.FromArgb(CType(CType(180,Byte),Integer), CType(CType(183,Byte),Integer), CType(CType(202,Byte),Integer))
        Me.XpFrame1.Controls.Add(Me.XpFrame2)
        Me.XpFrame1.Location = New System.Drawing.Point(0, 25)
        Me.XpFrame1.Name = "XpFrame1"
        Me.XpFrame1.Size = New System.Drawing.Size(372, 141)
        Me.XpFrame1.Style = Global.galvolin.ui.XPFameStyle.Abgerundet
        Me.XpFrame1.TabIndex = 2
        Me.XpFrame1.TabStop = false
        Me.XpFrame1.Text = "XpFrame1"
        '
        'XpFrame2
        '
        Me.XpFrame2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right,System.Windows.Forms.AnchorStyles)
        Me.XpFrame2.BackColor = System.Drawing.Color.FromArgb(CType(CType(246,Byte),Integer), CType(CType(246,Byte),Integer), CType(CType(246,Byte),Integer))
        Me.XpFrame2.Controls.Add(Me.Panel2)
        Me.XpFrame2.Controls.Add(Me.Panel1)
        Me.XpFrame2.Controls.Add(Me.Label3)
        Me.XpFrame2.Controls.Add(Me.XpComfo1)
        Me.XpFrame2.Controls.Add(Me.Label2)
        Me.XpFrame2.Controls.Add(Me.ComboBox1)
        Me.XpFrame2.Controls.Add(Me.XpTextBox1)
        Me.XpFrame2.Controls.Add(Me.Label1)
        Me.XpFrame2.Controls.Add(Me.XpCheckButton1)
        Me.XpFrame2.Location = New System.Drawing.Point(6, 8)
        Me.XpFrame2.Name = "XpFrame2"
        Me.XpFrame2.ShowCaption = false
        Me.XpFrame2.Size = New System.Drawing.Size(360, 126)
        Me.XpFrame2.Style = Global.galvolin.ui.XPFameStyle.Transparent
        Me.XpFrame2.TabIndex = 0
        Me.XpFrame2.TabStop = false
        Me.XpFrame2.Text = "..."
        '
        'Panel2
        '
        Me.Panel2.Location = New System.Drawing.Point(270, 15)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(47, 17)
        Me.Panel2.TabIndex = 8
        Me.Panel2.Visible = false
        '
        'Panel1
        '
        Me.Panel1.Location = New System.Drawing.Point(218, 13)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Padding = New System.Windows.Forms.Padding(1)
        Me.Panel1.Size = New System.Drawing.Size(26, 17)
        Me.Panel1.TabIndex = 7
        Me.Panel1.Visible = false
        '
        'Label3
        '
        Me.Label3.AutoSize = true
        Me.Label3.Location = New System.Drawing.Point(7, 94)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(58, 13)
        Me.Label3.TabIndex = 6
        Me.Label3.Text = "Grußformel"
        '
        'XpComfo1
        '
        Me.XpComfo1.AfterEditFindOldEntryInColNr = 0
        Me.XpComfo1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.XpComfo1.BorderColor = System.Drawing.Color.FromArgb(CType(CType(142,Byte),Integer), CType(CType(150,Byte),Integer), CType(CType(153,Byte),Integer))
        Me.XpComfo1.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.XpComfo1.DropDownWidth = 300
        Me.XpComfo1.FlatStyle = System.Windows.Forms.FlatStyle.Standard
        Me.XpComfo1.IntegralHeight = false
        Me.XpComfo1.Location = New System.Drawing.Point(127, 91)
        Me.XpComfo1.Margin = New System.Windows.Forms.Padding(0)
        Me.XpComfo1.Maske = Global.galvolin.common.contracts.XPMasken.NurGrussformeln
        Me.XpComfo1.Name = "XpComfo1"
        Me.XpComfo1.Size = New System.Drawing.Size(221, 21)
        Me.XpComfo1.TabIndex = 5
        Me.XpComfo1.TabStopButton = false
        Me.XpComfo1.Ziffernwahl = true
        '
        'Label2
        '
        Me.Label2.AutoSize = true
        Me.Label2.Location = New System.Drawing.Point(7, 66)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(52, 13)
        Me.Label2.TabIndex = 4
        Me.Label2.Text = "Briefkopf:"
        '
        'ComboBox1
        '
        Me.ComboBox1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.ComboBox1.FormattingEnabled = true
        Me.ComboBox1.Location = New System.Drawing.Point(127, 63)
        Me.ComboBox1.Name = "ComboBox1"
        Me.ComboBox1.Size = New System.Drawing.Size(221, 21)
        Me.ComboBox1.TabIndex = 3
        '
        'XpTextBox1
        '
        Me.XpTextBox1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.XpTextBox1.BackColor = System.Drawing.Color.FromArgb(CType(CType(255,Byte),Integer), CType(CType(255,Byte),Integer), CType(CType(192,Byte),Integer))
        Me.XpTextBox1.BorderColor = System.Drawing.Color.FromArgb(CType(CType(142,Byte),Integer), CType(CType(150,Byte),Integer), CType(CType(153,Byte),Integer))
        Me.XpTextBox1.Location = New System.Drawing.Point(127, 36)
        Me.XpTextBox1.Name = "XpTextBox1"
        Me.XpTextBox1.Size = New System.Drawing.Size(221, 20)
        Me.XpTextBox1.TabIndex = 2
        Me.XpTextBox1.TitleFont = New System.Drawing.Font("Arial", 13!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Pixel)
        '
        'Label1
        '
        Me.Label1.AutoSize = true
        Me.Label1.Location = New System.Drawing.Point(7, 39)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(99, 13)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "Adressnr./Aktennr.:"
        '
        'XpCheckButton1
        '
        Me.XpCheckButton1.AutoSize = true
        Me.XpCheckButton1.BoxTextSpacing = 3
        Me.XpCheckButton1.Location = New System.Drawing.Point(7, 15)
        Me.XpCheckButton1.Name = "XpCheckButton1"
        Me.XpCheckButton1.Size = New System.Drawing.Size(214, 19)
        Me.XpCheckButton1.TabIndex = 0
        Me.XpCheckButton1.Text = "DD&Nummer aus Briefkopf entfernen"
        Me.XpCheckButton1.UseVisualStyleBackColor = true
        '
        'frmÜbersendungszettel
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96!, 96!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.ClientSize = New System.Drawing.Size(372, 202)
        Me.Controls.Add(Me.XpFrame1)
        Me.Controls.Add(Me.XpToolBar1)
        Me.Controls.Add(Me.XpsAbschluss1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"),System.Drawing.Icon)
        Me.KeyPreview = true
        Me.MaximizeBox = false
        Me.MinimizeBox = false
        Me.Name = "frmÜbersendungszettel"
        Me.Text = "Übersendungszettel"
        Me.XpFrame1.ResumeLayout(false)
        Me.XpFrame2.ResumeLayout(false)
        Me.XpFrame2.PerformLayout
        Me.ResumeLayout(false)
        Me.PerformLayout

End Sub

    Friend WithEvents XpsAbschluss1 As galvolin.ui.XPSAbschluss
    Friend WithEvents XpToolBar1 As galvolin.ui.XPToolBar
    Friend WithEvents XpFrame1 As galvolin.ui.XPFrame
    Friend WithEvents XpFrame2 As galvolin.ui.XPFrame
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents XpComfo1 As galvolin.ui.XPComfo
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents ComboBox1 As System.Windows.Forms.ComboBox
    Friend WithEvents XpTextBox1 As galvolin.ui.XPTextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents XpCheckButton1 As galvolin.ui.XPCheckButton
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents RaHelpProvider1 As Selvolio.Central.Help.RAHelpProvider
End Class
End Namespace
