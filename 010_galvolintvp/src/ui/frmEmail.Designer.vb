Namespace ui
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmEmail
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmEmail))
        Me.XpToolBar1 = New galvolin.ui.XPToolBar()
        Me.XpsAbschluss1 = New galvolin.ui.XPSAbschluss()
        Me.XpFrame1 = New galvolin.ui.XPFrame()
        Me.XpComboPH = New galvolin.ui.XPComfo()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.chkODT = New galvolin.ui.XPCheckButton()
        Me.chkPDF = New galvolin.ui.XPCheckButton()
        Me.chkOriginal = New galvolin.ui.XPCheckButton()
        Me.chkHTML = New galvolin.ui.XPCheckButton()
        Me.chkAttachment = New galvolin.ui.XPRadioButton()
        Me.chkText = New galvolin.ui.XPRadioButton()
        Me.XpFrame2 = New galvolin.ui.XPFrame()
        Me.cboAdressen = New galvolin.ui.XPComfo()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.lblAktenkurzbez = New System.Windows.Forms.Label()
        Me.XpAktenNr1 = New galvolin.stm.ui.XPAktenNr()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.XpFrame3 = New galvolin.ui.XPFrame()
        Me.cboAnlage = New galvolin.ui.XPComfo()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.XpAnlPDF = New galvolin.ui.XPCheckButton()
        Me.XpAnlOrig = New galvolin.ui.XPCheckButton()
        Me.RaHelpProvider1 = New Selvolio.Central.Help.RAHelpProvider()
        Me.XpFrame1.SuspendLayout()
        Me.XpFrame2.SuspendLayout()
        Me.XpFrame3.SuspendLayout()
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
        Me.XpToolBar1.Size = New System.Drawing.Size(389, 26)
        Me.XpToolBar1.TabIndex = 0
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
        Me.XpsAbschluss1.Location = New System.Drawing.Point(0, 326)
        Me.XpsAbschluss1.Name = "XpsAbschluss1"
        Me.XpsAbschluss1.Size = New System.Drawing.Size(389, 35)
        Me.XpsAbschluss1.TabIndex = 1
        Me.XpsAbschluss1.TabStop = False
        Me.XpsAbschluss1.Text = "XpsAbschluss1"
        '
        'XpFrame1
        '
        Me.XpFrame1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.XpFrame1.Controls.Add(Me.XpComboPH)
        Me.XpFrame1.Controls.Add(Me.Label3)
        Me.XpFrame1.Controls.Add(Me.chkODT)
        Me.XpFrame1.Controls.Add(Me.chkPDF)
        Me.XpFrame1.Controls.Add(Me.chkOriginal)
        Me.XpFrame1.Controls.Add(Me.chkHTML)
        Me.XpFrame1.Controls.Add(Me.chkAttachment)
        Me.XpFrame1.Controls.Add(Me.chkText)
        Me.XpFrame1.Location = New System.Drawing.Point(2, 28)
        Me.XpFrame1.Name = "XpFrame1"
        Me.XpFrame1.Size = New System.Drawing.Size(385, 119)
        Me.XpFrame1.Style = galvolin.ui.XPFameStyle.Abgerundet
        Me.XpFrame1.TabIndex = 2
        Me.XpFrame1.TabStop = False
        Me.XpFrame1.Text = "Dokument versenden als"
        '
        'XpComboPH
        '
        Me.XpComboPH.AfterEditFindOldEntryInColNr = 0
        Me.XpComboPH.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.XpComboPH.DropDownWidth = 300
        Me.XpComboPH.FlatStyle = System.Windows.Forms.FlatStyle.Standard
        Me.XpComboPH.IntegralHeight = False
        Me.XpComboPH.Location = New System.Drawing.Point(94, 91)
        Me.XpComboPH.Margin = New System.Windows.Forms.Padding(0)
        Me.XpComboPH.Name = "XpComboPH"
        Me.XpComboPH.Size = New System.Drawing.Size(281, 21)
        Me.XpComboPH.TabIndex = 7
        Me.XpComboPH.UseOnlyFirstCol = True
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(8, 94)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(61, 13)
        Me.Label3.TabIndex = 6
        Me.Label3.Text = "Dateiname:"
        '
        'chkODT
        '
        Me.chkODT.AutoSize = True
        Me.chkODT.BoxTextSpacing = 3
        Me.chkODT.Location = New System.Drawing.Point(307, 68)
        Me.chkODT.Name = "chkODT"
        Me.chkODT.Size = New System.Drawing.Size(69, 19)
        Me.chkODT.TabIndex = 5
        Me.chkODT.Text = "ODT"
        Me.chkODT.UseVisualStyleBackColor = True
        Me.chkODT.Visible = False
        '
        'chkPDF
        '
        Me.chkPDF.AutoSize = True
        Me.chkPDF.BoxTextSpacing = 3
        Me.chkPDF.Location = New System.Drawing.Point(181, 68)
        Me.chkPDF.Name = "chkPDF"
        Me.chkPDF.Size = New System.Drawing.Size(67, 19)
        Me.chkPDF.TabIndex = 4
        Me.chkPDF.Text = "PDF"
        Me.chkPDF.UseVisualStyleBackColor = True
        '
        'chkOriginal
        '
        Me.chkOriginal.AutoSize = True
        Me.chkOriginal.BoxTextSpacing = 3
        Me.chkOriginal.Checked = True
        Me.chkOriginal.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkOriginal.Location = New System.Drawing.Point(28, 68)
        Me.chkOriginal.Name = "chkOriginal"
        Me.chkOriginal.Size = New System.Drawing.Size(110, 19)
        Me.chkOriginal.TabIndex = 3
        Me.chkOriginal.Text = "Originalformat"
        Me.chkOriginal.UseVisualStyleBackColor = True
        '
        'chkHTML
        '
        Me.chkHTML.AutoSize = True
        Me.chkHTML.BoxTextSpacing = 3
        Me.chkHTML.Enabled = False
        Me.chkHTML.Location = New System.Drawing.Point(307, 21)
        Me.chkHTML.Name = "chkHTML"
        Me.chkHTML.Size = New System.Drawing.Size(76, 19)
        Me.chkHTML.TabIndex = 2
        Me.chkHTML.Text = "HTML"
        Me.chkHTML.UseVisualStyleBackColor = True
        '
        'chkAttachment
        '
        Me.chkAttachment.AutoSize = True
        Me.chkAttachment.Checked = True
        Me.chkAttachment.Location = New System.Drawing.Point(11, 44)
        Me.chkAttachment.Name = "chkAttachment"
        Me.chkAttachment.Size = New System.Drawing.Size(107, 19)
        Me.chkAttachment.TabIndex = 1
        Me.chkAttachment.TabStop = True
        Me.chkAttachment.Text = "angefügte Datei"
        Me.chkAttachment.UseVisualStyleBackColor = True
        '
        'chkText
        '
        Me.chkText.AutoSize = True
        Me.chkText.Location = New System.Drawing.Point(11, 20)
        Me.chkText.Name = "chkText"
        Me.chkText.Size = New System.Drawing.Size(52, 19)
        Me.chkText.TabIndex = 0
        Me.chkText.Text = "Text"
        Me.chkText.UseVisualStyleBackColor = True
        '
        'XpFrame2
        '
        Me.XpFrame2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.XpFrame2.Controls.Add(Me.cboAdressen)
        Me.XpFrame2.Controls.Add(Me.Label2)
        Me.XpFrame2.Controls.Add(Me.lblAktenkurzbez)
        Me.XpFrame2.Controls.Add(Me.XpAktenNr1)
        Me.XpFrame2.Controls.Add(Me.Label1)
        Me.XpFrame2.Location = New System.Drawing.Point(2, 153)
        Me.XpFrame2.Name = "XpFrame2"
        Me.XpFrame2.Size = New System.Drawing.Size(385, 86)
        Me.XpFrame2.Style = galvolin.ui.XPFameStyle.Abgerundet
        Me.XpFrame2.TabIndex = 3
        Me.XpFrame2.TabStop = False
        Me.XpFrame2.Text = "E-Mail-Adresse"
        '
        'cboAdressen
        '
        Me.cboAdressen.AfterEditFindOldEntryInColNr = 0
        Me.cboAdressen.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cboAdressen.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboAdressen.DropDownWidth = 300
        Me.cboAdressen.FlatStyle = System.Windows.Forms.FlatStyle.Standard
        Me.cboAdressen.IntegralHeight = False
        Me.cboAdressen.Location = New System.Drawing.Point(94, 55)
        Me.cboAdressen.Margin = New System.Windows.Forms.Padding(0)
        Me.cboAdressen.MultiSelect = True
        Me.cboAdressen.Name = "cboAdressen"
        Me.cboAdressen.Size = New System.Drawing.Size(281, 21)
        Me.cboAdressen.TabIndex = 4
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(11, 58)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(48, 13)
        Me.Label2.TabIndex = 3
        Me.Label2.Text = "Adresse:"
        '
        'lblAktenkurzbez
        '
        Me.lblAktenkurzbez.AutoSize = True
        Me.lblAktenkurzbez.Location = New System.Drawing.Point(201, 32)
        Me.lblAktenkurzbez.Name = "lblAktenkurzbez"
        Me.lblAktenkurzbez.Size = New System.Drawing.Size(82, 13)
        Me.lblAktenkurzbez.TabIndex = 2
        Me.lblAktenkurzbez.Text = "lblAktenkurzbez"
        '
        'XpAktenNr1
        '
        Me.XpAktenNr1.AbgelegtZulaessig = True
        Me.XpAktenNr1.AktenNotizButtonVisibility = galvolin.stm.ui.VisibilityEnum.Hidden
        Me.XpAktenNr1.AutomatischWeiter = True
        Me.XpAktenNr1.Is50LogicEnabled = True
        Me.XpAktenNr1.Location = New System.Drawing.Point(94, 28)
        Me.XpAktenNr1.MinimumSize = New System.Drawing.Size(67, 20)
        Me.XpAktenNr1.Name = "XpAktenNr1"
        Me.XpAktenNr1.Size = New System.Drawing.Size(101, 22)
        Me.XpAktenNr1.TabIndex = 1
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(11, 32)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(32, 13)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Akte:"
        '
        'XpFrame3
        '
        Me.XpFrame3.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.XpFrame3.Controls.Add(Me.cboAnlage)
        Me.XpFrame3.Controls.Add(Me.Label4)
        Me.XpFrame3.Controls.Add(Me.XpAnlPDF)
        Me.XpFrame3.Controls.Add(Me.XpAnlOrig)
        Me.XpFrame3.Location = New System.Drawing.Point(2, 245)
        Me.XpFrame3.Name = "XpFrame3"
        Me.XpFrame3.Size = New System.Drawing.Size(385, 76)
        Me.XpFrame3.Style = galvolin.ui.XPFameStyle.Abgerundet
        Me.XpFrame3.TabIndex = 4
        Me.XpFrame3.TabStop = False
        Me.XpFrame3.Text = "Auswahl Anlagedateien"
        '
        'cboAnlage
        '
        Me.cboAnlage.AfterEditFindOldEntryInColNr = 0
        Me.cboAnlage.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cboAnlage.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboAnlage.DropDownWidth = 300
        Me.cboAnlage.FlatStyle = System.Windows.Forms.FlatStyle.Standard
        Me.cboAnlage.IntegralHeight = False
        Me.cboAnlage.Location = New System.Drawing.Point(94, 43)
        Me.cboAnlage.Margin = New System.Windows.Forms.Padding(0)
        Me.cboAnlage.MultiSelect = True
        Me.cboAnlage.Name = "cboAnlage"
        Me.cboAnlage.Size = New System.Drawing.Size(281, 21)
        Me.cboAnlage.TabIndex = 6
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(11, 46)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(43, 13)
        Me.Label4.TabIndex = 5
        Me.Label4.Text = "Anlage:"
        '
        'XpAnlPDF
        '
        Me.XpAnlPDF.AutoSize = True
        Me.XpAnlPDF.BoxTextSpacing = 3
        Me.XpAnlPDF.Location = New System.Drawing.Point(181, 20)
        Me.XpAnlPDF.Name = "XpAnlPDF"
        Me.XpAnlPDF.Size = New System.Drawing.Size(67, 19)
        Me.XpAnlPDF.TabIndex = 1
        Me.XpAnlPDF.Text = "PDF"
        Me.XpAnlPDF.UseVisualStyleBackColor = True
        '
        'XpAnlOrig
        '
        Me.XpAnlOrig.AutoSize = True
        Me.XpAnlOrig.BoxTextSpacing = 3
        Me.XpAnlOrig.Checked = True
        Me.XpAnlOrig.CheckState = System.Windows.Forms.CheckState.Checked
        Me.XpAnlOrig.Location = New System.Drawing.Point(11, 20)
        Me.XpAnlOrig.Name = "XpAnlOrig"
        Me.XpAnlOrig.Size = New System.Drawing.Size(110, 19)
        Me.XpAnlOrig.TabIndex = 0
        Me.XpAnlOrig.Text = "Originalformat"
        Me.XpAnlOrig.UseVisualStyleBackColor = True
        '
        'frmEmail
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.ClientSize = New System.Drawing.Size(389, 361)
        Me.Controls.Add(Me.XpFrame3)
        Me.Controls.Add(Me.XpFrame2)
        Me.Controls.Add(Me.XpFrame1)
        Me.Controls.Add(Me.XpsAbschluss1)
        Me.Controls.Add(Me.XpToolBar1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmEmail"
        Me.Text = "Senden an E-Mail-Empfänger"
        Me.XpFrame1.ResumeLayout(False)
        Me.XpFrame1.PerformLayout()
        Me.XpFrame2.ResumeLayout(False)
        Me.XpFrame2.PerformLayout()
        Me.XpFrame3.ResumeLayout(False)
        Me.XpFrame3.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents XpToolBar1 As galvolin.ui.XPToolBar
    Friend WithEvents XpsAbschluss1 As galvolin.ui.XPSAbschluss
    Friend WithEvents XpFrame1 As galvolin.ui.XPFrame
    Friend WithEvents chkText As galvolin.ui.XPRadioButton
    Friend WithEvents chkODT As galvolin.ui.XPCheckButton
    Friend WithEvents chkPDF As galvolin.ui.XPCheckButton
    Friend WithEvents chkOriginal As galvolin.ui.XPCheckButton
    Friend WithEvents chkHTML As galvolin.ui.XPCheckButton
    Friend WithEvents chkAttachment As galvolin.ui.XPRadioButton
    Friend WithEvents XpFrame2 As galvolin.ui.XPFrame
    Friend WithEvents lblAktenkurzbez As System.Windows.Forms.Label
    Friend WithEvents XpAktenNr1 As galvolin.stm.ui.XPAktenNr
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents XpComboPH As galvolin.ui.XPComfo
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents cboAdressen As galvolin.ui.XPComfo
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents XpFrame3 As galvolin.ui.XPFrame
    Friend WithEvents cboAnlage As galvolin.ui.XPComfo
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents XpAnlPDF As galvolin.ui.XPCheckButton
    Friend WithEvents XpAnlOrig As galvolin.ui.XPCheckButton
    Friend WithEvents RaHelpProvider1 As Selvolio.Central.Help.RAHelpProvider
End Class
End Namespace
