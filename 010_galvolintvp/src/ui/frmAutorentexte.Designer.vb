Namespace ui
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmAutorentexte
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
    Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmAutorentexte))
    Me.XpToolBar1 = New galvolin.ui.XPToolBar()
    Me.XpsAbschluss1 = New galvolin.ui.XPSAbschluss()
    Me.fraTexte = New galvolin.ui.XPFrame()
    Me.chkTextname6 = New galvolin.ui.XPCheckButton()
    Me.chkTextname5 = New galvolin.ui.XPCheckButton()
    Me.chkTextname4 = New galvolin.ui.XPCheckButton()
    Me.chkTextname3 = New galvolin.ui.XPCheckButton()
    Me.chkTextname2 = New galvolin.ui.XPCheckButton()
    Me.chkTextname1 = New galvolin.ui.XPCheckButton()
    Me.fraVorschau = New galvolin.ui.XPFrame()
    Me.RichTextBox1 = New System.Windows.Forms.RichTextBox()
    Me.RaHelpProvider1 = New Selvolio.Central.Help.RAHelpProvider()
    Me.fraTexte.SuspendLayout()
    Me.fraVorschau.SuspendLayout()
    Me.SuspendLayout()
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
    Me.XpToolBar1.Size = New System.Drawing.Size(629, 26)
    Me.XpToolBar1.TabIndex = 1
    Me.XpToolBar1.TabStop = True
    Me.XpToolBar1.Text = "XpToolBar1"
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
    Me.XpsAbschluss1.Location = New System.Drawing.Point(0, 380)
    Me.XpsAbschluss1.Name = "XpsAbschluss1"
    Me.XpsAbschluss1.Size = New System.Drawing.Size(629, 35)
    Me.XpsAbschluss1.TabIndex = 0
    Me.XpsAbschluss1.TabStop = False
    Me.XpsAbschluss1.Text = "XpsAbschluss1"
    '
    'fraTexte
    '
    Me.fraTexte.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.fraTexte.Controls.Add(Me.chkTextname6)
    Me.fraTexte.Controls.Add(Me.chkTextname5)
    Me.fraTexte.Controls.Add(Me.chkTextname4)
    Me.fraTexte.Controls.Add(Me.chkTextname3)
    Me.fraTexte.Controls.Add(Me.chkTextname2)
    Me.fraTexte.Controls.Add(Me.chkTextname1)
    Me.fraTexte.Location = New System.Drawing.Point(0, 29)
    Me.fraTexte.Name = "fraTexte"
    Me.fraTexte.Size = New System.Drawing.Size(629, 159)
    Me.fraTexte.Style = galvolin.ui.XPFameStyle.XP
    Me.fraTexte.TabIndex = 2
    Me.fraTexte.TabStop = False
    Me.fraTexte.Text = "Auswahlmaske.msk"
    '
    'chkTextname6
    '
    Me.chkTextname6.AutoSize = True
    Me.chkTextname6.BoxTextSpacing = 3
    Me.chkTextname6.Location = New System.Drawing.Point(6, 134)
    Me.chkTextname6.Name = "chkTextname6"
    Me.chkTextname6.Size = New System.Drawing.Size(76, 19)
    Me.chkTextname6.TabIndex = 8
    Me.chkTextname6.Text = "Text &6"
    Me.chkTextname6.UseVisualStyleBackColor = True
    Me.chkTextname6.Visible = False
    '
    'chkTextname5
    '
    Me.chkTextname5.AutoSize = True
    Me.chkTextname5.BoxTextSpacing = 3
    Me.chkTextname5.Location = New System.Drawing.Point(6, 111)
    Me.chkTextname5.Name = "chkTextname5"
    Me.chkTextname5.Size = New System.Drawing.Size(76, 19)
    Me.chkTextname5.TabIndex = 7
    Me.chkTextname5.Text = "Text &5"
    Me.chkTextname5.UseVisualStyleBackColor = True
    Me.chkTextname5.Visible = False
    '
    'chkTextname4
    '
    Me.chkTextname4.AutoSize = True
    Me.chkTextname4.BoxTextSpacing = 3
    Me.chkTextname4.Location = New System.Drawing.Point(6, 88)
    Me.chkTextname4.Name = "chkTextname4"
    Me.chkTextname4.Size = New System.Drawing.Size(76, 19)
    Me.chkTextname4.TabIndex = 6
    Me.chkTextname4.Text = "Text &4"
    Me.chkTextname4.UseVisualStyleBackColor = True
    Me.chkTextname4.Visible = False
    '
    'chkTextname3
    '
    Me.chkTextname3.AutoSize = True
    Me.chkTextname3.BoxTextSpacing = 3
    Me.chkTextname3.Location = New System.Drawing.Point(6, 65)
    Me.chkTextname3.Name = "chkTextname3"
    Me.chkTextname3.Size = New System.Drawing.Size(76, 19)
    Me.chkTextname3.TabIndex = 5
    Me.chkTextname3.Text = "Text &3"
    Me.chkTextname3.UseVisualStyleBackColor = True
    Me.chkTextname3.Visible = False
    '
    'chkTextname2
    '
    Me.chkTextname2.AutoSize = True
    Me.chkTextname2.BoxTextSpacing = 3
    Me.chkTextname2.Location = New System.Drawing.Point(6, 42)
    Me.chkTextname2.Name = "chkTextname2"
    Me.chkTextname2.Size = New System.Drawing.Size(76, 19)
    Me.chkTextname2.TabIndex = 4
    Me.chkTextname2.Text = "Text &2"
    Me.chkTextname2.UseVisualStyleBackColor = True
    Me.chkTextname2.Visible = False
    '
    'chkTextname1
    '
    Me.chkTextname1.AutoSize = True
    Me.chkTextname1.BoxTextSpacing = 3
    Me.chkTextname1.Location = New System.Drawing.Point(6, 19)
    Me.chkTextname1.Name = "chkTextname1"
    Me.chkTextname1.Size = New System.Drawing.Size(76, 19)
    Me.chkTextname1.TabIndex = 3
    Me.chkTextname1.Text = "Text &1"
    Me.chkTextname1.UseVisualStyleBackColor = True
    Me.chkTextname1.Visible = False
    '
    'fraVorschau
    '
    Me.fraVorschau.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.fraVorschau.Controls.Add(Me.RichTextBox1)
    Me.fraVorschau.Location = New System.Drawing.Point(0, 194)
    Me.fraVorschau.Name = "fraVorschau"
    Me.fraVorschau.Size = New System.Drawing.Size(629, 180)
    Me.fraVorschau.Style = galvolin.ui.XPFameStyle.XP
    Me.fraVorschau.TabIndex = 9
    Me.fraVorschau.TabStop = False
    Me.fraVorschau.Text = "Vorschau"
    '
    'RichTextBox1
    '
    Me.RichTextBox1.BorderStyle = System.Windows.Forms.BorderStyle.None
    Me.RichTextBox1.Location = New System.Drawing.Point(13, 20)
    Me.RichTextBox1.Name = "RichTextBox1"
    Me.RichTextBox1.Size = New System.Drawing.Size(603, 142)
    Me.RichTextBox1.TabIndex = 11
    Me.RichTextBox1.Text = ""
    '
    'RaHelpProvider1
    '
    '
    'frmAutorentexte
    '
    Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
    Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
    Me.ClientSize = New System.Drawing.Size(629, 415)
    Me.Controls.Add(Me.fraVorschau)
    Me.Controls.Add(Me.fraTexte)
    Me.Controls.Add(Me.XpsAbschluss1)
    Me.Controls.Add(Me.XpToolBar1)
    Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
    Me.KeyPreview = True
    Me.MaximizeBox = False
    Me.MinimizeBox = False
    Me.MinimumSize = New System.Drawing.Size(484, 339)
    Me.Name = "frmAutorentexte"
    Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
    Me.Text = "SELVOLIO E-Formularhandbuch: Textbausteine einfügen"
    Me.fraTexte.ResumeLayout(False)
    Me.fraTexte.PerformLayout()
    Me.fraVorschau.ResumeLayout(False)
    Me.ResumeLayout(False)
    Me.PerformLayout()

  End Sub
  Friend WithEvents XpToolBar1 As galvolin.ui.XPToolBar
  Friend WithEvents XpsAbschluss1 As galvolin.ui.XPSAbschluss
  Friend WithEvents fraTexte As galvolin.ui.XPFrame
  Friend WithEvents chkTextname6 As galvolin.ui.XPCheckButton
  Friend WithEvents chkTextname5 As galvolin.ui.XPCheckButton
  Friend WithEvents chkTextname4 As galvolin.ui.XPCheckButton
  Friend WithEvents chkTextname3 As galvolin.ui.XPCheckButton
  Friend WithEvents chkTextname2 As galvolin.ui.XPCheckButton
  Friend WithEvents chkTextname1 As galvolin.ui.XPCheckButton
  Friend WithEvents fraVorschau As galvolin.ui.XPFrame
  Friend WithEvents RichTextBox1 As System.Windows.Forms.RichTextBox
  Friend WithEvents RaHelpProvider1 As Selvolio.Central.Help.RAHelpProvider
End Class
End Namespace
