Namespace frmPagePool
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmPagePool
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmPagePool))
        Dim TreeNode2 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Page")
        Dim TreeNode3 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Knoten0", 2, 2, New System.Windows.Forms.TreeNode() {TreeNode2})
        Dim TreeNode4 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Knoten1")
        Dim TreeNode1 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Knoten", 2, 2, New System.Windows.Forms.TreeNode() {TreeNode3, TreeNode4})
        Me.PageOverview = New System.Windows.Forms.TreeView()
        Me.imageList1 = New System.Windows.Forms.ImageList(Me.components)
        Me.RubberBand1 = New talrevik.business.windowsdatamanager.RubberBand()
        Me.RMSplitter = New System.Windows.Forms.Splitter()
        Me._pnlPos1 = New System.Windows.Forms.Panel()
        Me._pnlPos2 = New System.Windows.Forms.Panel()
        Me.RMLinksaußen = New System.Windows.Forms.Panel()
        Me.TVPContextMenu = New System.Windows.Forms.ContextMenu()
        Me.MenuItemZoom_in = New System.Windows.Forms.MenuItem()
        Me.MenuItemZoom_out = New System.Windows.Forms.MenuItem()
        Me.MenuItemCLoudImporteA = New System.Windows.Forms.MenuItem()
        Me.MenuItemCLoudImporteB = New System.Windows.Forms.MenuItem()
        Me.RMLinksaußen.SuspendLayout()
        Me.SuspendLayout()
        '
        'PageOverview
        '
        Me.PageOverview.BackColor = System.Drawing.SystemColors.Control
        Me.PageOverview.Dock = System.Windows.Forms.DockStyle.Left
        Me.PageOverview.HideSelection = False
        Me.PageOverview.ImageIndex = 2
        Me.PageOverview.ImageList = Me.imageList1
        Me.PageOverview.Location = New System.Drawing.Point(0, 0)
        Me.PageOverview.Name = "PageOverview"
        TreeNode1.ImageIndex = 2
        TreeNode1.Name = "Knoten0"
        TreeNode2.Name = "Knoten2"
        TreeNode2.Text = "Page"
        TreeNode3.ImageIndex = 2
        TreeNode3.Name = "Knoten0"
        TreeNode3.SelectedImageIndex = 2
        TreeNode3.Text = "Knoten0"
        TreeNode4.Name = "Knoten1"
        TreeNode4.Text = "Knoten1"
        TreeNode1.SelectedImageIndex = 2
        TreeNode1.Text = "Knoten"
        Me.PageOverview.Nodes.AddRange(New System.Windows.Forms.TreeNode() {TreeNode1})
        Me.PageOverview.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.PageOverview.SelectedImageIndex = 0
        Me.PageOverview.Size = New System.Drawing.Size(160, 744)
        Me.PageOverview.TabIndex = 0
        Me.PageOverview.Visible = False
        '
        'imageList1
        '
        Me.imageList1.ImageStream = CType(resources.GetObject("imageList1.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.imageList1.TransparentColor = System.Drawing.Color.Transparent
        Me.imageList1.Images.SetKeyName(0, "")
        Me.imageList1.Images.SetKeyName(1, "")
        Me.imageList1.Images.SetKeyName(2, "")
        '
        'RubberBand1
        '
        Me.RubberBand1._enScrollContainer = Nothing
        Me.RubberBand1.BackColor = System.Drawing.Color.Transparent
        Me.RubberBand1.Location = New System.Drawing.Point(-32, 80)
        Me.RubberBand1.Margin = New System.Windows.Forms.Padding(0)
        Me.RubberBand1.Name = "RubberBand1"
        Me.RubberBand1.Size = New System.Drawing.Size(90, 90)
        Me.RubberBand1.TabIndex = 0
        '
        'RMSplitter
        '
        Me.RMSplitter.Dock = System.Windows.Forms.DockStyle.Right
        Me.RMSplitter.Location = New System.Drawing.Point(214, 0)
        Me.RMSplitter.Name = "RMSplitter"
        Me.RMSplitter.Size = New System.Drawing.Size(3, 744)
        Me.RMSplitter.TabIndex = 2
        Me.RMSplitter.TabStop = False
        '
        '_pnlPos1
        '
        Me._pnlPos1.AutoScroll = True
        Me._pnlPos1.BackColor = System.Drawing.SystemColors.Control
        Me._pnlPos1.ContextMenu = Me.TVPContextMenu
        Me._pnlPos1.Dock = System.Windows.Forms.DockStyle.Fill
        Me._pnlPos1.Location = New System.Drawing.Point(0, 0)
        Me._pnlPos1.Name = "_pnlPos1"
        Me._pnlPos1.Size = New System.Drawing.Size(214, 744)
        Me._pnlPos1.TabIndex = 5
        Me._pnlPos1.Visible = False
        '
        '_pnlPos2
        '
        Me._pnlPos2.AutoScroll = True
        Me._pnlPos2.BackColor = System.Drawing.SystemColors.Control
        Me._pnlPos2.ContextMenu = Me.TVPContextMenu
        Me._pnlPos2.Dock = System.Windows.Forms.DockStyle.Fill
        Me._pnlPos2.Location = New System.Drawing.Point(0, 0)
        Me._pnlPos2.Name = "_pnlPos2"
        Me._pnlPos2.Size = New System.Drawing.Size(214, 744)
        Me._pnlPos2.TabIndex = 6
        Me._pnlPos2.Visible = False
        '
        'RMLinksaußen
        '
        Me.RMLinksaußen.Controls.Add(Me._pnlPos1)
        Me.RMLinksaußen.Controls.Add(Me.RMSplitter)
        Me.RMLinksaußen.Dock = System.Windows.Forms.DockStyle.Left
        Me.RMLinksaußen.Location = New System.Drawing.Point(0, 0)
        Me.RMLinksaußen.Name = "RMLinksaußen"
        Me.RMLinksaußen.Size = New System.Drawing.Size(217, 744)
        Me.RMLinksaußen.TabIndex = 3
        '
        'TVPContextMenu
        '
        Me.TVPContextMenu.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuItemZoom_in, Me.MenuItemZoom_out, Me.MenuItemCLoudImporteA, Me.MenuItemCLoudImporteB})
        '
        'MenuItemZoom_in
        '
        Me.MenuItemZoom_in.Index = 0
        Me.MenuItemZoom_in.Shortcut = CType(System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.Oemplus, System.Windows.Forms.Shortcut)
        Me.MenuItemZoom_in.Text = "Seite vergrößern"
        '
        'MenuItemZoom_out
        '
        Me.MenuItemZoom_out.Index = 1
        Me.MenuItemZoom_out.Shortcut = CType(System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.OemMinus, System.Windows.Forms.Shortcut)
        Me.MenuItemZoom_out.Text = "Seite verkleinern"
        '
        'MenuItemCLoudImporteA
        '
        Me.MenuItemCLoudImporteA.Index = 2
        Me.MenuItemCLoudImporteA.Text = "Abschrift/Kopie des Dokuments von der Kanzleicloud importieren."
        '
        'MenuItemCLoudImporteB
        '
        Me.MenuItemCLoudImporteB.Index = 3
        Me.MenuItemCLoudImporteB.Text = "Dokument einer Fachverfahrensakte importieren."
        '
        'frmPagePool
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.ClientSize = New System.Drawing.Size(217, 744)
        Me.Controls.Add(Me.RubberBand1)
        Me.Controls.Add(Me.RMLinksaußen)
        Me.Controls.Add(Me.PageOverview)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmPagePool"
        Me.RMLinksaußen.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Private WithEvents PageOverview As System.Windows.Forms.TreeView
    Friend WithEvents RubberBand1 As talrevik.business.windowsdatamanager.RubberBand
    Friend WithEvents RMSplitter As System.Windows.Forms.Splitter
    Friend WithEvents _pnlPos1 As System.Windows.Forms.Panel
    Friend WithEvents _pnlPos2 As System.Windows.Forms.Panel
    Friend WithEvents RMLinksaußen As System.Windows.Forms.Panel
    Friend WithEvents TVPContextMenu As System.Windows.Forms.ContextMenu
    Private WithEvents imageList1 As System.Windows.Forms.ImageList
    Friend WithEvents MenuItemZoom_in As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItemZoom_out As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItemCLoudImporteA As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItemCLoudImporteB As System.Windows.Forms.MenuItem
End Class
End Namespace
