Namespace ui
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class crtlWDMSearch
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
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

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim ListViewItem1 As System.Windows.Forms.ListViewItem = New System.Windows.Forms.ListViewItem(New String() {"test", "ldfldf"}, -1)
        Dim ListViewItem2 As System.Windows.Forms.ListViewItem = New System.Windows.Forms.ListViewItem(New String() {"test2", "löölfoidf"}, -1)
        Me.frBegriff = New galvolin.ui.XPFrame
        Me.txtSearch = New galvolin.ui.XPTextBox
        Me.frSucheIn = New galvolin.ui.XPFrame
        Me.optWo2 = New galvolin.ui.XPRadioButton
        Me.optWo1 = New galvolin.ui.XPRadioButton
        Me.optWo0 = New galvolin.ui.XPRadioButton
        Me.frArt = New galvolin.ui.XPFrame
        Me.optArt1 = New galvolin.ui.XPRadioButton
        Me.optArt0 = New galvolin.ui.XPRadioButton
        Me.XpFrame1 = New galvolin.ui.XPFrame
        Me.lvwFound = New System.Windows.Forms.ListView
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.ImageList1 = New System.Windows.Forms.ImageList(Me.components)
        Me.btnCancel = New galvolin.ui.XPButton
        Me.btnStart = New galvolin.ui.XPButton
        Me.btnPrint = New galvolin.ui.XPButton
        Me.frBegriff.SuspendLayout()
        Me.frSucheIn.SuspendLayout()
        Me.frArt.SuspendLayout()
        Me.XpFrame1.SuspendLayout()
        Me.SuspendLayout()
        '
        'frBegriff
        '
        Me.frBegriff.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.frBegriff.Controls.Add(Me.txtSearch)
        Me.frBegriff.Location = New System.Drawing.Point(4, 4)
        Me.frBegriff.Margin = New System.Windows.Forms.Padding(4)
        Me.frBegriff.Name = "frBegriff"
        Me.frBegriff.Padding = New System.Windows.Forms.Padding(4)
        Me.frBegriff.Size = New System.Drawing.Size(452, 66)
        Me.frBegriff.Style = galvolin.ui.XPFameStyle.SubFrame
        Me.frBegriff.TabIndex = 0
        Me.frBegriff.TabStop = False
        Me.frBegriff.Text = "Suchbegriff"
        '
        'txtSearch
        '
        Me.txtSearch.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtSearch.Location = New System.Drawing.Point(8, 23)
        Me.txtSearch.Margin = New System.Windows.Forms.Padding(4)
        Me.txtSearch.Name = "txtSearch"
        Me.txtSearch.Size = New System.Drawing.Size(435, 20)
        Me.txtSearch.TabIndex = 0
        Me.txtSearch.TitleFont = New System.Drawing.Font("Arial", 13.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Pixel)
        '
        'frSucheIn
        '
        Me.frSucheIn.Controls.Add(Me.optWo2)
        Me.frSucheIn.Controls.Add(Me.optWo1)
        Me.frSucheIn.Controls.Add(Me.optWo0)
        Me.frSucheIn.Location = New System.Drawing.Point(4, 78)
        Me.frSucheIn.Margin = New System.Windows.Forms.Padding(4)
        Me.frSucheIn.Name = "frSucheIn"
        Me.frSucheIn.Padding = New System.Windows.Forms.Padding(4)
        Me.frSucheIn.Size = New System.Drawing.Size(229, 113)
        Me.frSucheIn.Style = galvolin.ui.XPFameStyle.SubFrame
        Me.frSucheIn.TabIndex = 1
        Me.frSucheIn.TabStop = False
        Me.frSucheIn.Text = "Suchen in"
        '
        'optWo2
        '
        Me.optWo2.AutoSize = True
        Me.optWo2.Location = New System.Drawing.Point(8, 80)
        Me.optWo2.Margin = New System.Windows.Forms.Padding(4)
        Me.optWo2.Name = "optWo2"
        Me.optWo2.Size = New System.Drawing.Size(133, 17)
        Me.optWo2.TabIndex = 2
        Me.optWo2.TabStop = True
        Me.optWo2.Text = "Variablen&beschreibung"
        Me.optWo2.UseVisualStyleBackColor = True
        '
        'optWo1
        '
        Me.optWo1.AutoSize = True
        Me.optWo1.Location = New System.Drawing.Point(8, 52)
        Me.optWo1.Margin = New System.Windows.Forms.Padding(4)
        Me.optWo1.Name = "optWo1"
        Me.optWo1.Size = New System.Drawing.Size(121, 17)
        Me.optWo1.TabIndex = 1
        Me.optWo1.TabStop = True
        Me.optWo1.Text = "&Variablenkurznamen"
        Me.optWo1.UseVisualStyleBackColor = True
        '
        'optWo0
        '
        Me.optWo0.AutoSize = True
        Me.optWo0.Checked = True
        Me.optWo0.Location = New System.Drawing.Point(8, 23)
        Me.optWo0.Margin = New System.Windows.Forms.Padding(4)
        Me.optWo0.Name = "optWo0"
        Me.optWo0.Size = New System.Drawing.Size(123, 17)
        Me.optWo0.TabIndex = 0
        Me.optWo0.TabStop = True
        Me.optWo0.Text = "&ohne Einschränkung"
        Me.optWo0.UseVisualStyleBackColor = True
        '
        'frArt
        '
        Me.frArt.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.frArt.Controls.Add(Me.optArt1)
        Me.frArt.Controls.Add(Me.optArt0)
        Me.frArt.Location = New System.Drawing.Point(241, 78)
        Me.frArt.Margin = New System.Windows.Forms.Padding(4)
        Me.frArt.Name = "frArt"
        Me.frArt.Padding = New System.Windows.Forms.Padding(4)
        Me.frArt.Size = New System.Drawing.Size(211, 113)
        Me.frArt.Style = galvolin.ui.XPFameStyle.SubFrame
        Me.frArt.TabIndex = 2
        Me.frArt.TabStop = False
        Me.frArt.Text = "Suchart"
        '
        'optArt1
        '
        Me.optArt1.AutoSize = True
        Me.optArt1.Location = New System.Drawing.Point(8, 52)
        Me.optArt1.Margin = New System.Windows.Forms.Padding(4)
        Me.optArt1.Name = "optArt1"
        Me.optArt1.Size = New System.Drawing.Size(104, 17)
        Me.optArt1.TabIndex = 1
        Me.optArt1.TabStop = True
        Me.optArt1.Text = "E&xakter Wortlaut"
        Me.optArt1.UseVisualStyleBackColor = True
        '
        'optArt0
        '
        Me.optArt0.AutoSize = True
        Me.optArt0.Checked = True
        Me.optArt0.Location = New System.Drawing.Point(8, 23)
        Me.optArt0.Margin = New System.Windows.Forms.Padding(4)
        Me.optArt0.Name = "optArt0"
        Me.optArt0.Size = New System.Drawing.Size(62, 17)
        Me.optArt0.TabIndex = 0
        Me.optArt0.TabStop = True
        Me.optArt0.Text = "B&eliebig"
        Me.optArt0.UseVisualStyleBackColor = True
        '
        'XpFrame1
        '
        Me.XpFrame1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.XpFrame1.Controls.Add(Me.lvwFound)
        Me.XpFrame1.Location = New System.Drawing.Point(4, 198)
        Me.XpFrame1.Margin = New System.Windows.Forms.Padding(4)
        Me.XpFrame1.Name = "XpFrame1"
        Me.XpFrame1.Padding = New System.Windows.Forms.Padding(4)
        Me.XpFrame1.Size = New System.Drawing.Size(452, 225)
        Me.XpFrame1.Style = galvolin.ui.XPFameStyle.SubFrame
        Me.XpFrame1.TabIndex = 3
        Me.XpFrame1.TabStop = False
        '
        'lvwFound
        '
        Me.lvwFound.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lvwFound.FullRowSelect = True
        Me.lvwFound.Items.AddRange(New System.Windows.Forms.ListViewItem() {ListViewItem1, ListViewItem2})
        Me.lvwFound.Location = New System.Drawing.Point(8, 12)
        Me.lvwFound.Margin = New System.Windows.Forms.Padding(4)
        Me.lvwFound.MultiSelect = False
        Me.lvwFound.Name = "lvwFound"
        Me.lvwFound.Size = New System.Drawing.Size(435, 204)
        Me.lvwFound.TabIndex = 0
        Me.lvwFound.UseCompatibleStateImageBehavior = False
        Me.lvwFound.View = System.Windows.Forms.View.Details
        '
        'ImageList1
        '
        Me.ImageList1.ColorDepth = System.Windows.Forms.ColorDepth.Depth8Bit
        Me.ImageList1.ImageSize = New System.Drawing.Size(16, 16)
        Me.ImageList1.TransparentColor = System.Drawing.Color.Transparent
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.btnCancel.FlatAppearance.BorderColor = System.Drawing.Color.Black
        Me.btnCancel.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel)
        Me.btnCancel.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnCancel.Location = New System.Drawing.Point(9, 428)
        Me.btnCancel.Margin = New System.Windows.Forms.Padding(4)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(93, 25)
        Me.btnCancel.StandardButtonType = galvolin.ui.XPButton.BtnStdType.msogrcoloAbbrechen
        Me.btnCancel.TabIndex = 4
        Me.btnCancel.Text = "Abbruch"
        Me.btnCancel.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnCancel.UseVisualStyleBackColor = True
        Me.btnCancel.Visible = False
        '
        'btnStart
        '
        Me.btnStart.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.btnStart.FlatAppearance.BorderColor = System.Drawing.Color.Black
        Me.btnStart.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel)
        Me.btnStart.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnStart.Location = New System.Drawing.Point(110, 428)
        Me.btnStart.Margin = New System.Windows.Forms.Padding(4)
        Me.btnStart.Name = "btnStart"
        Me.btnStart.Size = New System.Drawing.Size(96, 25)
        Me.btnStart.StandardButtonType = galvolin.ui.XPButton.BtnStdType.msogrcoloStart
        Me.btnStart.TabIndex = 5
        Me.btnStart.Text = "&Start"
        Me.btnStart.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnStart.UseVisualStyleBackColor = True
        '
        'btnPrint
        '
        Me.btnPrint.Anchor = System.Windows.Forms.AnchorStyles.Bottom
        Me.btnPrint.FlatAppearance.BorderColor = System.Drawing.Color.Black
        Me.btnPrint.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel)
        Me.btnPrint.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.btnPrint.Location = New System.Drawing.Point(358, 428)
        Me.btnPrint.Margin = New System.Windows.Forms.Padding(4)
        Me.btnPrint.Name = "btnPrint"
        Me.btnPrint.Size = New System.Drawing.Size(94, 25)
        Me.btnPrint.StandardButtonType = galvolin.ui.XPButton.BtnStdType.msogrcoloDrucken
        Me.btnPrint.TabIndex = 6
        Me.btnPrint.Text = "&Drucken"
        Me.btnPrint.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageBeforeText
        Me.btnPrint.UseVisualStyleBackColor = True
        Me.btnPrint.Visible = False
        '
        'crtlWDMSearch
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.Controls.Add(Me.btnPrint)
        Me.Controls.Add(Me.btnStart)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.XpFrame1)
        Me.Controls.Add(Me.frArt)
        Me.Controls.Add(Me.frSucheIn)
        Me.Controls.Add(Me.frBegriff)
        Me.Margin = New System.Windows.Forms.Padding(4)
        Me.Name = "crtlWDMSearch"
        Me.Size = New System.Drawing.Size(460, 465)
        Me.frBegriff.ResumeLayout(False)
        Me.frBegriff.PerformLayout()
        Me.frSucheIn.ResumeLayout(False)
        Me.frSucheIn.PerformLayout()
        Me.frArt.ResumeLayout(False)
        Me.frArt.PerformLayout()
        Me.XpFrame1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents frBegriff As galvolin.ui.XPFrame
    Friend WithEvents txtSearch As galvolin.ui.XPTextBox
    Friend WithEvents frSucheIn As galvolin.ui.XPFrame
    Friend WithEvents optWo0 As galvolin.ui.XPRadioButton
    Friend WithEvents optWo2 As galvolin.ui.XPRadioButton
    Friend WithEvents optWo1 As galvolin.ui.XPRadioButton
    Friend WithEvents frArt As galvolin.ui.XPFrame
    Friend WithEvents optArt1 As galvolin.ui.XPRadioButton
    Friend WithEvents optArt0 As galvolin.ui.XPRadioButton
    Friend WithEvents XpFrame1 As galvolin.ui.XPFrame
    Friend WithEvents lvwFound As System.Windows.Forms.ListView
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents ImageList1 As System.Windows.Forms.ImageList
    Friend WithEvents btnCancel As galvolin.ui.XPButton
    Friend WithEvents btnStart As galvolin.ui.XPButton
    Friend WithEvents btnPrint As galvolin.ui.XPButton

End Class
End Namespace
