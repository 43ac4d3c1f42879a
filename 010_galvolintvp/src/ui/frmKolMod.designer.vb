Namespace ui
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class frmKolMod
    Inherits System.Windows.Forms.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()>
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
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmKolMod))
        Me.XpToolBar1 = New galvolin.ui.XPToolBar()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.ListenText2 = New galvolin.ui.XPTextBox()
        Me.ListenText1 = New galvolin.ui.XPTextBox()
        Me.ListenText0 = New galvolin.ui.XPTextBox()
        Me.Combo1 = New galvolin.ui.XPComfo()
        Me.Ueberschr1 = New galvolin.ui.XPTextBox()
        Me.Ueberschr0 = New galvolin.ui.XPTextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.Grid1 = New System.Windows.Forms.DataGridView()
        Me.Column1 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column2 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column3 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column4 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.lblTab1 = New System.Windows.Forms.Label()
        Me.txtTab = New galvolin.ui.XPTextBox()
        Me.lblTab0 = New System.Windows.Forms.Label()
        Me.txtNachkomma = New galvolin.ui.XPTextBox()
        Me.lblNachkomma = New System.Windows.Forms.Label()
        Me.Mwst = New galvolin.ui.XPCheckButton()
        Me.Summe = New galvolin.ui.XPCheckButton()
        Me.Check1 = New galvolin.ui.XPCheckButton()
        Me.ContextMenuStrip1 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.ZeileLöschenToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.DataGridViewTextBoxColumn1 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn2 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn3 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DataGridViewTextBoxColumn4 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.XpsAbschluss1 = New galvolin.ui.XPSAbschluss()
        Me.RaHelpProvider1 = New Selvolio.Central.Help.RAHelpProvider()
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        CType(Me.Grid1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox3.SuspendLayout()
        Me.ContextMenuStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'XpToolBar1
        '
        Me.XpToolBar1.BackColor = System.Drawing.Color.White
        Me.XpToolBar1.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.XpToolBar1.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel)
        Me.XpToolBar1.ForeColor = System.Drawing.Color.Black
        Me.XpToolBar1.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.XpToolBar1.ImageScalingSize = New System.Drawing.Size(24, 24)
        Me.XpToolBar1.Location = New System.Drawing.Point(0, 0)
        Me.XpToolBar1.MinimumSize = New System.Drawing.Size(0, 26)
        Me.XpToolBar1.Name = "XpToolBar1"
        Me.XpToolBar1.Padding = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.XpToolBar1.Size = New System.Drawing.Size(555, 26)
        Me.XpToolBar1.TabIndex = 1
        Me.XpToolBar1.Text = "XpToolBar1"
        '
        'GroupBox1
        '
        Me.GroupBox1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox1.Controls.Add(Me.Label2)
        Me.GroupBox1.Controls.Add(Me.ListenText2)
        Me.GroupBox1.Controls.Add(Me.ListenText1)
        Me.GroupBox1.Controls.Add(Me.ListenText0)
        Me.GroupBox1.Controls.Add(Me.Combo1)
        Me.GroupBox1.Controls.Add(Me.Ueberschr1)
        Me.GroupBox1.Controls.Add(Me.Ueberschr0)
        Me.GroupBox1.Controls.Add(Me.Label1)
        Me.GroupBox1.Location = New System.Drawing.Point(6, 32)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(542, 106)
        Me.GroupBox1.TabIndex = 2
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Eingabe"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(7, 60)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(0, 13)
        Me.Label2.TabIndex = 7
        '
        'ListenText2
        '
        Me.ListenText2.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ListenText2.ForeColor = System.Drawing.SystemColors.WindowText
        Me.ListenText2.Location = New System.Drawing.Point(420, 78)
        Me.ListenText2.Name = "ListenText2"
        Me.ListenText2.ReadOnly = True
        Me.ListenText2.Size = New System.Drawing.Size(110, 20)
        Me.ListenText2.TabIndex = 6
        Me.ListenText2.TabStop = False
        Me.ListenText2.TitleFont = New System.Drawing.Font("Arial", 13.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Pixel)
        '
        'ListenText1
        '
        Me.ListenText1.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ListenText1.ForeColor = System.Drawing.SystemColors.WindowText
        Me.ListenText1.Location = New System.Drawing.Point(314, 78)
        Me.ListenText1.Name = "ListenText1"
        Me.ListenText1.Size = New System.Drawing.Size(100, 20)
        Me.ListenText1.TabIndex = 5
        Me.ListenText1.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.ListenText1.TitleFont = New System.Drawing.Font("Arial", 13.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Pixel)
        '
        'ListenText0
        '
        Me.ListenText0.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ListenText0.ForeColor = System.Drawing.SystemColors.WindowText
        Me.ListenText0.Location = New System.Drawing.Point(10, 78)
        Me.ListenText0.Name = "ListenText0"
        Me.ListenText0.Size = New System.Drawing.Size(298, 20)
        Me.ListenText0.TabIndex = 4
        Me.ListenText0.TitleFont = New System.Drawing.Font("Arial", 13.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Pixel)
        '
        'Combo1
        '
        Me.Combo1.AfterEditFindOldEntryInColNr = 0
        Me.Combo1.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.Combo1.DropDownWidth = 300
        Me.Combo1.FlatStyle = System.Windows.Forms.FlatStyle.Standard
        Me.Combo1.IntegralHeight = False
        Me.Combo1.Location = New System.Drawing.Point(420, 37)
        Me.Combo1.Margin = New System.Windows.Forms.Padding(0)
        Me.Combo1.Name = "Combo1"
        Me.Combo1.Size = New System.Drawing.Size(110, 21)
        Me.Combo1.TabIndex = 3
        '
        'Ueberschr1
        '
        Me.Ueberschr1.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Ueberschr1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Ueberschr1.ForeColor = System.Drawing.Color.Red
        Me.Ueberschr1.Location = New System.Drawing.Point(314, 37)
        Me.Ueberschr1.Name = "Ueberschr1"
        Me.Ueberschr1.Size = New System.Drawing.Size(100, 20)
        Me.Ueberschr1.TabIndex = 2
        Me.Ueberschr1.Text = "Menge"
        Me.Ueberschr1.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.Ueberschr1.TitleFont = New System.Drawing.Font("Arial", 13.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Pixel)
        '
        'Ueberschr0
        '
        Me.Ueberschr0.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Ueberschr0.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Ueberschr0.ForeColor = System.Drawing.Color.Red
        Me.Ueberschr0.Location = New System.Drawing.Point(10, 37)
        Me.Ueberschr0.Name = "Ueberschr0"
        Me.Ueberschr0.Size = New System.Drawing.Size(298, 20)
        Me.Ueberschr0.TabIndex = 1
        Me.Ueberschr0.Text = "Bezeichnung"
        Me.Ueberschr0.TitleFont = New System.Drawing.Font("Arial", 13.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Pixel)
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(7, 20)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(58, 13)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "&Überschrift"
        '
        'GroupBox2
        '
        Me.GroupBox2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox2.Controls.Add(Me.Grid1)
        Me.GroupBox2.Location = New System.Drawing.Point(6, 145)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(542, 173)
        Me.GroupBox2.TabIndex = 3
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Anzeige"
        '
        'Grid1
        '
        Me.Grid1.AllowUserToAddRows = False
        Me.Grid1.AllowUserToResizeColumns = False
        Me.Grid1.AllowUserToResizeRows = False
        Me.Grid1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Grid1.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.Grid1.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.Column1, Me.Column2, Me.Column3, Me.Column4})
        Me.Grid1.EditMode = System.Windows.Forms.DataGridViewEditMode.EditProgrammatically
        Me.Grid1.Location = New System.Drawing.Point(10, 19)
        Me.Grid1.MultiSelect = False
        Me.Grid1.Name = "Grid1"
        Me.Grid1.Size = New System.Drawing.Size(526, 144)
        Me.Grid1.TabIndex = 0
        '
        'Column1
        '
        Me.Column1.HeaderText = "Z"
        Me.Column1.Name = "Column1"
        Me.Column1.Width = 20
        '
        'Column2
        '
        Me.Column2.HeaderText = "Überschrift"
        Me.Column2.Name = "Column2"
        Me.Column2.Width = 238
        '
        'Column3
        '
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight
        DataGridViewCellStyle1.Format = "N2"
        DataGridViewCellStyle1.NullValue = Nothing
        DataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.Column3.DefaultCellStyle = DataGridViewCellStyle1
        Me.Column3.HeaderText = "Menge"
        Me.Column3.Name = "Column3"
        Me.Column3.Width = 110
        '
        'Column4
        '
        Me.Column4.HeaderText = "Einheit"
        Me.Column4.Name = "Column4"
        Me.Column4.Width = 120
        '
        'GroupBox3
        '
        Me.GroupBox3.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox3.Controls.Add(Me.lblTab1)
        Me.GroupBox3.Controls.Add(Me.txtTab)
        Me.GroupBox3.Controls.Add(Me.lblTab0)
        Me.GroupBox3.Controls.Add(Me.txtNachkomma)
        Me.GroupBox3.Controls.Add(Me.lblNachkomma)
        Me.GroupBox3.Controls.Add(Me.Mwst)
        Me.GroupBox3.Controls.Add(Me.Summe)
        Me.GroupBox3.Controls.Add(Me.Check1)
        Me.GroupBox3.Location = New System.Drawing.Point(6, 324)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(543, 84)
        Me.GroupBox3.TabIndex = 4
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "Einfügeoptionen"
        '
        'lblTab1
        '
        Me.lblTab1.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblTab1.AutoSize = True
        Me.lblTab1.Location = New System.Drawing.Point(506, 53)
        Me.lblTab1.Name = "lblTab1"
        Me.lblTab1.Size = New System.Drawing.Size(21, 13)
        Me.lblTab1.TabIndex = 7
        Me.lblTab1.Text = "cm"
        '
        'txtTab
        '
        Me.txtTab.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtTab.Location = New System.Drawing.Point(466, 50)
        Me.txtTab.Name = "txtTab"
        Me.txtTab.Size = New System.Drawing.Size(38, 20)
        Me.txtTab.TabIndex = 6
        Me.txtTab.TitleFont = New System.Drawing.Font("Arial", 13.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Pixel)
        '
        'lblTab0
        '
        Me.lblTab0.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblTab0.AutoSize = True
        Me.lblTab0.Location = New System.Drawing.Point(322, 53)
        Me.lblTab0.Name = "lblTab0"
        Me.lblTab0.Size = New System.Drawing.Size(127, 13)
        Me.lblTab0.TabIndex = 5
        Me.lblTab0.Text = "Rechtsbündiger &Tab. bei:"
        '
        'txtNachkomma
        '
        Me.txtNachkomma.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtNachkomma.Location = New System.Drawing.Point(466, 26)
        Me.txtNachkomma.Name = "txtNachkomma"
        Me.txtNachkomma.Size = New System.Drawing.Size(38, 20)
        Me.txtNachkomma.TabIndex = 4
        Me.txtNachkomma.Text = "2"
        Me.txtNachkomma.TitleFont = New System.Drawing.Font("Arial", 13.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Pixel)
        '
        'lblNachkomma
        '
        Me.lblNachkomma.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblNachkomma.AutoSize = True
        Me.lblNachkomma.Location = New System.Drawing.Point(322, 29)
        Me.lblNachkomma.Name = "lblNachkomma"
        Me.lblNachkomma.Size = New System.Drawing.Size(138, 13)
        Me.lblNachkomma.TabIndex = 3
        Me.lblNachkomma.Text = "Anzahl &Nachkommastellen :"
        '
        'Mwst
        '
        Me.Mwst.AutoSize = True
        Me.Mwst.BoxTextSpacing = 3
        Me.Mwst.Checked = True
        Me.Mwst.CheckState = System.Windows.Forms.CheckState.Checked
        Me.Mwst.Location = New System.Drawing.Point(77, 52)
        Me.Mwst.Name = "Mwst"
        Me.Mwst.Size = New System.Drawing.Size(136, 19)
        Me.Mwst.TabIndex = 2
        Me.Mwst.Text = "Mit Mehr&wertsteuer"
        Me.Mwst.UseVisualStyleBackColor = True
        '
        'Summe
        '
        Me.Summe.AutoSize = True
        Me.Summe.BoxTextSpacing = 3
        Me.Summe.Checked = True
        Me.Summe.CheckState = System.Windows.Forms.CheckState.Checked
        Me.Summe.Location = New System.Drawing.Point(10, 52)
        Me.Summe.Name = "Summe"
        Me.Summe.Size = New System.Drawing.Size(81, 19)
        Me.Summe.TabIndex = 1
        Me.Summe.Text = "&Summe"
        Me.Summe.UseVisualStyleBackColor = True
        '
        'Check1
        '
        Me.Check1.AutoSize = True
        Me.Check1.BoxTextSpacing = 3
        Me.Check1.Checked = True
        Me.Check1.CheckState = System.Windows.Forms.CheckState.Checked
        Me.Check1.Location = New System.Drawing.Point(10, 28)
        Me.Check1.Name = "Check1"
        Me.Check1.Size = New System.Drawing.Size(211, 19)
        Me.Check1.TabIndex = 0
        Me.Check1.Text = "&Mit Überschrift in Text übernehmen"
        Me.Check1.UseVisualStyleBackColor = True
        '
        'ContextMenuStrip1
        '
        Me.ContextMenuStrip1.ImageScalingSize = New System.Drawing.Size(24, 24)
        Me.ContextMenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ZeileLöschenToolStripMenuItem})
        Me.ContextMenuStrip1.Name = "ContextMenuStrip1"
        Me.ContextMenuStrip1.Size = New System.Drawing.Size(144, 26)
        '
        'ZeileLöschenToolStripMenuItem
        '
        Me.ZeileLöschenToolStripMenuItem.Name = "ZeileLöschenToolStripMenuItem"
        Me.ZeileLöschenToolStripMenuItem.Size = New System.Drawing.Size(143, 22)
        Me.ZeileLöschenToolStripMenuItem.Text = "Zeile löschen"
        '
        'DataGridViewTextBoxColumn1
        '
        Me.DataGridViewTextBoxColumn1.HeaderText = "Z"
        Me.DataGridViewTextBoxColumn1.Name = "DataGridViewTextBoxColumn1"
        Me.DataGridViewTextBoxColumn1.Width = 20
        '
        'DataGridViewTextBoxColumn2
        '
        Me.DataGridViewTextBoxColumn2.HeaderText = "Überschrift"
        Me.DataGridViewTextBoxColumn2.Name = "DataGridViewTextBoxColumn2"
        Me.DataGridViewTextBoxColumn2.Width = 238
        '
        'DataGridViewTextBoxColumn3
        '
        DataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight
        DataGridViewCellStyle2.Format = "N2"
        DataGridViewCellStyle2.NullValue = Nothing
        DataGridViewCellStyle2.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.DataGridViewTextBoxColumn3.DefaultCellStyle = DataGridViewCellStyle2
        Me.DataGridViewTextBoxColumn3.HeaderText = "Menge"
        Me.DataGridViewTextBoxColumn3.Name = "DataGridViewTextBoxColumn3"
        Me.DataGridViewTextBoxColumn3.Width = 110
        '
        'DataGridViewTextBoxColumn4
        '
        Me.DataGridViewTextBoxColumn4.HeaderText = "Einheit"
        Me.DataGridViewTextBoxColumn4.Name = "DataGridViewTextBoxColumn4"
        Me.DataGridViewTextBoxColumn4.Width = 120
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
        Me.XpsAbschluss1.Location = New System.Drawing.Point(0, 414)
        Me.XpsAbschluss1.Name = "XpsAbschluss1"
        Me.XpsAbschluss1.Size = New System.Drawing.Size(555, 35)
        Me.XpsAbschluss1.TabIndex = 5
        Me.XpsAbschluss1.TabStop = False
        Me.XpsAbschluss1.Text = "XpsAbschluss1"
        '
        'frmKolMod
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.ClientSize = New System.Drawing.Size(555, 449)
        Me.Controls.Add(Me.XpsAbschluss1)
        Me.Controls.Add(Me.GroupBox3)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.XpToolBar1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmKolMod"
        Me.Text = "Tabelle einfügen"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        CType(Me.Grid1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        Me.ContextMenuStrip1.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents XpToolBar1 As galvolin.ui.XPToolBar
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents Combo1 As galvolin.ui.XPComfo
    Friend WithEvents Ueberschr1 As galvolin.ui.XPTextBox
    Friend WithEvents Ueberschr0 As galvolin.ui.XPTextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents ListenText2 As galvolin.ui.XPTextBox
    Friend WithEvents ListenText1 As galvolin.ui.XPTextBox
    Friend WithEvents ListenText0 As galvolin.ui.XPTextBox
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents Grid1 As System.Windows.Forms.DataGridView
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents txtNachkomma As galvolin.ui.XPTextBox
    Friend WithEvents lblNachkomma As System.Windows.Forms.Label
    Friend WithEvents Mwst As galvolin.ui.XPCheckButton
    Friend WithEvents Summe As galvolin.ui.XPCheckButton
    Friend WithEvents Check1 As galvolin.ui.XPCheckButton
    Friend WithEvents lblTab1 As System.Windows.Forms.Label
    Friend WithEvents txtTab As galvolin.ui.XPTextBox
    Friend WithEvents lblTab0 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Column1 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Column2 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Column3 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Column4 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ContextMenuStrip1 As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents ZeileLöschenToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DataGridViewTextBoxColumn1 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn2 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn3 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn4 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents XpsAbschluss1 As galvolin.ui.XPSAbschluss
    Friend WithEvents RaHelpProvider1 As Selvolio.Central.Help.RAHelpProvider
End Class
End Namespace
