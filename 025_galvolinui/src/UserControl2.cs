/*
 * Combines a filling text box with a ▼ button that toggles the combo box drop-down, and on each
 * resize copies the text box font and width to the combo box and buttons.
 */
using System;
using System.Drawing.Design;
using System.Windows.Forms.Design;
using System.Drawing;
using System.Windows.Forms;
using galvolin.common.contracts;

namespace galvolin.ui
{
    public partial class UserControl2 : UserControl
    {
        public UserControl2()
        {
            InitializeComponent();
            this.MinimumSize = new Size(40, xpTextBox1.Height + 1);
            xpTextBox1.AutoSizeFont = true;
            xpTextBox1.Height = this.Height;
        }

        protected override void OnResize(EventArgs e)
        {
            base.OnResize(e);
            // Height is set before the font is copied, so the others get the text box font as it
            // is after resizing.
            xpTextBox1.Height = this.Height;
            xpComfoBase1.Font = xpTextBox1.Font;
            xpComfoBase1.Width = xpTextBox1.Width;
            xpButton2.Font = xpTextBox1.Font;
            xpButton1.Font = xpTextBox1.Font;
            // Buttons are kept square.
            xpButton2.Width = this.Height;
            xpButton1.Width = this.Height;
        }

        private void xpButton1_Click(object sender, EventArgs e)
        {
            xpComfoBase1.DroppedDown = !xpComfoBase1.DroppedDown;
        }

    }

}
