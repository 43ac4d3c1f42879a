/*
 * A tool strip drop-down button that takes its image or caption from a standard button type via
 * XPButton, scaling the image down in steps by item height. ImageScaling and DisplayStyle are
 * redeclared so the designer lists them under galvolin.ui, with defaults matching the constructor.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace galvolin.ui
{
    [System.ComponentModel.DesignerCategory("galvolin.ui")]
    [Description("SELVOLIO NET ToolBarDropDownButton")]
    [ToolboxBitmap(typeof (UIGlobalVars), "galvolin.ui.Resources.XPToolBarDropDownButton.bmp")]
    public class XPToolBarDropDownButton : ToolStripDropDownButton
    {
        public XPToolBarDropDownButton()
        {
            ImageScaling = ToolStripItemImageScaling.None;
            DisplayStyle = ToolStripItemDisplayStyle.ImageAndText;
            StandardButtonType = XPButton.BtnStdType.User;
        }

        [Category("galvolin.ui")]
        [DefaultValue(ToolStripItemImageScaling.None)]
        public new ToolStripItemImageScaling ImageScaling
        {
            get { return base.ImageScaling; }
            set { base.ImageScaling = value; }
        }

        [Category("galvolin.ui")]
        [DefaultValue(ToolStripItemDisplayStyle.ImageAndText)]
        public override ToolStripItemDisplayStyle DisplayStyle
        {
            get { return base.DisplayStyle; }
            set { base.DisplayStyle = value; }
        }

        private XPButton.BtnStdType btnType;
        [Category("galvolin.ui")]
        [DefaultValue(XPButton.BtnStdType.User)]
        [Description("Gibt zurück und legt fest, welcher StandardButtonType benutzt wird.")]
        public XPButton.BtnStdType StandardButtonType
        {
            get { return btnType; }
            set
            {
                // Work happens only when the type changes, so assigning the same value again
                // leaves image and text untouched.
                if (btnType != value)
                {
                    btnType = value;
                        var bmp = XPButton.GetDefaultBitmap(btnType);
                    var text = XPButton.GetDefaultCaption(btnType);
                    // Without a default bitmap, the caption is used as the button text instead of
                    // an image.
                    if (bmp != null)
                    {
                        // The bitmap is resized by item height: below 26 to 16x16, below 32 to
                        // 20x20, below 40 to 26x26. From 40 up it keeps its own size, and a height
                        // of 30 gives 20x20.
                        if (Height < 26)
                        {
                            bmp = new Bitmap(bmp, new Size(16, 16));
                        }
                        else if (Height < 32)
                        {
                            bmp = new Bitmap(bmp, new Size(20, 20));
                        }
                        else if (Height < 40)
                        {
                            bmp = new Bitmap(bmp, new Size(26, 26));
                        }
                        Image = bmp;
                        // The caption becomes the tooltip, with "&" mnemonic markers removed, only
                        // when no tooltip was set.
                        if (!String.IsNullOrEmpty(text) && String.IsNullOrEmpty(ToolTipText))
                            ToolTipText = text.Replace("&", "");
                    }
                    else
                        Text = text;
                }
            }
        }
    }
}
