using galvolin.common.ramain;

namespace galvolin.ui
{
    internal partial class xpInfoDialog
    {
        private System.ComponentModel.IContainer components;

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Vom Windows Form-Designer generierter Code
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(xpInfoDialog));
            this.imgIcons = new System.Windows.Forms.ImageList(this.components);
            this.xpFrame1 = new XPFrame();
            this.webBrowser1 = new System.Windows.Forms.WebBrowser();
            this.pControlHost = new NoScalePanel();
            this.xpsAbschluss1 = new XPSAbschluss();
            this.chkCheckbox = new System.Windows.Forms.CheckBox();
            this.xpFrame1.SuspendLayout();
            this.xpsAbschluss1.SuspendLayout();
            this.SuspendLayout();
            // 
            // imgIcons
            // 
            this.imgIcons.ImageStream = ((System.Windows.Forms.ImageListStreamer)(resources.GetObject("imgIcons.ImageStream")));
            this.imgIcons.TransparentColor = System.Drawing.Color.Transparent;
            this.imgIcons.Images.SetKeyName(0, "lightbulb.png");
            this.imgIcons.Images.SetKeyName(1, "lightbulb_on.png");
            // 
            // xpFrame1
            // 
            resources.ApplyResources(this.xpFrame1, "xpFrame1");
            this.xpFrame1.BackColor = System.Drawing.SystemColors.Control;
            this.xpFrame1.Controls.Add(this.webBrowser1);
            this.xpFrame1.Controls.Add(this.pControlHost);
            this.xpFrame1.Name = "xpFrame1";
            this.xpFrame1.ShowCaption = false;
            this.xpFrame1.Style = XPFameStyle.Transparent;
            this.xpFrame1.TabStop = false;
            // 
            // webBrowser1
            // 
            this.webBrowser1.AllowNavigation = false;
            this.webBrowser1.AllowWebBrowserDrop = false;
            this.webBrowser1.CausesValidation = false;
            resources.ApplyResources(this.webBrowser1, "webBrowser1");
            this.webBrowser1.IsWebBrowserContextMenuEnabled = false;
            this.webBrowser1.MinimumSize = new System.Drawing.Size(20, 20);
            this.webBrowser1.Name = "webBrowser1";
            this.webBrowser1.ScriptErrorsSuppressed = true;
            this.webBrowser1.ScrollBarsEnabled = false;
            this.webBrowser1.TabStop = false;
            this.webBrowser1.WebBrowserShortcutsEnabled = false;
            this.webBrowser1.Navigating += new System.Windows.Forms.WebBrowserNavigatingEventHandler(this.webBrowser1_Navigating);
            // 
            // pControlHost
            // 
            resources.ApplyResources(this.pControlHost, "pControlHost");
            this.pControlHost.Name = "pControlHost";
            // 
            // xpsAbschluss1
            // 
            this.xpsAbschluss1.BackColor = System.Drawing.SystemColors.ButtonFace;
            this.xpsAbschluss1.ButtonCancelEnabled = false;
            this.xpsAbschluss1.ButtonCancelVisible = false;
            this.xpsAbschluss1.ButtonClipboardEnabled = false;
            this.xpsAbschluss1.ButtonDruckerEnabled = false;
            this.xpsAbschluss1.ButtonEMailEnabled = false;
            this.xpsAbschluss1.ButtonExcelExportEnabled = false;
            this.xpsAbschluss1.ButtonPfeilLinksEnabled = false;
            this.xpsAbschluss1.ButtonPfeilRechtsEnabled = false;
            this.xpsAbschluss1.ButtonSMSEnabled = false;
            this.xpsAbschluss1.ButtonÜbernehmenEnabled = false;
            this.xpsAbschluss1.CausesValidation = false;
            this.xpsAbschluss1.Controls.Add(this.chkCheckbox);
            resources.ApplyResources(this.xpsAbschluss1, "xpsAbschluss1");
            this.xpsAbschluss1.Name = "xpsAbschluss1";
            this.xpsAbschluss1.ProgBarValuePostText = null;
            this.xpsAbschluss1.ProgBarValuePreText = null;
            this.xpsAbschluss1.TabStop = false;
            this.xpsAbschluss1.ButtonAbbruchClick += new XPSAbschluss.XPButtonsOnClick(this.xpsAbschluss1_ButtonAbbruchClick);
            this.xpsAbschluss1.ButtonOKClick += new XPSAbschluss.XPButtonsOnClick(this.xpsAbschluss1_ButtonOKClick);
            // 
            // chkCheckbox
            // 
            resources.ApplyResources(this.chkCheckbox, "chkCheckbox");
            this.chkCheckbox.Name = "chkCheckbox";
            this.chkCheckbox.UseVisualStyleBackColor = true;
            // 
            // xpInfoDialog
            // 
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None;
            resources.ApplyResources(this, "$this");
            this.CausesValidation = false;
            this.Controls.Add(this.xpFrame1);
            this.Controls.Add(this.xpsAbschluss1);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.KeyPreview = true;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "xpInfoDialog";
            this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.xpInfoDialog_FormClosing);
            this.Load += new System.EventHandler(this.MsgBox_Load);
            this.Shown += new System.EventHandler(this.xpInfoDialog_Shown);
            this.KeyDown += new System.Windows.Forms.KeyEventHandler(this.xpInfoDialog_KeyDown);
            this.xpFrame1.ResumeLayout(false);
            this.xpFrame1.PerformLayout();
            this.xpsAbschluss1.ResumeLayout(false);
            this.xpsAbschluss1.PerformLayout();
            this.ResumeLayout(false);
            this.PerformLayout();
        }
        #endregion

        private XPSAbschluss xpsAbschluss1;
        private XPFrame xpFrame1;
        private System.Windows.Forms.ImageList imgIcons;
        private System.Windows.Forms.CheckBox chkCheckbox;
        private System.Windows.Forms.WebBrowser webBrowser1;
        private NoScalePanel pControlHost;
    }
}
