/*
 * Paints a rectangle outline over the background fill decoded from Specials, using Text as the
 * border thickness.
 */
namespace galvolin.ui.wdm
{
    using System.Drawing;
    using System.Windows.Forms;
    using talrevik.central.global.definitions;

    internal class RepElementRectangle : RepElemenetBaseClass
    {
        public RepElementRectangle(RepElemenetBaseData elemData) :
            base(elemData)
        {
        }

        public override void PaintOn(Graphics g, bool screen)
        {
            try
            {
                // The background is painted first so the outline is drawn on top of the fill.
                Color fore_color = draw_background(g);

                mPen.Width = float.Parse(Text);

                g.DrawRectangle(mPen, Left, Top, Width, Height);
            }
            catch
            {
                // When Text is not a number the outline is skipped, the fill already painted
                // stays, and Text is shown in a message box.
                System.Windows.Forms.MessageBox.Show(Text);
            }
        }

    }
}
