Namespace ui
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmWiederVPH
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmWiederVPH))
        Me.XpsAbschluss1 = New galvolin.ui.XPSAbschluss()
        Me.XpToolBar1 = New galvolin.ui.XPToolBar()
        Me.XpFrame1 = New galvolin.ui.XPFrame()
        Me.XpCombo0 = New galvolin.ui.XPComfo()
        Me.chkAktensachbearbeiter = New galvolin.ui.XPCheckButton()
        Me.lblVorschau = New System.Windows.Forms.Label()
        Me.XpCombo3 = New galvolin.ui.XPComfo()
        Me.XpCombo2 = New galvolin.ui.XPComfo()
        Me.XpCombo1 = New galvolin.ui.XPComfo()
        Me.txtZeitraum = New galvolin.ui.XPTextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.RaHelpProvider1 = New Selvolio.Central.Help.RAHelpProvider()
        Me.XpFrame1.SuspendLayout()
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
        Me.XpsAbschluss1.Location = New System.Drawing.Point(0, 212)
        Me.XpsAbschluss1.Name = "XpsAbschluss1"
        Me.XpsAbschluss1.Size = New System.Drawing.Size(358, 35)
        Me.XpsAbschluss1.StatusTextVisible = True
        Me.XpsAbschluss1.StatusVisible = True
        Me.XpsAbschluss1.TabIndex = 13
        Me.XpsAbschluss1.TabStop = False
        Me.XpsAbschluss1.Text = "XpsAbschluss1"
        '
        'XpToolBar1
        '
        Me.XpToolBar1.AllowDrop = False
        Me.XpToolBar1.BackColor = System.Drawing.Color.White
        Me.XpToolBar1.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.XpToolBar1.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel)
        Me.XpToolBar1.ForeColor = System.Drawing.Color.Black
        Me.XpToolBar1.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.XpToolBar1.Location = New System.Drawing.Point(0, 0)
        Me.XpToolBar1.MinimumSize = New System.Drawing.Size(0, 26)
        Me.XpToolBar1.Name = "XpToolBar1"
        Me.XpToolBar1.Padding = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.XpToolBar1.Size = New System.Drawing.Size(358, 26)
        Me.XpToolBar1.TabIndex = 14
        Me.XpToolBar1.Text = "XpToolBar1"
        '
        'XpFrame1
        '
        Me.XpFrame1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.XpFrame1.Controls.Add(Me.XpCombo0)
        Me.XpFrame1.Controls.Add(Me.chkAktensachbearbeiter)
        Me.XpFrame1.Controls.Add(Me.lblVorschau)
        Me.XpFrame1.Controls.Add(Me.XpCombo3)
        Me.XpFrame1.Controls.Add(Me.XpCombo2)
        Me.XpFrame1.Controls.Add(Me.XpCombo1)
        Me.XpFrame1.Controls.Add(Me.txtZeitraum)
        Me.XpFrame1.Controls.Add(Me.Label5)
        Me.XpFrame1.Controls.Add(Me.Label4)
        Me.XpFrame1.Controls.Add(Me.Label3)
        Me.XpFrame1.Controls.Add(Me.Label2)
        Me.XpFrame1.Controls.Add(Me.Label1)
        Me.XpFrame1.Location = New System.Drawing.Point(0, 30)
        Me.XpFrame1.Name = "XpFrame1"
        Me.XpFrame1.ShowCaption = False
        Me.XpFrame1.Size = New System.Drawing.Size(356, 177)
        Me.XpFrame1.Style = galvolin.ui.XPFameStyle.Abgerundet
        Me.XpFrame1.TabIndex = 0
        Me.XpFrame1.TabStop = False
        Me.XpFrame1.Text = "XpFrame1"
        '
        'XpCombo0
        '
        Me.XpCombo0.AfterEditFindOldEntryInColNr = 0
        Me.XpCombo0.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.XpCombo0.DropDownWidth = 300
        Me.XpCombo0.FlatStyle = System.Windows.Forms.FlatStyle.Standard
        Me.XpCombo0.IntegralHeight = False
        Me.XpCombo0.Location = New System.Drawing.Point(87, 16)
        Me.XpCombo0.Margin = New System.Windows.Forms.Padding(0)
        Me.XpCombo0.Name = "XpCombo0"
        Me.XpCombo0.Size = New System.Drawing.Size(253, 21)
        Me.XpCombo0.TabIndex = 2
        '
        'chkAktensachbearbeiter
        '
        Me.chkAktensachbearbeiter.AutoSize = True
        Me.chkAktensachbearbeiter.BoxTextSpacing = 3
        Me.chkAktensachbearbeiter.Checked = True
        Me.chkAktensachbearbeiter.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkAktensachbearbeiter.Location = New System.Drawing.Point(87, 125)
        Me.chkAktensachbearbeiter.Name = "chkAktensachbearbeiter"
        Me.chkAktensachbearbeiter.Size = New System.Drawing.Size(200, 19)
        Me.chkAktensachbearbeiter.TabIndex = 10
        Me.chkAktensachbearbeiter.Text = "Aktensachbearbeiter verwenden"
        Me.chkAktensachbearbeiter.UseVisualStyleBackColor = True
        '
        'lblVorschau
        '
        Me.lblVorschau.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblVorschau.AutoSize = True
        Me.lblVorschau.Location = New System.Drawing.Point(84, 153)
        Me.lblVorschau.Name = "lblVorschau"
        Me.lblVorschau.Size = New System.Drawing.Size(131, 13)
        Me.lblVorschau.TabIndex = 12
        Me.lblVorschau.Text = "<WVauto-m-99m-106-BR>"
        '
        'XpCombo3
        '
        Me.XpCombo3.AfterEditFindOldEntryInColNr = 0
        Me.XpCombo3.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.XpCombo3.DropDownWidth = 300
        Me.XpCombo3.FlatStyle = System.Windows.Forms.FlatStyle.Standard
        Me.XpCombo3.IntegralHeight = False
        Me.XpCombo3.Location = New System.Drawing.Point(87, 97)
        Me.XpCombo3.Margin = New System.Windows.Forms.Padding(0)
        Me.XpCombo3.Name = "XpCombo3"
        Me.XpCombo3.Size = New System.Drawing.Size(253, 21)
        Me.XpCombo3.TabIndex = 9
        '
        'XpCombo2
        '
        Me.XpCombo2.AfterEditFindOldEntryInColNr = 0
        Me.XpCombo2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.XpCombo2.DropDownWidth = 300
        Me.XpCombo2.FlatStyle = System.Windows.Forms.FlatStyle.Standard
        Me.XpCombo2.IntegralHeight = False
        Me.XpCombo2.Location = New System.Drawing.Point(87, 69)
        Me.XpCombo2.Margin = New System.Windows.Forms.Padding(0)
        Me.XpCombo2.Name = "XpCombo2"
        Me.XpCombo2.Size = New System.Drawing.Size(253, 21)
        Me.XpCombo2.TabIndex = 7
        '
        'XpCombo1
        '
        Me.XpCombo1.AfterEditFindOldEntryInColNr = 0
        Me.XpCombo1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.XpCombo1.DropDownWidth = 300
        Me.XpCombo1.FlatStyle = System.Windows.Forms.FlatStyle.Standard
        Me.XpCombo1.IntegralHeight = False
        Me.XpCombo1.Location = New System.Drawing.Point(139, 42)
        Me.XpCombo1.Margin = New System.Windows.Forms.Padding(0)
        Me.XpCombo1.Name = "XpCombo1"
        Me.XpCombo1.Size = New System.Drawing.Size(201, 21)
        Me.XpCombo1.TabIndex = 5
        '
        'txtZeitraum
        '
        Me.txtZeitraum.Location = New System.Drawing.Point(87, 42)
        Me.txtZeitraum.Name = "txtZeitraum"
        Me.txtZeitraum.Size = New System.Drawing.Size(45, 20)
        Me.txtZeitraum.TabIndex = 4
        Me.txtZeitraum.TitleFont = New System.Drawing.Font("Arial", 13.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Pixel)
        '
        'Label5
        '
        Me.Label5.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(6, 153)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(55, 13)
        Me.Label5.TabIndex = 11
        Me.Label5.Text = "Vorschau:"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(6, 101)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(45, 13)
        Me.Label4.TabIndex = 8
        Me.Label4.Text = "WV-SB:"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(6, 74)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(39, 13)
        Me.Label3.TabIndex = 6
        Me.Label3.Text = "Grund:"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(6, 47)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(51, 13)
        Me.Label2.TabIndex = 3
        Me.Label2.Text = "Zeitraum:"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(6, 20)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(57, 13)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "Rhythmus:"
        '
        'frmWiederVPH
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.ClientSize = New System.Drawing.Size(358, 247)
        Me.Controls.Add(Me.XpFrame1)
        Me.Controls.Add(Me.XpToolBar1)
        Me.Controls.Add(Me.XpsAbschluss1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmWiederVPH"
        Me.Text = "Automatische Wiedervorlage"
        Me.XpFrame1.ResumeLayout(False)
        Me.XpFrame1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents XpsAbschluss1 As galvolin.ui.XPSAbschluss
    Friend WithEvents XpToolBar1 As galvolin.ui.XPToolBar
    Friend WithEvents XpFrame1 As galvolin.ui.XPFrame
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents lblVorschau As System.Windows.Forms.Label
    Friend WithEvents XpCombo3 As galvolin.ui.XPComfo
    Friend WithEvents XpCombo2 As galvolin.ui.XPComfo
    Friend WithEvents XpCombo1 As galvolin.ui.XPComfo
    Friend WithEvents txtZeitraum As galvolin.ui.XPTextBox
    Friend WithEvents chkAktensachbearbeiter As galvolin.ui.XPCheckButton
    Friend WithEvents XpCombo0 As galvolin.ui.XPComfo
    Friend WithEvents RaHelpProvider1 As Selvolio.Central.Help.RAHelpProvider
End Class
End Namespace
