Namespace ui
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmBeteiligtenRundschreiben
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmBeteiligtenRundschreiben))
        Me.XpsAbschluss1 = New galvolin.ui.XPSAbschluss()
        Me.XpToolBar1 = New galvolin.ui.XPToolBar()
        Me.XpFrame1 = New galvolin.ui.XPFrame()
        Me.cbBriefkopfnummer = New System.Windows.Forms.ComboBox()
        Me.XpButton1 = New galvolin.ui.XPButton()
        Me.XpComboGF = New galvolin.ui.XPComfo()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.XPComboKB = New galvolin.ui.XPComfo()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.TextBox3 = New System.Windows.Forms.TextBox()
        Me.TextBox2 = New System.Windows.Forms.TextBox()
        Me.TextBox1 = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.lblBriefkopfPfad = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog()
        Me.RaHelpProvider1 = New Selvolio.Central.Help.RAHelpProvider()
        Me.XpFrame1.SuspendLayout()
        Me.SuspendLayout()
        '
        'XpsAbschluss1
        '
        Me.XpsAbschluss1.BackColor = System.Drawing.Color.White
        Me.XpsAbschluss1.ButtonOKType = galvolin.ui.XPSAbschluss.BtnStdOKType.Okay
        Me.XpsAbschluss1.CausesValidation = False
        Me.XpsAbschluss1.CheckBoxDruckenChecked = False
        Me.XpsAbschluss1.CheckBoxDruckenVisible = False
        Me.XpsAbschluss1.CheckBoxEAkteChecked = False
        Me.XpsAbschluss1.CheckBoxEAkteVisible = False
        Me.XpsAbschluss1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.XpsAbschluss1.Location = New System.Drawing.Point(0, 191)
        Me.XpsAbschluss1.Name = "XpsAbschluss1"
        Me.XpsAbschluss1.Size = New System.Drawing.Size(419, 35)
        Me.XpsAbschluss1.TabIndex = 12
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
        Me.XpToolBar1.Size = New System.Drawing.Size(419, 26)
        Me.XpToolBar1.TabIndex = 0
        Me.XpToolBar1.Text = "XpToolBar1"
        '
        'XpFrame1
        '
        Me.XpFrame1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.XpFrame1.Controls.Add(Me.cbBriefkopfnummer)
        Me.XpFrame1.Controls.Add(Me.XpButton1)
        Me.XpFrame1.Controls.Add(Me.XpComboGF)
        Me.XpFrame1.Controls.Add(Me.Label4)
        Me.XpFrame1.Controls.Add(Me.XPComboKB)
        Me.XpFrame1.Controls.Add(Me.Label3)
        Me.XpFrame1.Controls.Add(Me.TextBox3)
        Me.XpFrame1.Controls.Add(Me.TextBox2)
        Me.XpFrame1.Controls.Add(Me.TextBox1)
        Me.XpFrame1.Controls.Add(Me.Label2)
        Me.XpFrame1.Controls.Add(Me.lblBriefkopfPfad)
        Me.XpFrame1.Controls.Add(Me.Label1)
        Me.XpFrame1.Location = New System.Drawing.Point(0, 27)
        Me.XpFrame1.Name = "XpFrame1"
        Me.XpFrame1.ShowCaption = False
        Me.XpFrame1.Size = New System.Drawing.Size(419, 160)
        Me.XpFrame1.Style = galvolin.ui.XPFameStyle.Rechteckig
        Me.XpFrame1.TabIndex = 2
        Me.XpFrame1.TabStop = False
        Me.XpFrame1.Text = "XpFrame1"
        '
        'cbBriefkopfnummer
        '
        Me.cbBriefkopfnummer.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbBriefkopfnummer.FormattingEnabled = True
        Me.cbBriefkopfnummer.Location = New System.Drawing.Point(103, 7)
        Me.cbBriefkopfnummer.Name = "cbBriefkopfnummer"
        Me.cbBriefkopfnummer.Size = New System.Drawing.Size(42, 21)
        Me.cbBriefkopfnummer.TabIndex = 1
        '
        'XpButton1
        '
        Me.XpButton1.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.XpButton1.FlatAppearance.BorderColor = System.Drawing.Color.Black
        Me.XpButton1.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel)
        Me.XpButton1.ImageAlign = System.Drawing.ContentAlignment.TopLeft
        Me.XpButton1.Location = New System.Drawing.Point(388, 108)
        Me.XpButton1.Name = "XpButton1"
        Me.XpButton1.Size = New System.Drawing.Size(25, 25)
        Me.XpButton1.StandardButtonMitText = False
        Me.XpButton1.StandardButtonType = galvolin.ui.XPButton.BtnStdType.Suchen
        Me.XpButton1.TabIndex = 9
        Me.XpButton1.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.XpButton1.UseVisualStyleBackColor = True
        '
        'XpComboGF
        '
        Me.XpComboGF.AfterEditFindOldEntryInColNr = 0
        Me.XpComboGF.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.XpComboGF.DropDownWidth = 300
        Me.XpComboGF.FlatStyle = System.Windows.Forms.FlatStyle.Standard
        Me.XpComboGF.IntegralHeight = False
        Me.XpComboGF.Location = New System.Drawing.Point(103, 133)
        Me.XpComboGF.Margin = New System.Windows.Forms.Padding(0)
        Me.XpComboGF.Maske = galvolin.common.contracts.XPMasken.Grussformel
        Me.XpComboGF.Name = "XpComboGF"
        Me.XpComboGF.Size = New System.Drawing.Size(284, 21)
        Me.XpComboGF.TabIndex = 11
        Me.XpComboGF.Ziffernwahl = True
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(8, 138)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(61, 13)
        Me.Label4.TabIndex = 10
        Me.Label4.Text = "Grußformel:"
        '
        'XPComboKB
        '
        Me.XPComboKB.AfterEditFindOldEntryInColNr = 0
        Me.XPComboKB.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.XPComboKB.DropDownWidth = 300
        Me.XPComboKB.FlatStyle = System.Windows.Forms.FlatStyle.Standard
        Me.XPComboKB.IntegralHeight = False
        Me.XPComboKB.Location = New System.Drawing.Point(103, 108)
        Me.XPComboKB.Margin = New System.Windows.Forms.Padding(0)
        Me.XPComboKB.Maske = galvolin.common.contracts.XPMasken.MaskeBeginschreiben
        Me.XPComboKB.Name = "XPComboKB"
        Me.XPComboKB.Size = New System.Drawing.Size(284, 21)
        Me.XPComboKB.TabIndex = 8
        Me.XPComboKB.Ziffernwahl = True
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(8, 114)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(71, 13)
        Me.Label3.TabIndex = 7
        Me.Label3.Text = "Textbaustein:"
        '
        'TextBox3
        '
        Me.TextBox3.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TextBox3.Location = New System.Drawing.Point(103, 84)
        Me.TextBox3.Name = "TextBox3"
        Me.TextBox3.Size = New System.Drawing.Size(283, 20)
        Me.TextBox3.TabIndex = 6
        '
        'TextBox2
        '
        Me.TextBox2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TextBox2.Location = New System.Drawing.Point(103, 60)
        Me.TextBox2.Name = "TextBox2"
        Me.TextBox2.Size = New System.Drawing.Size(283, 20)
        Me.TextBox2.TabIndex = 5
        '
        'TextBox1
        '
        Me.TextBox1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TextBox1.Location = New System.Drawing.Point(103, 37)
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.Size = New System.Drawing.Size(283, 20)
        Me.TextBox1.TabIndex = 4
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(8, 40)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(41, 13)
        Me.Label2.TabIndex = 3
        Me.Label2.Text = "Betreff:"
        '
        'lblBriefkopfPfad
        '
        Me.lblBriefkopfPfad.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblBriefkopfPfad.AutoSize = True
        Me.lblBriefkopfPfad.Location = New System.Drawing.Point(151, 10)
        Me.lblBriefkopfPfad.Name = "lblBriefkopfPfad"
        Me.lblBriefkopfPfad.Size = New System.Drawing.Size(81, 13)
        Me.lblBriefkopfPfad.TabIndex = 2
        Me.lblBriefkopfPfad.Text = "lblBriefkopfPfad"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(8, 10)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(89, 13)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Briefkopfnummer:"
        '
        'OpenFileDialog1
        '
        Me.OpenFileDialog1.FileName = "OpenFileDialog1"
        '
        'frmBeteiligtenRundschreiben
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.ClientSize = New System.Drawing.Size(419, 226)
        Me.Controls.Add(Me.XpFrame1)
        Me.Controls.Add(Me.XpToolBar1)
        Me.Controls.Add(Me.XpsAbschluss1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmBeteiligtenRundschreiben"
        Me.Text = "Beteiligtenrundschreiben"
        Me.XpFrame1.ResumeLayout(False)
        Me.XpFrame1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents XpsAbschluss1 As galvolin.ui.XPSAbschluss
    Friend WithEvents XpToolBar1 As galvolin.ui.XPToolBar
    Friend WithEvents XpFrame1 As galvolin.ui.XPFrame
    Friend WithEvents lblBriefkopfPfad As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents XpComboGF As galvolin.ui.XPComfo
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents XPComboKB As galvolin.ui.XPComfo
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents TextBox3 As System.Windows.Forms.TextBox
    Friend WithEvents TextBox2 As System.Windows.Forms.TextBox
    Friend WithEvents TextBox1 As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents XpButton1 As galvolin.ui.XPButton
    Friend WithEvents cbBriefkopfnummer As System.Windows.Forms.ComboBox
    Friend WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog
    Friend WithEvents RaHelpProvider1 As Selvolio.Central.Help.RAHelpProvider
End Class
End Namespace
