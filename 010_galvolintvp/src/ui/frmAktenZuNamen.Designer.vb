Namespace ui
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmAktenZuNamen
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmAktenZuNamen))
        Me.List1 = New galvolin.ui.XPGrid()
        Me.Kurzbezeichnung = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Aktennr = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.SB = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Ref = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Kz = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Aktenlangbezeichnung = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.XpsAbschluss1 = New galvolin.ui.XPSAbschluss()
        Me.XpToolBar1 = New galvolin.ui.XPToolBar()
        Me.ToolStripDropDownButtonAnsicht = New System.Windows.Forms.ToolStripDropDownButton()
        Me.MitAbgelegtenAktenToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.OhneAbgelegteAktenToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.RaHelpProvider1 = New Selvolio.Central.Help.RAHelpProvider()
        CType(Me.List1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.XpToolBar1.SuspendLayout()
        Me.SuspendLayout()
        '
        'List1
        '
        Me.List1.AllowUserToAddRows = False
        Me.List1.AllowUserToDeleteRows = False
        Me.List1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.List1.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.AllCells
        Me.List1.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.List1.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.Kurzbezeichnung, Me.Aktennr, Me.SB, Me.Ref, Me.Kz, Me.Aktenlangbezeichnung})
        Me.List1.DrawCellBorders = True
        Me.List1.DrawCellDividerH = True
        Me.List1.DrawCellDividerV = True
        Me.List1.EditMode = System.Windows.Forms.DataGridViewEditMode.EditProgrammatically
        Me.List1.EnterBehavior = galvolin.ui.XPGrid.EnterBehaviorEnum.MoveCursorDown
        Me.List1.FooterFont = New System.Drawing.Font("Arial", 13.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel)
        Me.List1.FormatString = ""
        Me.List1.Location = New System.Drawing.Point(4, 30)
        Me.List1.MultiSelect = False
        Me.List1.Name = "List1"
        Me.List1.PrintFitToPageWidth = True
        Me.List1.PrintIgnoreStyles = False
        Me.List1.PrintShowPreview = False
        Me.List1.ReadOnly = True
        Me.List1.RTFNoColor = False
        Me.List1.RtfWidth = 0
        Me.List1.Size = New System.Drawing.Size(512, 162)
        Me.List1.TabIndex = 0
        Me.List1.TitleFont = New System.Drawing.Font("Arial", 13.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Pixel)
        '
        'Kurzbezeichnung
        '
        Me.Kurzbezeichnung.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.Kurzbezeichnung.HeaderText = "Kurzbezeichnung"
        Me.Kurzbezeichnung.Name = "Kurzbezeichnung"
        Me.Kurzbezeichnung.ReadOnly = True
        Me.Kurzbezeichnung.Width = 114
        '
        'Aktennr
        '
        Me.Aktennr.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.Aktennr.HeaderText = "Aktennr."
        Me.Aktennr.Name = "Aktennr"
        Me.Aktennr.ReadOnly = True
        Me.Aktennr.Width = 72
        '
        'SB
        '
        Me.SB.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.SB.HeaderText = "SB"
        Me.SB.Name = "SB"
        Me.SB.ReadOnly = True
        Me.SB.Width = 46
        '
        'Ref
        '
        Me.Ref.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.Ref.HeaderText = "Ref."
        Me.Ref.Name = "Ref"
        Me.Ref.ReadOnly = True
        Me.Ref.Width = 52
        '
        'Kz
        '
        Me.Kz.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.Kz.HeaderText = "Kz"
        Me.Kz.Name = "Kz"
        Me.Kz.ReadOnly = True
        Me.Kz.Width = 44
        '
        'Aktenlangbezeichnung
        '
        Me.Aktenlangbezeichnung.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCells
        Me.Aktenlangbezeichnung.HeaderText = "Aktenlangbezeichnung"
        Me.Aktenlangbezeichnung.Name = "Aktenlangbezeichnung"
        Me.Aktenlangbezeichnung.ReadOnly = True
        Me.Aktenlangbezeichnung.Width = 141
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
        Me.XpsAbschluss1.Location = New System.Drawing.Point(0, 198)
        Me.XpsAbschluss1.Name = "XpsAbschluss1"
        Me.XpsAbschluss1.Size = New System.Drawing.Size(520, 35)
        Me.XpsAbschluss1.TabIndex = 1
        Me.XpsAbschluss1.TabStop = False
        Me.XpsAbschluss1.Text = "XpsAbschluss1"
        '
        'XpToolBar1
        '
        Me.XpToolBar1.AllowDrop = False
        Me.XpToolBar1.BackColor = System.Drawing.Color.White
        Me.XpToolBar1.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel)
        Me.XpToolBar1.ForeColor = System.Drawing.Color.Black
        Me.XpToolBar1.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.XpToolBar1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripDropDownButtonAnsicht})
        Me.XpToolBar1.Location = New System.Drawing.Point(0, 0)
        Me.XpToolBar1.MinimumSize = New System.Drawing.Size(0, 26)
        Me.XpToolBar1.Name = "XpToolBar1"
        Me.XpToolBar1.Padding = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.XpToolBar1.Size = New System.Drawing.Size(520, 26)
        Me.XpToolBar1.TabIndex = 2
        Me.XpToolBar1.Text = "XpToolBar1"
        '
        'ToolStripDropDownButtonAnsicht
        '
        Me.ToolStripDropDownButtonAnsicht.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.ToolStripDropDownButtonAnsicht.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.MitAbgelegtenAktenToolStripMenuItem, Me.OhneAbgelegteAktenToolStripMenuItem})
        Me.ToolStripDropDownButtonAnsicht.Image = CType(resources.GetObject("ToolStripDropDownButtonAnsicht.Image"), System.Drawing.Image)
        Me.ToolStripDropDownButtonAnsicht.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripDropDownButtonAnsicht.Name = "ToolStripDropDownButtonAnsicht"
        Me.ToolStripDropDownButtonAnsicht.Size = New System.Drawing.Size(59, 23)
        Me.ToolStripDropDownButtonAnsicht.Text = "&Ansicht"
        '
        'MitAbgelegtenAktenToolStripMenuItem
        '
        Me.MitAbgelegtenAktenToolStripMenuItem.CheckOnClick = True
        Me.MitAbgelegtenAktenToolStripMenuItem.Name = "MitAbgelegtenAktenToolStripMenuItem"
        Me.MitAbgelegtenAktenToolStripMenuItem.Size = New System.Drawing.Size(193, 22)
        Me.MitAbgelegtenAktenToolStripMenuItem.Text = "mit abgelegten Akten"
        '
        'OhneAbgelegteAktenToolStripMenuItem
        '
        Me.OhneAbgelegteAktenToolStripMenuItem.CheckOnClick = True
        Me.OhneAbgelegteAktenToolStripMenuItem.Name = "OhneAbgelegteAktenToolStripMenuItem"
        Me.OhneAbgelegteAktenToolStripMenuItem.Size = New System.Drawing.Size(193, 22)
        Me.OhneAbgelegteAktenToolStripMenuItem.Text = "ohne abgelegte Akten"
        '
        'frmAktenZuNamen
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.ClientSize = New System.Drawing.Size(520, 233)
        Me.Controls.Add(Me.XpToolBar1)
        Me.Controls.Add(Me.XpsAbschluss1)
        Me.Controls.Add(Me.List1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmAktenZuNamen"
        Me.Text = "Namenauswahl"
        CType(Me.List1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.XpToolBar1.ResumeLayout(False)
        Me.XpToolBar1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents List1 As galvolin.ui.XPGrid
    Friend WithEvents XpsAbschluss1 As galvolin.ui.XPSAbschluss
    Friend WithEvents XpToolBar1 As galvolin.ui.XPToolBar
    Friend WithEvents Kurzbezeichnung As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Aktennr As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents SB As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Ref As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Kz As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Aktenlangbezeichnung As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ToolStripDropDownButtonAnsicht As System.Windows.Forms.ToolStripDropDownButton
    Friend WithEvents MitAbgelegtenAktenToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents OhneAbgelegteAktenToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents RaHelpProvider1 As Selvolio.Central.Help.RAHelpProvider
End Class
End Namespace
