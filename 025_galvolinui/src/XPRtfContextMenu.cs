/*
 * A context menu whose only item is an XPRtfContextControl hosted in a ToolStripControlHost, with
 * image margin, tooltips and all paddings turned off so the menu is sized to the toolbar. Setting
 * rtfControl passes the rich-text control through to the hosted toolbar.
 */
using System.Windows.Forms;
using System.ComponentModel;


namespace galvolin.ui
{
    public class XPRtfContextMenu : ContextMenuStrip
    {
        private XPRtfContextControl _rtfContextControl;

        public XPRtfContextMenu()
        {
            _rtfContextControl = new XPRtfContextControl();
            // Wrapping the UserControl lets it sit inside the strip as a normal menu item.
            ToolStripControlHost tscItem = new ToolStripControlHost(_rtfContextControl);
            tscItem.Padding = new Padding(0, 0, 0, 0);
            tscItem.Margin = new Padding(0, 0, 0, 0);

            this.ShowItemToolTips = false;
            this.ShowImageMargin = false;
            this.Padding = new Padding(0, 0, 0, 0);
            this.Margin = new Padding(0, 0, 0, 0);
            this.AutoSize = true;
            this.DropShadowEnabled = true;
            this.Items.Add(tscItem);

            this.Opening += _contextMenuStripe_Opening;
        }


        void _contextMenuStripe_Opening(object sender, CancelEventArgs e)
        {
        }

        /// <summary>
        /// Forwards to the hosted toolbar, which subscribes to the control's selection changes.
        /// </summary>
        public XPRtf rtfControl
        {
            get { return _rtfContextControl.rtfControl; }
            set { _rtfContextControl.rtfControl = value; }
        }


    }
}
