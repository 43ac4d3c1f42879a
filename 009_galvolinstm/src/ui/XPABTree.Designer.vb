Namespace ui
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class XPABTree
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(XPABTree))
        Me.ImageList1 = New System.Windows.Forms.ImageList(Me.components)
        Me.PopupMenu = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.ImageList2 = New System.Windows.Forms.ImageList(Me.components)
        Me.CB_Temp = New galvolin.ui.XPCombo()
        Me.ABTree = New galvolin.stm.ui.ABTreeView()
        Me.SuspendLayout()
        '
        'ImageList1
        '
        Me.ImageList1.ImageStream = CType(resources.GetObject("ImageList1.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageList1.TransparentColor = System.Drawing.Color.Transparent
        Me.ImageList1.Images.SetKeyName(0, "PeopleGreen.bmp")
        Me.ImageList1.Images.SetKeyName(1, "PeopleRed.bmp")
        Me.ImageList1.Images.SetKeyName(2, "DotGreen.bmp")
        Me.ImageList1.Images.SetKeyName(3, "DotRed.bmp")
        Me.ImageList1.Images.SetKeyName(4, "Balance.bmp")
        Me.ImageList1.Images.SetKeyName(5, "Mail.bmp")
        Me.ImageList1.Images.SetKeyName(6, "peoplegray.bmp")
        Me.ImageList1.Images.SetKeyName(7, "graydot16x16.bmp")
        '
        'PopupMenu
        '
        Me.PopupMenu.Name = "PopupMenu"
        Me.PopupMenu.Size = New System.Drawing.Size(61, 4)
        '
        'ImageList2
        '
        Me.ImageList2.ImageStream = CType(resources.GetObject("ImageList2.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageList2.TransparentColor = System.Drawing.Color.Transparent
        Me.ImageList2.Images.SetKeyName(0, "PeopleGreen2.bmp")
        '
        'CB_Temp
        '
        Me.CB_Temp.Location = New System.Drawing.Point(54, 428)
        Me.CB_Temp.Name = "CB_Temp"
        Me.CB_Temp.SelectedIndex = -1
        Me.CB_Temp.Size = New System.Drawing.Size(151, 23)
        Me.CB_Temp.Style = galvolin.ui.XPCombo.enumComboStyle.Liste
        Me.CB_Temp.TabIndex = 3
        Me.CB_Temp.Visible = False
        Me.CB_Temp.Ziffernwahl = True
        Me.CB_Temp.ZInit = True
        '
        'ABTree
        '
        Me.ABTree.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.ABTree.FullRowSelect = True
        Me.ABTree.HideSelection = False
        Me.ABTree.ImageIndex = 0
        Me.ABTree.ImageList = Me.ImageList1
        Me.ABTree.Location = New System.Drawing.Point(3, 12)
        Me.ABTree.Name = "ABTree"
        Me.ABTree.SelectedImageIndex = 0
        Me.ABTree.Size = New System.Drawing.Size(672, 147)
        Me.ABTree.TabIndex = 2
        '
        'XPABTree
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Window
        Me.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Controls.Add(Me.CB_Temp)
        Me.Controls.Add(Me.ABTree)
        Me.Name = "XPABTree"
        Me.Size = New System.Drawing.Size(314, 284)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents ImageList1 As System.Windows.Forms.ImageList
    Friend WithEvents PopupMenu As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents ImageList2 As System.Windows.Forms.ImageList
    Friend WithEvents ABTree As galvolin.stm.ui.ABTreeView
    Friend WithEvents CB_Temp As galvolin.ui.XPCombo

End Class
End Namespace
