/*
 * Extends the PDFNet viewer control with one-time library setup, default rendering options, a zoom
 * and fit context menu, and keyboard shortcuts. The static constructor configures PDFNet before
 * the first instance exists. InitializeInternal then applies the rendering options and builds the
 * menu. It must run before any right click, because ShowContextMenu uses the menu it creates. Menu
 * clicks and keys both route to the ProcessCmd_ methods, which change the zoom or page view mode
 * of the control itself.
 */
namespace SELVOLIO.SA.Controls
{
    using System.ComponentModel;
    using System.Diagnostics;
    using System.Drawing;
    using System.Windows.Forms;
    using pdftron.PDF;

    internal class PDFTron_PDFViewCtrlEx : PDFViewCtrl
    {
        /// <summary>
        /// License key passed to PDFNet.Initialize.
        /// </summary>
        private const string LICKEY = "YOUR_PDFNET_LICENSE_KEY";

        /// <summary>
        /// Runs once, before the first instance is constructed and so before the base PDFViewCtrl
        /// constructor. The library is therefore initialized and configured by the time any viewer
        /// exists.
        /// </summary>
        static PDFTron_PDFViewCtrlEx()
        {
            // >> Note:
            //   >> This method MUST be called before any other PDFNet APIs
            pdftron.PDFNet.Initialize(LICKEY);
            // >> Note: Explicitly set up color management.
            //   >> With this option the user has the control for the color management.
            pdftron.PDFNet.SetColorManagement(pdftron.PDFNet.CMSType.e_lcms);
            // Disable the default disk-caching system in PDFNet. 
            // If a custom caching system has been implemented the below method should be called to cancel 
            // the default caching system.
            // Otherwise the first log on will create an encrypted database that would cost both time and performance.
            pdftron.PDFNet.SetDefaultDiskCachingEnabled(false);
        }

        #region Construction

        public PDFTron_PDFViewCtrlEx() : this(false)
        {
        }

        public PDFTron_PDFViewCtrlEx(bool compatibility) : base(compatibility)
        {
        }
        #endregion

        #region Properties

        /// <summary>
        /// Reports focusability as just Enabled; Focus below depends on it.
        /// </summary>
        public bool CanFocus
        {
            get
            {
                return this.Enabled;
            }
        }
        #endregion

        private ContextMenuStrip _contextMenuStrip = null;

        #region Methods
        /// <summary>
        /// Hides Control.Focus. When the control is enabled, it calls PDFNet's SetFocus and reports
        /// true without checking a result. When the control is disabled, it does nothing and
        /// returns false.
        /// </summary>
        public new bool Focus()
        {
            bool isFocused = false;

            if (this.CanFocus)
            {
                this.SetFocus();
                isFocused = true;
            }

            return isFocused;
        }

        /// <summary>
        /// Called from PDFTronViewCtrlHelper.SetViewCtrlExProperties. It applies the rendering
        /// defaults first, then builds the menu that right clicks show.
        /// </summary>
        public void InitializeInternal()
        {
            this.InitializeProperties();

            this.InitializeContextMenu();
        }

        private void InitializeContextMenu()
        {
            ToolStripMenuItem itm = null;

            // When the control is sited, the strip is created with its Container so it is disposed
            // along with that container. Otherwise it is a free-standing strip.
            if (Container != null)
            {
                _contextMenuStrip = new ContextMenuStrip(Container);
            }
            else
            {
                _contextMenuStrip = new ContextMenuStrip();
            }

            _contextMenuStrip.DropShadowEnabled = true;
            // Item images are drawn scaled to this 24x24 size.
            _contextMenuStrip.ImageScalingSize = new System.Drawing.Size(24, 24);

            itm = new ToolStripMenuItem("Vergrößern");
            itm.Click += (s1, e1) =>
            {
                this.ProcessCmd_ZoomIn();
            };
            itm.Name = "mnuZoomIn";
            itm.Image = Properties.Resources.o_zoom_in_32x32;
            // ShortcutKeyDisplayString only labels the item; ProcessCmdKey handles the actual key.
            itm.ShortcutKeyDisplayString = "+";
            _contextMenuStrip.Items.Add(itm);

            itm = new ToolStripMenuItem("Verkleinern");
            itm.Click += (s1, e1) =>
            {
                this.ProcessCmd_ZoomOut();
            };
            itm.Name = "mnuZoomOut";
            itm.Image = Properties.Resources.o_zoom_out_32x32;
            itm.ShortcutKeyDisplayString = "-";
            _contextMenuStrip.Items.Add(itm);

            itm = new ToolStripMenuItem("Ganze Seite");
            itm.Click += (s1, e1) =>
            {
                this.ProcessCmd_FitPage();
            };
            itm.Name = "mnuFitPage";
            itm.Image = Properties.Resources.o_fit_to_size_32x32;
            itm.ShortcutKeyDisplayString = "Strg + 0";
            _contextMenuStrip.Items.Add(itm);

            itm = new ToolStripMenuItem("Fensterbreite");
            itm.Click += (s1, e1) =>
            {
                this.ProcessCmd_FitWidth();
            };
            itm.Name = "mnuFitWidth";
            itm.Image = Properties.Resources.o_fit_to_width_32x32;
            itm.ShortcutKeyDisplayString = "Strg + 2";
            _contextMenuStrip.Items.Add(itm);

            itm = new ToolStripMenuItem("Fensterhöhe");
            itm.Click += (s1, e1) =>
            {
                this.ProcessCmd_FitHeight();
            };
            itm.Name = "mnuFitHeight";
            itm.Image = Properties.Resources.o_fit_to_height_32x32;
            itm.ShortcutKeyDisplayString = "Strg + 3";
            _contextMenuStrip.Items.Add(itm);
        }

