Namespace ui
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmBDG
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmBDG))
        Me.XpsAbschluss1 = New galvolin.ui.XPSAbschluss()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.XpToolBar1 = New galvolin.ui.XPToolBar()
        Me.XpFrame1 = New galvolin.ui.XPFrame()
        Me.Gesetzlangtext = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.cboParagraphNr = New System.Windows.Forms.ComboBox()
        Me.cboOrdner = New System.Windows.Forms.ComboBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.cboGesetzeID = New System.Windows.Forms.ComboBox()
        Me.cboParagraphLang = New System.Windows.Forms.ComboBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.cboGesetzeLang = New System.Windows.Forms.ComboBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.XpsAbschluss1.SuspendLayout()
        Me.XpFrame1.SuspendLayout()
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
        Me.XpsAbschluss1.Controls.Add(Me.Label6)
        Me.XpsAbschluss1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.XpsAbschluss1.Location = New System.Drawing.Point(0, 167)
        Me.XpsAbschluss1.Name = "XpsAbschluss1"
        Me.XpsAbschluss1.Size = New System.Drawing.Size(715, 35)
        Me.XpsAbschluss1.StatusText = "Status"
        Me.XpsAbschluss1.TabIndex = 0
        Me.XpsAbschluss1.TabStop = False
        Me.XpsAbschluss1.Text = "XpsAbschluss1"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.ForeColor = System.Drawing.Color.Red
        Me.Label6.Location = New System.Drawing.Point(12, 13)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(39, 13)
        Me.Label6.TabIndex = 75
        Me.Label6.Text = "Label6"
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
        Me.XpToolBar1.Size = New System.Drawing.Size(715, 26)
        Me.XpToolBar1.TabIndex = 1
        Me.XpToolBar1.Text = "XpToolBar1"
        '
        'XpFrame1
        '
        Me.XpFrame1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.XpFrame1.Controls.Add(Me.Gesetzlangtext)
        Me.XpFrame1.Controls.Add(Me.Label5)
        Me.XpFrame1.Controls.Add(Me.Label3)
        Me.XpFrame1.Controls.Add(Me.PictureBox1)
        Me.XpFrame1.Controls.Add(Me.cboParagraphNr)
        Me.XpFrame1.Controls.Add(Me.cboOrdner)
        Me.XpFrame1.Controls.Add(Me.Label4)
        Me.XpFrame1.Controls.Add(Me.cboGesetzeID)
        Me.XpFrame1.Controls.Add(Me.cboParagraphLang)
        Me.XpFrame1.Controls.Add(Me.Label2)
        Me.XpFrame1.Controls.Add(Me.cboGesetzeLang)
        Me.XpFrame1.Controls.Add(Me.Label1)
        Me.XpFrame1.Location = New System.Drawing.Point(6, 30)
        Me.XpFrame1.Name = "XpFrame1"
        Me.XpFrame1.ShowCaption = False
        Me.XpFrame1.Size = New System.Drawing.Size(703, 131)
        Me.XpFrame1.Style = galvolin.ui.XPFameStyle.XP
        Me.XpFrame1.TabIndex = 2
        Me.XpFrame1.TabStop = False
        Me.XpFrame1.Text = "XpFrame1"
        '
        'Gesetzlangtext
        '
        Me.Gesetzlangtext.AutoSize = True
        Me.Gesetzlangtext.Location = New System.Drawing.Point(138, 40)
        Me.Gesetzlangtext.Name = "Gesetzlangtext"
        Me.Gesetzlangtext.Size = New System.Drawing.Size(132, 13)
        Me.Gesetzlangtext.TabIndex = 10
        Me.Gesetzlangtext.Text = "Gesetzeslangbezeichnung"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(243, 63)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(12, 13)
        Me.Label5.TabIndex = 6
        Me.Label5.Text = "/"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(571, 16)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(12, 13)
        Me.Label3.TabIndex = 2
        Me.Label3.Text = "/"
        '
        'PictureBox1
        '
        Me.PictureBox1.Image = Global.galvolin.tvp.My.Resources.Resources.RABox32_Image
        Me.PictureBox1.Location = New System.Drawing.Point(9, 83)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(35, 31)
        Me.PictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me.PictureBox1.TabIndex = 8
        Me.PictureBox1.TabStop = False
        '
        'cboParagraphNr
        '
        Me.cboParagraphNr.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.cboParagraphNr.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.cboParagraphNr.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cboParagraphNr.Location = New System.Drawing.Point(141, 60)
        Me.cboParagraphNr.Margin = New System.Windows.Forms.Padding(0)
        Me.cboParagraphNr.Name = "cboParagraphNr"
        Me.cboParagraphNr.Size = New System.Drawing.Size(99, 21)
        Me.cboParagraphNr.TabIndex = 5
        '
        'cboOrdner
        '
        Me.cboOrdner.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.cboOrdner.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.cboOrdner.BackColor = System.Drawing.SystemColors.Window
        Me.cboOrdner.DropDownWidth = 385
        Me.cboOrdner.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cboOrdner.ItemHeight = 13
        Me.cboOrdner.Location = New System.Drawing.Point(141, 90)
        Me.cboOrdner.Margin = New System.Windows.Forms.Padding(0)
        Me.cboOrdner.Name = "cboOrdner"
        Me.cboOrdner.Size = New System.Drawing.Size(542, 21)
        Me.cboOrdner.TabIndex = 9
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(53, 93)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(66, 13)
        Me.Label4.TabIndex = 8
        Me.Label4.Text = "Speichern in"
        '
        'cboGesetzeID
        '
        Me.cboGesetzeID.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.cboGesetzeID.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.cboGesetzeID.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cboGesetzeID.Location = New System.Drawing.Point(586, 13)
        Me.cboGesetzeID.Margin = New System.Windows.Forms.Padding(0)
        Me.cboGesetzeID.Name = "cboGesetzeID"
        Me.cboGesetzeID.Size = New System.Drawing.Size(97, 21)
        Me.cboGesetzeID.TabIndex = 3
        '
        'cboParagraphLang
        '
        Me.cboParagraphLang.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.cboParagraphLang.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.cboParagraphLang.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cboParagraphLang.Location = New System.Drawing.Point(258, 60)
        Me.cboParagraphLang.Margin = New System.Windows.Forms.Padding(0)
        Me.cboParagraphLang.Name = "cboParagraphLang"
        Me.cboParagraphLang.Size = New System.Drawing.Size(425, 21)
        Me.cboParagraphLang.TabIndex = 7
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(6, 63)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(123, 13)
        Me.Label2.TabIndex = 4
        Me.Label2.Text = "Paragraph/Bezeichnung"
        '
        'cboGesetzeLang
        '
        Me.cboGesetzeLang.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.cboGesetzeLang.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.cboGesetzeLang.DropDownWidth = 500
        Me.cboGesetzeLang.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cboGesetzeLang.Location = New System.Drawing.Point(141, 13)
        Me.cboGesetzeLang.Margin = New System.Windows.Forms.Padding(0)
        Me.cboGesetzeLang.Name = "cboGesetzeLang"
        Me.cboGesetzeLang.Size = New System.Drawing.Size(427, 21)
        Me.cboGesetzeLang.TabIndex = 1
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(6, 16)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(78, 13)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Gesetz/DG-Nr."
        '
        'frmBDG
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.ClientSize = New System.Drawing.Size(715, 202)
        Me.Controls.Add(Me.XpFrame1)
        Me.Controls.Add(Me.XpToolBar1)
        Me.Controls.Add(Me.XpsAbschluss1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.Name = "frmBDG"
        Me.Text = "DG §-Notizen"
        Me.XpsAbschluss1.ResumeLayout(False)
        Me.XpsAbschluss1.PerformLayout()
        Me.XpFrame1.ResumeLayout(False)
        Me.XpFrame1.PerformLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents XpsAbschluss1 As galvolin.ui.XPSAbschluss
    Friend WithEvents XpToolBar1 As galvolin.ui.XPToolBar
    Friend WithEvents XpFrame1 As galvolin.ui.XPFrame
    Friend WithEvents cboParagraphLang As System.Windows.Forms.ComboBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents cboGesetzeLang As System.Windows.Forms.ComboBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents cboGesetzeID As System.Windows.Forms.ComboBox
    Friend WithEvents cboOrdner As System.Windows.Forms.ComboBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents cboParagraphNr As System.Windows.Forms.ComboBox
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Gesetzlangtext As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
End Class
End Namespace
