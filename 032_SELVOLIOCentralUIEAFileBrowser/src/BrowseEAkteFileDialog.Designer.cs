namespace SELVOLIO.Central.UI.EAFileBrowser
{
    partial class BrowseEAkteFileDialog
    {
        /// <summary>
        ///  Erforderliche Designervariable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        /// <summary>
        ///  Verwendete Ressourcen bereinigen.
        /// </summary>
        /// <param name="disposing">True, wenn verwaltete Ressourcen gelöscht werden sollen; andernfalls False.</param>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (this.components != null))
            {
                this.components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Vom Windows Form-Designer generierter Code

        /// <summary>
        ///  Erforderliche Methode für die Designerunterstützung.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            Infragistics.Win.Appearance appearance1 = new Infragistics.Win.Appearance();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(BrowseEAkteFileDialog));
            Infragistics.Win.Appearance appearance2 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance3 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance5 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance6 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance7 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance8 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance4 = new Infragistics.Win.Appearance();
            Infragistics.Win.Appearance appearance9 = new Infragistics.Win.Appearance();
            this.ultraGroupBox2 = new Infragistics.Win.Misc.UltraGroupBox();
            this.lblReferenceAdditionalInfo = new Infragistics.Win.Misc.UltraLabel();
            this.splitContainer1 = new System.Windows.Forms.SplitContainer();
            this.ultraGrid1 = new Infragistics.Win.UltraWinGrid.UltraGrid();
            this.ultraGroupBox1 = new Infragistics.Win.Misc.UltraGroupBox();
            this.previewControl1 = new SELVOLIO.SA.Controls.PreviewControl();
            this.ultraLabel3 = new Infragistics.Win.Misc.UltraLabel();
            this.lblReferenceShortDescription = new Infragistics.Win.Misc.UltraLabel();
            this.xpAktenNr = new galvolin.stm.ui.XPAktenNr();
            this.ultraLabel1 = new Infragistics.Win.Misc.UltraLabel();
            this.ultraLabel2 = new Infragistics.Win.Misc.UltraLabel();
            this.cmdCancel = new Infragistics.Win.Misc.UltraButton();
            this.cmdOK = new Infragistics.Win.Misc.UltraButton();
            this.xpsAbschluss1 = new galvolin.ui.XPSAbschluss();
            this.lblVersion = new Infragistics.Win.Misc.UltraLabel();
            this.BrowseEAkteFileDialog_Fill_Panel = new Infragistics.Win.Misc.UltraPanel();
            this.xpToolBar1 = new galvolin.ui.XPToolBar();
            this.toolStripButton1 = new System.Windows.Forms.ToolStripButton();
            this.toolStripDropDownButton1 = new System.Windows.Forms.ToolStripDropDownButton();
            this.ToolStripMenuItem_Comment = new System.Windows.Forms.ToolStripMenuItem();
            this.ToolStripMenuItem_OriginalFileName = new System.Windows.Forms.ToolStripMenuItem();
            this.ToolStripMenuItem_Date = new System.Windows.Forms.ToolStripMenuItem();
            this.ToolStripMenuItem_Rubric = new System.Windows.Forms.ToolStripMenuItem();
            this.ToolStripMenuItem_KeyWord = new System.Windows.Forms.ToolStripMenuItem();
            this.toolStripSeparator1 = new System.Windows.Forms.ToolStripSeparator();
            this.ToolStripMenuItem_SortDescending = new System.Windows.Forms.ToolStripMenuItem();
            this.ToolStripMenuItem_SortAscending = new System.Windows.Forms.ToolStripMenuItem();
            this.ultraFormManager1 = new Infragistics.Win.UltraWinForm.UltraFormManager(this.components);
            this._BrowseEAkteFileDialog_UltraFormManager_Dock_Area_Left = new Infragistics.Win.UltraWinForm.UltraFormDockArea();
            this._BrowseEAkteFileDialog_UltraFormManager_Dock_Area_Right = new Infragistics.Win.UltraWinForm.UltraFormDockArea();
            this._BrowseEAkteFileDialog_UltraFormManager_Dock_Area_Top = new Infragistics.Win.UltraWinForm.UltraFormDockArea();
            this._BrowseEAkteFileDialog_UltraFormManager_Dock_Area_Bottom = new Infragistics.Win.UltraWinForm.UltraFormDockArea();
            this.timer1 = new System.Windows.Forms.Timer(this.components);
            this.lblProgress = new Infragistics.Win.Misc.UltraLabel();
            ((System.ComponentModel.ISupportInitialize)(this.ultraGroupBox2)).BeginInit();
            this.ultraGroupBox2.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.splitContainer1)).BeginInit();
            this.splitContainer1.Panel1.SuspendLayout();
            this.splitContainer1.Panel2.SuspendLayout();
            this.splitContainer1.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.ultraGrid1)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.ultraGroupBox1)).BeginInit();
            this.ultraGroupBox1.SuspendLayout();
            this.xpsAbschluss1.SuspendLayout();
            this.BrowseEAkteFileDialog_Fill_Panel.ClientArea.SuspendLayout();
            this.BrowseEAkteFileDialog_Fill_Panel.SuspendLayout();
            this.xpToolBar1.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.ultraFormManager1)).BeginInit();
            this.SuspendLayout();
            // 
            // ultraGroupBox2
            // 
            this.ultraGroupBox2.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.ultraGroupBox2.Controls.Add(this.lblReferenceAdditionalInfo);
            this.ultraGroupBox2.Controls.Add(this.splitContainer1);
            this.ultraGroupBox2.Controls.Add(this.ultraLabel3);
            this.ultraGroupBox2.Controls.Add(this.lblReferenceShortDescription);
            this.ultraGroupBox2.Controls.Add(this.xpAktenNr);
            this.ultraGroupBox2.Controls.Add(this.ultraLabel1);
            this.ultraGroupBox2.Controls.Add(this.ultraLabel2);
            this.ultraGroupBox2.Location = new System.Drawing.Point(12, 43);
            this.ultraGroupBox2.Name = "ultraGroupBox2";
            this.ultraGroupBox2.Size = new System.Drawing.Size(1067, 420);
            this.ultraGroupBox2.TabIndex = 1;
            // 
            // lblReferenceAdditionalInfo
            // 
            this.lblReferenceAdditionalInfo.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            appearance1.BackColor = System.Drawing.Color.Transparent;
            this.lblReferenceAdditionalInfo.Appearance = appearance1;
            this.lblReferenceAdditionalInfo.Location = new System.Drawing.Point(130, 47);
            this.lblReferenceAdditionalInfo.Name = "lblReferenceAdditionalInfo";
            this.lblReferenceAdditionalInfo.Size = new System.Drawing.Size(931, 22);
            this.lblReferenceAdditionalInfo.TabIndex = 4;
            // 
            // splitContainer1
            // 
            this.splitContainer1.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.splitContainer1.Location = new System.Drawing.Point(6, 95);
            this.splitContainer1.Name = "splitContainer1";
            // 
            // splitContainer1.Panel1
            // 
            this.splitContainer1.Panel1.Controls.Add(this.ultraGrid1);
            // 
            // splitContainer1.Panel2
            // 
            this.splitContainer1.Panel2.Controls.Add(this.ultraGroupBox1);
            this.splitContainer1.Size = new System.Drawing.Size(1055, 319);
            this.splitContainer1.SplitterDistance = 351;
            this.splitContainer1.TabIndex = 29;
            // 
            // ultraGrid1
            // 
            this.ultraGrid1.DisplayLayout.MaxColScrollRegions = 1;
            this.ultraGrid1.DisplayLayout.MaxRowScrollRegions = 1;
            this.ultraGrid1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.ultraGrid1.Location = new System.Drawing.Point(0, 0);
            this.ultraGrid1.Name = "ultraGrid1";
            this.ultraGrid1.Size = new System.Drawing.Size(351, 319);
            this.ultraGrid1.TabIndex = 0;
            this.ultraGrid1.Text = "ultraGrid1";
            // 
            // ultraGroupBox1
            // 
            this.ultraGroupBox1.Controls.Add(this.previewControl1);
            this.ultraGroupBox1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.ultraGroupBox1.Location = new System.Drawing.Point(0, 0);
            this.ultraGroupBox1.Name = "ultraGroupBox1";
            this.ultraGroupBox1.Size = new System.Drawing.Size(700, 319);
            this.ultraGroupBox1.TabIndex = 0;
            // 
            // previewControl1
            // 
            this.previewControl1.BackColor = System.Drawing.Color.Gray;
            this.previewControl1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.previewControl1.Font = new System.Drawing.Font("Segoe UI", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.previewControl1.Location = new System.Drawing.Point(3, 3);
            this.previewControl1.Margin = new System.Windows.Forms.Padding(3, 4, 3, 4);
            this.previewControl1.Name = "previewControl1";
            this.previewControl1.Settings = ((SELVOLIO.SA.Controls.PreviewControl.PreviewControlSettings)(resources.GetObject("previewControl1.Settings")));
            this.previewControl1.Size = new System.Drawing.Size(694, 313);
            this.previewControl1.TabIndex = 0;
            this.previewControl1.TabStop = false;
            this.previewControl1.RequestPassword += new System.EventHandler<SELVOLIO.SA.Controls.RequestPasswordEventArgs>(this.previewControl1_RequestPassword);
            // 
            // ultraLabel3
            // 
            appearance2.BackColor = System.Drawing.Color.Transparent;
            this.ultraLabel3.Appearance = appearance2;
            this.ultraLabel3.Font = new System.Drawing.Font("Segoe UI", 10F, System.Drawing.FontStyle.Bold);
            this.ultraLabel3.Location = new System.Drawing.Point(6, 47);
            this.ultraLabel3.Name = "ultraLabel3";
            this.ultraLabel3.Size = new System.Drawing.Size(220, 22);
            this.ultraLabel3.TabIndex = 3;
            this.ultraLabel3.Text = "Aktenbemerkung:";
            // 
            // lblReferenceShortDescription
            // 
            this.lblReferenceShortDescription.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            appearance3.BackColor = System.Drawing.Color.Transparent;
            appearance3.TextTrimming = Infragistics.Win.TextTrimming.Word;
            this.lblReferenceShortDescription.Appearance = appearance3;
            this.lblReferenceShortDescription.Location = new System.Drawing.Point(251, 19);
            this.lblReferenceShortDescription.Name = "lblReferenceShortDescription";
            this.lblReferenceShortDescription.Size = new System.Drawing.Size(810, 22);
            this.lblReferenceShortDescription.TabIndex = 2;
            this.lblReferenceShortDescription.WrapText = false;
            // 
            // xpAktenNr
            // 
            this.xpAktenNr.Font = new System.Drawing.Font("Tahoma", 8.25F);
            this.xpAktenNr.LabelWidth = 100;
            this.xpAktenNr.lLeseart = ((galvolin.stm.clsAktenroutinen.raEnumlleseart)((((galvolin.stm.clsAktenroutinen.raEnumlleseart.TDV | galvolin.stm.clsAktenroutinen.raEnumlleseart.ELO) 
            | galvolin.stm.clsAktenroutinen.raEnumlleseart.AMR) 
            | galvolin.stm.clsAktenroutinen.raEnumlleseart.AF)));
            this.xpAktenNr.Location = new System.Drawing.Point(130, 19);
            this.xpAktenNr.MinimumSize = new System.Drawing.Size(78, 21);
            this.xpAktenNr.Name = "xpAktenNr";
            this.xpAktenNr.Padding = new System.Windows.Forms.Padding(0, 0, 2, 0);
            this.xpAktenNr.Size = new System.Drawing.Size(118, 24);
            this.xpAktenNr.TabIndex = 1;
            // 
            // ultraLabel1
            // 
            appearance5.BackColor = System.Drawing.Color.Transparent;
            this.ultraLabel1.Appearance = appearance5;
            this.ultraLabel1.Font = new System.Drawing.Font("Segoe UI", 10F, System.Drawing.FontStyle.Bold);
            this.ultraLabel1.Location = new System.Drawing.Point(6, 19);
            this.ultraLabel1.Name = "ultraLabel1";
            this.ultraLabel1.Size = new System.Drawing.Size(118, 22);
            this.ultraLabel1.TabIndex = 0;
            this.ultraLabel1.Text = "Akte:";
            // 
            // ultraLabel2
            // 
            appearance6.BackColor = System.Drawing.Color.Transparent;
            this.ultraLabel2.Appearance = appearance6;
            this.ultraLabel2.Font = new System.Drawing.Font("Segoe UI", 10F, System.Drawing.FontStyle.Bold);
            this.ultraLabel2.Location = new System.Drawing.Point(6, 75);
            this.ultraLabel2.Name = "ultraLabel2";
            this.ultraLabel2.Size = new System.Drawing.Size(235, 16);
            this.ultraLabel2.TabIndex = 5;
            this.ultraLabel2.Text = "Dateien zur Akte:";
            // 
            // cmdCancel
            // 
            this.cmdCancel.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.cmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.cmdCancel.Location = new System.Drawing.Point(989, 469);
            this.cmdCancel.Name = "cmdCancel";
            this.cmdCancel.Size = new System.Drawing.Size(90, 26);
            this.cmdCancel.TabIndex = 4;
            this.cmdCancel.Text = "Abbrechen";
            // 
            // cmdOK
            // 
            this.cmdOK.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.cmdOK.DialogResult = System.Windows.Forms.DialogResult.OK;
            this.cmdOK.Location = new System.Drawing.Point(893, 469);
            this.cmdOK.Name = "cmdOK";
            this.cmdOK.Size = new System.Drawing.Size(90, 26);
            this.cmdOK.TabIndex = 3;
            this.cmdOK.Text = "OK";
            this.cmdOK.Click += new System.EventHandler(this.cmdOK_Click);
            // 
            // xpsAbschluss1
            // 
            this.xpsAbschluss1.BackColor = System.Drawing.Color.White;
            this.xpsAbschluss1.CausesValidation = false;
            this.xpsAbschluss1.Controls.Add(this.lblProgress);
            this.xpsAbschluss1.Controls.Add(this.lblVersion);
            this.xpsAbschluss1.Dock = System.Windows.Forms.DockStyle.Bottom;
            this.xpsAbschluss1.Location = new System.Drawing.Point(0, 472);
            this.xpsAbschluss1.Name = "xpsAbschluss1";
            this.xpsAbschluss1.Size = new System.Drawing.Size(1091, 35);
            this.xpsAbschluss1.TabIndex = 2;
            this.xpsAbschluss1.TabStop = false;
            this.xpsAbschluss1.Text = "xpsAbschluss1";
            // 
            // lblVersion
            // 
            this.lblVersion.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            appearance7.ForeColor = System.Drawing.Color.FromArgb(((int)(((byte)(224)))), ((int)(((byte)(224)))), ((int)(((byte)(224)))));
            appearance7.TextVAlignAsString = "Middle";
            this.lblVersion.Appearance = appearance7;
            this.lblVersion.Location = new System.Drawing.Point(6, 12);
            this.lblVersion.Name = "lblVersion";
            this.lblVersion.Size = new System.Drawing.Size(221, 17);
            this.lblVersion.TabIndex = 0;
            this.lblVersion.Text = "Version ";
            this.lblVersion.UseAppStyling = false;
            this.lblVersion.Visible = false;
            // 
            // BrowseEAkteFileDialog_Fill_Panel
            // 
            appearance8.BackColor = System.Drawing.Color.White;
            this.BrowseEAkteFileDialog_Fill_Panel.Appearance = appearance8;
            // 
            // BrowseEAkteFileDialog_Fill_Panel.ClientArea
            // 
            this.BrowseEAkteFileDialog_Fill_Panel.ClientArea.Controls.Add(this.xpToolBar1);
            this.BrowseEAkteFileDialog_Fill_Panel.ClientArea.Controls.Add(this.cmdCancel);
            this.BrowseEAkteFileDialog_Fill_Panel.ClientArea.Controls.Add(this.cmdOK);
            this.BrowseEAkteFileDialog_Fill_Panel.ClientArea.Controls.Add(this.ultraGroupBox2);
            this.BrowseEAkteFileDialog_Fill_Panel.ClientArea.Controls.Add(this.xpsAbschluss1);
            this.BrowseEAkteFileDialog_Fill_Panel.Cursor = System.Windows.Forms.Cursors.Default;
            this.BrowseEAkteFileDialog_Fill_Panel.Dock = System.Windows.Forms.DockStyle.Fill;
            this.BrowseEAkteFileDialog_Fill_Panel.Location = new System.Drawing.Point(1, 31);
            this.BrowseEAkteFileDialog_Fill_Panel.Name = "BrowseEAkteFileDialog_Fill_Panel";
            this.BrowseEAkteFileDialog_Fill_Panel.Size = new System.Drawing.Size(1091, 507);
            this.BrowseEAkteFileDialog_Fill_Panel.TabIndex = 0;
            // 
            // xpToolBar1
            // 
            this.xpToolBar1.AutoSize = false;
            this.xpToolBar1.BackColor = System.Drawing.Color.White;
            this.xpToolBar1.Font = new System.Drawing.Font("Microsoft Sans Serif", 12F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel);
            this.xpToolBar1.ForeColor = System.Drawing.Color.Black;
            this.xpToolBar1.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden;
            this.xpToolBar1.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.toolStripButton1,
            this.toolStripDropDownButton1});
            this.xpToolBar1.Location = new System.Drawing.Point(0, 0);
            this.xpToolBar1.MinimumSize = new System.Drawing.Size(0, 26);
            this.xpToolBar1.Name = "xpToolBar1";
            this.xpToolBar1.Padding = new System.Windows.Forms.Padding(0);
            this.xpToolBar1.Size = new System.Drawing.Size(1091, 40);
            this.xpToolBar1.TabIndex = 0;
            this.xpToolBar1.Text = "Vorschau ein- / ausblenden";
            // 
            // toolStripButton1
            // 
            this.toolStripButton1.CheckOnClick = true;
            this.toolStripButton1.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.toolStripButton1.Image = global::SELVOLIO.Central.UI.EAFileBrowser.Properties.Resources.o_document_text_view_32x32;
            this.toolStripButton1.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None;
            this.toolStripButton1.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.toolStripButton1.Name = "toolStripButton1";
            this.toolStripButton1.Size = new System.Drawing.Size(36, 37);
            this.toolStripButton1.Text = "Vorschau ein- / ausblenden";
            this.toolStripButton1.ToolTipText = "Vorschau ein- / ausblenden";
            this.toolStripButton1.Click += new System.EventHandler(this.toolStripButton1_Click);
            // 
            // toolStripDropDownButton1
            // 
            this.toolStripDropDownButton1.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.toolStripDropDownButton1.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.ToolStripMenuItem_Comment,
            this.ToolStripMenuItem_OriginalFileName,
            this.ToolStripMenuItem_Date,
            this.ToolStripMenuItem_Rubric,
            this.ToolStripMenuItem_KeyWord,
            this.toolStripSeparator1,
            this.ToolStripMenuItem_SortDescending,
            this.ToolStripMenuItem_SortAscending});
            this.toolStripDropDownButton1.Image = global::SELVOLIO.Central.UI.EAFileBrowser.Properties.Resources.o_sort_up_down2_32x32;
            this.toolStripDropDownButton1.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None;
            this.toolStripDropDownButton1.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.toolStripDropDownButton1.Name = "toolStripDropDownButton1";
            this.toolStripDropDownButton1.Size = new System.Drawing.Size(45, 37);
            this.toolStripDropDownButton1.Text = "Sortierung";
            this.toolStripDropDownButton1.ToolTipText = "Sortierung";
            // 
            // ToolStripMenuItem_Comment
            // 
            this.ToolStripMenuItem_Comment.Name = "ToolStripMenuItem_Comment";
            this.ToolStripMenuItem_Comment.Size = new System.Drawing.Size(138, 22);
            this.ToolStripMenuItem_Comment.Tag = "";
            this.ToolStripMenuItem_Comment.Text = "Bemerkung";
            this.ToolStripMenuItem_Comment.Click += new System.EventHandler(this.ToolStripMenuItem_Comment_Click);
            // 
            // ToolStripMenuItem_OriginalFileName
            // 
            this.ToolStripMenuItem_OriginalFileName.Name = "ToolStripMenuItem_OriginalFileName";
            this.ToolStripMenuItem_OriginalFileName.Size = new System.Drawing.Size(138, 22);
            this.ToolStripMenuItem_OriginalFileName.Tag = "";
            this.ToolStripMenuItem_OriginalFileName.Text = "Dateiname";
            this.ToolStripMenuItem_OriginalFileName.Click += new System.EventHandler(this.ToolStripMenuItem_OriginalFileName_Click);
            // 
            // ToolStripMenuItem_Date
            // 
            this.ToolStripMenuItem_Date.Name = "ToolStripMenuItem_Date";
            this.ToolStripMenuItem_Date.Size = new System.Drawing.Size(138, 22);
            this.ToolStripMenuItem_Date.Tag = "";
            this.ToolStripMenuItem_Date.Text = "Datum";
            this.ToolStripMenuItem_Date.Click += new System.EventHandler(this.ToolStripMenuItem_Date_Click);
            // 
            // ToolStripMenuItem_Rubric
            // 
            this.ToolStripMenuItem_Rubric.Name = "ToolStripMenuItem_Rubric";
            this.ToolStripMenuItem_Rubric.Size = new System.Drawing.Size(138, 22);
            this.ToolStripMenuItem_Rubric.Text = "Rubrik";
            this.ToolStripMenuItem_Rubric.Click += new System.EventHandler(this.ToolStripMenuItem_Rubric_Click);
            // 
            // ToolStripMenuItem_KeyWord
            // 
            this.ToolStripMenuItem_KeyWord.Name = "ToolStripMenuItem_KeyWord";
            this.ToolStripMenuItem_KeyWord.Size = new System.Drawing.Size(138, 22);
            this.ToolStripMenuItem_KeyWord.Text = "Schlagwort";
            this.ToolStripMenuItem_KeyWord.Click += new System.EventHandler(this.ToolStripMenuItem_KeyWord_Click);
            // 
            // toolStripSeparator1
            // 
            this.toolStripSeparator1.Name = "toolStripSeparator1";
            this.toolStripSeparator1.Size = new System.Drawing.Size(135, 6);
            // 
            // ToolStripMenuItem_SortDescending
            // 
            this.ToolStripMenuItem_SortDescending.Name = "ToolStripMenuItem_SortDescending";
            this.ToolStripMenuItem_SortDescending.Size = new System.Drawing.Size(138, 22);
            this.ToolStripMenuItem_SortDescending.Text = "Absteigend";
            this.ToolStripMenuItem_SortDescending.Click += new System.EventHandler(this.ToolStripMenuItem_SortDescending_Click);
            // 
            // ToolStripMenuItem_SortAscending
            // 
            this.ToolStripMenuItem_SortAscending.Name = "ToolStripMenuItem_SortAscending";
            this.ToolStripMenuItem_SortAscending.Size = new System.Drawing.Size(138, 22);
            this.ToolStripMenuItem_SortAscending.Text = "Aufsteigend";
            this.ToolStripMenuItem_SortAscending.Click += new System.EventHandler(this.ToolStripMenuItem_SortAscending_Click);
            // 
            // ultraFormManager1
            // 
            this.ultraFormManager1.Form = this;
            appearance9.FontData.BoldAsString = "True";
            appearance9.FontData.SizeInPoints = 11F;
            this.ultraFormManager1.FormStyleSettings.CaptionAreaAppearance = appearance9;
            this.ultraFormManager1.FormStyleSettings.Style = Infragistics.Win.UltraWinForm.UltraFormStyle.Office2007Communicator;
            this.ultraFormManager1.UseAppStyling = false;
            // 
            // _BrowseEAkteFileDialog_UltraFormManager_Dock_Area_Left
            // 
            this._BrowseEAkteFileDialog_UltraFormManager_Dock_Area_Left.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping;
            this._BrowseEAkteFileDialog_UltraFormManager_Dock_Area_Left.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(255)))), ((int)(((byte)(255)))), ((int)(((byte)(255)))));
            this._BrowseEAkteFileDialog_UltraFormManager_Dock_Area_Left.DockedPosition = Infragistics.Win.UltraWinForm.DockedPosition.Left;
            this._BrowseEAkteFileDialog_UltraFormManager_Dock_Area_Left.ForeColor = System.Drawing.SystemColors.ControlText;
            this._BrowseEAkteFileDialog_UltraFormManager_Dock_Area_Left.FormManager = this.ultraFormManager1;
            this._BrowseEAkteFileDialog_UltraFormManager_Dock_Area_Left.InitialResizeAreaExtent = 1;
            this._BrowseEAkteFileDialog_UltraFormManager_Dock_Area_Left.Location = new System.Drawing.Point(0, 31);
            this._BrowseEAkteFileDialog_UltraFormManager_Dock_Area_Left.Name = "_BrowseEAkteFileDialog_UltraFormManager_Dock_Area_Left";
            this._BrowseEAkteFileDialog_UltraFormManager_Dock_Area_Left.Size = new System.Drawing.Size(1, 507);
            this._BrowseEAkteFileDialog_UltraFormManager_Dock_Area_Left.UseAppStyling = false;
            // 
            // _BrowseEAkteFileDialog_UltraFormManager_Dock_Area_Right
            // 
            this._BrowseEAkteFileDialog_UltraFormManager_Dock_Area_Right.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping;
            this._BrowseEAkteFileDialog_UltraFormManager_Dock_Area_Right.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(255)))), ((int)(((byte)(255)))), ((int)(((byte)(255)))));
            this._BrowseEAkteFileDialog_UltraFormManager_Dock_Area_Right.DockedPosition = Infragistics.Win.UltraWinForm.DockedPosition.Right;
            this._BrowseEAkteFileDialog_UltraFormManager_Dock_Area_Right.ForeColor = System.Drawing.SystemColors.ControlText;
            this._BrowseEAkteFileDialog_UltraFormManager_Dock_Area_Right.FormManager = this.ultraFormManager1;
            this._BrowseEAkteFileDialog_UltraFormManager_Dock_Area_Right.InitialResizeAreaExtent = 1;
            this._BrowseEAkteFileDialog_UltraFormManager_Dock_Area_Right.Location = new System.Drawing.Point(1092, 31);
            this._BrowseEAkteFileDialog_UltraFormManager_Dock_Area_Right.Name = "_BrowseEAkteFileDialog_UltraFormManager_Dock_Area_Right";
            this._BrowseEAkteFileDialog_UltraFormManager_Dock_Area_Right.Size = new System.Drawing.Size(1, 507);
            this._BrowseEAkteFileDialog_UltraFormManager_Dock_Area_Right.UseAppStyling = false;
            // 
            // _BrowseEAkteFileDialog_UltraFormManager_Dock_Area_Top
            // 
            this._BrowseEAkteFileDialog_UltraFormManager_Dock_Area_Top.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping;
            this._BrowseEAkteFileDialog_UltraFormManager_Dock_Area_Top.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(255)))), ((int)(((byte)(255)))), ((int)(((byte)(255)))));
            this._BrowseEAkteFileDialog_UltraFormManager_Dock_Area_Top.DockedPosition = Infragistics.Win.UltraWinForm.DockedPosition.Top;
            this._BrowseEAkteFileDialog_UltraFormManager_Dock_Area_Top.ForeColor = System.Drawing.SystemColors.ControlText;
            this._BrowseEAkteFileDialog_UltraFormManager_Dock_Area_Top.FormManager = this.ultraFormManager1;
            this._BrowseEAkteFileDialog_UltraFormManager_Dock_Area_Top.Location = new System.Drawing.Point(0, 0);
            this._BrowseEAkteFileDialog_UltraFormManager_Dock_Area_Top.Name = "_BrowseEAkteFileDialog_UltraFormManager_Dock_Area_Top";
            this._BrowseEAkteFileDialog_UltraFormManager_Dock_Area_Top.Size = new System.Drawing.Size(1093, 31);
            this._BrowseEAkteFileDialog_UltraFormManager_Dock_Area_Top.UseAppStyling = false;
            // 
            // _BrowseEAkteFileDialog_UltraFormManager_Dock_Area_Bottom
            // 
            this._BrowseEAkteFileDialog_UltraFormManager_Dock_Area_Bottom.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping;
            this._BrowseEAkteFileDialog_UltraFormManager_Dock_Area_Bottom.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(255)))), ((int)(((byte)(255)))), ((int)(((byte)(255)))));
            this._BrowseEAkteFileDialog_UltraFormManager_Dock_Area_Bottom.DockedPosition = Infragistics.Win.UltraWinForm.DockedPosition.Bottom;
            this._BrowseEAkteFileDialog_UltraFormManager_Dock_Area_Bottom.ForeColor = System.Drawing.SystemColors.ControlText;
            this._BrowseEAkteFileDialog_UltraFormManager_Dock_Area_Bottom.FormManager = this.ultraFormManager1;
            this._BrowseEAkteFileDialog_UltraFormManager_Dock_Area_Bottom.InitialResizeAreaExtent = 1;
            this._BrowseEAkteFileDialog_UltraFormManager_Dock_Area_Bottom.Location = new System.Drawing.Point(0, 538);
            this._BrowseEAkteFileDialog_UltraFormManager_Dock_Area_Bottom.Name = "_BrowseEAkteFileDialog_UltraFormManager_Dock_Area_Bottom";
            this._BrowseEAkteFileDialog_UltraFormManager_Dock_Area_Bottom.Size = new System.Drawing.Size(1093, 1);
            this._BrowseEAkteFileDialog_UltraFormManager_Dock_Area_Bottom.UseAppStyling = false;
            // 
            // lblProgress
            // 
            this.lblProgress.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            appearance4.ForeColor = System.Drawing.Color.DarkGray;
            appearance4.TextVAlignAsString = "Middle";
            this.lblProgress.Appearance = appearance4;
            this.lblProgress.Location = new System.Drawing.Point(12, 9);
            this.lblProgress.Name = "lblProgress";
            this.lblProgress.Size = new System.Drawing.Size(865, 17);
            this.lblProgress.TabIndex = 10004;
            this.lblProgress.Text = "E-Akte erstellt Vorschau...";
            this.lblProgress.UseAppStyling = false;
            this.lblProgress.Visible = false;
            // 
            // BrowseEAkteFileDialog
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
            this.CancelButton = this.cmdCancel;
            this.ClientSize = new System.Drawing.Size(1093, 539);
            this.Controls.Add(this.BrowseEAkteFileDialog_Fill_Panel);
            this.Controls.Add(this._BrowseEAkteFileDialog_UltraFormManager_Dock_Area_Left);
            this.Controls.Add(this._BrowseEAkteFileDialog_UltraFormManager_Dock_Area_Right);
            this.Controls.Add(this._BrowseEAkteFileDialog_UltraFormManager_Dock_Area_Top);
            this.Controls.Add(this._BrowseEAkteFileDialog_UltraFormManager_Dock_Area_Bottom);
            this.Font = new System.Drawing.Font("Segoe UI", 10F);
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.KeyPreview = true;
            this.Name = "BrowseEAkteFileDialog";
            this.StartPosition = System.Windows.Forms.FormStartPosition.Manual;
            this.Text = "Anlage aus E-Akte wählen";
            this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.BrowseEAkteFileDialog_FormClosing);
            this.Load += new System.EventHandler(this.BrowseEAkteFileDialog_Load);
            this.Shown += new System.EventHandler(this.BrowseEAkteFileDialog_Shown);
            this.KeyDown += new System.Windows.Forms.KeyEventHandler(this.BrowseEAkteFileDialog_KeyDown);
            ((System.ComponentModel.ISupportInitialize)(this.ultraGroupBox2)).EndInit();
            this.ultraGroupBox2.ResumeLayout(false);
            this.splitContainer1.Panel1.ResumeLayout(false);
            this.splitContainer1.Panel2.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.splitContainer1)).EndInit();
            this.splitContainer1.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.ultraGrid1)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.ultraGroupBox1)).EndInit();
            this.ultraGroupBox1.ResumeLayout(false);
            this.xpsAbschluss1.ResumeLayout(false);
            this.xpsAbschluss1.PerformLayout();
            this.BrowseEAkteFileDialog_Fill_Panel.ClientArea.ResumeLayout(false);
            this.BrowseEAkteFileDialog_Fill_Panel.ResumeLayout(false);
            this.xpToolBar1.ResumeLayout(false);
            this.xpToolBar1.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.ultraFormManager1)).EndInit();
            this.ResumeLayout(false);

        }

        #endregion

        private Infragistics.Win.Misc.UltraGroupBox ultraGroupBox2;
        private Infragistics.Win.Misc.UltraLabel ultraLabel1;
        private Infragistics.Win.Misc.UltraLabel ultraLabel2;
        private Infragistics.Win.Misc.UltraButton cmdCancel;
        private Infragistics.Win.Misc.UltraButton cmdOK;
        private galvolin.stm.ui.XPAktenNr xpAktenNr;
        private Infragistics.Win.Misc.UltraLabel lblReferenceAdditionalInfo;
        private Infragistics.Win.Misc.UltraLabel lblReferenceShortDescription;
        private Infragistics.Win.UltraWinGrid.UltraGrid ultraGrid1;
        private Infragistics.Win.Misc.UltraLabel ultraLabel3;
        private galvolin.ui.XPSAbschluss xpsAbschluss1;
        private Infragistics.Win.Misc.UltraPanel BrowseEAkteFileDialog_Fill_Panel;
        private Infragistics.Win.UltraWinForm.UltraFormManager ultraFormManager1;
        private Infragistics.Win.UltraWinForm.UltraFormDockArea _BrowseEAkteFileDialog_UltraFormManager_Dock_Area_Left;
        private Infragistics.Win.UltraWinForm.UltraFormDockArea _BrowseEAkteFileDialog_UltraFormManager_Dock_Area_Right;
        private Infragistics.Win.UltraWinForm.UltraFormDockArea _BrowseEAkteFileDialog_UltraFormManager_Dock_Area_Top;
        private Infragistics.Win.UltraWinForm.UltraFormDockArea _BrowseEAkteFileDialog_UltraFormManager_Dock_Area_Bottom;
        private System.Windows.Forms.SplitContainer splitContainer1;
        private Infragistics.Win.Misc.UltraGroupBox ultraGroupBox1;
        private System.Windows.Forms.Timer timer1;
        private galvolin.ui.XPToolBar xpToolBar1;
        private System.Windows.Forms.ToolStripButton toolStripButton1;
        private Infragistics.Win.Misc.UltraLabel lblVersion;
        private System.Windows.Forms.ToolStripDropDownButton toolStripDropDownButton1;
        private System.Windows.Forms.ToolStripMenuItem ToolStripMenuItem_Date;
        private System.Windows.Forms.ToolStripMenuItem ToolStripMenuItem_Comment;
        private System.Windows.Forms.ToolStripMenuItem ToolStripMenuItem_OriginalFileName;
        private System.Windows.Forms.ToolStripSeparator toolStripSeparator1;
        private System.Windows.Forms.ToolStripMenuItem ToolStripMenuItem_SortAscending;
        private System.Windows.Forms.ToolStripMenuItem ToolStripMenuItem_SortDescending;
        private SELVOLIO.SA.Controls.PreviewControl previewControl1;
        private System.Windows.Forms.ToolStripMenuItem ToolStripMenuItem_Rubric;
        private System.Windows.Forms.ToolStripMenuItem ToolStripMenuItem_KeyWord;
        private Infragistics.Win.Misc.UltraLabel lblProgress;
    }
}