        private void InitializeProperties()
        {
            // Links are not activated on click, and URL text is not extracted.
            this.EnableLinkActivation(false);
            this.SetAntiAliasing(true);
            this.SetBackgroundColor(System.Drawing.Color.White);
            this.SetImageSmoothing(true);
            this.SetPageBorderVisibility(true);
            // These are the starting modes. The helper later switches documents over 2000 pages to
            // single page, and SetViewCtrlSettings replaces the view mode.
            this.SetPagePresentationMode(PDFViewCtrl.PagePresentationMode.e_single_continuous);
            this.SetPageViewMode(PDFViewCtrl.PageViewMode.e_fit_width);
            this.SetPathHinting(true);
            this.SetProgressiveRendering(true);
            this.SetThinLineAdjustment(true, true);
            this.SetUrlExtraction(false);
        }
        #endregion

        #region Events (Consumed)

        protected override void OnMouseUp(MouseEventArgs e)
        {
            // A right-button release opens the menu and returns without calling the base handler,
            // so the viewer never sees that release. Other buttons go to the base handler.
            if (e.Button == System.Windows.Forms.MouseButtons.Right)
            {
                var rect = this.GetChildWindowPosition();
                // The mouse coordinates are shifted by the top-left corner of the
                // GetChildWindowPosition rectangle, truncated to int, and used as a position on
                // this control. For example, a click at (40, 60) with the child at (5.7, 10.2)
                // shows the menu at (45, 70).
                ShowContextMenu(new System.Drawing.Point(e.X + (int)rect.x1, e.Y + (int)rect.y1));
                return;
            }

            base.OnMouseUp(e);
        }
        #endregion

        protected void ProcessCmd_ZoomIn()
        {
            // Each step grows the zoom by 25%, for example 1.0 to 1.25 to 1.5625. ZoomOut divides
            // by the same factor, so one step in and one step out return to the start. No bound is
            // applied here.
            this.SetZoom(this.GetZoom() * 1.25);
        }

        protected void ProcessCmd_ZoomOut()
        {
            this.SetZoom(this.GetZoom() / 1.25);
        }

        protected void ProcessCmd_FitPage()
        {
            this.SetPageViewMode(PDFViewCtrl.PageViewMode.e_fit_page);
        }

        protected void ProcessCmd_FitWidth()
        {
            this.SetPageViewMode(PDFViewCtrl.PageViewMode.e_fit_width);
        }

        protected void ProcessCmd_FitHeight()
        {
            this.SetPageViewMode(PDFViewCtrl.PageViewMode.e_fit_height);
        }

        /// <summary>
        /// Plus and minus work with or without Control. The fit commands use Control with the
        /// top-row or numpad digits 0, 2 and 3. Returning true marks a key as handled, so it is not
        /// passed on.
        /// </summary>
        protected override bool ProcessCmdKey(ref Message msg, Keys keyData)
        {
            switch (keyData)
            {
                case Keys.Add: // +
                case Keys.Oemplus:
                case Keys.Add | Keys.Control: // Zoom in
                case Keys.Oemplus | Keys.Control:
                    ProcessCmd_ZoomIn();
                    break;
                case Keys.Subtract: // -
                case Keys.OemMinus:
                case Keys.Subtract | Keys.Control: // Zoom out
                case Keys.OemMinus | Keys.Control:
                    ProcessCmd_ZoomOut();
                    break;
                case Keys.D0 | Keys.Control:
                case Keys.NumPad0 | Keys.Control:
                    ProcessCmd_FitPage();
                    break;
                case Keys.D2 | Keys.Control:
                case Keys.NumPad2 | Keys.Control:
                    ProcessCmd_FitWidth();
                    break;
                case Keys.D3 | Keys.Control:
                case Keys.NumPad3 | Keys.Control:
                    ProcessCmd_FitHeight();
                    break;
                // Arrow keys move the scroll position by 10 in the viewer's scroll units and log
                // the key in debug builds.
                case Keys.Up:
                    Debug.WriteLine("KEYS = " + keyData.ToString());
                    this.SetVScrollPos(this.GetVScrollPos() - 10.0);
                    break;
                case Keys.Down:
                    Debug.WriteLine("KEYS = " + keyData.ToString());
                    this.SetVScrollPos(this.GetVScrollPos() + 10.0);
                    break;
                case Keys.Left:
                    Debug.WriteLine("KEYS = " + keyData.ToString());
                    this.SetHScrollPos(this.GetHScrollPos() - 10.0);
                    break;
                case Keys.Right:
                    Debug.WriteLine("KEYS = " + keyData.ToString());
                    this.SetHScrollPos(this.GetHScrollPos() + 10.0);
                    break;
                // Page Up, Page Down, End and Home are the only keys left to the base viewer's own
                // handling.
                case Keys.Prior:
                case Keys.Next:
                case Keys.End:
                case Keys.Home:
                    Debug.WriteLine("KEYS = " + keyData.ToString());
                    return base.ProcessCmdKey(ref msg, keyData);
                // Every other key, including Tab and any modifier combination not listed, is
                // reported as handled and goes nowhere else.
                default:
                    Debug.WriteLine("KEYS = " + keyData.ToString());
                    return true; // eat it. key has been processed.
            }

            return true;
        }

        /// <summary>
        /// Depends on InitializeInternal having created the menu. The position is in this control's
        /// client coordinates.
        /// </summary>
        protected void ShowContextMenu(System.Drawing.Point position)
        {
            // UI: show
            _contextMenuStrip.Show(this, position);
        }
    }
}
