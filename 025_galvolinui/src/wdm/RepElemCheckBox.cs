/*
 * A checkbox for variable elements that mirrors its state as the text "1" or "0", both in its own
 * Text and in the RepElementVariable held in Tag. OnTextChanged works the other way: text "1"
 * checks the box and anything else clears it, so the text-based value path in FormularEditPage can
 * drive it. Mouse-wheel events are handed two parents up, to the FormularEdit.
 */
using System;
using System.Windows.Forms;
using System.Drawing;

namespace galvolin.ui.wdm
{
  [System.Drawing.ToolboxBitmap(typeof(UIGlobalVars), "galvolin.ui.Resources.XPTextBox.bmp")]
  [System.ComponentModel.Description("SELVOLIO NET CheckBox")]
  internal class RepElemCheckBox : CheckBox
  {
    /// <summary>
    /// A counter shared by all instances, giving each one a distinct Name: xEingabe0, xEingabe1 and
    /// so on.
    /// </summary>
    static int ctrlNr;

    public RepElemCheckBox()
    {
      this.AutoSize = false;
      this.Visible = true;
      this.GotFocus += new EventHandler(tbGotFocus);
      this.LostFocus += new EventHandler(tbLostFocus);
      this.MouseWheel += new MouseEventHandler(tbMouseWheel);
      this.Name = "xEingabe" + ctrlNr.ToString();
      ctrlNr++;
    }

    protected void tbMouseWheel(object sender, MouseEventArgs e)
    {
      CheckBox tb = (CheckBox)sender;
      // Assumes the parent is the page and the page's parent is a FormularEdit; the cast throws
      // otherwise.
      FormularEdit fep = (FormularEdit)tb.Parent.Parent;
      fep.DoMouseWheel(e);
    }

    private void tbGotFocus(object sender, EventArgs e)
    {
    }

    protected void tbLostFocus(object sender, EventArgs e)
    {      
    }

    internal bool setTextSilent;
    protected override void OnCheckedChanged(EventArgs e)
    {
      base.OnCheckedChanged(e);
      if (this.Checked)
      {
        this.Text = "1";
        if (this.Tag != null)
          ((RepElementVariable)this.Tag).Text = "1";
      }
      else
      {
        this.Text = "0";
        if (this.Tag != null)
          ((RepElementVariable)this.Tag).Text = "0";
      }

      // The OnTextChanged override below never calls the base, so this is the only place
      // TextChanged listeners such as elemTextChanged are notified.
      base.OnTextChanged(new EventArgs());
    }

    protected override void OnTextChanged(EventArgs e)
    {
      // Example: "1" checks the box, while "", "0" or "yes" clear it. Changing Checked runs
      // OnCheckedChanged, which rewrites Text as "1" or "0" and raises TextChanged.
      if(!string.IsNullOrEmpty( Text)&& Text == "1")
      {
        if (!this.Checked)
          Checked = true;
      }
      else
      {
        if (Checked)
          Checked = false;
      }
    }
  }
}
