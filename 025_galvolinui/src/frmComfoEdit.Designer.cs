using System.Windows.Forms;

namespace galvolin.ui
{
    partial class frmComfoEdit
    {
        /// <summary>
        /// Erforderliche Designervariable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;
        private XPToolBar xpToolBar1;
        private XPSAbschluss xpsAbschluss1;
        private XPFrame xpFrame1;
        private DataGridViewTextBoxColumn Test;
        private XPToolBarDropDownButton btnNeu;
        private ToolStripMenuItem mnuAktuellePosition;
        private ToolStripMenuItem mnuAnhaengen;
        private XPToolBarButton btnVerschieben;
        private XPToolBarDropDownButton btnLoeschen;
        private ToolStripSeparator toolStripSeparator1;
        private ToolStripSeparator toolStripSeparator2;
        private ToolStripLabel toolStripLabel1;
        private ToolStripButton toolAutomatischAufklappen;
        private ToolStripButton toolZiffernwahl;
        private XPGrid Grid;
        private System.Windows.Forms.OpenFileDialog openFileDialog1;
        private Selvolio.Central.Help.RAHelpProvider helpProvider1;
        private XPToolBarContolHost xpToolBarContolHost1;
        private XPComfoBase cmbVorschlag;
        private XPToolBarDropDownButton btnNeu2;
        private Panel pnlFileControl;
        private XPButton btnFileSelect;
        private XPButton btnFileEdit;
        private ToolStripSeparator toolStripSeparator3;

        /// <summary>
        /// Verwendete Ressourcen bereinigen.
        /// </summary>
        /// <param name="disposing">True, wenn verwaltete Ressourcen gelöscht werden sollen; andernfalls False.</param>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Vom Komponenten-Designer generierter Code

