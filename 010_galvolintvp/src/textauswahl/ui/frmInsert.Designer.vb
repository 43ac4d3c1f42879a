Namespace textauswahl.ui
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmInsert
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmInsert))
        Me.XpsAbschluss1 = New galvolin.ui.XPSAbschluss()
        Me.XpToolBar1 = New galvolin.ui.XPToolBar()
        Me.XpFraIconName = New galvolin.ui.XPFrame()
        Me.Image1 = New System.Windows.Forms.PictureBox()
        Me.optLeaf = New galvolin.ui.XPRadioButton()
        Me.optInfo = New galvolin.ui.XPRadioButton()
        Me.OptFolder = New galvolin.ui.XPRadioButton()
        Me.XpFraEingabe = New galvolin.ui.XPFrame()
        Me.XpButton1 = New galvolin.ui.XPButton()
        Me.txtFilename = New galvolin.ui.XPTextBox()
        Me.txtBezeichnung = New galvolin.ui.XPTextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.XPFraSandwich = New galvolin.ui.XPFrame()
        Me.lblBetweenDown = New System.Windows.Forms.Label()
        Me.lblBetweenUp = New System.Windows.Forms.Label()
        Me.ImageList1 = New System.Windows.Forms.ImageList(Me.components)
        Me.tmrCheckFile = New System.Windows.Forms.Timer(Me.components)
        Me.RaHelpProvider1 = New Selvolio.Central.Help.RAHelpProvider()
        Me.XpFraIconName.SuspendLayout()
        CType(Me.Image1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.XpFraEingabe.SuspendLayout()
        Me.XPFraSandwich.SuspendLayout()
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
        Me.XpsAbschluss1.Location = New System.Drawing.Point(0, 300)
        Me.XpsAbschluss1.Name = "XpsAbschluss1"
        Me.XpsAbschluss1.Size = New System.Drawing.Size(383, 35)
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
        Me.XpToolBar1.Size = New System.Drawing.Size(383, 26)
        Me.XpToolBar1.TabIndex = 1
        Me.XpToolBar1.Text = "XpToolBar1"
        '
        'XpFraIconName
        '
        Me.XpFraIconName.Controls.Add(Me.Image1)
        Me.XpFraIconName.Controls.Add(Me.optLeaf)
        Me.XpFraIconName.Controls.Add(Me.optInfo)
        Me.XpFraIconName.Controls.Add(Me.OptFolder)
        Me.XpFraIconName.Location = New System.Drawing.Point(8, 32)
        Me.XpFraIconName.Name = "XpFraIconName"
        Me.XpFraIconName.Size = New System.Drawing.Size(364, 93)
        Me.XpFraIconName.Style = galvolin.ui.XPFameStyle.Abgerundet
        Me.XpFraIconName.TabIndex = 2
        Me.XpFraIconName.TabStop = False
        Me.XpFraIconName.Text = "Eintragsart"
        '
        'Image1
        '
        Me.Image1.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.Image1.Location = New System.Drawing.Point(8, 25)
        Me.Image1.Name = "Image1"
        Me.Image1.Size = New System.Drawing.Size(48, 48)
        Me.Image1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.Image1.TabIndex = 3
        Me.Image1.TabStop = False
        '
        'optLeaf
        '
        Me.optLeaf.AutoSize = True
        Me.optLeaf.Location = New System.Drawing.Point(61, 65)
        Me.optLeaf.Name = "optLeaf"
        Me.optLeaf.Size = New System.Drawing.Size(56, 19)
        Me.optLeaf.TabIndex = 2
        Me.optLeaf.TabStop = True
        Me.optLeaf.Text = "Datei"
        Me.optLeaf.UseVisualStyleBackColor = True
        '
        'optInfo
        '
        Me.optInfo.AutoSize = True
        Me.optInfo.Location = New System.Drawing.Point(61, 42)
        Me.optInfo.Name = "optInfo"
        Me.optInfo.Size = New System.Drawing.Size(83, 19)
        Me.optInfo.TabIndex = 1
        Me.optInfo.TabStop = True
        Me.optInfo.Text = "Information"
        Me.optInfo.UseVisualStyleBackColor = True
        '
        'OptFolder
        '
        Me.OptFolder.AutoSize = True
        Me.OptFolder.Location = New System.Drawing.Point(61, 19)
        Me.OptFolder.Name = "OptFolder"
        Me.OptFolder.Size = New System.Drawing.Size(63, 19)
        Me.OptFolder.TabIndex = 0
        Me.OptFolder.TabStop = True
        Me.OptFolder.Text = "Ordner"
        Me.OptFolder.UseVisualStyleBackColor = True
        '
        'XpFraEingabe
        '
        Me.XpFraEingabe.Controls.Add(Me.XpButton1)
        Me.XpFraEingabe.Controls.Add(Me.txtFilename)
        Me.XpFraEingabe.Controls.Add(Me.txtBezeichnung)
        Me.XpFraEingabe.Controls.Add(Me.Label2)
        Me.XpFraEingabe.Controls.Add(Me.Label1)
        Me.XpFraEingabe.Location = New System.Drawing.Point(8, 131)
        Me.XpFraEingabe.Name = "XpFraEingabe"
        Me.XpFraEingabe.Size = New System.Drawing.Size(364, 81)
        Me.XpFraEingabe.Style = galvolin.ui.XPFameStyle.Abgerundet
        Me.XpFraEingabe.TabIndex = 3
        Me.XpFraEingabe.TabStop = False
        Me.XpFraEingabe.Text = "Eintrag festlegen"
        '
        'XpButton1
        '
        Me.XpButton1.FlatAppearance.BorderColor = System.Drawing.Color.Black
        Me.XpButton1.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel)
        Me.XpButton1.ImageAlign = System.Drawing.ContentAlignment.TopLeft
        Me.XpButton1.Location = New System.Drawing.Point(320, 44)
        Me.XpButton1.Name = "XpButton1"
        Me.XpButton1.Size = New System.Drawing.Size(25, 25)
        Me.XpButton1.StandardButtonMitText = False
        Me.XpButton1.StandardButtonType = galvolin.ui.XPButton.BtnStdType.Oeffnen
        Me.XpButton1.TabIndex = 4
        Me.XpButton1.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.XpButton1.UseVisualStyleBackColor = True
        '
        'txtFilename
        '
        Me.txtFilename.Location = New System.Drawing.Point(93, 48)
        Me.txtFilename.Name = "txtFilename"
        Me.txtFilename.Size = New System.Drawing.Size(221, 20)
        Me.txtFilename.TabIndex = 3
        Me.txtFilename.TitleFont = New System.Drawing.Font("Arial", 13.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Pixel)
        '
        'txtBezeichnung
        '
        Me.txtBezeichnung.Location = New System.Drawing.Point(93, 22)
        Me.txtBezeichnung.Name = "txtBezeichnung"
        Me.txtBezeichnung.Size = New System.Drawing.Size(221, 20)
        Me.txtBezeichnung.TabIndex = 2
        Me.txtBezeichnung.TitleFont = New System.Drawing.Font("Arial", 13.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Pixel)
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(7, 51)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(61, 13)
        Me.Label2.TabIndex = 1
        Me.Label2.Text = "Dateiname:"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(7, 25)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(68, 13)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Ordnername:"
        '
        'XPFraSandwich
        '
        Me.XPFraSandwich.Controls.Add(Me.lblBetweenDown)
        Me.XPFraSandwich.Controls.Add(Me.lblBetweenUp)
        Me.XPFraSandwich.Location = New System.Drawing.Point(8, 218)
        Me.XPFraSandwich.Name = "XPFraSandwich"
        Me.XPFraSandwich.Size = New System.Drawing.Size(364, 79)
        Me.XPFraSandwich.Style = galvolin.ui.XPFameStyle.Abgerundet
        Me.XPFraSandwich.TabIndex = 4
        Me.XPFraSandwich.TabStop = False
        Me.XPFraSandwich.Text = "Der neue Eintrag wird gespeichert zwischen"
        '
        'lblBetweenDown
        '
        Me.lblBetweenDown.AutoSize = True
        Me.lblBetweenDown.Location = New System.Drawing.Point(6, 51)
        Me.lblBetweenDown.Name = "lblBetweenDown"
        Me.lblBetweenDown.Size = New System.Drawing.Size(35, 13)
        Me.lblBetweenDown.TabIndex = 3
        Me.lblBetweenDown.Text = "Down"
        '
        'lblBetweenUp
        '
        Me.lblBetweenUp.AutoSize = True
        Me.lblBetweenUp.Location = New System.Drawing.Point(7, 29)
        Me.lblBetweenUp.Name = "lblBetweenUp"
        Me.lblBetweenUp.Size = New System.Drawing.Size(21, 13)
        Me.lblBetweenUp.TabIndex = 2
        Me.lblBetweenUp.Text = "Up"
        '
        'ImageList1
        '
        Me.ImageList1.ImageStream = CType(resources.GetObject("ImageList1.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageList1.TransparentColor = System.Drawing.Color.Transparent
        Me.ImageList1.Images.SetKeyName(0, "clos")
        Me.ImageList1.Images.SetKeyName(1, "info")
        Me.ImageList1.Images.SetKeyName(2, "leaf")
        Me.ImageList1.Images.SetKeyName(3, "clos2")
        Me.ImageList1.Images.SetKeyName(4, "leaf2")
        '
        'tmrCheckFile
        '
        Me.tmrCheckFile.Interval = 200
        '
        'frmInsert
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.ClientSize = New System.Drawing.Size(383, 335)
        Me.Controls.Add(Me.XpFraEingabe)
        Me.Controls.Add(Me.XpFraIconName)
        Me.Controls.Add(Me.XpToolBar1)
        Me.Controls.Add(Me.XpsAbschluss1)
        Me.Controls.Add(Me.XPFraSandwich)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmInsert"
        Me.Text = "Neuen Eintrag hinzufügen"
        Me.XpFraIconName.ResumeLayout(false)
        Me.XpFraIconName.PerformLayout
        CType(Me.Image1,System.ComponentModel.ISupportInitialize).EndInit
        Me.XpFraEingabe.ResumeLayout(false)
        Me.XpFraEingabe.PerformLayout
        Me.XPFraSandwich.ResumeLayout(false)
        Me.XPFraSandwich.PerformLayout
        Me.ResumeLayout(false)
        Me.PerformLayout

End Sub
    Friend WithEvents XpsAbschluss1 As galvolin.ui.XPSAbschluss
    Friend WithEvents XpToolBar1 As galvolin.ui.XPToolBar
    Friend WithEvents XpFraIconName As galvolin.ui.XPFrame
    Friend WithEvents Image1 As System.Windows.Forms.PictureBox
    Friend WithEvents optLeaf As galvolin.ui.XPRadioButton
    Friend WithEvents optInfo As galvolin.ui.XPRadioButton
    Friend WithEvents OptFolder As galvolin.ui.XPRadioButton
    Friend WithEvents XpFraEingabe As galvolin.ui.XPFrame
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents XpButton1 As galvolin.ui.XPButton
    Friend WithEvents txtFilename As galvolin.ui.XPTextBox
    Friend WithEvents txtBezeichnung As galvolin.ui.XPTextBox
    Friend WithEvents XPFraSandwich As galvolin.ui.XPFrame
    Friend WithEvents lblBetweenDown As System.Windows.Forms.Label
    Friend WithEvents lblBetweenUp As System.Windows.Forms.Label
    Friend WithEvents ImageList1 As System.Windows.Forms.ImageList
    Friend WithEvents tmrCheckFile As System.Windows.Forms.Timer
    Friend WithEvents RaHelpProvider1 As Selvolio.Central.Help.RAHelpProvider
End Class
End Namespace
