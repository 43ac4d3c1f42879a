/*
 * A fixed-size legend control. It loads the embedded image legende.png once in its constructor and
 * draws it from its own Paint event, two pixels in from the top-left corner. Layout is suspended
 * while the default size of 112 by 16 pixels is set.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace galvolin.ui
{
    /// <summary>
    /// displays the legend image of the settings.
    /// </summary>
    [DesignerCategory("galvolin.ui")]
    [ToolboxBitmapAttribute(typeof(UIGlobalVars), "galvolin.ui.Resources.XPEinstellungenLegendeCtl.bmp")]
    [DescriptionAttribute("SELVOLIO NET Legend")]
    public class XPEinstellungenLegende : Control
    {
        private Bitmap legende_img;

        /// <summary>
        /// constructor
        /// </summary>
        public XPEinstellungenLegende()
        {
            this.legende_img = new Bitmap(UIGlobalVars.mAssembly.GetManifestResourceStream("galvolin.ui.Resources.legende.png"));
            this.initializeComponent();
            // The handler is attached to the control's own Paint event, so the image is redrawn
            // every time the control paints.
            Paint += new PaintEventHandler(this.paint);
        }
        #region Initializing
        private void initializeComponent()
        {
            this.SuspendLayout();
            this.Height = 16;
            this.Width = 112;
            this.ResumeLayout(false);
        }
        #endregion
        #region Event handler
        private void paint(Object sender, PaintEventArgs e)
        {
            if (this.legende_img != null)
                e.Graphics.DrawImage(this.legende_img, new Point(2, 2));
        }
        #endregion
    }
}
