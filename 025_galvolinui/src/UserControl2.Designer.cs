namespace galvolin.ui
{
    partial class UserControl2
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

        #region Component Designer generated code

        /// <summary>
        /// Required method for Designer support - do not modify 
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.panel1 = new System.Windows.Forms.Panel();
            this.xpTextBox1 = new XPTextBox();
            this.xpButton1 = new XPButton();
            this.xpButton2 = new XPButton();
            this.xpComfoBase1 = new XPComfoBase();
            this.SuspendLayout();
            // 
            // panel1
            // 
            this.panel1.Dock = System.Windows.Forms.DockStyle.Right;
            this.panel1.Location = new System.Drawing.Point(397, 0);
            this.panel1.Margin = new System.Windows.Forms.Padding(0);
            this.panel1.Name = "panel1";
            this.panel1.Size = new System.Drawing.Size(6, 24);
            this.panel1.TabIndex = 3;
            // 
            // xpTextBox1
            // 
            this.xpTextBox1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.xpTextBox1.Font = new System.Drawing.Font("Arial", 14F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel);
            this.xpTextBox1.Location = new System.Drawing.Point(0, 0);
            this.xpTextBox1.Margin = new System.Windows.Forms.Padding(3, 2, 3, 2);
            this.xpTextBox1.Name = "xpTextBox1";
            this.xpTextBox1.Size = new System.Drawing.Size(373, 24);
            this.xpTextBox1.TabIndex = 0;
            // 
            // xpButton1
            // 
            this.xpButton1.Dock = System.Windows.Forms.DockStyle.Right;
            this.xpButton1.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.xpButton1.Font = new System.Drawing.Font("Arial", 9.75F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Pixel, ((byte)(0)));
            this.xpButton1.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.xpButton1.Location = new System.Drawing.Point(373, 0);
            this.xpButton1.Margin = new System.Windows.Forms.Padding(3, 2, 3, 2);
            this.xpButton1.Name = "xpButton1";
            this.xpButton1.Size = new System.Drawing.Size(24, 24);
            this.xpButton1.Style = XPButton.BtnStyle.VarSizeStandard;
            this.xpButton1.TabIndex = 1;
            this.xpButton1.Text = "▼";
            this.xpButton1.UseCompatibleTextRendering = true;
            this.xpButton1.UseVisualStyleBackColor = true;
            this.xpButton1.Click += new System.EventHandler(this.xpButton1_Click);
            // 
            // xpButton2
            // 
            this.xpButton2.Dock = System.Windows.Forms.DockStyle.Right;
            this.xpButton2.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.xpButton2.Font = new System.Drawing.Font("Arial", 9.75F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Pixel, ((byte)(0)));
            this.xpButton2.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.xpButton2.Location = new System.Drawing.Point(403, 0);
            this.xpButton2.Margin = new System.Windows.Forms.Padding(3, 2, 3, 2);
            this.xpButton2.Name = "xpButton2";
            this.xpButton2.Size = new System.Drawing.Size(24, 24);
            this.xpButton2.Style = XPButton.BtnStyle.VarSizeStandard;
            this.xpButton2.TabIndex = 2;
            this.xpButton2.Text = "…";
            this.xpButton2.UseCompatibleTextRendering = true;
            this.xpButton2.UseVisualStyleBackColor = true;
            // 
            // xpComfoBase1
            // 
            ((System.Windows.Forms.ComboBox)(this.xpComfoBase1)).DrawMode = System.Windows.Forms.DrawMode.OwnerDrawVariable;
            this.xpComfoBase1.FormattingEnabled = true;
            this.xpComfoBase1.Location = new System.Drawing.Point(0, 0);
            this.xpComfoBase1.Maske = ((galvolin.common.contracts.XPMasken)(17));
            this.xpComfoBase1.Name = "xpComfoBase1";
            this.xpComfoBase1.Size = new System.Drawing.Size(121, 20);
            this.xpComfoBase1.TabIndex = 0;
            // 
            // UserControl2
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
            this.Controls.Add(this.xpTextBox1);
            this.Controls.Add(this.xpButton1);
            this.Controls.Add(this.panel1);
            this.Controls.Add(this.xpButton2);
            this.Controls.Add(this.xpComfoBase1);
            this.Font = new System.Drawing.Font("Arial", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel, ((byte)(0)));
            this.Margin = new System.Windows.Forms.Padding(3, 2, 3, 2);
            this.Name = "UserControl1";
            this.Size = new System.Drawing.Size(427, 24);
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        #endregion
        private XPTextBox xpTextBox1;
        private XPButton xpButton1;
        private XPButton xpButton2;
        private System.Windows.Forms.Panel panel1;
        private XPComfoBase xpComfoBase1;
    }
}
