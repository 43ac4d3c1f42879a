/*
 * Builds a text box with a flat 30 by 25 pixel "..." button docked to its right edge, whose clicks
 * go to intern_BtnClick. XPTextAndButtonColumn installs XPTextAndButtonCell as its cell template.
 */
using System;
using System.Windows.Forms;

namespace galvolin.ui
{
    internal class TextAndButton : XPTextBox
    {
        private XPButton btn;
        private const bool bShowButton = true;

        public TextAndButton()
        {
            btn = new XPButton(XPButton.BtnStyle.Flat, XPButton.BtnStdType.User, new System.EventHandler(intern_BtnClick), true);
            btn.Width = 30;
            btn.Height = 25;
            btn.Text = "...";
            btn.Dock = System.Windows.Forms.DockStyle.Right;
            Controls.Add(btn);
        }

        public void intern_BtnClick(Object sender, System.EventArgs e)
        {
        }
    }

    public class XPTextAndButtonColumn : System.Windows.Forms.DataGridViewColumn
    {
        public XPTextAndButtonColumn()
        {
            CellTemplate = new XPTextAndButtonCell();
        }
    }
}