        /// <summary>
        /// Erforderliche Methode für die Designerunterstützung.
        /// Der Inhalt der Methode darf nicht mit dem Code-Editor geändert werden.
        /// </summary>
        private void InitializeComponent()
        {
            System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle1 = new System.Windows.Forms.DataGridViewCellStyle();
            System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle2 = new System.Windows.Forms.DataGridViewCellStyle();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(frmComfoEdit));
            this.openFileDialog1 = new System.Windows.Forms.OpenFileDialog();
            this.helpProvider1 = new Selvolio.Central.Help.RAHelpProvider();
            this.xpFrame1 = new galvolin.ui.XPFrame();
            this.pnlFileControl = new System.Windows.Forms.Panel();
            this.btnFileSelect = new galvolin.ui.XPButton();
            this.btnFileEdit = new galvolin.ui.XPButton();
            this.Grid = new galvolin.ui.XPGrid();
            this.Test = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.xpsAbschluss1 = new galvolin.ui.XPSAbschluss();
            this.xpToolBar1 = new galvolin.ui.XPToolBar();
            this.btnNeu2 = new galvolin.ui.XPToolBarDropDownButton();
            this.btnNeu = new galvolin.ui.XPToolBarDropDownButton();
            this.mnuAktuellePosition = new System.Windows.Forms.ToolStripMenuItem();
            this.mnuAnhaengen = new System.Windows.Forms.ToolStripMenuItem();
            this.btnVerschieben = new galvolin.ui.XPToolBarButton();
            this.btnLoeschen = new galvolin.ui.XPToolBarDropDownButton();
            this.toolStripSeparator1 = new System.Windows.Forms.ToolStripSeparator();
            this.toolAutomatischAufklappen = new System.Windows.Forms.ToolStripButton();
            this.toolStripSeparator3 = new System.Windows.Forms.ToolStripSeparator();
            this.toolZiffernwahl = new System.Windows.Forms.ToolStripButton();
            this.toolStripSeparator2 = new System.Windows.Forms.ToolStripSeparator();
            this.toolStripLabel1 = new System.Windows.Forms.ToolStripLabel();
            this.xpToolBarContolHost1 = new galvolin.ui.XPToolBarContolHost();
            this.cmbVorschlag = new galvolin.ui.XPComfoBase();
            this.xpFrame1.SuspendLayout();
            this.pnlFileControl.SuspendLayout();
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
            this.xpFrame1.BackColor = System.Drawing.Color.White;
            this.xpFrame1.Controls.Add(this.pnlFileControl);
            this.xpFrame1.Controls.Add(this.Grid);
            this.xpFrame1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.xpFrame1.Location = new System.Drawing.Point(1, 59);
            this.xpFrame1.Name = "xpFrame1";
            this.xpFrame1.Size = new System.Drawing.Size(745, 232);
            this.xpFrame1.Style = galvolin.ui.XPFameStyle.Klassik;
            this.xpFrame1.TabIndex = 0;
            this.xpFrame1.TabStop = false;
            this.xpFrame1.Text = "xpFrame1";
            // 
            // pnlFileControl
            // 
            this.pnlFileControl.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.pnlFileControl.Controls.Add(this.btnFileSelect);
            this.pnlFileControl.Controls.Add(this.btnFileEdit);
            this.pnlFileControl.Location = new System.Drawing.Point(587, 129);
            this.pnlFileControl.Margin = new System.Windows.Forms.Padding(0);
            this.pnlFileControl.Name = "pnlFileControl";
            this.pnlFileControl.Size = new System.Drawing.Size(132, 25);
            this.pnlFileControl.TabIndex = 3;
            this.pnlFileControl.Visible = false;
            // 
            // btnFileSelect
            // 
            this.btnFileSelect.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) | System.Windows.Forms.AnchorStyles.Left)));
            this.btnFileSelect.Font = new System.Drawing.Font("Microsoft Sans Serif", 12F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel);
            this.btnFileSelect.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.btnFileSelect.Location = new System.Drawing.Point(102, 0);
            this.btnFileSelect.Margin = new System.Windows.Forms.Padding(0);
            this.btnFileSelect.MinimumSize = new System.Drawing.Size(0, 25);
            this.btnFileSelect.Name = "btnFileSelect";
            this.btnFileSelect.Size = new System.Drawing.Size(30, 25);
            this.btnFileSelect.Style = XPButton.BtnStyle.VarSizeStandard;
            this.btnFileSelect.TabIndex = 1;
            this.btnFileSelect.Text = "...";
            this.btnFileSelect.UseVisualStyleBackColor = true;
            this.btnFileSelect.Click += new System.EventHandler(this.btnFileSelect_Click);
            // 
            // btnFileEdit
            // 
            this.btnFileEdit.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) | System.Windows.Forms.AnchorStyles.Left)));
            this.btnFileEdit.Font = new System.Drawing.Font("Microsoft Sans Serif", 12F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel);
            this.btnFileEdit.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.btnFileEdit.Location = new System.Drawing.Point(0, 0);
            this.btnFileEdit.Margin = new System.Windows.Forms.Padding(0);
            this.btnFileEdit.MinimumSize = new System.Drawing.Size(0, 25);
            this.btnFileEdit.Name = "btnFileEdit";
            this.btnFileEdit.Size = new System.Drawing.Size(102, 25);
            this.btnFileEdit.Style = XPButton.BtnStyle.VarSizeStandard;
            this.btnFileEdit.TabIndex = 0;
            this.btnFileEdit.Text = "Text bearbeiten";
            this.btnFileEdit.UseVisualStyleBackColor = true;
            this.btnFileEdit.Click += new System.EventHandler(this.btnFileEdit_Click);
            // 
            // Grid
            // 
            this.Grid.AllowUserToAddRows = false;
            this.Grid.AllowUserToDeleteRows = false;
            this.Grid.AllowUserToResizeRows = false;
            this.Grid.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.Grid.BackgroundColor = System.Drawing.Color.White;
            this.Grid.BorderColor = System.Drawing.Color.FromArgb(((int)(((byte)(142)))), ((int)(((byte)(150)))), ((int)(((byte)(153)))));
            dataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft;
            dataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.Control;
            dataGridViewCellStyle1.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            dataGridViewCellStyle1.ForeColor = System.Drawing.SystemColors.WindowText;
            dataGridViewCellStyle1.SelectionBackColor = System.Drawing.SystemColors.Highlight;
            dataGridViewCellStyle1.SelectionForeColor = System.Drawing.SystemColors.HighlightText;
            dataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.True;
            this.Grid.ColumnHeadersDefaultCellStyle = dataGridViewCellStyle1;
            this.Grid.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            this.Grid.Columns.AddRange(new System.Windows.Forms.DataGridViewColumn[] {
            this.Test});
            dataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft;
            dataGridViewCellStyle2.BackColor = System.Drawing.SystemColors.Window;
            dataGridViewCellStyle2.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            dataGridViewCellStyle2.ForeColor = System.Drawing.SystemColors.ControlText;
            dataGridViewCellStyle2.SelectionBackColor = System.Drawing.SystemColors.Highlight;
            dataGridViewCellStyle2.SelectionForeColor = System.Drawing.SystemColors.HighlightText;
            dataGridViewCellStyle2.WrapMode = System.Windows.Forms.DataGridViewTriState.False;
            this.Grid.DefaultCellStyle = dataGridViewCellStyle2;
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
            this.Grid.RTFNoColor = false;
            this.Grid.RtfWidth = 0;
            this.Grid.Size = new System.Drawing.Size(733, 207);
            this.Grid.TabIndex = 0;
            this.Grid.KeyDownEx += new System.Windows.Forms.KeyEventHandler(this.Grid_KeyDownEx);
            this.Grid.CellEnter += new System.Windows.Forms.DataGridViewCellEventHandler(this.Grid_CellEnter);
            this.Grid.CellMouseDown += new System.Windows.Forms.DataGridViewCellMouseEventHandler(this.Grid_CellMouseDown);
            this.Grid.CellMouseEnter += new System.Windows.Forms.DataGridViewCellEventHandler(this.Grid_CellMouseEnter);
            this.Grid.CellMouseUp += new System.Windows.Forms.DataGridViewCellMouseEventHandler(this.Grid_CellMouseUp);
            this.Grid.Scroll += new System.Windows.Forms.ScrollEventHandler(this.Grid_Scroll);
            this.Grid.Sorted += new System.EventHandler(this.Grid_Sorted);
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
            this.xpsAbschluss1.BackColor = System.Drawing.Color.White;
            this.xpsAbschluss1.CausesValidation = false;
            this.xpsAbschluss1.Dock = System.Windows.Forms.DockStyle.Bottom;
            this.xpsAbschluss1.Location = new System.Drawing.Point(1, 291);
            this.xpsAbschluss1.Name = "xpsAbschluss1";
            this.xpsAbschluss1.Size = new System.Drawing.Size(745, 35);
            this.xpsAbschluss1.TabIndex = 1;
            this.xpsAbschluss1.TabStop = false;
            this.xpsAbschluss1.Text = "xpsAbschluss1";
            this.xpsAbschluss1.ButtonAbbruchClick += new galvolin.ui.XPSAbschluss.XPButtonsOnClick(this.xpsAbschluss1_ButtonAbbruchClick);
            this.xpsAbschluss1.ButtonOKClick += new galvolin.ui.XPSAbschluss.XPButtonsOnClick(this.xpsAbschluss1_ButtonOKClick);
            // 
            // xpToolBar1
            // 
            this.xpToolBar1.BackColor = System.Drawing.Color.White;
            this.xpToolBar1.Font = new System.Drawing.Font("Microsoft Sans Serif", 12F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel);
            this.xpToolBar1.ForeColor = System.Drawing.Color.Black;
            this.xpToolBar1.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden;
            this.xpToolBar1.ImageScalingSize = new System.Drawing.Size(32, 32);
            this.xpToolBar1.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.btnNeu2,
            this.btnNeu,
            this.btnVerschieben,
            this.btnLoeschen,
            this.toolStripSeparator1,
            this.toolAutomatischAufklappen,
            this.toolStripSeparator3,
            this.toolZiffernwahl,
            this.toolStripSeparator2,
            this.toolStripLabel1,
            this.xpToolBarContolHost1});
            this.xpToolBar1.Location = new System.Drawing.Point(1, 31);
            this.xpToolBar1.MinimumSize = new System.Drawing.Size(0, 28);
            this.xpToolBar1.MitHilfeInfo = false;
            this.xpToolBar1.Name = "xpToolBar1";
            this.xpToolBar1.Padding = new System.Windows.Forms.Padding(2, 0, 2, 0);
            this.xpToolBar1.Size = new System.Drawing.Size(745, 28);
            this.xpToolBar1.TabIndex = 0;
            this.xpToolBar1.Text = "xpToolBar1";
            // 
            // btnNeu2
            // 
            this.btnNeu2.Image = ((System.Drawing.Image)(resources.GetObject("btnNeu2.Image")));
            this.btnNeu2.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.btnNeu2.Name = "btnNeu2";
            this.btnNeu2.ShowDropDownArrow = false;
            this.btnNeu2.Size = new System.Drawing.Size(50, 25);
            this.btnNeu2.StandardButtonType = galvolin.ui.XPButton.BtnStdType.Neu;
            this.btnNeu2.Text = "&Neu";
            this.btnNeu2.ToolTipText = "Neu";
            this.btnNeu2.Visible = false;
            this.btnNeu2.Click += new System.EventHandler(this.btnNeu2_Click);
            // 
            // btnNeu
            // 
            this.btnNeu.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.mnuAktuellePosition,
            this.mnuAnhaengen});
            this.btnNeu.Image = ((System.Drawing.Image)(resources.GetObject("btnNeu.Image")));
            this.btnNeu.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.btnNeu.Name = "btnNeu";
            this.btnNeu.Size = new System.Drawing.Size(59, 25);
            this.btnNeu.StandardButtonType = galvolin.ui.XPButton.BtnStdType.Neu;
            this.btnNeu.Text = "&Neu";
            this.btnNeu.ToolTipText = "Neu";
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
            this.mnuAnhaengen.TextDirection = System.Windows.Forms.ToolStripTextDirection.Horizontal;
            this.mnuAnhaengen.Click += new System.EventHandler(this.mnuAnhaengen_Click);
            // 
            // btnVerschieben
            // 
            this.btnVerschieben.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None;
            this.btnVerschieben.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.btnVerschieben.Name = "btnVerschieben";
            this.btnVerschieben.Padding = new System.Windows.Forms.Padding(2, 0, 2, 0);
            this.btnVerschieben.Size = new System.Drawing.Size(83, 25);
            this.btnVerschieben.Text = "&Verschieben";
            this.btnVerschieben.Click += new System.EventHandler(this.btnVerschieben_Click);
            // 
            // btnLoeschen
            // 
            this.btnLoeschen.Image = ((System.Drawing.Image)(resources.GetObject("btnLoeschen.Image")));
            this.btnLoeschen.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.btnLoeschen.Name = "btnLoeschen";
            this.btnLoeschen.ShowDropDownArrow = false;
            this.btnLoeschen.Size = new System.Drawing.Size(74, 25);
            this.btnLoeschen.StandardButtonType = galvolin.ui.XPButton.BtnStdType.Loeschen;
            this.btnLoeschen.Text = "&Löschen";
            this.btnLoeschen.ToolTipText = "Löschen";
            this.btnLoeschen.Click += new System.EventHandler(this.btnLoeschen_Click);
            // 
            // toolStripSeparator1
            // 
            this.toolStripSeparator1.Name = "toolStripSeparator1";
            this.toolStripSeparator1.Size = new System.Drawing.Size(6, 28);
            // 
            // toolAutomatischAufklappen
            // 
            this.toolAutomatischAufklappen.BackColor = System.Drawing.Color.White;
            this.toolAutomatischAufklappen.CheckOnClick = true;
            this.toolAutomatischAufklappen.Image = ResUI.UnCheck;
            this.toolAutomatischAufklappen.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None;
            this.toolAutomatischAufklappen.Name = "toolAutomatischAufklappen";
            this.toolAutomatischAufklappen.Size = new System.Drawing.Size(166, 25);
            this.toolAutomatischAufklappen.Text = "Auswahlliste ausklappen";
            this.toolAutomatischAufklappen.CheckedChanged += new System.EventHandler(this.mnuAutomatischAufklappen_CheckedChanged);
            // 
            // toolStripSeparator3
            // 
            this.toolStripSeparator3.Name = "toolStripSeparator3";
            this.toolStripSeparator3.Size = new System.Drawing.Size(6, 28);
            // 
            // toolZiffernwahl
            // 
            this.toolZiffernwahl.BackColor = System.Drawing.Color.White;
            this.toolZiffernwahl.CheckOnClick = true;
            this.toolZiffernwahl.Image = ResUI.UnCheck;
            this.toolZiffernwahl.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None;
            this.toolZiffernwahl.Name = "toolZiffernwahl";
            this.toolZiffernwahl.Size = new System.Drawing.Size(91, 25);
            this.toolZiffernwahl.Text = "Ziffernwahl";
            this.toolZiffernwahl.CheckedChanged += new System.EventHandler(this.mnuZiffernwahl_CheckedChanged);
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
            this.xpToolBarContolHost1.Size = new System.Drawing.Size(124, 25);
            this.xpToolBarContolHost1.Text = "xpToolBarContolHost1";
            // 
            // cmbVorschlag
            // 
            this.cmbVorschlag.BorderColor = System.Drawing.Color.Black;
            this.cmbVorschlag.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawVariable;
            this.cmbVorschlag.FilterType = galvolin.ui.ComfoBoxFilterType.FirstColumn;
            this.cmbVorschlag.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.cmbVorschlag.Font = new System.Drawing.Font("Microsoft Sans Serif", 11F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.World, ((byte)(0)));
            this.cmbVorschlag.FormattingEnabled = true;
            this.cmbVorschlag.IntegralHeight = false;
            this.cmbVorschlag.Location = new System.Drawing.Point(0, 2);
            this.cmbVorschlag.MaxDropDownItems = 16;
            this.cmbVorschlag.Name = "cmbVorschlag";
            this.cmbVorschlag.NoDel = false;
            this.cmbVorschlag.NoEdit = false;
            this.cmbVorschlag.NoInsert = false;
            this.cmbVorschlag.NoMove = false;
            this.cmbVorschlag.Size = new System.Drawing.Size(121, 21);
            this.cmbVorschlag.TabIndex = 58;
            this.cmbVorschlag.SelectedIndexChanged += new System.EventHandler(this.cmbVorschlag_SelectedIndexChanged);
            // 
            // frmComfoEdit
            // 
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None;
            this.ClientSize = new System.Drawing.Size(747, 327);
            this.Controls.Add(this.xpFrame1);
            this.Controls.Add(this.xpsAbschluss1);
            this.Controls.Add(this.xpToolBar1);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.HelpButton = true;
            this.InfodeskButton = true;
            this.KeyPreview = true;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "frmComfoEdit";
            this.ShowIcon = false;
            this.ShowInTaskbar = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.Text = "ToDo";
            this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.frmComfoEdit_FormClosing);
            this.Load += new System.EventHandler(this.frmComfoEdit_Load);
            this.Leave += new System.EventHandler(this.frmComfoEdit_Leave);
            this.xpFrame1.ResumeLayout(false);
            this.pnlFileControl.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.Grid)).EndInit();
            this.xpToolBar1.ResumeLayout(false);
            this.xpToolBar1.PerformLayout();
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        #endregion
    }
    public partial class frmComfoEdit
    {
        private enum enumAction
        {
            Nothing,
            Move,
            InsertCurrentPos,
            Append,
            Moving
        }
    }
}
