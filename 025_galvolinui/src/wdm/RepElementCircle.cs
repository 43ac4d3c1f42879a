/*
 * Draws an ellipse element using its Text parsed as the pen width, so the Text must hold a number.
 */
using System.Drawing;

namespace galvolin.ui.wdm
{
  class RepElementCircle : RepElemenetBaseClass
  { 
    public RepElementCircle(RepElemenetBaseData elemData) : base(elemData) { }

    public override void PaintOn(Graphics g, bool screen)
    {
      mPen.Width = float.Parse(Text);
      g.DrawEllipse(mPen, Left+4, Top, Width + 1, Height + 1);
    }
  }
}
