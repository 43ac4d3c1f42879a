/*
 * Draws a vertical line from Top to Top + Height at Left, ignoring Width, with the pen width
 * parsed from Text.
 */
namespace galvolin.ui.wdm
{
    using System.Drawing;
    using System.Windows.Forms;
    using talrevik.central.global.definitions;

    internal class RepElementLineVert : RepElemenetBaseClass
    {
        public RepElementLineVert(RepElemenetBaseData elemData) :
            base(elemData)
        {
        }

        public override void PaintOn(Graphics g, bool screen)
        {
            try
            {
                // Text that float.Parse rejects, such as an empty or null string, gives a 1-unit
                // line instead.
                mPen.Width = float.Parse(Text);
            }
            catch
            {
                mPen.Width = 1;
            }
            
            g.DrawLine(mPen, Left, Top, Left, Top + Height);
        }

    }
}
