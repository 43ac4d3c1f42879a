/*
 * A fixed-size WinForms button that shows only a centred image from the UI resources, with its
 * text cleared.
 */
using System.Drawing;
using System.Windows.Forms;

namespace galvolin.ui.ComfoBtnEdit
{
  public class BtnEdit : Button
  {
    #pragma warning disable 0108
    public BtnEdit()
    {
      this.SetStyle(ControlStyles.FixedWidth, true);
      this.SetStyle(ControlStyles.FixedHeight, true);

      Image = ResUI.dreiPunkte;
      ImageAlign = ContentAlignment.MiddleCenter;
      Text = "";
      this.TextImageRelation = TextImageRelation.ImageAboveText;
    }
  }
}
