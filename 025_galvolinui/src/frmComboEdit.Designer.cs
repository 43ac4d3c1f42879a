namespace galvolin.ui {
    partial class frmComboEdit
    {
        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        /// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Windows Form Designer generated code

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(frmComboEdit));
            this.openFileDialog1 = new System.Windows.Forms.OpenFileDialog();
            this.xpFrame1 = new galvolin.ui.XPFrame();
            this.Grid = new galvolin.ui.XPGrid();
            this.Test = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.xpsAbschluss1 = new galvolin.ui.XPSAbschluss();
            this.xpToolBar1 = new galvolin.ui.XPToolBar();
            this.btnNeu = new galvolin.ui.XPToolBarDropDownButton();
            this.mnuAktuellePosition = new System.Windows.Forms.ToolStripMenuItem();
            this.mnuAnhaengen = new System.Windows.Forms.ToolStripMenuItem();
            this.btnVerschieben = new galvolin.ui.XPToolBarButton();
            this.btnLoeschen = new galvolin.ui.XPToolBarDropDownButton();
            this.toolStripSeparator1 = new System.Windows.Forms.ToolStripSeparator();
            this.xpToolBarDropDownButton3 = new galvolin.ui.XPToolBarDropDownButton();
            this.mnuAutomatischAufklappen = new System.Windows.Forms.ToolStripMenuItem();
            this.mnuZiffernwahl = new System.Windows.Forms.ToolStripMenuItem();
            this.toolStripSeparator2 = new System.Windows.Forms.ToolStripSeparator();
            this.toolStripLabel1 = new System.Windows.Forms.ToolStripLabel();
            this.xpToolBarContolHost1 = new galvolin.ui.XPToolBarContolHost();
            this.cmbVorschlag = new galvolin.ui.XPComboSimple();
            this.helpProvider1 = new System.Windows.Forms.HelpProvider();
            this.xpFrame1.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.Grid)).BeginInit();
            this.xpToolBar1.SuspendLayout();
            this.SuspendLayout();
            // 
            // openFileDialog1
            // 
            this.openFileDialog1.FileName = "openFileDialog1";
            // 
            // xpFrame1
            // 
            this.xpFrame1.Controls.Add(this.Grid);
            this.xpFrame1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.xpFrame1.Location = new System.Drawing.Point(0, 28);
            this.xpFrame1.Name = "xpFrame1";
            this.xpFrame1.Size = new System.Drawing.Size(747, 264);
            this.xpFrame1.Style = galvolin.ui.XPFameStyle.Abgerundet;
            this.xpFrame1.TabIndex = 2;
            this.xpFrame1.TabStop = false;
            this.xpFrame1.Text = "xpFrame1";
            // 
            // Grid
            // 
            this.Grid.AllowUserToAddRows = false;
            this.Grid.AllowUserToDeleteRows = false;
            this.Grid.AllowUserToResizeRows = false;
            this.Grid.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)
                        | System.Windows.Forms.AnchorStyles.Left)
                        | System.Windows.Forms.AnchorStyles.Right)));
            this.Grid.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            this.Grid.Columns.AddRange(new System.Windows.Forms.DataGridViewColumn[] {
            this.Test});
            this.Grid.DrawCellBorders = true;
            this.Grid.DrawCellDividerH = true;
            this.Grid.DrawCellDividerV = true;
            this.Grid.EditMode = System.Windows.Forms.DataGridViewEditMode.EditOnEnter;
            this.Grid.FormatString = "";
            this.Grid.Location = new System.Drawing.Point(6, 19);
            this.Grid.MultiSelect = false;
            this.Grid.Name = "Grid";
            this.Grid.PrintFitToPageWidth = true;
            this.Grid.PrintIgnoreStyles = false;
            this.Grid.PrintShowPreview = false;
            this.Grid.RowHeadersVisible = false;
            this.Grid.RowTemplate.Height = 18;
            this.Grid.RTFNoColor = false;
            this.Grid.RtfWidth = 0;
            this.Grid.Size = new System.Drawing.Size(735, 239);
            this.Grid.TabIndex = 3;
            this.Grid.KeyDownEx += new System.Windows.Forms.KeyEventHandler(this.Grid_KeyDownEx);
            this.Grid.CellClick += new System.Windows.Forms.DataGridViewCellEventHandler(this.Grid_CellClick);
            this.Grid.CellMouseDown += new System.Windows.Forms.DataGridViewCellMouseEventHandler(this.Grid_CellMouseDown);
            this.Grid.CellMouseEnter += new System.Windows.Forms.DataGridViewCellEventHandler(this.Grid_CellMouseEnter);
            this.Grid.CellMouseUp += new System.Windows.Forms.DataGridViewCellMouseEventHandler(this.Grid_CellMouseUp);
            this.Grid.Resize += new System.EventHandler(this.Grid_Resize);
            // 
            // Test
            // 
            this.Test.HeaderText = "Test";
            this.Test.Name = "Test";
            this.Test.Width = 53;
            // 
            // xpsAbschluss1
            // 
            this.xpsAbschluss1.BackColor = System.Drawing.SystemColors.ButtonFace;
            this.xpsAbschluss1.CausesValidation = false;
            this.xpsAbschluss1.CheckBoxDruckenChecked = false;
            this.xpsAbschluss1.CheckBoxDruckenVisible = false;
            this.xpsAbschluss1.CheckBoxEAkteChecked = false;
            this.xpsAbschluss1.CheckBoxEAkteVisible = false;
            this.xpsAbschluss1.Dock = System.Windows.Forms.DockStyle.Bottom;
            this.xpsAbschluss1.Location = new System.Drawing.Point(0, 292);
            this.xpsAbschluss1.Name = "xpsAbschluss1";
            this.xpsAbschluss1.ProgBarValuePostText = null;
            this.xpsAbschluss1.ProgBarValuePreText = null;
            this.xpsAbschluss1.Size = new System.Drawing.Size(747, 35);
            this.xpsAbschluss1.TabIndex = 1;
            this.xpsAbschluss1.TabStop = false;
            this.xpsAbschluss1.Text = "xpsAbschluss1";
            this.xpsAbschluss1.ButtonAbbruchClick += new galvolin.ui.XPSAbschluss.XPButtonsOnClick(this.xpsAbschluss1_ButtonAbbruchClick);
            this.xpsAbschluss1.ButtonOKClick += new galvolin.ui.XPSAbschluss.XPButtonsOnClick(this.xpsAbschluss1_ButtonOKClick);
            // 
            // xpToolBar1
            // 
            this.xpToolBar1.Font = new System.Drawing.Font("Microsoft Sans Serif", 12F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel);
            this.xpToolBar1.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden;
            this.xpToolBar1.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.btnNeu,
            this.btnVerschieben,
            this.btnLoeschen,
            this.toolStripSeparator1,
            this.xpToolBarDropDownButton3,
            this.toolStripSeparator2,
            this.toolStripLabel1,
            this.xpToolBarContolHost1});
            this.xpToolBar1.Location = new System.Drawing.Point(0, 0);
            this.xpToolBar1.MinimumSize = new System.Drawing.Size(0, 28);
            this.xpToolBar1.Name = "xpToolBar1";
            this.xpToolBar1.Padding = new System.Windows.Forms.Padding(2, 0, 2, 0);
            this.xpToolBar1.Size = new System.Drawing.Size(747, 28);
            this.xpToolBar1.TabIndex = 0;
            this.xpToolBar1.Text = "xpToolBar1";
            // 
            // btnNeu
            // 
            this.btnNeu.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.mnuAktuellePosition,
            this.mnuAnhaengen});
            this.btnNeu.Image = ((System.Drawing.Image)(resources.GetObject("btnNeu.Image")));
            this.btnNeu.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.btnNeu.Name = "btnNeu";
            this.btnNeu.Size = new System.Drawing.Size(63, 25);
            this.btnNeu.StandardButtonType = galvolin.ui.XPButton.BtnStdType.Neu;
            this.btnNeu.Text = "&Neu";
            // 
            // mnuAktuellePosition
            // 
            this.mnuAktuellePosition.Name = "mnuAktuellePosition";
            this.mnuAktuellePosition.Size = new System.Drawing.Size(164, 22);
            this.mnuAktuellePosition.Text = "Aktuelle Position";
            this.mnuAktuellePosition.Click += new System.EventHandler(this.mnuAktuellePosition_Click);
            // 
            // mnuAnhaengen
            // 
            this.mnuAnhaengen.Name = "mnuAnhaengen";
            this.mnuAnhaengen.Size = new System.Drawing.Size(164, 22);
            this.mnuAnhaengen.Text = "Anhängen";
            this.mnuAnhaengen.Click += new System.EventHandler(this.mnuAnhaengen_Click);
            // 
            // btnVerschieben
            // 
            this.btnVerschieben.Image = ((System.Drawing.Image)(resources.GetObject("btnVerschieben.Image")));
            this.btnVerschieben.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None;
            this.btnVerschieben.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.btnVerschieben.Name = "btnVerschieben";
            this.btnVerschieben.Size = new System.Drawing.Size(95, 25);
            this.btnVerschieben.Text = "&Verschieben";
            this.btnVerschieben.Click += new System.EventHandler(this.btnVerschieben_Click);
            // 
            // btnLoeschen
            // 
            this.btnLoeschen.Image = ((System.Drawing.Image)(resources.GetObject("btnLoeschen.Image")));
            this.btnLoeschen.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.btnLoeschen.Name = "btnLoeschen";
            this.btnLoeschen.ShowDropDownArrow = false;
            this.btnLoeschen.Size = new System.Drawing.Size(78, 25);
            this.btnLoeschen.StandardButtonType = galvolin.ui.XPButton.BtnStdType.Loeschen;
            this.btnLoeschen.Text = "&Löschen";
            this.btnLoeschen.Click += new System.EventHandler(this.btnLoeschen_Click);
            // 
            // toolStripSeparator1
            // 
            this.toolStripSeparator1.Name = "toolStripSeparator1";
            this.toolStripSeparator1.Size = new System.Drawing.Size(6, 28);
            // 
            // xpToolBarDropDownButton3
            // 
            this.xpToolBarDropDownButton3.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.mnuAutomatischAufklappen,
            this.mnuZiffernwahl});
            this.xpToolBarDropDownButton3.Image = ((System.Drawing.Image)(resources.GetObject("xpToolBarDropDownButton3.Image")));
            this.xpToolBarDropDownButton3.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.xpToolBarDropDownButton3.Name = "xpToolBarDropDownButton3";
            this.xpToolBarDropDownButton3.Size = new System.Drawing.Size(115, 25);
            this.xpToolBarDropDownButton3.StandardButtonType = galvolin.ui.XPButton.BtnStdType.Einstellungen;
            this.xpToolBarDropDownButton3.Text = "Einstellungen";
            // 
            // mnuAutomatischAufklappen
            // 
            this.mnuAutomatischAufklappen.CheckOnClick = true;
            this.mnuAutomatischAufklappen.Name = "mnuAutomatischAufklappen";
            this.mnuAutomatischAufklappen.Size = new System.Drawing.Size(205, 22);
            this.mnuAutomatischAufklappen.Text = "Automatisch aufklappen";
            this.mnuAutomatischAufklappen.CheckedChanged += new System.EventHandler(this.mnuAutomatischAufklappen_CheckedChanged);
            // 
            // mnuZiffernwahl
            // 
            this.mnuZiffernwahl.CheckOnClick = true;
            this.mnuZiffernwahl.Name = "mnuZiffernwahl";
            this.mnuZiffernwahl.Size = new System.Drawing.Size(205, 22);
            this.mnuZiffernwahl.Text = "Ziffernwahl";
            this.mnuZiffernwahl.CheckedChanged += new System.EventHandler(this.mnuZiffernwahl_CheckedChanged);
            // 
            // toolStripSeparator2
            // 
            this.toolStripSeparator2.Name = "toolStripSeparator2";
            this.toolStripSeparator2.Size = new System.Drawing.Size(6, 28);
            // 
            // toolStripLabel1
            // 
            this.toolStripLabel1.Name = "toolStripLabel1";
            this.toolStripLabel1.Size = new System.Drawing.Size(79, 25);
            this.toolStripLabel1.Text = "     Vorschlag:";
            // 
            // xpToolBarContolHost1
            // 
            this.xpToolBarContolHost1.AutoSize = false;
            this.xpToolBarContolHost1.BackColor = System.Drawing.Color.Transparent;
            this.xpToolBarContolHost1.EmbeddedControl = this.cmbVorschlag;
            this.xpToolBarContolHost1.Name = "xpToolBarContolHost1";
            this.xpToolBarContolHost1.Size = new System.Drawing.Size(121, 25);
            this.xpToolBarContolHost1.Text = "xpToolBarContolHost1";
            // 
            // cmbVorschlag
            // 
            this.cmbVorschlag.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.cmbVorschlag.Font = new System.Drawing.Font("Microsoft Sans Serif", 11F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.World, ((byte)(0)));
            this.cmbVorschlag.FormattingEnabled = true;
            this.cmbVorschlag.Location = new System.Drawing.Point(0, 2);
            this.cmbVorschlag.Name = "cmbVorschlag";
            this.cmbVorschlag.Size = new System.Drawing.Size(121, 21);
            this.cmbVorschlag.TabIndex = 58;
            // 
            // frmComboEdit
            // 
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None;
            this.ClientSize = new System.Drawing.Size(747, 327);
            this.Controls.Add(this.xpFrame1);
            this.Controls.Add(this.xpsAbschluss1);
            this.Controls.Add(this.xpToolBar1);
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.KeyPreview = true;
            this.MinimizeBox = false;
            this.Name = "frmComboEdit";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.Text = "ToDo";
            this.Load += new System.EventHandler(this.frmComboEdit_Load);
            this.xpFrame1.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.Grid)).EndInit();
            this.xpToolBar1.ResumeLayout(false);
            this.xpToolBar1.PerformLayout();
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        #endregion

        private XPToolBar xpToolBar1;
        private XPSAbschluss xpsAbschluss1;
        private XPFrame xpFrame1;
        private System.Windows.Forms.DataGridViewTextBoxColumn Test;
        private galvolin.ui.XPToolBarDropDownButton btnNeu;
        private System.Windows.Forms.ToolStripMenuItem mnuAktuellePosition;
        private System.Windows.Forms.ToolStripMenuItem mnuAnhaengen;
        private galvolin.ui.XPToolBarButton btnVerschieben;
        private galvolin.ui.XPToolBarDropDownButton btnLoeschen;
        private System.Windows.Forms.ToolStripSeparator toolStripSeparator1;
        private galvolin.ui.XPToolBarDropDownButton xpToolBarDropDownButton3;
        private System.Windows.Forms.ToolStripSeparator toolStripSeparator2;
        private System.Windows.Forms.ToolStripLabel toolStripLabel1;
        private System.Windows.Forms.ToolStripMenuItem mnuAutomatischAufklappen;
        private System.Windows.Forms.ToolStripMenuItem mnuZiffernwahl;
        private galvolin.ui.XPGrid Grid;
        private System.Windows.Forms.OpenFileDialog openFileDialog1;
        private System.Windows.Forms.HelpProvider helpProvider1;
        private galvolin.ui.XPToolBarContolHost xpToolBarContolHost1;
        private galvolin.ui.XPComboSimple cmbVorschlag;
    }
}
