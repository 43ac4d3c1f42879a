Namespace ui
    Partial Friend Class frmGrid
        Inherits System.Windows.Forms.Form

        Private components As System.ComponentModel.IContainer

        Friend WithEvents XpGrid1 As galvolin.ui.XPGrid
        Friend WithEvents XpToolBar1 As galvolin.ui.XPToolBar
        Friend WithEvents HelpProvider1 As System.Windows.Forms.HelpProvider
        Friend WithEvents PrintDocument1 As System.Drawing.Printing.PrintDocument
        Friend WithEvents mnuSuchen As galvolin.ui.XPToolBarButton
        Friend WithEvents mnuDrucken As galvolin.ui.XPToolBarButton
        Friend WithEvents mnuAbgelegte As galvolin.ui.XPToolBarButton
        Friend WithEvents XpFrame1 As galvolin.ui.XPFrame
        Friend WithEvents XpsAbschluss1 As galvolin.ui.XPSAbschluss
        Friend WithEvents ImageList1 As System.Windows.Forms.ImageList

        Private Sub InitializeComponent()
            Me.components = New System.ComponentModel.Container
            Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmGrid))
            Me.HelpProvider1 = New System.Windows.Forms.HelpProvider
            Me.PrintDocument1 = New System.Drawing.Printing.PrintDocument
            Me.XpGrid1 = New galvolin.ui.XPGrid
            Me.XpToolBar1 = New galvolin.ui.XPToolBar
            Me.mnuSuchen = New galvolin.ui.XPToolBarButton
            Me.mnuDrucken = New galvolin.ui.XPToolBarButton
            Me.mnuAbgelegte = New galvolin.ui.XPToolBarButton
            Me.XpFrame1 = New galvolin.ui.XPFrame
            Me.XpsAbschluss1 = New galvolin.ui.XPSAbschluss
            Me.ImageList1 = New System.Windows.Forms.ImageList(Me.components)
            CType(Me.XpGrid1, System.ComponentModel.ISupportInitialize).BeginInit()
            Me.XpToolBar1.SuspendLayout()
            Me.XpFrame1.SuspendLayout()
            Me.SuspendLayout()
            '
            'XpGrid1
            '
            Me.XpGrid1.AllowUserToAddRows = False
            Me.XpGrid1.AllowUserToDeleteRows = False
            Me.XpGrid1.AllowUserToResizeRows = False
            Me.XpGrid1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                        Or System.Windows.Forms.AnchorStyles.Left) _
                        Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
            Me.XpGrid1.BackgroundColor = System.Drawing.Color.White
            Me.XpGrid1.BorderColor = Global.galvolin.ui.UIGlobalVars.DefaultBorderColor
            Me.XpGrid1.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
            Me.XpGrid1.DrawCellBorders = True
            Me.XpGrid1.DrawCellDividerH = True
            Me.XpGrid1.DrawCellDividerV = True
            Me.XpGrid1.EnterBehavior = galvolin.ui.XPGrid.EnterBehaviorEnum.MoveCursorRight
            Me.XpGrid1.FooterFont = New System.Drawing.Font("Arial", 13.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel)
            Me.XpGrid1.FormatString = ""
            Me.XpGrid1.Location = New System.Drawing.Point(8, 11)
            Me.XpGrid1.Margin = New System.Windows.Forms.Padding(5)
            Me.XpGrid1.MultiSelect = False
            Me.XpGrid1.Name = "XpGrid1"
            Me.XpGrid1.PrintFitToPageWidth = True
            Me.XpGrid1.PrintIgnoreStyles = False
            Me.XpGrid1.PrintShowPreview = False
            Me.XpGrid1.ReadOnly = True
            Me.XpGrid1.RowHeadersVisible = False
            Me.XpGrid1.RowHeadersWidthSizeMode = System.Windows.Forms.DataGridViewRowHeadersWidthSizeMode.DisableResizing
            Me.XpGrid1.RowTemplate.Height = 17
            Me.XpGrid1.RowTemplate.ReadOnly = True
            Me.XpGrid1.RowTemplate.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
            Me.XpGrid1.RTFNoColor = False
            Me.XpGrid1.RtfWidth = 0
            Me.XpGrid1.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
            Me.XpGrid1.Size = New System.Drawing.Size(567, 156)
            Me.XpGrid1.TabIndex = 0
            Me.XpGrid1.TitleFont = New System.Drawing.Font("Arial", 13.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Pixel)
            '
            'XpToolBar1
            '
            Me.XpToolBar1.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
            Me.XpToolBar1.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel)
            Me.XpToolBar1.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
            Me.XpToolBar1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuSuchen, Me.mnuDrucken, Me.mnuAbgelegte})
            Me.XpToolBar1.Location = New System.Drawing.Point(0, 0)
            Me.XpToolBar1.MinimumSize = New System.Drawing.Size(0, 26)
            Me.XpToolBar1.Name = "XpToolBar1"
            Me.XpToolBar1.Padding = New System.Windows.Forms.Padding(2, 0, 2, 0)
            Me.XpToolBar1.Size = New System.Drawing.Size(584, 26)
            Me.XpToolBar1.TabIndex = 3
            Me.XpToolBar1.Text = "XpToolBar1"
            Me.XpToolBar1.ImageList = Me.ImageList1
            '
            'mnuSuchen
            '
            Me.mnuSuchen.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
            Me.mnuSuchen.ImageTransparentColor = System.Drawing.Color.Magenta
            Me.mnuSuchen.Name = "mnuSuchen"
            Me.mnuSuchen.Padding = New System.Windows.Forms.Padding(2, 0, 2, 0)
            Me.mnuSuchen.Size = New System.Drawing.Size(57, 23)
            Me.mnuSuchen.StandardButtonType = galvolin.ui.XPButton.BtnStdType.Suchen
            Me.mnuSuchen.Text = "S&uchen"
            Me.mnuSuchen.ToolTipText = "Suchen"
            '
            'mnuDrucken
            '
            Me.mnuDrucken.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
            Me.mnuDrucken.ImageTransparentColor = System.Drawing.Color.Magenta
            Me.mnuDrucken.Name = "mnuDrucken"
            Me.mnuDrucken.Padding = New System.Windows.Forms.Padding(2, 0, 2, 0)
            Me.mnuDrucken.Size = New System.Drawing.Size(61, 23)
            Me.mnuDrucken.StandardButtonType = galvolin.ui.XPButton.BtnStdType.Drucken
            Me.mnuDrucken.Text = "&Drucken"
            Me.mnuDrucken.ToolTipText = "Drucken"
            '
            'mnuAbgelegte
            '
            Me.mnuAbgelegte.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None
            Me.mnuAbgelegte.ImageTransparentColor = System.Drawing.Color.Magenta
            Me.mnuAbgelegte.Name = "mnuAbgelegte"
            Me.mnuAbgelegte.Padding = New System.Windows.Forms.Padding(2, 0, 2, 0)
            Me.mnuAbgelegte.Size = New System.Drawing.Size(130, 23)
            Me.mnuAbgelegte.Text = "&Mit abgelegten Akten"
            Me.mnuAbgelegte.ToolTipText = "Abgelegte Akten werden in Orange angezeigt"
            Me.mnuAbgelegte.ImageIndex = 0
            '
            'XpFrame1
            '
            Me.XpFrame1.BackColor = System.Drawing.Color.White
            Me.XpFrame1.Controls.Add(Me.XpGrid1)
            Me.XpFrame1.Dock = System.Windows.Forms.DockStyle.Fill
            Me.XpFrame1.Location = New System.Drawing.Point(0, 26)
            Me.XpFrame1.Margin = New System.Windows.Forms.Padding(5)
            Me.XpFrame1.Name = "XpFrame1"
            Me.XpFrame1.Padding = New System.Windows.Forms.Padding(5)
            Me.XpFrame1.Size = New System.Drawing.Size(584, 176)
            Me.XpFrame1.Style = galvolin.ui.XPFameStyle.ColorByCaption
            Me.XpFrame1.TabIndex = 5
            Me.XpFrame1.TabStop = False
            '
            'XpsAbschluss1
            '
            Me.XpsAbschluss1.BackColor = System.Drawing.Color.White
            Me.XpsAbschluss1.ButtonTouchEnabled = False
            Me.XpsAbschluss1.CausesValidation = False
            Me.XpsAbschluss1.CheckBoxDruckenChecked = False
            Me.XpsAbschluss1.CheckBoxDruckenVisible = False
            Me.XpsAbschluss1.CheckBoxEAkteChecked = False
            Me.XpsAbschluss1.CheckBoxEAkteVisible = False
            Me.XpsAbschluss1.Dock = System.Windows.Forms.DockStyle.Bottom
            Me.XpsAbschluss1.Location = New System.Drawing.Point(0, 202)
            Me.XpsAbschluss1.Name = "XpsAbschluss1"
            Me.XpsAbschluss1.Size = New System.Drawing.Size(584, 35)
            Me.XpsAbschluss1.TabIndex = 6
            Me.XpsAbschluss1.TabStop = False
            Me.XpsAbschluss1.Text = "XpsAbschluss1"
            '
            'ImageList1
            '
            Me.ImageList1.ImageStream = CType(resources.GetObject("ImageList1.ImageStream"), System.Windows.Forms.ImageListStreamer)
            Me.ImageList1.TransparentColor = System.Drawing.Color.Transparent
            Me.ImageList1.Images.SetKeyName(0, "normal_check.png")
            Me.ImageList1.Images.SetKeyName(1, "checked_check.png")
            '
            'frmGrid
            '
            Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
            Me.ClientSize = New System.Drawing.Size(584, 237)
            Me.Controls.Add(Me.XpFrame1)
            Me.Controls.Add(Me.XpsAbschluss1)
            Me.Controls.Add(Me.XpToolBar1)
            Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
            Me.KeyPreview = True
            Me.Name = "frmGrid"
            Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
            Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
            Me.TopMost = True
            CType(Me.XpGrid1, System.ComponentModel.ISupportInitialize).EndInit()
            Me.XpToolBar1.ResumeLayout(False)
            Me.XpToolBar1.PerformLayout()
            Me.XpFrame1.ResumeLayout(False)
            Me.ResumeLayout(False)
            Me.PerformLayout()

        End Sub

    End Class

End Namespace
