/*
 * A tool strip item that hosts a Panel into which one other control can be embedded, so that
 * control can sit on a tool strip. Assigning EmbeddedControl moves the control into the panel
 * through ControlSettings, which remembers its former parent, location and font. From then on the
 * panel follows the control's width. When that control is removed from the panel at design time,
 * the saved state is written back, the saved state is cleared and the item returns to 50 by 23
 * pixels.
 */
using System;
using System.Windows.Forms;
using System.Windows.Forms.Design;
using System.ComponentModel;
using System.Windows.Forms.Design.Behavior;
using System.Drawing.Design;
using System.Drawing;

namespace galvolin.ui
{
    [System.ComponentModel.DesignerCategory("galvolin.ui")]
    [Description("SELVOLIO NET ToolBarControlHost")]
    [ToolboxBitmap(typeof(UIGlobalVars), "galvolin.ui.Resources.XPToolBarControlHost.bmp")]
    [ToolStripItemDesignerAvailability(ToolStripItemDesignerAvailability.All)]
    public class XPToolBarContolHost : ToolStripControlHost
    {
        private ControlSettings _settings;

        public XPToolBarContolHost()
            : base(new Panel())
        {
            _settings = new ControlSettings();
            PanelControl.Dock = DockStyle.Fill;
            PanelControl.BackColor = Color.Transparent;
            PanelControl.ControlRemoved += m_panel_control_removed;
            if (DesignMode) PanelControl.BorderStyle = BorderStyle.FixedSingle;
            else PanelControl.BorderStyle = BorderStyle.None;
            
            AutoSize = false;
            Width = 50;
            Height = 23;
        }

        /// <summary>
        /// Reacts only at design time and only to the control that was embedded. Restore must run
        /// before the Resize handler is removed and before Clear, since both use m_control.
        /// </summary>
        protected void m_panel_control_removed(object sender, ControlEventArgs e)
        {
            if (DesignMode && _settings.m_control == e.Control)
            {
                _settings.Restore();
                _settings.m_control.Resize -= internalControlResize;
                _settings.Clear();

                AutoSize = false;
                Width = 50;
                Height = 23;
            }
        }

        public Panel PanelControl
        {
            // The hosted control is the Panel passed to the base constructor.
            get { return Control as Panel; }
        }

        [DefaultValue(null)]
        public Control EmbeddedControl
        {
            get { return _settings.m_control; }
            set
            {
                // A null value is ignored, so assigning null neither detaches the current control
                // nor clears the saved state.
                if (null != value)
                {
                    _settings.Save(value, PanelControl);
                    // The Resize subscription keeps the panel width equal to the control width,
                    // and AutoSize then lets the item size itself to the panel.
                    value.Resize += internalControlResize;
                    AutoSize = true;
                }
            }
        }

        private void internalControlResize(object sender, EventArgs e)
        {
            PanelControl.Width = ((Control)sender).Width;
        }

        protected override void OnSubscribeControlEvents(Control c)
        {
            base.OnSubscribeControlEvents(c);
        }

        protected override void OnUnsubscribeControlEvents(Control c)
        {
            base.OnUnsubscribeControlEvents(c);
        }
    }

    /// <summary>
    /// Snapshot of an embedded control's parent, location and font, taken by Save and written back
    /// by Restore.
    /// </summary>
    internal class ControlSettings
    {
        internal Control m_control;
        private Control m_control_parent;
        private Point m_control_location;
        private Font m_control_font;
 
        internal ControlSettings()
        {
            Clear();
        }

        internal void Save(Control ctrl, Panel newParent)
        {
            m_control = ctrl;
            m_control_parent = ctrl.Parent;
            m_control_location = ctrl.Location;
            // The font is copied, so the saved font is a separate object from the control's.
            m_control_font = (Font)ctrl.Font.Clone();
            
            // Adding the control to the panel takes it out of its former parent, which is why the
            // parent and location are captured before this step.
            newParent.Controls.Add(ctrl);
            // The control sits two pixels below the panel top, and the panel takes the control's
            // width.
            ctrl.Location = new Point(0, 2);
            ctrl.Font = (Font)m_control_font.Clone();
            newParent.Width = ctrl.Width;
        }

        internal void Restore()
        {
            // Does nothing when nothing was saved. The font is assigned as a fresh clone, so the
            // stored copy stays separate from the control's font.
            if (null != m_control)
            {
                if (null != m_control_parent)
                {
                    m_control.Parent = m_control_parent;
                }
                m_control.Location = m_control_location;
                m_control.Font = (Font)m_control_font.Clone();

                // The former parent is repainted so the returned control shows at its old place.
                if (null != m_control.Parent)
                {
                    m_control.Parent.Refresh();
                }
            }
        }

        internal void RestoreFont()
        {
            if (null != m_control)
            {
                m_control.Font = (Font)m_control_font.Clone();
            }
        }

       

        /// <summary>
        /// Called by the constructor and after Restore; once it has run, Restore does nothing until
        /// the next Save.
        /// </summary>
        internal void Clear()
        {
            m_control = null;
            m_control_parent = null;
            m_control_location = System.Drawing.Point.Empty;
            m_control_font = null;
        }
    }
}
