Namespace textauswahl.ui
Partial Class frmTextauswahl
    Inherits System.Windows.Forms.Form

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmTextauswahl))
        Me.SplitContainer1 = New System.Windows.Forms.SplitContainer
        Me.SplitContainer2 = New System.Windows.Forms.SplitContainer
        Me.TreeView1 = New System.Windows.Forms.TreeView
        Me.ContextMenu_Treeview = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.UmbenennenToolStripMenuItem2 = New System.Windows.Forms.ToolStripMenuItem
        Me.LöschenToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem
        Me.AusschneidenToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.KopierenToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem
        Me.EinfügenToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.NeuToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripMenuItem2 = New System.Windows.Forms.ToolStripSeparator
        Me.TextbausteinbearbeitenToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.TextbausteinNeuErstellenToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ImageList1 = New System.Windows.Forms.ImageList(Me.components)
        Me.TextControl1 = New TXTextControl.TextControl()
        Me.XPFraEingabe = New galvolin.ui.XPFrame()
        Me.txtFilename = New galvolin.ui.XPTextBox()
        Me.txtBezeichnung = New galvolin.ui.XPTextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.TextBox1 = New System.Windows.Forms.TextBox
        Me.RichTextBox1 = New System.Windows.Forms.RichTextBox
        Me.XpAktenNr = New galvolin.stm.ui.XPAktenNr
        Me.XpListBox1 = New galvolin.ui.XPListBox
        Me.ContextMenuStrip1 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.mnuEntfernen = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuÖffnen = New System.Windows.Forms.ToolStripMenuItem
        Me.mnuDateiInfo = New System.Windows.Forms.ToolStripMenuItem
        Me.Label3 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label1 = New System.Windows.Forms.Label
        Me.LöschenToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.XpToolBar1 = New galvolin.ui.XPToolBar
        Me.ToolStripButton7 = New System.Windows.Forms.ToolStripButton
        Me.ToolStripButton1 = New System.Windows.Forms.ToolStripDropDownButton
        Me.UmbenennenToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.AusschneidenToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem
        Me.KopierenToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.EinfügenToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem
        Me.NeuerBaumeintragToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripMenuItem5 = New System.Windows.Forms.ToolStripSeparator
        Me.TextbausteinBearbeitenToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem
        Me.TextbausteinNeuErstellenToolStripMenuItem1 = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripMenuItem6 = New System.Windows.Forms.ToolStripSeparator
        Me.MaskeImportierenToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripMenuItem7 = New System.Windows.Forms.ToolStripSeparator
        Me.TextbausteinEditorToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripButton2 = New System.Windows.Forms.ToolStripDropDownButton
        Me.GesamteStrukturDruckenToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.StrukturAbMarkierungDruckenToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripButton3 = New System.Windows.Forms.ToolStripDropDownButton
        Me.MitVorschaufensterToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.MitDateinamenToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripButton6 = New System.Windows.Forms.ToolStripDropDownButton
        Me.EBuchStandardToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.EBuchTextformularbuchToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripButton5 = New System.Windows.Forms.ToolStripButton
        Me.ToolStripButton4 = New System.Windows.Forms.ToolStripButton
        Me.ToolStripButton8 = New System.Windows.Forms.ToolStripButton
        Me.XpsAbschluss1 = New galvolin.ui.XPSAbschluss
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.Timer2 = New System.Windows.Forms.Timer(Me.components)
        Me.Timer3 = New System.Windows.Forms.Timer(Me.components)
        Me.tmrNotariatImport = New System.Windows.Forms.Timer(Me.components)
        Me.lblWait = New System.Windows.Forms.Label
        Me.RaHelpProvider1 = New Selvolio.Central.Help.RAHelpProvider
        CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContainer1.Panel1.SuspendLayout()
        Me.SplitContainer1.Panel2.SuspendLayout()
        Me.SplitContainer1.SuspendLayout()
        CType(Me.SplitContainer2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContainer2.Panel1.SuspendLayout()
        Me.SplitContainer2.Panel2.SuspendLayout()
        Me.SplitContainer2.SuspendLayout()
        Me.ContextMenu_Treeview.SuspendLayout()
        Me.XPFraEingabe.SuspendLayout()
        Me.ContextMenuStrip1.SuspendLayout()
        Me.XpToolBar1.SuspendLayout()
        Me.SuspendLayout()
        '
        'SplitContainer1
        '
        Me.SplitContainer1.Anchor = CType(((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right) _
                    ), System.Windows.Forms.AnchorStyles)
        Me.SplitContainer1.Location = New System.Drawing.Point(0, 27)
        Me.SplitContainer1.Name = "SplitContainer1"
        Me.SplitContainer1.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'SplitContainer1.Panel1
        '
        Me.SplitContainer1.Panel1.Controls.Add(Me.SplitContainer2)
        '
        'SplitContainer1.Panel2
        '
        Me.SplitContainer1.Panel2.Controls.Add(Me.XpAktenNr)
        Me.SplitContainer1.Panel2.Controls.Add(Me.XpListBox1)
        Me.SplitContainer1.Panel2.Controls.Add(Me.Label3)
        Me.SplitContainer1.Panel2.Controls.Add(Me.Label2)
        Me.SplitContainer1.Panel2.Controls.Add(Me.Label1)
        Me.SplitContainer1.Size = New System.Drawing.Size(724, 467)
        Me.SplitContainer1.SplitterDistance = 254
        Me.SplitContainer1.TabIndex = 2
        '
        'SplitContainer2
        '
        Me.SplitContainer2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainer2.Location = New System.Drawing.Point(0, 0)
        Me.SplitContainer2.Margin = New System.Windows.Forms.Padding(3, 3, 0, 3)
        Me.SplitContainer2.Name = "SplitContainer2"
        '
        'SplitContainer2.Panel1
        '
        Me.SplitContainer2.Panel1.Controls.Add(Me.TreeView1)
        '
        'SplitContainer2.Panel2
        '
        Me.SplitContainer2.Panel2.Controls.Add(Me.TextControl1)
        Me.SplitContainer2.Panel2.Controls.Add(Me.XPFraEingabe)
        Me.SplitContainer2.Panel2.Controls.Add(Me.TextBox1)
        Me.SplitContainer2.Panel2.Controls.Add(Me.RichTextBox1)
        Me.SplitContainer2.Panel2MinSize = 0
        Me.SplitContainer2.Size = New System.Drawing.Size(724, 254)
        Me.SplitContainer2.SplitterDistance = 406
        Me.SplitContainer2.TabIndex = 0
        '
        'TreeView1
        '
        Me.TreeView1.AllowDrop = True
        Me.TreeView1.Anchor = CType(((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right) _
                    ), System.Windows.Forms.AnchorStyles)
        Me.TreeView1.ContextMenuStrip = Me.ContextMenu_Treeview
        Me.TreeView1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TreeView1.ImageIndex = 0
        Me.TreeView1.ImageList = Me.ImageList1
        Me.TreeView1.LabelEdit = True
        Me.TreeView1.Location = New System.Drawing.Point(3, 0)
        Me.TreeView1.Name = "TreeView1"
        Me.TreeView1.SelectedImageIndex = 0
        Me.TreeView1.ShowNodeToolTips = True
        Me.TreeView1.Size = New System.Drawing.Size(400, 204)
        Me.TreeView1.TabIndex = 0
        '
        'ContextMenu_Treeview
        '
        Me.ContextMenu_Treeview.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.UmbenennenToolStripMenuItem2, Me.LöschenToolStripMenuItem1, Me.AusschneidenToolStripMenuItem, Me.KopierenToolStripMenuItem1, Me.EinfügenToolStripMenuItem, Me.NeuToolStripMenuItem, Me.ToolStripMenuItem2, Me.TextbausteinbearbeitenToolStripMenuItem, Me.TextbausteinNeuErstellenToolStripMenuItem})
        Me.ContextMenu_Treeview.Name = "ContextMenu_Treeview"
        Me.ContextMenu_Treeview.Size = New System.Drawing.Size(223, 186)
        '
        'UmbenennenToolStripMenuItem2
        '
        Me.UmbenennenToolStripMenuItem2.Name = "UmbenennenToolStripMenuItem2"
        Me.UmbenennenToolStripMenuItem2.ShortcutKeyDisplayString = "F2"
        Me.UmbenennenToolStripMenuItem2.ShortcutKeys = System.Windows.Forms.Keys.F2
        Me.UmbenennenToolStripMenuItem2.Size = New System.Drawing.Size(222, 22)
        Me.UmbenennenToolStripMenuItem2.Text = "&Umbenennen"
        '
        'LöschenToolStripMenuItem1
        '
        Me.LöschenToolStripMenuItem1.Name = "LöschenToolStripMenuItem1"
        Me.LöschenToolStripMenuItem1.ShortcutKeys = System.Windows.Forms.Keys.Delete
        Me.LöschenToolStripMenuItem1.Size = New System.Drawing.Size(222, 22)
        Me.LöschenToolStripMenuItem1.Text = "&Löschen"
        '
        'AusschneidenToolStripMenuItem
        '
        Me.AusschneidenToolStripMenuItem.Enabled = False
        Me.AusschneidenToolStripMenuItem.Name = "AusschneidenToolStripMenuItem"
        Me.AusschneidenToolStripMenuItem.ShortcutKeyDisplayString = "Strg+X"
        Me.AusschneidenToolStripMenuItem.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.X), System.Windows.Forms.Keys)
        Me.AusschneidenToolStripMenuItem.Size = New System.Drawing.Size(222, 22)
        Me.AusschneidenToolStripMenuItem.Text = "A&usschneiden"
        '
        'KopierenToolStripMenuItem1
        '
        Me.KopierenToolStripMenuItem1.Name = "KopierenToolStripMenuItem1"
        Me.KopierenToolStripMenuItem1.ShortcutKeyDisplayString = "Strg+C"
        Me.KopierenToolStripMenuItem1.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.C), System.Windows.Forms.Keys)
        Me.KopierenToolStripMenuItem1.Size = New System.Drawing.Size(222, 22)
        Me.KopierenToolStripMenuItem1.Text = "Kopieren"
        '
        'EinfügenToolStripMenuItem
        '
        Me.EinfügenToolStripMenuItem.Enabled = False
        Me.EinfügenToolStripMenuItem.Name = "EinfügenToolStripMenuItem"
        Me.EinfügenToolStripMenuItem.ShortcutKeyDisplayString = "Strg+V"
        Me.EinfügenToolStripMenuItem.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.V), System.Windows.Forms.Keys)
        Me.EinfügenToolStripMenuItem.Size = New System.Drawing.Size(222, 22)
        Me.EinfügenToolStripMenuItem.Text = "&Einfügen"
        '
        'NeuToolStripMenuItem
        '
        Me.NeuToolStripMenuItem.Enabled = False
        Me.NeuToolStripMenuItem.Name = "NeuToolStripMenuItem"
        Me.NeuToolStripMenuItem.ShortcutKeyDisplayString = "Strg+N"
        Me.NeuToolStripMenuItem.ShortcutKeys = CType((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.N), System.Windows.Forms.Keys)
        Me.NeuToolStripMenuItem.Size = New System.Drawing.Size(222, 22)
        Me.NeuToolStripMenuItem.Text = "&Neuer Baumeintrag"
        '
        'ToolStripMenuItem2
        '
        Me.ToolStripMenuItem2.Name = "ToolStripMenuItem2"
        Me.ToolStripMenuItem2.Size = New System.Drawing.Size(219, 6)
        '
        'TextbausteinbearbeitenToolStripMenuItem
        '
        Me.TextbausteinbearbeitenToolStripMenuItem.Enabled = False
        Me.TextbausteinbearbeitenToolStripMenuItem.Name = "TextbausteinbearbeitenToolStripMenuItem"
        Me.TextbausteinbearbeitenToolStripMenuItem.Size = New System.Drawing.Size(222, 22)
        Me.TextbausteinbearbeitenToolStripMenuItem.Text = "Textbaustein &bearbeiten"
        '
        'TextbausteinNeuErstellenToolStripMenuItem
        '
        Me.TextbausteinNeuErstellenToolStripMenuItem.Enabled = False
        Me.TextbausteinNeuErstellenToolStripMenuItem.Name = "TextbausteinNeuErstellenToolStripMenuItem"
        Me.TextbausteinNeuErstellenToolStripMenuItem.Size = New System.Drawing.Size(222, 22)
        Me.TextbausteinNeuErstellenToolStripMenuItem.Text = "Textbaustein neu er&stellen"
        '
        'ImageList1
        '
        Me.ImageList1.ImageStream = CType(resources.GetObject("ImageList1.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageList1.TransparentColor = System.Drawing.Color.Transparent
        Me.ImageList1.Images.SetKeyName(0, IMAGE_CLOSED)
        Me.ImageList1.Images.SetKeyName(1, IMAGE_INFO)
        Me.ImageList1.Images.SetKeyName(2, IMAGE_OPEN)
        Me.ImageList1.Images.SetKeyName(3, IMAGE_LEAF)
        Me.ImageList1.Images.SetKeyName(4, "vani")
        Me.ImageList1.Images.SetKeyName(5, IMAGE_STANDARD)
        '
        'TextControl1
        '
        Me.TextControl1.Anchor = CType(((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right) _
                    ), System.Windows.Forms.AnchorStyles)
        Me.TextControl1.EditMode = CType(3, TXTextControl.EditMode)
        Me.TextControl1.Font = New System.Drawing.Font("Arial", 10.0!)
        Me.TextControl1.Location = New System.Drawing.Point(1, 50)
        Me.TextControl1.Name = "TextControl1"
        Me.TextControl1.Size = New System.Drawing.Size(313, 154)
        Me.TextControl1.TabIndex = 5
        Me.TextControl1.Text = "TextControl1"
        Me.TextControl1.ViewMode = CType(512, TXTextControl.ViewMode)
        '
        'XPFraEingabe
        '
        Me.XPFraEingabe.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.XPFraEingabe.Controls.Add(Me.txtFilename)
        Me.XPFraEingabe.Controls.Add(Me.txtBezeichnung)
        Me.XPFraEingabe.Controls.Add(Me.Label5)
        Me.XPFraEingabe.Controls.Add(Me.Label4)
        Me.XPFraEingabe.Location = New System.Drawing.Point(-1, 50)
        Me.XPFraEingabe.Name = "XPFraEingabe"
        Me.XPFraEingabe.Size = New System.Drawing.Size(315, 91)
        Me.XPFraEingabe.Style = galvolin.ui.XPFameStyle.Abgerundet
        Me.XPFraEingabe.TabIndex = 4
        Me.XPFraEingabe.TabStop = False
        Me.XPFraEingabe.Text = "Neuer Eintrag hinter"
        Me.XPFraEingabe.Visible = False
        '
        'txtFilename
        '
        Me.txtFilename.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtFilename.Location = New System.Drawing.Point(94, 55)
        Me.txtFilename.Name = "txtFilename"
        Me.txtFilename.Size = New System.Drawing.Size(215, 20)
        Me.txtFilename.TabIndex = 3
        '
        'txtBezeichnung
        '
        Me.txtBezeichnung.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtBezeichnung.Location = New System.Drawing.Point(94, 29)
        Me.txtBezeichnung.Name = "txtBezeichnung"
        Me.txtBezeichnung.Size = New System.Drawing.Size(215, 20)
        Me.txtBezeichnung.TabIndex = 2
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(14, 58)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(61, 13)
        Me.Label5.TabIndex = 1
        Me.Label5.Text = "Dateiname:"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(14, 32)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(57, 13)
        Me.Label4.TabIndex = 0
        Me.Label4.Text = "Te&xtname:"
        '
        'TextBox1
        '
        Me.TextBox1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TextBox1.Location = New System.Drawing.Point(1, 4)
        Me.TextBox1.Multiline = True
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.ReadOnly = True
        Me.TextBox1.Size = New System.Drawing.Size(310, 40)
        Me.TextBox1.TabIndex = 2
        Me.TextBox1.TabStop = False
        '
        'RichTextBox1
        '
        Me.RichTextBox1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.RichTextBox1.Location = New System.Drawing.Point(-1, 50)
        Me.RichTextBox1.Name = "RichTextBox1"
        Me.RichTextBox1.ReadOnly = True
        Me.RichTextBox1.Size = New System.Drawing.Size(315, 154)
        Me.RichTextBox1.TabIndex = 3
        Me.RichTextBox1.TabStop = False
        Me.RichTextBox1.Text = ""
        Me.RichTextBox1.Visible = False
        '
        'XpAktenNr
        '
        Me.XpAktenNr.AktenNrVorschlag = galvolin.stm.ui.AktenNrVorschlagEnum.KeinVorschlag
        Me.XpAktenNr.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.XpAktenNr.Location = New System.Drawing.Point(50, 133)
        Me.XpAktenNr.MinimumSize = New System.Drawing.Size(81, 20)
        Me.XpAktenNr.Name = "XpAktenNr"
        Me.XpAktenNr.Padding = New System.Windows.Forms.Padding(0, 0, 2, 0)
        Me.XpAktenNr.Size = New System.Drawing.Size(119, 21)
        Me.XpAktenNr.TabIndex = 8
        '
        'XpListBox1
        '
        Me.XpListBox1.Anchor = CType(((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right) _
                    ), System.Windows.Forms.AnchorStyles)
        Me.XpListBox1.b_VB_Compatibilitaet = False
        Me.XpListBox1.ContextMenuStrip = Me.ContextMenuStrip1
        Me.XpListBox1.DrawMode = System.Windows.Forms.DrawMode.Normal
        Me.XpListBox1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.XpListBox1.FormattingEnabled = True
        Me.XpListBox1.ItemHeight = 15
        Me.XpListBox1.Location = New System.Drawing.Point(3, 25)
        Me.XpListBox1.Name = "XpListBox1"
        Me.XpListBox1.Size = New System.Drawing.Size(718, 19)
        Me.XpListBox1.TabIndex = 1
        '
        'ContextMenuStrip1
        '
        Me.ContextMenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuEntfernen, Me.mnuÖffnen, Me.mnuDateiInfo})
        Me.ContextMenuStrip1.Name = "ContextMenuStrip1"
        Me.ContextMenuStrip1.Size = New System.Drawing.Size(128, 70)
        '
        'mnuEntfernen
        '
        Me.mnuEntfernen.Enabled = False
        Me.mnuEntfernen.Name = "mnuEntfernen"
        Me.mnuEntfernen.Size = New System.Drawing.Size(127, 22)
        Me.mnuEntfernen.Text = "Entfernen"
        '
        'mnuÖffnen
        '
        Me.mnuÖffnen.Enabled = False
        Me.mnuÖffnen.Name = "mnuÖffnen"
        Me.mnuÖffnen.Size = New System.Drawing.Size(127, 22)
        Me.mnuÖffnen.Text = "Öffnen"
        '
        'mnuDateiInfo
        '
        Me.mnuDateiInfo.Enabled = False
        Me.mnuDateiInfo.Name = "mnuDateiInfo"
        Me.mnuDateiInfo.Size = New System.Drawing.Size(127, 22)
        Me.mnuDateiInfo.Text = "Datei-Info"
        '
        'Label3
        '
        Me.Label3.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(175, 136)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(73, 13)
        Me.Label3.TabIndex = 6
        Me.Label3.Text = "Aktenkurzweil"
        '
        'Label2
        '
        Me.Label2.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(4, 136)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(32, 13)
        Me.Label2.TabIndex = 5
        Me.Label2.Text = "Akte:"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(4, 3)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(83, 13)
        Me.Label1.TabIndex = 7
        Me.Label1.Text = "gewählte Texte:"
        '
        'LöschenToolStripMenuItem
        '
        Me.LöschenToolStripMenuItem.Name = "LöschenToolStripMenuItem"
        Me.LöschenToolStripMenuItem.Size = New System.Drawing.Size(218, 22)
        Me.LöschenToolStripMenuItem.Text = "Löschen"
        '
        'XpToolBar1
        '
        Me.XpToolBar1.BackColor = System.Drawing.Color.White
        Me.XpToolBar1.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.XpToolBar1.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel)
        Me.XpToolBar1.ForeColor = System.Drawing.Color.Black
        Me.XpToolBar1.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.XpToolBar1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripButton7, Me.ToolStripButton1, Me.ToolStripButton2, Me.ToolStripButton3, Me.ToolStripButton6, Me.ToolStripButton5, Me.ToolStripButton4, Me.ToolStripButton8})
        Me.XpToolBar1.Location = New System.Drawing.Point(0, 0)
        Me.XpToolBar1.MinimumSize = New System.Drawing.Size(0, 26)
        Me.XpToolBar1.Name = "XpToolBar1"
        Me.XpToolBar1.Padding = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.RaHelpProvider1.SetShowHelp(Me.XpToolBar1, False)
        Me.XpToolBar1.Size = New System.Drawing.Size(724, 26)
        Me.XpToolBar1.TabIndex = 1
        Me.XpToolBar1.Text = "XpToolBar1"
        '
        'ToolStripButton7
        '
        Me.ToolStripButton7.Image = My.Resources.Resources.adobe1
        Me.ToolStripButton7.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripButton7.Name = "ToolStripButton7"
        Me.ToolStripButton7.Size = New System.Drawing.Size(123, 23)
        Me.ToolStripButton7.Text = "Textformularbuch"
        '
        'ToolStripButton1
        '
        Me.ToolStripButton1.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.UmbenennenToolStripMenuItem, Me.LöschenToolStripMenuItem, Me.AusschneidenToolStripMenuItem1, Me.KopierenToolStripMenuItem, Me.EinfügenToolStripMenuItem1, Me.NeuerBaumeintragToolStripMenuItem, Me.ToolStripMenuItem5, Me.TextbausteinBearbeitenToolStripMenuItem1, Me.TextbausteinNeuErstellenToolStripMenuItem1, Me.ToolStripMenuItem6, Me.MaskeImportierenToolStripMenuItem, Me.ToolStripMenuItem7, Me.TextbausteinEditorToolStripMenuItem})
        Me.ToolStripButton1.Image = My.Resources.Resources.Notariat_bearbeiten16_16_1
        Me.ToolStripButton1.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripButton1.Name = "ToolStripButton1"
        Me.ToolStripButton1.Size = New System.Drawing.Size(96, 23)
        Me.ToolStripButton1.Text = "&Bearbeiten"
        '
        'UmbenennenToolStripMenuItem
        '
        Me.UmbenennenToolStripMenuItem.Name = "UmbenennenToolStripMenuItem"
        Me.UmbenennenToolStripMenuItem.Size = New System.Drawing.Size(218, 22)
        Me.UmbenennenToolStripMenuItem.Text = "&Umbenennen"
        '
        'AusschneidenToolStripMenuItem1
        '
        Me.AusschneidenToolStripMenuItem1.Name = "AusschneidenToolStripMenuItem1"
        Me.AusschneidenToolStripMenuItem1.Size = New System.Drawing.Size(218, 22)
        Me.AusschneidenToolStripMenuItem1.Text = "Ausschneiden"
        '
        'KopierenToolStripMenuItem
        '
        Me.KopierenToolStripMenuItem.Name = "KopierenToolStripMenuItem"
        Me.KopierenToolStripMenuItem.Size = New System.Drawing.Size(218, 22)
        Me.KopierenToolStripMenuItem.Text = "Kopieren"
        '
        'EinfügenToolStripMenuItem1
        '
        Me.EinfügenToolStripMenuItem1.Enabled = False
        Me.EinfügenToolStripMenuItem1.Name = "EinfügenToolStripMenuItem1"
        Me.EinfügenToolStripMenuItem1.Size = New System.Drawing.Size(218, 22)
        Me.EinfügenToolStripMenuItem1.Text = "Einfügen"
        '
        'NeuerBaumeintragToolStripMenuItem
        '
        Me.NeuerBaumeintragToolStripMenuItem.Name = "NeuerBaumeintragToolStripMenuItem"
        Me.NeuerBaumeintragToolStripMenuItem.Size = New System.Drawing.Size(218, 22)
        Me.NeuerBaumeintragToolStripMenuItem.Text = "Neuer Baumeintrag"
        '
        'ToolStripMenuItem5
        '
        Me.ToolStripMenuItem5.Name = "ToolStripMenuItem5"
        Me.ToolStripMenuItem5.Size = New System.Drawing.Size(215, 6)
        '
        'TextbausteinBearbeitenToolStripMenuItem1
        '
        Me.TextbausteinBearbeitenToolStripMenuItem1.Enabled = False
        Me.TextbausteinBearbeitenToolStripMenuItem1.Name = "TextbausteinBearbeitenToolStripMenuItem1"
        Me.TextbausteinBearbeitenToolStripMenuItem1.Size = New System.Drawing.Size(218, 22)
        Me.TextbausteinBearbeitenToolStripMenuItem1.Text = "Textbaustein bearbeiten"
        '
        'TextbausteinNeuErstellenToolStripMenuItem1
        '
        Me.TextbausteinNeuErstellenToolStripMenuItem1.Name = "TextbausteinNeuErstellenToolStripMenuItem1"
        Me.TextbausteinNeuErstellenToolStripMenuItem1.Size = New System.Drawing.Size(218, 22)
        Me.TextbausteinNeuErstellenToolStripMenuItem1.Text = "Textbaustein neu erstellen"
        '
        'ToolStripMenuItem6
        '
        Me.ToolStripMenuItem6.Name = "ToolStripMenuItem6"
        Me.ToolStripMenuItem6.Size = New System.Drawing.Size(215, 6)
        '
        'MaskeImportierenToolStripMenuItem
        '
        Me.MaskeImportierenToolStripMenuItem.Name = "MaskeImportierenToolStripMenuItem"
        Me.MaskeImportierenToolStripMenuItem.Size = New System.Drawing.Size(218, 22)
        Me.MaskeImportierenToolStripMenuItem.Text = "Maske importieren"
        '
        'ToolStripMenuItem7
        '
        Me.ToolStripMenuItem7.Name = "ToolStripMenuItem7"
        Me.ToolStripMenuItem7.Size = New System.Drawing.Size(215, 6)
        '
        'TextbausteinEditorToolStripMenuItem
        '
        Me.TextbausteinEditorToolStripMenuItem.Name = "TextbausteinEditorToolStripMenuItem"
        Me.TextbausteinEditorToolStripMenuItem.Size = New System.Drawing.Size(218, 22)
        Me.TextbausteinEditorToolStripMenuItem.Text = "Textbaustein-Editor"
        '
        'ToolStripButton2
        '
        Me.ToolStripButton2.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.GesamteStrukturDruckenToolStripMenuItem, Me.StrukturAbMarkierungDruckenToolStripMenuItem})
        Me.ToolStripButton2.Image = My.Resources.Resources.ZV_Foko_drucken_exportieren
        Me.ToolStripButton2.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripButton2.Name = "ToolStripButton2"
        Me.ToolStripButton2.Size = New System.Drawing.Size(82, 23)
        Me.ToolStripButton2.Text = "Drucken"
        '
        'GesamteStrukturDruckenToolStripMenuItem
        '
        Me.GesamteStrukturDruckenToolStripMenuItem.Name = "GesamteStrukturDruckenToolStripMenuItem"
        Me.GesamteStrukturDruckenToolStripMenuItem.Size = New System.Drawing.Size(246, 22)
        Me.GesamteStrukturDruckenToolStripMenuItem.Text = "&gesamte Struktur drucken"
        '
        'StrukturAbMarkierungDruckenToolStripMenuItem
        '
        Me.StrukturAbMarkierungDruckenToolStripMenuItem.Name = "StrukturAbMarkierungDruckenToolStripMenuItem"
        Me.StrukturAbMarkierungDruckenToolStripMenuItem.Size = New System.Drawing.Size(246, 22)
        Me.StrukturAbMarkierungDruckenToolStripMenuItem.Text = "&Struktur ab Markierung drucken"
        '
        'ToolStripButton3
        '
        Me.ToolStripButton3.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.ToolStripButton3.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.MitVorschaufensterToolStripMenuItem, Me.MitDateinamenToolStripMenuItem})
        Me.ToolStripButton3.Image = CType(resources.GetObject("ToolStripButton3.Image"), System.Drawing.Image)
        Me.ToolStripButton3.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripButton3.Name = "ToolStripButton3"
        Me.ToolStripButton3.Size = New System.Drawing.Size(59, 23)
        Me.ToolStripButton3.Text = "&Ansicht"
        '
        'MitVorschaufensterToolStripMenuItem
        '
        Me.MitVorschaufensterToolStripMenuItem.Checked = True
        Me.MitVorschaufensterToolStripMenuItem.CheckState = System.Windows.Forms.CheckState.Checked
        Me.MitVorschaufensterToolStripMenuItem.Name = "MitVorschaufensterToolStripMenuItem"
        Me.MitVorschaufensterToolStripMenuItem.Size = New System.Drawing.Size(182, 22)
        Me.MitVorschaufensterToolStripMenuItem.Text = "mit &Vorschaufenster"
        '
        'MitDateinamenToolStripMenuItem
        '
        Me.MitDateinamenToolStripMenuItem.Name = "MitDateinamenToolStripMenuItem"
        Me.MitDateinamenToolStripMenuItem.Size = New System.Drawing.Size(182, 22)
        Me.MitDateinamenToolStripMenuItem.Text = "mit &Dateinamen"
        '
        'ToolStripButton6
        '
        Me.ToolStripButton6.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButton6.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.EBuchStandardToolStripMenuItem, Me.EBuchTextformularbuchToolStripMenuItem})
        Me.ToolStripButton6.Image = My.Resources.Resources.Word2007_E_Book_klein
        Me.ToolStripButton6.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripButton6.Name = "ToolStripButton6"
        Me.ToolStripButton6.Size = New System.Drawing.Size(29, 23)
        Me.ToolStripButton6.Text = "ToolStripButton6"
        Me.ToolStripButton6.ToolTipText = "E-Bücher Texte"
        '
        'EBuchStandardToolStripMenuItem
        '
        Me.EBuchStandardToolStripMenuItem.Name = "EBuchStandardToolStripMenuItem"
        Me.EBuchStandardToolStripMenuItem.Size = New System.Drawing.Size(213, 22)
        Me.EBuchStandardToolStripMenuItem.Text = "E-Buch Standardtexte"
        '
        'EBuchTextformularbuchToolStripMenuItem
        '
        Me.EBuchTextformularbuchToolStripMenuItem.Name = "EBuchTextformularbuchToolStripMenuItem"
        Me.EBuchTextformularbuchToolStripMenuItem.Size = New System.Drawing.Size(213, 22)
        Me.EBuchTextformularbuchToolStripMenuItem.Text = "E-Buch Textformularbuch"
        '
        'ToolStripButton5
        '
        Me.ToolStripButton5.BackColor = System.Drawing.SystemColors.Control
        Me.ToolStripButton5.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.ToolStripButton5.Image = CType(resources.GetObject("ToolStripButton5.Image"), System.Drawing.Image)
        Me.ToolStripButton5.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripButton5.Name = "ToolStripButton5"
        Me.ToolStripButton5.Size = New System.Drawing.Size(103, 23)
        Me.ToolStripButton5.Text = "Baustein-Update"
        '
        'ToolStripButton4
        '
        Me.ToolStripButton4.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ToolStripButton4.Image = My.Resources.Resources.SUCHEN
        Me.ToolStripButton4.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripButton4.Name = "ToolStripButton4"
        Me.ToolStripButton4.Size = New System.Drawing.Size(23, 23)
        Me.ToolStripButton4.Text = "&Suchen"
        '
        'ToolStripButton8
        '
        Me.ToolStripButton8.BackColor = System.Drawing.SystemColors.Control
        Me.ToolStripButton8.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.ToolStripButton8.Image = CType(resources.GetObject("ToolStripButton8.Image"), System.Drawing.Image)
        Me.ToolStripButton8.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ToolStripButton8.Name = "ToolStripButton8"
        Me.ToolStripButton8.Size = New System.Drawing.Size(87, 19)
        Me.ToolStripButton8.Text = STANDARDTEXTE_BEZ
        '
        'XpsAbschluss1
        '
        Me.XpsAbschluss1.BackColor = System.Drawing.Color.White
        Me.XpsAbschluss1.CausesValidation = False
        Me.XpsAbschluss1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.XpsAbschluss1.Location = New System.Drawing.Point(0, 497)
        Me.XpsAbschluss1.Name = "XpsAbschluss1"
        Me.XpsAbschluss1.Size = New System.Drawing.Size(724, 35)
        Me.XpsAbschluss1.StatusTextVisible = True
        Me.XpsAbschluss1.StatusVisible = True
        Me.XpsAbschluss1.TabIndex = 8
        Me.XpsAbschluss1.TabStop = False
        Me.XpsAbschluss1.Text = "XpsAbschluss1"
        '
        'Timer2
        '
        Me.Timer2.Interval = 500
        '
        'Timer3
        '
        Me.Timer3.Interval = 5000
        '
        'lblWait
        '
        Me.lblWait.Anchor = CType(((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right) _
                    ), System.Windows.Forms.AnchorStyles)
        Me.lblWait.BackColor = System.Drawing.Color.White
        Me.lblWait.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lblWait.Font = New System.Drawing.Font("Segoe UI", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblWait.Location = New System.Drawing.Point(178, 127)
        Me.lblWait.Name = "lblWait"
        Me.lblWait.Size = New System.Drawing.Size(414, 194)
        Me.lblWait.TabIndex = 9
        Me.lblWait.Text = "Die Textbaustein-Übersicht wird erstellt. Einen Moment bitte..."
        Me.lblWait.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.lblWait.Visible = False
        '
        'frmTextauswahl
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.ClientSize = New System.Drawing.Size(724, 532)
        Me.Controls.Add(Me.lblWait)
        Me.Controls.Add(Me.SplitContainer1)
        Me.Controls.Add(Me.XpToolBar1)
        Me.Controls.Add(Me.XpsAbschluss1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MinimumSize = New System.Drawing.Size(662, 571)
        Me.Name = "frmTextauswahl"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = Me.mksTitel
        Me.SplitContainer1.Panel1.ResumeLayout(False)
        Me.SplitContainer1.Panel2.ResumeLayout(False)
        Me.SplitContainer1.Panel2.PerformLayout()
        CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainer1.ResumeLayout(False)
        Me.SplitContainer2.Panel1.ResumeLayout(False)
        Me.SplitContainer2.Panel2.ResumeLayout(False)
        Me.SplitContainer2.Panel2.PerformLayout()
        CType(Me.SplitContainer2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainer2.ResumeLayout(False)
        Me.ContextMenu_Treeview.ResumeLayout(False)
        Me.XPFraEingabe.ResumeLayout(False)
        Me.XPFraEingabe.PerformLayout()
        Me.ContextMenuStrip1.ResumeLayout(False)
        Me.XpToolBar1.ResumeLayout(False)
        Me.XpToolBar1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
End Namespace
