/*
 * A flat tool strip renderer drawn from theme colours. Backgrounds use Themes.Act.BackBrush,
 * checked buttons UIGlobalVars.DefaultCheckedBrush, and highlighted menu items
 * UIBrushes.MenuHighlight. Borders and check marks use pens in
 * UIGlobalVars.DefaultBorderColorDark. Check marks are drawn as two anti-aliased lines instead of
 * an image, in white when the item is selected. Menu item text switches between the highlight text
 * colour and the theme fore colour, and submenu arrows take the item's fore colour.
 */
using System.ComponentModel;
using System.Windows.Forms;
using System.Drawing;
using System.Drawing.Design;
using System.Drawing.Drawing2D;

namespace galvolin.ui
{
    [System.ComponentModel.DesignerCategory("galvolin.ui")]
    [ToolboxBitmap(typeof(UIGlobalVars), "galvolin.ui.Resources.XPToolBarCtl.bmp")]
    [Description("SELVOLIO NET ToolBarRendererBW")]
    class XPToolBarRendererBW : ToolStripRenderer
    {
        /// <summary>
        /// The pens are created once per renderer, and the two check pens are two pixels wide.
        /// </summary>
        private Pen penBorder;
        private Pen penCheck;
        private Pen penCheckSeleceted;

        public XPToolBarRendererBW()
        {
            penBorder = new Pen(UIGlobalVars.DefaultBorderColorDark);
            penCheck = new Pen(UIGlobalVars.DefaultBorderColorDark);
            penCheck.Width = 2;
            penCheckSeleceted = new Pen(Color.White);
            penCheckSeleceted.Width = 2;
        }

        protected override void OnRenderToolStripBackground(ToolStripRenderEventArgs e)
        {
            // Only a strip of exactly type XPToolBar is painted; for any other strip nothing is
            // drawn.
            if (e.ToolStrip.GetType() != typeof(XPToolBar))
                return;
            var rect = new RectangleF(0, 0, e.ToolStrip.Bounds.Width, e.ToolStrip.Bounds.Height);
            e.Graphics.FillRectangle(Themes.Act.BackBrush, rect);
            // Without an active theme, a line is drawn two pixels above the strip bottom across
            // the affected width.
            if (!Themes.IsTheme)
                e.Graphics.DrawLine(this.penBorder, 0, e.ToolStrip.Bounds.Height - 2, e.AffectedBounds.Width,
                e.ToolStrip.Bounds.Height - 2);
        }

        protected override void OnRenderItemCheck(ToolStripItemImageRenderEventArgs e)
        {
            // get values we need to overlay...
            var rect = e.ImageRectangle;
            // The tick starts at the left middle inset by checkSize, goes down to just left of
            // centre near the bottom, then up to the top right. For a 16x16 rectangle at (2,3),
            // posy is 4 and the points are (5,12), (9,17) and (15,7); checkSize/2 is 1 by integer
            // division.
            int posx = rect.X;
            int posy = rect.Y + 1;
            int checkSize = 3;

            e.Graphics.SmoothingMode = SmoothingMode.AntiAlias;
            
            Pen pc = penCheck;
            // A selected item has a highlighted background, so the tick switches to the white pen.
            if (e.Item.Selected)
            {
                pc = penCheckSeleceted;
            }

            e.Graphics.DrawLine(pc,
                posx + checkSize, posy + rect.Height / 2,   
                posx + rect.Width / 2 - checkSize / 2, posy + rect.Height - checkSize);
            e.Graphics.DrawLine(pc,
                posx + rect.Width / 2 - checkSize / 2, posy + rect.Height - checkSize, posx + rect.Width - checkSize,
                posy + checkSize);


        }

        protected override void OnRenderDropDownButtonBackground(ToolStripItemRenderEventArgs e)
        {
            // A pressed drop-down button gets only the theme background without a border; on a
            // drop-down or under the mouse, a border is added.
            if (e.Item.Pressed)
            {
                var rect = new Rectangle(0, 0, e.Item.Width - 1, e.Item.Height - 1);
                e.Graphics.FillRectangle(Themes.Act.BackBrush, rect);
            }
            else if (e.Item.IsOnDropDown || e.Item.Selected)
            {
                var rect = new Rectangle(0, 0, e.Item.Width - 1, e.Item.Height - 1);
                e.Graphics.FillRectangle(Themes.Act.BackBrush, rect);
                e.Graphics.DrawRectangle(penBorder, rect);
            }
            else
            {
                base.OnRenderDropDownButtonBackground(e);
            }
        }

        protected override void OnRenderItemText(ToolStripItemTextRenderEventArgs e)
        {
            // Only menu items are recoloured. The item's own ForeColor property is changed, so the
            // colour stays on the item after painting.
            var it = (e.Item as ToolStripMenuItem);
            if (it != null)
            {
                it.ForeColor = (it.Selected) ?
                               UIBrushes.HighlightText.Color :
                               Themes.Act.ForeColor;
            }
            base.OnRenderItemText(e);
        }

        protected override void OnRenderArrow(ToolStripArrowRenderEventArgs e)
        {
            var it = (e.Item as ToolStripMenuItem);
            if (it != null)
            {
                // The arrow takes the item's fore colour, which OnRenderItemText sets according to
                // the selection state.
                e.ArrowColor = it.ForeColor;
            }
            base.OnRenderArrow(e);
        }

        protected override void OnRenderMenuItemBackground(ToolStripItemRenderEventArgs e)
        {
            // The full item height is filled here, since no border is drawn around menu items.
            var rect = new Rectangle(0, 0, e.Item.Width - 1, e.Item.Height);
            // are we over it?  
            if (e.Item.Selected)
            {
                e.Graphics.FillRectangle(UIBrushes.MenuHighlight, rect);
            }
            else
            {
                e.Graphics.FillRectangle(Themes.Act.BackBrush, rect);
            }
        }

        protected override void OnRenderButtonBackground(ToolStripItemRenderEventArgs e)
        {
            // Checked or pressed buttons get the checked brush with a border, and hovered ones get
            // the theme background with a border. Width and height are one less than the item so
            // the border stays inside.
            if (((ToolStripButton)e.Item).Checked || e.Item.Pressed)
            {
                // get some sizes
                var width = e.Item.Width - 1;
                var height = e.Item.Height - 1;
                var rect = new Rectangle(0, 0, width, height);
                e.Graphics.FillRectangle(UIGlobalVars.DefaultCheckedBrush, rect);
                e.Graphics.DrawRectangle(penBorder, rect);
            }
            // only over it?
            else if (e.Item.Selected)
            {
                // get some sizes
                var width = e.Item.Width - 1;
                var height = e.Item.Height - 1;
                var rect = new Rectangle(0, 0, width, height);
                e.Graphics.FillRectangle(Themes.Act.BackBrush, rect);
                e.Graphics.DrawRectangle(penBorder, rect);
            }
            else
            {
                base.OnRenderButtonBackground(e);
            }
        }
    }
}
