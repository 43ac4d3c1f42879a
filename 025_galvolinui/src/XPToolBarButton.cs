/*
 * A tool strip button whose image, caption and padding come from a standard button type looked up
 * through XPButton. When a theme is active, the image is scaled to the strip height.
 */
using System;
using System.Windows.Forms;
using System.Drawing;
using System.ComponentModel;

namespace galvolin.ui
{
    [System.ComponentModel.DesignerCategory("galvolin.ui")]
    [Description("SELVOLIO NET ToolBarButton")]
    [ToolboxBitmap(typeof(UIGlobalVars), "galvolin.ui.Resources.XPToolBarButton.bmp")]
    public class XPToolBarButton : ToolStripButton
    {
        private XPButton.BtnStdType btnType;

        public XPToolBarButton()
        {
            StandardButtonType = XPButton.BtnStdType.User;
            ImageScaling = ToolStripItemImageScaling.None;
            DisplayStyle = ToolStripItemDisplayStyle.ImageAndText;
        }

        [Category("galvolin.ui")]
        [DefaultValue(XPButton.BtnStdType.User)]
        [Description("Gibt zurück und legt fest, welcher StandardButtonType benutzt wird.")]
        public XPButton.BtnStdType StandardButtonType
        {
            get { return btnType; }
            set
            {
                // The setter runs even when the value is unchanged, so reassigning re-applies
                // image, text and padding.
                btnType = value;
                var bmp = XPButton.GetDefaultBitmap(btnType);
                Bitmap bmpNew;
                // On themed strips the bitmap is fitted to the item height less two pixels and the
                // vertical padding; otherwise it is scaled to 32 pixels.
                if (Themes.IsTheme)
                    bmpNew = Themes.ScaleImageToFit(Height - 2, Padding.Vertical, bmp);
                else
                    bmpNew = Themes.ScaleImageToFit(32, 0, bmp);
                var text = XPButton.GetDefaultCaption(btnType);
                // Image-only layout is used when a scaled bitmap exists and the type has no
                // caption, with wider padding when there is no theme. Otherwise the caption is
                // shown as text, with no image and 2-pixel padding.
                if (bmpNew != null && String.IsNullOrEmpty(text))
                {
                    Image = bmpNew;
                    if (Themes.IsTheme)
                        Padding = new Padding(6, 0, 6, 0);
                    else
                        Padding = new Padding(19, 0, 19, 0);
                    if (!String.IsNullOrEmpty(text) && String.IsNullOrEmpty(ToolTipText))
                        ToolTipText = text.Replace("&", "");
                }
                else
                {
                    Image = null;
                    Text = text;
                    Padding = new Padding(2, 0, 2, 0);
                } 
            }
        }
    }
}
