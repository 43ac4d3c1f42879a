namespace talrevik.common.dropbox
{
  using galvolin.ui;
  using System;
  using System.ComponentModel;
  using System.Drawing;
  using System.Windows.Forms;
  using talrevik.common.dropbox.Properties;

  public partial class frmDropboxWzrd
  {
    private IContainer components = null;
    private XPSAbschluss xpsAbschluss1;
    private Label lbAssemblyInfo;
    private PictureBox pictureBox1;
    private Label lbInfo;

    protected override void Dispose(bool disposing)
    {
      if (disposing && (this.components != null))
      {
        this.components.Dispose();
      }
      base.Dispose(disposing);
    }

    private void InitializeComponent()
    {
      ComponentResourceManager resources = new ComponentResourceManager(typeof(frmDropboxWzrd));
      this.xpsAbschluss1 = new XPSAbschluss();
      this.lbAssemblyInfo = new Label();
      this.lbInfo = new Label();
      this.pictureBox1 = new PictureBox();
      ((ISupportInitialize)this.pictureBox1).BeginInit();
      base.SuspendLayout();
      this.xpsAbschluss1.BackColor = SystemColors.ButtonFace;
      this.xpsAbschluss1.ButtonOKEnabled = false;
      this.xpsAbschluss1.ButtonPfeilRechtsVisible = true;
      this.xpsAbschluss1.CausesValidation = false;
      this.xpsAbschluss1.CheckBoxDruckenChecked = false;
      this.xpsAbschluss1.CheckBoxDruckenVisible = false;
      this.xpsAbschluss1.CheckBoxEAkteChecked = false;
      this.xpsAbschluss1.CheckBoxEAkteVisible = false;
      this.xpsAbschluss1.Dock = DockStyle.Bottom;
      this.xpsAbschluss1.Location = new Point(0, 270);
      this.xpsAbschluss1.Name = "xpsAbschluss1";
      this.xpsAbschluss1.ProgBarValuePostText = null;
      this.xpsAbschluss1.ProgBarValuePreText = null;
      this.xpsAbschluss1.Size = new Size(0x1e5, 0x23);
      this.xpsAbschluss1.TabIndex = 1;
      this.xpsAbschluss1.TabStop = false;
      this.xpsAbschluss1.Text = "xpsAbschluss1";
      this.xpsAbschluss1.ButtonAbbruchClick += new XPSAbschluss.XPButtonsOnClick(this.xpsAbschluss1_ButtonAbbruchClick);
      this.xpsAbschluss1.ButtonOKClick += new XPSAbschluss.XPButtonsOnClick(this.xpsAbschluss1_ButtonOKClick);
      this.xpsAbschluss1.ButtonPfeilRechtsClick += new XPSAbschluss.XPButtonsOnClick(this.xpsAbschluss1_ButtonPfeilRechtsClick);
      this.lbAssemblyInfo.Font = new Font("Microsoft Sans Serif", 9.75f, FontStyle.Bold, GraphicsUnit.Point, 0);
      this.lbAssemblyInfo.Location = new Point(0x9f, 12);
      this.lbAssemblyInfo.Name = "lbAssemblyInfo";
      this.lbAssemblyInfo.Size = new Size(0x13a, 0x80);
      this.lbAssemblyInfo.TabIndex = 0x4a;
      this.lbAssemblyInfo.Text = "rm cloudsync\r\n\r\nVersion: $$Version$$\r\n\r\nSELVOLIO GmbH && Co. KGaA";
      this.lbAssemblyInfo.TextAlign = ContentAlignment.MiddleCenter;
      this.lbInfo.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
      this.lbInfo.Font = new Font("Microsoft Sans Serif", 9.75f, FontStyle.Regular, GraphicsUnit.Point, 0);
      this.lbInfo.Location = new Point(12, 0x9b);
      this.lbInfo.Name = "lbInfo";
      this.lbInfo.Size = new Size(0x1cd, 0x66);
      this.lbInfo.TabIndex = 0x4d;
      this.lbInfo.Text = resources.GetString("lbInfo.Text");
      this.pictureBox1.Image = Resources.server_client_exchange;
      this.pictureBox1.Location = new Point(12, 12);
      this.pictureBox1.Name = "pictureBox1";
      this.pictureBox1.Size = new Size(0x80, 0x80);
      this.pictureBox1.SizeMode = PictureBoxSizeMode.AutoSize;
      this.pictureBox1.TabIndex = 0x4b;
      this.pictureBox1.TabStop = false;
      base.AutoScaleDimensions = new SizeF(6f, 13f);
      base.AutoScaleMode = AutoScaleMode.Font;
      this.BackColor = SystemColors.Window;
      base.ClientSize = new Size(0x1e5, 0x131);
      base.Controls.Add(this.lbInfo);
      base.Controls.Add(this.pictureBox1);
      base.Controls.Add(this.xpsAbschluss1);
      base.Controls.Add(this.lbAssemblyInfo);
      base.FormBorderStyle = FormBorderStyle.FixedSingle;
      base.Icon = (Icon)resources.GetObject("$this.Icon");
      base.KeyPreview = true;
      base.Name = "frmDropboxWzrd";
      base.StartPosition = FormStartPosition.CenterParent;
      this.Text = "selvolio cloudsync";
      base.TopMost = true;
      base.Load += new EventHandler(this.frmDropboxWzrd_Load);
      base.KeyDown += new KeyEventHandler(this.frmDropboxWzrd_KeyDown);
      ((ISupportInitialize)this.pictureBox1).EndInit();
      base.ResumeLayout(false);
      base.PerformLayout();
    }
  }
}
