/*
 * Draws a horizontal line from Left to Left + Width at Top, ignoring Height, with the thickness
 * read from Text.
 */
namespace galvolin.ui.wdm
{
    using System.Drawing;
    using System.Windows.Forms;

    internal class RepElementLineHoriz : RepElemenetBaseClass
    {
        public RepElementLineHoriz(RepElemenetBaseData elemData) :
            base(elemData)
        {
        }

        public override void PaintOn(Graphics g, bool screen)
        {
            try
            {
                // Text holds the thickness; anything float.Parse rejects, including null, falls
                // back to width 1.
                mPen.Width = float.Parse(Text);
            }
            catch
            {
                mPen.Width = 1;
            }
            g.DrawLine(mPen, Left, Top, Left + Width, Top);
        }

    }
}
