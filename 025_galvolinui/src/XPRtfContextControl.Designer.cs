using System;
using System.Collections.Generic;
using System.Windows.Forms;
using System.Drawing;
using System.ComponentModel;


namespace galvolin.ui
{
    public partial class XPRtfContextControl 
    {
        private System.ComponentModel.IContainer components;
        private RAFontsCombo cboFontName;
        private XPComboSimple cboFontSize;
        private XPButton btnBold;
        private XPButton btnItalic;
        private XPButton btnUnderline;
        private XPButton btnColorBack;
        private XPButton btnColorText;
        private XPButton btnAlignLeft;
        private XPButton btnAlignCenter;
        private XPButton btnAlignRight;

        private void InitializeComponent()
        {
            this.btnAlignRight = new galvolin.ui.XPButton();
            this.btnAlignCenter = new galvolin.ui.XPButton();
            this.btnAlignLeft = new galvolin.ui.XPButton();
            this.btnColorText = new galvolin.ui.XPButton();
            this.btnColorBack = new galvolin.ui.XPButton();
            this.btnUnderline = new galvolin.ui.XPButton();
            this.btnItalic = new galvolin.ui.XPButton();
            this.btnBold = new galvolin.ui.XPButton();
            this.cboFontSize = new galvolin.ui.XPComboSimple();
            this.cboFontName = new galvolin.ui.RAFontsCombo();
            this.SuspendLayout();
            // 
            // btnAlignRight
            // 
            this.btnAlignRight.BackColor = System.Drawing.Color.White;
            this.btnAlignRight.FlatAppearance.BorderSize = 0;
            this.btnAlignRight.FlatAppearanceBorderWidths = new System.Windows.Forms.Padding(0);
            this.btnAlignRight.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.btnAlignRight.Font = new System.Drawing.Font("Microsoft Sans Serif", 14F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel);
            this.btnAlignRight.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.btnAlignRight.Location = new System.Drawing.Point(189, 21);
            this.btnAlignRight.Margin = new System.Windows.Forms.Padding(0);
            this.btnAlignRight.Name = "btnAlignRight";
            this.btnAlignRight.Size = new System.Drawing.Size(27, 25);
            this.btnAlignRight.TabIndex = 9;
            this.btnAlignRight.UseVisualStyleBackColor = false;
            this.btnAlignRight.Click += new System.EventHandler(this.btnAlignRight_Click);
            this.btnAlignRight.Paint += new System.Windows.Forms.PaintEventHandler(this.btnAlignRight_Paint);
            // 
            // btnAlignCenter
            // 
            this.btnAlignCenter.BackColor = System.Drawing.Color.White;
            this.btnAlignCenter.FlatAppearance.BorderSize = 0;
            this.btnAlignCenter.FlatAppearanceBorderWidths = new System.Windows.Forms.Padding(0);
            this.btnAlignCenter.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.btnAlignCenter.Font = new System.Drawing.Font("Microsoft Sans Serif", 14F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel);
            this.btnAlignCenter.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.btnAlignCenter.Location = new System.Drawing.Point(162, 21);
            this.btnAlignCenter.Margin = new System.Windows.Forms.Padding(0);
            this.btnAlignCenter.Name = "btnAlignCenter";
            this.btnAlignCenter.Size = new System.Drawing.Size(27, 25);
            this.btnAlignCenter.TabIndex = 8;
            this.btnAlignCenter.UseVisualStyleBackColor = false;
            this.btnAlignCenter.Click += new System.EventHandler(this.btnAlignCenter_Click);
            this.btnAlignCenter.Paint += new System.Windows.Forms.PaintEventHandler(this.btnAlignCenter_Paint);
            // 
            // btnAlignLeft
            // 
            this.btnAlignLeft.BackColor = System.Drawing.Color.White;
            this.btnAlignLeft.FlatAppearance.BorderSize = 0;
            this.btnAlignLeft.FlatAppearanceBorderWidths = new System.Windows.Forms.Padding(0);
            this.btnAlignLeft.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.btnAlignLeft.Font = new System.Drawing.Font("Microsoft Sans Serif", 14F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel);
            this.btnAlignLeft.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.btnAlignLeft.Location = new System.Drawing.Point(135, 21);
            this.btnAlignLeft.Margin = new System.Windows.Forms.Padding(0);
            this.btnAlignLeft.Name = "btnAlignLeft";
            this.btnAlignLeft.Size = new System.Drawing.Size(27, 25);
            this.btnAlignLeft.TabIndex = 7;
            this.btnAlignLeft.UseVisualStyleBackColor = false;
            this.btnAlignLeft.Click += new System.EventHandler(this.btnAlignLeft_Click);
            this.btnAlignLeft.Paint += new System.Windows.Forms.PaintEventHandler(this.btnAlignLeft_Paint);
            // 
            // btnColorText
            // 
            this.btnColorText.BackColor = System.Drawing.Color.White;
            this.btnColorText.FlatAppearance.BorderSize = 0;
            this.btnColorText.FlatAppearanceBorderWidths = new System.Windows.Forms.Padding(0);
            this.btnColorText.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.btnColorText.Font = new System.Drawing.Font("Microsoft Sans Serif", 14F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel);
            this.btnColorText.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.btnColorText.Location = new System.Drawing.Point(108, 21);
            this.btnColorText.Margin = new System.Windows.Forms.Padding(0);
            this.btnColorText.Name = "btnColorText";
            this.btnColorText.Size = new System.Drawing.Size(27, 25);
            this.btnColorText.TabIndex = 6;
            this.btnColorText.Text = "A";
            this.btnColorText.UseVisualStyleBackColor = false;
            this.btnColorText.Click += new System.EventHandler(this.btnColorText_Click);
            this.btnColorText.Paint += new System.Windows.Forms.PaintEventHandler(this.btnColorText_Paint);
            // 
            // btnColorBack
            // 
            this.btnColorBack.BackColor = System.Drawing.Color.White;
            this.btnColorBack.FlatAppearance.BorderSize = 0;
            this.btnColorBack.FlatAppearanceBorderWidths = new System.Windows.Forms.Padding(0);
            this.btnColorBack.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.btnColorBack.Font = new System.Drawing.Font("Microsoft Sans Serif", 9F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel);
            this.btnColorBack.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.btnColorBack.Location = new System.Drawing.Point(81, 21);
            this.btnColorBack.Margin = new System.Windows.Forms.Padding(0);
            this.btnColorBack.Name = "btnColorBack";
            this.btnColorBack.Size = new System.Drawing.Size(27, 25);
            this.btnColorBack.TabIndex = 5;
            this.btnColorBack.Text = "ab";
            this.btnColorBack.TextAlign = System.Drawing.ContentAlignment.TopCenter;
            this.btnColorBack.UseVisualStyleBackColor = false;
            this.btnColorBack.Click += new System.EventHandler(this.btnColorBack_Click);
            this.btnColorBack.Paint += new System.Windows.Forms.PaintEventHandler(this.btnColorBack_Paint);
            // 
            // btnUnderline
            // 
            this.btnUnderline.BackColor = System.Drawing.Color.White;
            this.btnUnderline.FlatAppearance.BorderSize = 0;
            this.btnUnderline.FlatAppearanceBorderWidths = new System.Windows.Forms.Padding(0);
            this.btnUnderline.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.btnUnderline.Font = new System.Drawing.Font("Microsoft Sans Serif", 14F, System.Drawing.FontStyle.Underline, System.Drawing.GraphicsUnit.Pixel);
            this.btnUnderline.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.btnUnderline.Location = new System.Drawing.Point(54, 21);
            this.btnUnderline.Margin = new System.Windows.Forms.Padding(0);
            this.btnUnderline.Name = "btnUnderline";
            this.btnUnderline.Size = new System.Drawing.Size(27, 25);
            this.btnUnderline.TabIndex = 4;
            this.btnUnderline.Text = "U";
            this.btnUnderline.UseVisualStyleBackColor = false;
            this.btnUnderline.Click += new System.EventHandler(this.btnUnderline_Click);
            // 
            // btnItalic
            // 
            this.btnItalic.BackColor = System.Drawing.Color.White;
            this.btnItalic.FlatAppearance.BorderSize = 0;
            this.btnItalic.FlatAppearanceBorderWidths = new System.Windows.Forms.Padding(0);
            this.btnItalic.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.btnItalic.Font = new System.Drawing.Font("Microsoft Sans Serif", 14F, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Pixel);
            this.btnItalic.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.btnItalic.Location = new System.Drawing.Point(27, 21);
            this.btnItalic.Margin = new System.Windows.Forms.Padding(0);
            this.btnItalic.Name = "btnItalic";
            this.btnItalic.Size = new System.Drawing.Size(27, 25);
            this.btnItalic.TabIndex = 3;
            this.btnItalic.Text = "K";
            this.btnItalic.UseVisualStyleBackColor = false;
            this.btnItalic.Click += new System.EventHandler(this.btnItalic_Click);
            // 
            // btnBold
            // 
            this.btnBold.BackColor = System.Drawing.Color.White;
            this.btnBold.FlatAppearance.BorderSize = 0;
            this.btnBold.FlatAppearanceBorderWidths = new System.Windows.Forms.Padding(0);
            this.btnBold.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
            this.btnBold.Font = new System.Drawing.Font("Microsoft Sans Serif", 14F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel);
            this.btnBold.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.btnBold.Location = new System.Drawing.Point(0, 21);
            this.btnBold.Margin = new System.Windows.Forms.Padding(0);
            this.btnBold.Name = "btnBold";
            this.btnBold.Size = new System.Drawing.Size(27, 25);
            this.btnBold.TabIndex = 2;
            this.btnBold.Text = "F";
            this.btnBold.UseVisualStyleBackColor = false;
            this.btnBold.Click += new System.EventHandler(this.btnBold_Click);
            // 
            // cboFontSize
            // 
            this.cboFontSize.BorderColor = System.Drawing.Color.White;
            this.cboFontSize.FormattingEnabled = true;
            this.cboFontSize.Items.AddRange(new object[] {
            "8",
            "9",
            "10",
            "11",
            "12",
            "14",
            "16",
            "18",
            "20",
            "22",
            "24",
            "26",
            "28",
            "36",
            "48",
            "72"});
            this.cboFontSize.Location = new System.Drawing.Point(162, 0);
            this.cboFontSize.Margin = new System.Windows.Forms.Padding(0);
            this.cboFontSize.Name = "cboFontSize";
            this.cboFontSize.Size = new System.Drawing.Size(54, 21);
            this.cboFontSize.TabIndex = 1;
            this.cboFontSize.SelectedIndexChanged += new System.EventHandler(this.cboFontSize_SelectedIndexChanged);
            // 
            // cboFontName
            // 
            this.cboFontName.BorderColor = System.Drawing.Color.White;
            this.cboFontName.FormattingEnabled = true;
            this.cboFontName.ItemFontSize = 12F;
            this.cboFontName.Location = new System.Drawing.Point(0, 0);
            this.cboFontName.Margin = new System.Windows.Forms.Padding(0);
            this.cboFontName.Name = "cboFontName";
            this.cboFontName.Size = new System.Drawing.Size(162, 21);
            this.cboFontName.TabIndex = 0;
            this.cboFontName.SelectedIndexChanged += new System.EventHandler(this.cboFontName_SelectedIndexChanged);
            // 
            // XPRtgContextControl
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
            this.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
            this.Controls.Add(this.btnAlignRight);
            this.Controls.Add(this.btnAlignCenter);
            this.Controls.Add(this.btnAlignLeft);
            this.Controls.Add(this.btnColorText);
            this.Controls.Add(this.btnColorBack);
            this.Controls.Add(this.btnUnderline);
            this.Controls.Add(this.btnItalic);
            this.Controls.Add(this.btnBold);
            this.Controls.Add(this.cboFontSize);
            this.Controls.Add(this.cboFontName);
            this.Name = "XPRtgContextControl";
            this.Size = new System.Drawing.Size(216, 46);
            this.ResumeLayout(false);

        }
    }
}
