Namespace ui
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
<Global.System.Drawing.ToolboxBitmap("D:\SELVOLIO\Main\Source\Grund\Source\wdm\Resources\WDMVars.bmp")> _
Partial Class WDMVars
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
        Me.components = New System.ComponentModel.Container
        Me.tsVars = New System.Windows.Forms.TabControl
        Me.WDMVarVorlage = New System.Windows.Forms.TabPage
        Me.frVarBezeichnung = New System.Windows.Forms.Panel
        Me.optBezeichnung2 = New System.Windows.Forms.RadioButton
        Me.optBezeichnung1 = New System.Windows.Forms.RadioButton
        Me.optBezeichnung0 = New System.Windows.Forms.RadioButton
        Me.frVarFilter = New System.Windows.Forms.Panel
        Me.Label2 = New System.Windows.Forms.Label
        Me.cmbMasken = New galvolin.ui.XPComfo
        Me.TreeView1 = New System.Windows.Forms.TreeView
        Me.mnuPopup = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.UmbenennenToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripMenuItem1 = New System.Windows.Forms.ToolStripSeparator
        Me.LöschenToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.VariablentypÄndernToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ImageList1 = New System.Windows.Forms.ImageList(Me.components)
        Me.cmbPools = New galvolin.ui.XPComfo
        Me.lvwVars = New System.Windows.Forms.ListView
        Me.WDMSucheVorlage = New System.Windows.Forms.TabPage
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.tmrCallBack = New System.Windows.Forms.Timer(Me.components)
        Me.XpBtnVarPrint = New galvolin.ui.XPButton
        Me.XpBtnVarSearch = New galvolin.ui.XPButton
        Me.XpBtnNewVar = New galvolin.ui.XPButton
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.CrtlWDMSearch1 = New galvolin.bu.wdm.ui.crtlWDMSearch
        Me.tsVars.SuspendLayout()
        Me.WDMVarVorlage.SuspendLayout()
        Me.frVarBezeichnung.SuspendLayout()
        Me.frVarFilter.SuspendLayout()
        Me.mnuPopup.SuspendLayout()
        Me.WDMSucheVorlage.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'tsVars
        '
        Me.tsVars.Controls.Add(Me.WDMVarVorlage)
        Me.tsVars.Controls.Add(Me.WDMSucheVorlage)
        Me.tsVars.Dock = System.Windows.Forms.DockStyle.Top
        Me.tsVars.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tsVars.Location = New System.Drawing.Point(0, 0)
        Me.tsVars.Margin = New System.Windows.Forms.Padding(4)
        Me.tsVars.Name = "tsVars"
        Me.tsVars.SelectedIndex = 0
        Me.tsVars.Size = New System.Drawing.Size(482, 495)
        Me.tsVars.TabIndex = 9
        '
        'WDMVarVorlage
        '
        Me.WDMVarVorlage.BackColor = System.Drawing.Color.White
        Me.WDMVarVorlage.Controls.Add(Me.frVarBezeichnung)
        Me.WDMVarVorlage.Controls.Add(Me.frVarFilter)
        Me.WDMVarVorlage.Controls.Add(Me.TreeView1)
        Me.WDMVarVorlage.Controls.Add(Me.cmbPools)
        Me.WDMVarVorlage.Controls.Add(Me.lvwVars)
        Me.WDMVarVorlage.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.WDMVarVorlage.Location = New System.Drawing.Point(4, 22)
        Me.WDMVarVorlage.Margin = New System.Windows.Forms.Padding(4)
        Me.WDMVarVorlage.Name = "WDMVarVorlage"
        Me.WDMVarVorlage.Padding = New System.Windows.Forms.Padding(4)
        Me.WDMVarVorlage.Size = New System.Drawing.Size(474, 469)
        Me.WDMVarVorlage.TabIndex = 0
        Me.WDMVarVorlage.Text = "WDMVars"
        '
        'frVarBezeichnung
        '
        Me.frVarBezeichnung.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.frVarBezeichnung.Controls.Add(Me.optBezeichnung2)
        Me.frVarBezeichnung.Controls.Add(Me.optBezeichnung1)
        Me.frVarBezeichnung.Controls.Add(Me.optBezeichnung0)
        Me.frVarBezeichnung.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.frVarBezeichnung.Location = New System.Drawing.Point(4, 371)
        Me.frVarBezeichnung.Margin = New System.Windows.Forms.Padding(4)
        Me.frVarBezeichnung.Name = "frVarBezeichnung"
        Me.frVarBezeichnung.Size = New System.Drawing.Size(462, 90)
        Me.frVarBezeichnung.TabIndex = 19
        '
        'optBezeichnung2
        '
        Me.optBezeichnung2.AutoSize = True
        Me.optBezeichnung2.Location = New System.Drawing.Point(7, 60)
        Me.optBezeichnung2.Margin = New System.Windows.Forms.Padding(4)
        Me.optBezeichnung2.Name = "optBezeichnung2"
        Me.optBezeichnung2.Size = New System.Drawing.Size(127, 17)
        Me.optBezeichnung2.TabIndex = 2
        Me.optBezeichnung2.Text = "&Verbraucherinsolvenz"
        Me.optBezeichnung2.UseVisualStyleBackColor = True
        '
        'optBezeichnung1
        '
        Me.optBezeichnung1.AutoSize = True
        Me.optBezeichnung1.Location = New System.Drawing.Point(7, 32)
        Me.optBezeichnung1.Margin = New System.Windows.Forms.Padding(4)
        Me.optBezeichnung1.Name = "optBezeichnung1"
        Me.optBezeichnung1.Size = New System.Drawing.Size(72, 17)
        Me.optBezeichnung1.TabIndex = 1
        Me.optBezeichnung1.Text = "&Notarakte"
        Me.optBezeichnung1.UseVisualStyleBackColor = True
        '
        'optBezeichnung0
        '
        Me.optBezeichnung0.AutoSize = True
        Me.optBezeichnung0.Checked = True
        Me.optBezeichnung0.Location = New System.Drawing.Point(7, 4)
        Me.optBezeichnung0.Margin = New System.Windows.Forms.Padding(4)
        Me.optBezeichnung0.Name = "optBezeichnung0"
        Me.optBezeichnung0.Size = New System.Drawing.Size(65, 17)
        Me.optBezeichnung0.TabIndex = 0
        Me.optBezeichnung0.TabStop = True
        Me.optBezeichnung0.Text = "&RA-Akte"
        Me.optBezeichnung0.UseVisualStyleBackColor = True
        '
        'frVarFilter
        '
        Me.frVarFilter.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.frVarFilter.Controls.Add(Me.Label2)
        Me.frVarFilter.Controls.Add(Me.cmbMasken)
        Me.frVarFilter.Location = New System.Drawing.Point(4, 322)
        Me.frVarFilter.Margin = New System.Windows.Forms.Padding(4)
        Me.frVarFilter.Name = "frVarFilter"
        Me.frVarFilter.Size = New System.Drawing.Size(462, 41)
        Me.frVarFilter.TabIndex = 17
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(7, 9)
        Me.Label2.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(73, 13)
        Me.Label2.TabIndex = 7
        Me.Label2.Text = "Variablenfilter:"
        '
        'cmbMasken
        '
        Me.cmbMasken.AfterEditFindOldEntryInColNr = 0
        Me.cmbMasken.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmbMasken.DropDownHeight = 0
        Me.cmbMasken.ErsterEintragAlle = True
        Me.cmbMasken.FlatStyle = System.Windows.Forms.FlatStyle.Standard
        Me.cmbMasken.Location = New System.Drawing.Point(119, 4)
        Me.cmbMasken.Margin = New System.Windows.Forms.Padding(4)
        Me.cmbMasken.Name = "cmbMasken"
        Me.cmbMasken.Size = New System.Drawing.Size(335, 21)
        Me.cmbMasken.TabIndex = 8
        '
        'TreeView1
        '
        Me.TreeView1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TreeView1.ContextMenuStrip = Me.mnuPopup
        Me.TreeView1.ImageIndex = 0
        Me.TreeView1.ImageList = Me.ImageList1
        Me.TreeView1.Location = New System.Drawing.Point(8, 54)
        Me.TreeView1.Margin = New System.Windows.Forms.Padding(4)
        Me.TreeView1.Name = "TreeView1"
        Me.TreeView1.SelectedImageIndex = 0
        Me.TreeView1.Size = New System.Drawing.Size(450, 262)
        Me.TreeView1.StateImageList = Me.ImageList1
        Me.TreeView1.TabIndex = 14
        '
        'mnuPopup
        '
        Me.mnuPopup.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.UmbenennenToolStripMenuItem, Me.ToolStripMenuItem1, Me.LöschenToolStripMenuItem, Me.VariablentypÄndernToolStripMenuItem})
        Me.mnuPopup.Name = "mnuPopup"
        Me.mnuPopup.Size = New System.Drawing.Size(172, 76)
        '
        'UmbenennenToolStripMenuItem
        '
        Me.UmbenennenToolStripMenuItem.Name = "UmbenennenToolStripMenuItem"
        Me.UmbenennenToolStripMenuItem.Size = New System.Drawing.Size(171, 22)
        Me.UmbenennenToolStripMenuItem.Text = "Umbenennen"
        '
        'ToolStripMenuItem1
        '
        Me.ToolStripMenuItem1.Name = "ToolStripMenuItem1"
        Me.ToolStripMenuItem1.Size = New System.Drawing.Size(168, 6)
        '
        'LöschenToolStripMenuItem
        '
        Me.LöschenToolStripMenuItem.Name = "LöschenToolStripMenuItem"
        Me.LöschenToolStripMenuItem.Size = New System.Drawing.Size(171, 22)
        Me.LöschenToolStripMenuItem.Text = "Löschen"
        '
        'VariablentypÄndernToolStripMenuItem
        '
        Me.VariablentypÄndernToolStripMenuItem.Name = "VariablentypÄndernToolStripMenuItem"
        Me.VariablentypÄndernToolStripMenuItem.Size = New System.Drawing.Size(171, 22)
        Me.VariablentypÄndernToolStripMenuItem.Text = "Variablentyp ändern"
        '
        'ImageList1
        '
        Me.ImageList1.ColorDepth = System.Windows.Forms.ColorDepth.Depth8Bit
        Me.ImageList1.ImageSize = New System.Drawing.Size(16, 16)
        Me.ImageList1.TransparentColor = System.Drawing.Color.Transparent
        '
        'cmbPools
        '
        Me.cmbPools.AfterEditFindOldEntryInColNr = 0
        Me.cmbPools.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmbPools.DropDownHeight = 0
        Me.cmbPools.FlatStyle = System.Windows.Forms.FlatStyle.Standard
        Me.cmbPools.Location = New System.Drawing.Point(8, 20)
        Me.cmbPools.Margin = New System.Windows.Forms.Padding(4)
        Me.cmbPools.Name = "cmbPools"
        Me.cmbPools.Size = New System.Drawing.Size(450, 21)
        Me.cmbPools.TabIndex = 13
        '
        'lvwVars
        '
        Me.lvwVars.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lvwVars.Location = New System.Drawing.Point(4, 7)
        Me.lvwVars.Margin = New System.Windows.Forms.Padding(4)
        Me.lvwVars.Name = "lvwVars"
        Me.lvwVars.Size = New System.Drawing.Size(462, 309)
        Me.lvwVars.SmallImageList = Me.ImageList1
        Me.lvwVars.TabIndex = 12
        Me.lvwVars.UseCompatibleStateImageBehavior = False
        Me.lvwVars.View = System.Windows.Forms.View.Details
        Me.lvwVars.Visible = False
        '
        'WDMSucheVorlage
        '
        Me.WDMSucheVorlage.BackColor = System.Drawing.Color.White
        Me.WDMSucheVorlage.Controls.Add(Me.CrtlWDMSearch1)
        Me.WDMSucheVorlage.Location = New System.Drawing.Point(4, 22)
        Me.WDMSucheVorlage.Margin = New System.Windows.Forms.Padding(4)
        Me.WDMSucheVorlage.Name = "WDMSucheVorlage"
        Me.WDMSucheVorlage.Padding = New System.Windows.Forms.Padding(4)
        Me.WDMSucheVorlage.Size = New System.Drawing.Size(474, 469)
        Me.WDMSucheVorlage.TabIndex = 1
        Me.WDMSucheVorlage.Text = "Suche"
        '
        'tmrCallBack
        '
        '
        'XpBtnVarPrint
        '
        Me.XpBtnVarPrint.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.XpBtnVarPrint.FlatAppearance.BorderColor = System.Drawing.Color.Black
        Me.XpBtnVarPrint.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel)
        Me.XpBtnVarPrint.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.XpBtnVarPrint.Location = New System.Drawing.Point(222, 19)
        Me.XpBtnVarPrint.Margin = New System.Windows.Forms.Padding(4)
        Me.XpBtnVarPrint.Name = "XpBtnVarPrint"
        Me.XpBtnVarPrint.Size = New System.Drawing.Size(106, 25)
        Me.XpBtnVarPrint.TabIndex = 10
        Me.XpBtnVarPrint.Text = "&Liste drucken"
        Me.XpBtnVarPrint.UseVisualStyleBackColor = True
        '
        'XpBtnVarSearch
        '
        Me.XpBtnVarSearch.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.XpBtnVarSearch.FlatAppearance.BorderColor = System.Drawing.Color.Black
        Me.XpBtnVarSearch.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel)
        Me.XpBtnVarSearch.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.XpBtnVarSearch.Location = New System.Drawing.Point(385, 19)
        Me.XpBtnVarSearch.Margin = New System.Windows.Forms.Padding(4)
        Me.XpBtnVarSearch.Name = "XpBtnVarSearch"
        Me.XpBtnVarSearch.Size = New System.Drawing.Size(25, 25)
        Me.XpBtnVarSearch.StandardButtonMitText = False
        Me.XpBtnVarSearch.StandardButtonType = galvolin.ui.XPButton.BtnStdType.STD_BTN_CHECK
        Me.XpBtnVarSearch.TabIndex = 11
        Me.XpBtnVarSearch.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.XpBtnVarSearch.UseVisualStyleBackColor = True
        '
        'XpBtnNewVar
        '
        Me.XpBtnNewVar.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.XpBtnNewVar.FlatAppearance.BorderColor = System.Drawing.Color.Black
        Me.XpBtnNewVar.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel)
        Me.XpBtnNewVar.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.XpBtnNewVar.Location = New System.Drawing.Point(72, 19)
        Me.XpBtnNewVar.Margin = New System.Windows.Forms.Padding(4)
        Me.XpBtnNewVar.Name = "XpBtnNewVar"
        Me.XpBtnNewVar.Size = New System.Drawing.Size(106, 25)
        Me.XpBtnNewVar.TabIndex = 9
        Me.XpBtnNewVar.Text = "&Neue Variable"
        Me.XpBtnNewVar.UseVisualStyleBackColor = True
        '
        'Panel1
        '
        Me.Panel1.BackColor = System.Drawing.Color.White
        Me.Panel1.Controls.Add(Me.XpBtnNewVar)
        Me.Panel1.Controls.Add(Me.XpBtnVarSearch)
        Me.Panel1.Controls.Add(Me.XpBtnVarPrint)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel1.Location = New System.Drawing.Point(0, 497)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(482, 52)
        Me.Panel1.TabIndex = 10
        '
        'CrtlWDMSearch1
        '
        Me.CrtlWDMSearch1.AutoSize = True
        Me.CrtlWDMSearch1.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.CrtlWDMSearch1.BackColor = System.Drawing.Color.White
        Me.CrtlWDMSearch1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CrtlWDMSearch1.Location = New System.Drawing.Point(4, 4)
        Me.CrtlWDMSearch1.Margin = New System.Windows.Forms.Padding(5)
        Me.CrtlWDMSearch1.Name = "CrtlWDMSearch1"
        Me.CrtlWDMSearch1.Size = New System.Drawing.Size(466, 461)
        Me.CrtlWDMSearch1.TabIndex = 0
        Me.CrtlWDMSearch1.WDM = Nothing
        '
        'WDMVars
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.tsVars)
        Me.Margin = New System.Windows.Forms.Padding(4)
        Me.Name = "WDMVars"
        Me.Size = New System.Drawing.Size(482, 549)
        Me.tsVars.ResumeLayout(False)
        Me.WDMVarVorlage.ResumeLayout(False)
        Me.frVarBezeichnung.ResumeLayout(False)
        Me.frVarBezeichnung.PerformLayout()
        Me.frVarFilter.ResumeLayout(False)
        Me.frVarFilter.PerformLayout()
        Me.mnuPopup.ResumeLayout(False)
        Me.WDMSucheVorlage.ResumeLayout(False)
        Me.WDMSucheVorlage.PerformLayout()
        Me.Panel1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents tsVars As System.Windows.Forms.TabControl
    Friend WithEvents WDMVarVorlage As System.Windows.Forms.TabPage
    Friend WithEvents TreeView1 As System.Windows.Forms.TreeView
    Friend WithEvents cmbPools As galvolin.ui.XPComfo
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents ImageList1 As System.Windows.Forms.ImageList
    Friend WithEvents mnuPopup As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents UmbenennenToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents LöschenToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents VariablentypÄndernToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents WDMSucheVorlage As System.Windows.Forms.TabPage
    Friend WithEvents tmrCallBack As System.Windows.Forms.Timer
    Friend WithEvents CrtlWDMSearch1 As galvolin.bu.wdm.ui.crtlWDMSearch
    Friend WithEvents XpBtnVarPrint As galvolin.ui.XPButton
    Friend WithEvents XpBtnVarSearch As galvolin.ui.XPButton
    Friend WithEvents XpBtnNewVar As galvolin.ui.XPButton
    Friend WithEvents frVarFilter As System.Windows.Forms.Panel
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents cmbMasken As galvolin.ui.XPComfo
    Friend WithEvents frVarBezeichnung As System.Windows.Forms.Panel
    Friend WithEvents optBezeichnung2 As System.Windows.Forms.RadioButton
    Friend WithEvents optBezeichnung1 As System.Windows.Forms.RadioButton
    Friend WithEvents optBezeichnung0 As System.Windows.Forms.RadioButton
    Friend WithEvents lvwVars As System.Windows.Forms.ListView
    Friend WithEvents Panel1 As System.Windows.Forms.Panel

End Class
End Namespace
