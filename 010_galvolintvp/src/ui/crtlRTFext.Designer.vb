Namespace ui
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
<Global.System.Drawing.ToolboxBitmapAttribute("E:\Migration\galvolin\bu\tvp\tvp.bu\Resources\textcontrol.bmp")> _
Partial Class crtlRTFext
    Inherits System.Windows.Forms.UserControl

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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(crtlRTFext))
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip
        Me.ToolStripComboBoxFontname = New System.Windows.Forms.ToolStripComboBox
        Me.ToolStripComboBoxFontsize = New System.Windows.Forms.ToolStripComboBox
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator
        Me.ToolStripButtonFett = New System.Windows.Forms.ToolStripButton
        Me.ToolStripButtonKursiv = New System.Windows.Forms.ToolStripButton
        Me.ToolStripButtonUnterstrichen = New System.Windows.Forms.ToolStripButton
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator
        Me.ToolStripButtonLinks = New System.Windows.Forms.ToolStripButton
        Me.ToolStripButtonZentrieren = New System.Windows.Forms.ToolStripButton
        Me.ToolStripButtonRechts = New System.Windows.Forms.ToolStripButton
        Me.ToolStripButtonBlock = New System.Windows.Forms.ToolStripButton
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator
        Me.ToolStripButton1 = New System.Windows.Forms.ToolStripButton
        Me.RichTextBoxPrintCtrl1 = New galvolin.tvp.ui.RichTextBoxPrintCtrl
        Me.RaHelpProvider1 = New System.Windows.Forms.HelpProvider
        Me.ToolStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'ToolStrip1
        '
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripComboBoxFontname, Me.ToolStripComboBoxFontsize, Me.ToolStripSeparator1, Me.ToolStripButtonFett, Me.ToolStripButtonKursiv, Me.ToolStripButtonUnterstrichen, Me.ToolStripSeparator2, Me.ToolStripButtonLinks, Me.ToolStripButtonZentrieren, Me.ToolStripButtonRechts, Me.ToolStripButtonBlock, Me.ToolStripSeparator3, Me.ToolStripButton1})
        Me.ToolStrip1.Location = New System.Drawing.Point(0, 0)
        Me.ToolStrip1.Name = "ToolStrip1"
        Me.ToolStrip1.Size = New System.Drawing.Size(458, 25)
        Me.ToolStrip1.TabIndex = 2
        Me.ToolStrip1.Text = "ToolStrip1"
        '
        'ToolStripComboBoxFontname
        '
        Me.ToolStripComboBoxFontname.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ToolStripComboBoxFontname.Name = "ToolStripComboBoxFontname"
        Me.ToolStripComboBoxFontname.Size = New System.Drawing.Size(150, 25)
        '
        'ToolStripComboBoxFontsize
        '
        Me.ToolStripComboBoxFontsize.Name = "ToolStripComboBoxFontsize"
        Me.ToolStripComboBoxFontsize.Size = New System.Drawing.Size(75, 25)
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(6, 25)
        '
        'ToolStripButtonFett
        '
        Me.ToolStripButtonFett.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButtonFett.Image = CType(resources.GetObject("ToolStripButtonFett.Image"), System.Drawing.Image)
        Me.ToolStripButtonFett.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripButtonFett.Name = "ToolStripButtonFett"
        Me.ToolStripButtonFett.Size = New System.Drawing.Size(23, 22)
        Me.ToolStripButtonFett.Text = "Text fett"
        '
        'ToolStripButtonKursiv
        '
        Me.ToolStripButtonKursiv.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButtonKursiv.Image = CType(resources.GetObject("ToolStripButtonKursiv.Image"), System.Drawing.Image)
        Me.ToolStripButtonKursiv.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripButtonKursiv.Name = "ToolStripButtonKursiv"
        Me.ToolStripButtonKursiv.Size = New System.Drawing.Size(23, 22)
        Me.ToolStripButtonKursiv.Text = "Text kursiv"
        '
        'ToolStripButtonUnterstrichen
        '
        Me.ToolStripButtonUnterstrichen.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButtonUnterstrichen.Image = CType(resources.GetObject("ToolStripButtonUnterstrichen.Image"), System.Drawing.Image)
        Me.ToolStripButtonUnterstrichen.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripButtonUnterstrichen.Name = "ToolStripButtonUnterstrichen"
        Me.ToolStripButtonUnterstrichen.Size = New System.Drawing.Size(23, 22)
        Me.ToolStripButtonUnterstrichen.Text = "Text unterstrichen"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(6, 25)
        '
        'ToolStripButtonLinks
        '
        Me.ToolStripButtonLinks.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButtonLinks.Image = CType(resources.GetObject("ToolStripButtonLinks.Image"), System.Drawing.Image)
        Me.ToolStripButtonLinks.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripButtonLinks.Name = "ToolStripButtonLinks"
        Me.ToolStripButtonLinks.Size = New System.Drawing.Size(23, 22)
        Me.ToolStripButtonLinks.Text = "linksbündiger Absatz"
        '
        'ToolStripButtonZentrieren
        '
        Me.ToolStripButtonZentrieren.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButtonZentrieren.Image = CType(resources.GetObject("ToolStripButtonZentrieren.Image"), System.Drawing.Image)
        Me.ToolStripButtonZentrieren.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripButtonZentrieren.Name = "ToolStripButtonZentrieren"
        Me.ToolStripButtonZentrieren.Size = New System.Drawing.Size(23, 22)
        Me.ToolStripButtonZentrieren.Text = "zentrierter Absatz"
        '
        'ToolStripButtonRechts
        '
        Me.ToolStripButtonRechts.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButtonRechts.Image = CType(resources.GetObject("ToolStripButtonRechts.Image"), System.Drawing.Image)
        Me.ToolStripButtonRechts.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripButtonRechts.Name = "ToolStripButtonRechts"
        Me.ToolStripButtonRechts.Size = New System.Drawing.Size(23, 22)
        Me.ToolStripButtonRechts.Text = "rechtsbündiger Absatz"
        '
        'ToolStripButtonBlock
        '
        Me.ToolStripButtonBlock.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButtonBlock.Image = CType(resources.GetObject("ToolStripButtonBlock.Image"), System.Drawing.Image)
        Me.ToolStripButtonBlock.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripButtonBlock.Name = "ToolStripButtonBlock"
        Me.ToolStripButtonBlock.Size = New System.Drawing.Size(23, 22)
        Me.ToolStripButtonBlock.Text = "ToolStripButton7"
        Me.ToolStripButtonBlock.Visible = False
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        Me.ToolStripSeparator3.Size = New System.Drawing.Size(6, 25)
        '
        'ToolStripButton1
        '
        Me.ToolStripButton1.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButton1.Image = CType(resources.GetObject("ToolStripButton1.Image"), System.Drawing.Image)
        Me.ToolStripButton1.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripButton1.Name = "ToolStripButton1"
        Me.ToolStripButton1.Size = New System.Drawing.Size(23, 22)
        Me.ToolStripButton1.Text = "Ausdruck auf Standarddrucker"
        '
        'RichTextBoxPrintCtrl1
        '
        Me.RichTextBoxPrintCtrl1.AcceptsTab = True
        Me.RichTextBoxPrintCtrl1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.RichTextBoxPrintCtrl1.Location = New System.Drawing.Point(7, 30)
        Me.RichTextBoxPrintCtrl1.Name = "RichTextBoxPrintCtrl1"
        Me.RichTextBoxPrintCtrl1.Size = New System.Drawing.Size(445, 188)
        Me.RichTextBoxPrintCtrl1.TabIndex = 1
        Me.RichTextBoxPrintCtrl1.Text = ""
        '
        'crtlRTFext
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.ToolStrip1)
        Me.Controls.Add(Me.RichTextBoxPrintCtrl1)
        Me.Name = "crtlRTFext"
        Me.Size = New System.Drawing.Size(458, 225)
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents RichTextBoxPrintCtrl1 As galvolin.tvp.ui.RichTextBoxPrintCtrl
    Friend WithEvents ToolStrip1 As System.Windows.Forms.ToolStrip
    Friend WithEvents ToolStripComboBoxFontname As System.Windows.Forms.ToolStripComboBox
    Friend WithEvents ToolStripComboBoxFontsize As System.Windows.Forms.ToolStripComboBox
    Friend WithEvents ToolStripButtonFett As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripButtonKursiv As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripButtonUnterstrichen As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents ToolStripButtonLinks As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripButtonZentrieren As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripButtonRechts As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripButtonBlock As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripButton1 As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents RaHelpProvider1 As System.Windows.Forms.HelpProvider

End Class
End Namespace
