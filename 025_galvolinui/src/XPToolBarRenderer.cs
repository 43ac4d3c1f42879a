/*
 * A professional tool strip renderer that paints XPToolBar backgrounds with a vertical
 * light-to-dark blue gradient. Pressed, checked and hovered buttons and drop-down buttons get an
 * orange gradient with a black one-pixel border. Items in any other state fall back to the base
 * professional rendering.
 */
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Windows.Forms;

namespace galvolin.ui
{
    [System.ComponentModel.DesignerCategory("galvolin.ui")]
    [ToolboxBitmap(typeof(UIGlobalVars), "galvolin.ui.Resources.XPToolBarCtl.bmp")]
    [Description("SELVOLIO NET ToolBarRenderer")]
    internal class XPToolBarRenderer : ToolStripProfessionalRenderer
    {
        /// <summary>
        /// Top and bottom colours of the tool strip background gradient.
        /// </summary>
        private Color ToolStripBackgroundColor1 = Color.FromArgb(224, 237, 255);
        private Color ToolStripBackgroundColor2 = Color.FromArgb(132, 171, 227);

        /// <summary>
        /// Hover gradient, light at the top and orange at the bottom. The checked colours are the
        /// same two in reverse order, so checked and pressed items show the gradient upside down.
        /// </summary>
        private Color ButtonBackgroundColor2 = Color.FromArgb(239, 157, 33);
        private Color ButtonBackgroundColor1 = Color.FromArgb(255, 237, 224);

        private Color ButtonCheckedBackgroundColor1 = Color.FromArgb(239, 157, 33);
        private Color ButtonCheckedBackgroundColor2 = Color.FromArgb(255, 237, 224);

        /// <summary>
        /// Reassigned with a new gradient brush on each background paint.
        /// </summary>
        private Brush brushBackground;

        private Pen penBorder = Pens.Black;

        protected override void OnRenderToolStripBackground(ToolStripRenderEventArgs e)
        {
            // An exact type check: only XPToolBar itself, not a derived type, gets the gradient.
            // For any other strip nothing is painted, not even the base background.
            if (e.ToolStrip.GetType() != typeof(XPToolBar))
                return;
            var rect = new RectangleF(0,0,e.ToolStrip.Bounds.Width,e.ToolStrip.Bounds.Height);
            brushBackground = new LinearGradientBrush(rect,
                ToolStripBackgroundColor1,
                ToolStripBackgroundColor2,
                LinearGradientMode.Vertical);
            e.Graphics.FillRectangle(brushBackground, rect);
        }

        protected override void OnRenderDropDownButtonBackground(ToolStripItemRenderEventArgs e)
        {
            if (e.Item.Pressed)
            {
                // The rectangle is one pixel smaller than the item because DrawRectangle covers
                // width+1 by height+1 pixels, which keeps the border inside the item.
                var rect = new Rectangle(0, 0, e.Item.Width - 1, e.Item.Height - 1);

                brushBackground = new LinearGradientBrush(rect,
                    ButtonCheckedBackgroundColor1,
                    ButtonCheckedBackgroundColor2,
                    LinearGradientMode.Vertical);
                e.Graphics.FillRectangle(brushBackground, rect);
                e.Graphics.DrawRectangle(penBorder, rect);
            }
            else if (e.Item.IsOnDropDown || e.Item.Selected)
            {
                // An item on a drop-down or under the mouse gets the hover gradient, light at the
                // top.
                var rect = new Rectangle(0, 0, e.Item.Width - 1, e.Item.Height - 1);

                brushBackground = new LinearGradientBrush(rect,
                    ButtonBackgroundColor1,
                    ButtonBackgroundColor2,
                    LinearGradientMode.Vertical);
                e.Graphics.FillRectangle(brushBackground, rect);
                e.Graphics.DrawRectangle(penBorder, rect);
            }
            else
            {
                base.OnRenderDropDownButtonBackground(e);
            }
        }

        protected override void OnRenderButtonBackground(ToolStripItemRenderEventArgs e)
        {
            // Checked or pressed takes priority over hover and uses the reversed, orange-at-top
            // gradient.
            if (((ToolStripButton)e.Item).Checked || e.Item.Pressed)
            {
                paintButtonBackground(e.Graphics, e.Item.Width - 1, e.Item.Height - 1, ((ToolStripButton)e.Item).Checked || e.Item.Pressed, e.Item.Selected);

                var rect = new Rectangle(0, 0, e.Item.Width - 1, e.Item.Height - 1);
                brushBackground =
                    new LinearGradientBrush(rect,
                    ButtonCheckedBackgroundColor1,
                    ButtonCheckedBackgroundColor2,
                    LinearGradientMode.Vertical);
                e.Graphics.FillRectangle(brushBackground, rect);
                e.Graphics.DrawRectangle(penBorder, rect);
            }
            // only over it?
            else if (e.Item.Selected)
            {
                var rect = new Rectangle(0, 0, e.Item.Width - 1, e.Item.Height - 1);

                brushBackground = new LinearGradientBrush(rect,
                    ButtonBackgroundColor1,
                    ButtonBackgroundColor2,
                    LinearGradientMode.Vertical);
                e.Graphics.FillRectangle(brushBackground, rect);
                e.Graphics.DrawRectangle(penBorder, rect);
            }
            else
            {
                base.OnRenderButtonBackground(e);
            }
        }


        private void paintButtonBackground(Graphics g, int width, int height, bool btnChecked, bool btnSelected)
        {
        }
    }
}
