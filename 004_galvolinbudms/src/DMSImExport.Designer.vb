<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class DMSImExport
  Inherits galvolin.ui.XPForm

  'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
  <System.Diagnostics.DebuggerNonUserCode()>
  Protected Overrides Sub Dispose(ByVal disposing As Boolean)
    Try
      If disposing AndAlso components IsNot Nothing Then
        components.Dispose()
        MyDispose()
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
  <System.Diagnostics.DebuggerStepThrough()>
  Private Sub InitializeComponent()
    Me.XpToolBar1 = New galvolin.ui.XPToolBar()
    Me.XpsAbschluss1 = New galvolin.ui.XPSAbschluss()
    Me.FolderBrowserDialog1 = New System.Windows.Forms.FolderBrowserDialog()
    Me.XpFrame1 = New galvolin.ui.XPFrame()
    Me.XpFrame2 = New galvolin.ui.XPFrame()
    Me.XpFrame4 = New galvolin.ui.XPFrame()
    Me.txtDestFolder = New galvolin.ui.XPTextBox()
    Me.btnBrowseFolder = New galvolin.ui.XPButton()
    Me.frameAkten = New galvolin.ui.XPFrame()
    Me.TreeAkten = New System.Windows.Forms.TreeView()
    Me.XpFrame1.SuspendLayout()
    Me.XpFrame2.SuspendLayout()
    Me.XpFrame4.SuspendLayout()
    Me.frameAkten.SuspendLayout()
    Me.SuspendLayout()
    '
    'XpToolBar1
    '
    Me.XpToolBar1.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel)
    Me.XpToolBar1.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
    Me.XpToolBar1.Location = New System.Drawing.Point(0, 0)
    Me.XpToolBar1.MinimumSize = New System.Drawing.Size(0, 26)
    Me.XpToolBar1.Name = "XpToolBar1"
    Me.XpToolBar1.Padding = New System.Windows.Forms.Padding(2, 0, 2, 0)
    Me.XpToolBar1.Size = New System.Drawing.Size(468, 26)
    Me.XpToolBar1.TabIndex = 7
    Me.XpToolBar1.Text = "XpToolBar1"
    '
    'XpsAbschluss1
    '
    Me.XpsAbschluss1.AltEnterButtonID = galvolin.ui.XPSAbschluss.btnIds.btnIdCancel
    Me.XpsAbschluss1.BackColor = System.Drawing.SystemColors.ButtonFace
    Me.XpsAbschluss1.Dock = System.Windows.Forms.DockStyle.Bottom
    Me.XpsAbschluss1.Location = New System.Drawing.Point(0, 635)
    Me.XpsAbschluss1.Name = "XpsAbschluss1"
    Me.XpsAbschluss1.ProgBarValuePostText = Nothing
    Me.XpsAbschluss1.ProgBarValuePreText = Nothing
    Me.XpsAbschluss1.ShowCaption = False
    Me.XpsAbschluss1.Size = New System.Drawing.Size(468, 35)
    Me.XpsAbschluss1.TabIndex = 6
    Me.XpsAbschluss1.TabStop = False
    Me.XpsAbschluss1.Text = "XpsAbschluss1"
    '
    'FolderBrowserDialog1
    '
    Me.FolderBrowserDialog1.RootFolder = System.Environment.SpecialFolder.MyComputer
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
    Me.XpFrame1.Size = New System.Drawing.Size(468, 606)
    Me.XpFrame1.Style = galvolin.ui.XPFameStyle.XPAbschlussPanel
    Me.XpFrame1.TabIndex = 8
    Me.XpFrame1.TabStop = False
    Me.XpFrame1.Text = "XpFrame1"
    '
    'XpFrame2
    '
    Me.XpFrame2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
    Me.XpFrame2.BackColor = System.Drawing.Color.FromArgb(CType(CType(246, Byte), Integer), CType(CType(246, Byte), Integer), CType(CType(246, Byte), Integer))
    Me.XpFrame2.Controls.Add(Me.XpFrame4)
    Me.XpFrame2.Controls.Add(Me.frameAkten)
    Me.XpFrame2.Location = New System.Drawing.Point(6, 6)
    Me.XpFrame2.Name = "XpFrame2"
    Me.XpFrame2.Size = New System.Drawing.Size(458, 596)
    Me.XpFrame2.Style = galvolin.ui.XPFameStyle.XppLainPanel
    Me.XpFrame2.TabIndex = 0
    Me.XpFrame2.TabStop = False
    Me.XpFrame2.Text = "Exportoptionen"
    '
    'XpFrame4
    '
    Me.XpFrame4.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.XpFrame4.Controls.Add(Me.txtDestFolder)
    Me.XpFrame4.Controls.Add(Me.btnBrowseFolder)
    Me.XpFrame4.Location = New System.Drawing.Point(13, 535)
    Me.XpFrame4.Name = "XpFrame4"
    Me.XpFrame4.Size = New System.Drawing.Size(439, 55)
    Me.XpFrame4.TabIndex = 7
    Me.XpFrame4.TabStop = False
    Me.XpFrame4.Text = "Zielordner"
    '
    'txtDestFolder
    '
    Me.txtDestFolder.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.txtDestFolder.BorderColor = System.Drawing.Color.DarkGray
    Me.txtDestFolder.Location = New System.Drawing.Point(9, 22)
    Me.txtDestFolder.Name = "txtDestFolder"
    Me.txtDestFolder.Size = New System.Drawing.Size(388, 20)
    Me.txtDestFolder.TabIndex = 7
    Me.txtDestFolder.TitleFont = New System.Drawing.Font("Arial", 13.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Pixel)
    '
    'btnBrowseFolder
    '
    Me.btnBrowseFolder.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.btnBrowseFolder.FlatAppearance.BorderColor = System.Drawing.Color.Black
    Me.btnBrowseFolder.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel)
    Me.btnBrowseFolder.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
    Me.btnBrowseFolder.Location = New System.Drawing.Point(403, 18)
    Me.btnBrowseFolder.Name = "btnBrowseFolder"
    Me.btnBrowseFolder.Size = New System.Drawing.Size(26, 25)
    Me.btnBrowseFolder.StandardButtonType = galvolin.ui.XPButton.BtnStdType.btnGeneric
    Me.btnBrowseFolder.TabIndex = 8
    Me.btnBrowseFolder.Text = "..."
    Me.btnBrowseFolder.UseVisualStyleBackColor = True
    '
    'frameAkten
    '
    Me.frameAkten.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
    Me.frameAkten.Controls.Add(Me.TreeAkten)
    Me.frameAkten.Location = New System.Drawing.Point(10, 19)
    Me.frameAkten.Name = "frameAkten"
    Me.frameAkten.Size = New System.Drawing.Size(442, 510)
    Me.frameAkten.TabIndex = 6
    Me.frameAkten.TabStop = False
    Me.frameAkten.Text = "Aktenauswahl"
    '
    'TreeAkten
    '
    Me.TreeAkten.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
    Me.TreeAkten.CheckBoxes = True
    Me.TreeAkten.Indent = 19
    Me.TreeAkten.ItemHeight = 16
    Me.TreeAkten.Location = New System.Drawing.Point(13, 19)
    Me.TreeAkten.Name = "TreeAkten"
    Me.TreeAkten.Size = New System.Drawing.Size(418, 477)
    Me.TreeAkten.TabIndex = 0
    '
    'DMSImExport
    '
    Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
    Me.ClientSize = New System.Drawing.Size(468, 670)
    Me.Controls.Add(Me.XpsAbschluss1)
    Me.Controls.Add(Me.XpToolBar1)
    Me.Controls.Add(Me.XpFrame1)
    Me.KeyPreview = True
    Me.Name = "DMSImExport"
    Me.Text = "DMSAuslagerung"
    Me.XpFrame1.ResumeLayout(False)
    Me.XpFrame2.ResumeLayout(False)
    Me.XpFrame4.ResumeLayout(False)
    Me.XpFrame4.PerformLayout()
    Me.frameAkten.ResumeLayout(False)
    Me.ResumeLayout(False)
    Me.PerformLayout()

  End Sub
  Friend WithEvents XpToolBar1 As Global.galvolin.ui.XPToolBar
  Friend WithEvents XpsAbschluss1 As Global.galvolin.ui.XPSAbschluss
  Friend WithEvents FolderBrowserDialog1 As FolderBrowserDialog
  Friend WithEvents XpFrame1 As Global.galvolin.ui.XPFrame
  Friend WithEvents XpFrame2 As Global.galvolin.ui.XPFrame
  Friend WithEvents XpFrame4 As Global.galvolin.ui.XPFrame
  Friend WithEvents txtDestFolder As Global.galvolin.ui.XPTextBox
  Friend WithEvents btnBrowseFolder As Global.galvolin.ui.XPButton
  Friend WithEvents frameAkten As Global.galvolin.ui.XPFrame
  Friend WithEvents TreeAkten As TreeView
End Class
