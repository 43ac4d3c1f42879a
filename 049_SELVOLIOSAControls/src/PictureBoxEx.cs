/*
 * Shows an image inside a scrolling user control at a clamped zoom factor, with a zoom context
 * menu and keyboard shortcuts. A hidden PictureBox keeps a private copy of the unscaled source
 * image. Every change to Image, ImageLocation, Load or ZoomFactor calls Redraw, which copies that
 * source into the visible PictureBox and resizes the box to the scaled size. AutoScroll adds
 * scroll bars when the box grows larger than the control. Menu clicks and keys route to the same
 * ProcessCmd_ methods, and arrow keys move the scroll position directly.
 */
namespace SELVOLIO.SA.Controls
{
    using System;
    using System.ComponentModel;
    using System.Drawing;
    using System.Windows.Forms;

    using System.Diagnostics;
    using SELVOLIO.SA.Controls;

    public class PictureBoxEx : System.Windows.Forms.UserControl
    {
        /// <summary>
        /// Visible box that shows the scaled image; its Location moves as the control scrolls.
        /// </summary>
        private PictureBox pictureBox = null;
        /// <summary>
        /// Hidden box that holds the unscaled source image every redraw copies from.
        /// </summary>
        private PictureBox pictureBoxOriginal = null;
        /// <summary>
        /// Scale applied to the source size, kept between ZOOMFACTOR_MIN and ZOOMFACTOR_MAX by the
        /// setter. A value of 1.0 shows the image at its pixel size.
        /// </summary>
        private float _zoomFactor = 1.00f;
        private ContextMenuStrip _contextMenuStrip = null;
        private System.ComponentModel.IContainer components = null;

        #region Contruction

        public PictureBoxEx()
        {
            InitializeComponent();

            InitializeContextMenu();
        }
        #endregion

        #region Properties
        public System.Drawing.Image Image
        {
            get
            {
                // Returns the control's own copy, which stays valid only until Image is set again.
                return pictureBoxOriginal.Image;
            }
            set
            {
                // The previous copy is disposed before it is replaced, which releases its bitmap
                // memory.
                if (pictureBoxOriginal.Image != null)
                {
                    pictureBoxOriginal.Image.Dispose();
                    pictureBoxOriginal.Image = null;
                }

                if (value != null)
                {
                    // Builds two bitmaps: src is a copy of value and is disposed at once, and a
                    // further copy is stored. The control therefore never holds the caller's
                    // image, and the caller may dispose it.
                    using (var src = new System.Drawing.Bitmap(value))
                    {
                        pictureBoxOriginal.Image = new Bitmap(src);
                    }
                }

                Redraw(true);
            }
        }

        [System.ComponentModel.Localizable(true)]
        public string ImageLocation
        {
            get
            {
                return pictureBoxOriginal.ImageLocation;
            }
            set
            {
                // The path goes to the hidden box; Redraw then copies whatever image that box
                // holds at this moment.
                pictureBoxOriginal.ImageLocation = value;
                Redraw(true);
            }
        }

        /// <summary>
        /// Zoom bounds: 0.1 shows a tenth of the pixel size, and 510 shows 510 times the pixel
        /// size.
        /// </summary>
        private const float ZOOMFACTOR_MIN = 0.1f;
        private const float ZOOMFACTOR_MAX = 510.0f; // 5100%
        private const float ZOOMFACTOR_DEFAULT = 1.0f;

        [System.ComponentModel.Localizable(true)]
        public float ZoomFactor
        {
            get
            {
                return _zoomFactor;
            }
            set
            {
                // Clamps the value into range: 700 becomes 510, 0.05 becomes 0.1, and 2.0 stays
                // 2.0. A redraw follows immediately.
                _zoomFactor = Math.Max(Math.Min(ZOOMFACTOR_MAX, value), ZOOMFACTOR_MIN);
                Redraw(false);
            }
        }

        #endregion

        private void InitializeContextMenu()
        {
            ToolStripMenuItem itm = null;

            // A sited control gives the strip to its Container for disposal; otherwise the strip
            // stands alone.
            if (Container != null)
            {
                _contextMenuStrip = new ContextMenuStrip(Container);
            }
            else
            {
                _contextMenuStrip = new ContextMenuStrip();
            }

            _contextMenuStrip.DropShadowEnabled = true;
            _contextMenuStrip.ImageScalingSize = new System.Drawing.Size(24, 24);

            itm = new ToolStripMenuItem("Vergrößern");
            itm.Click += (s1, e1) =>
            {
                this.ProcessCmd_ZoomIn();
            };
            itm.Name = "mnuZoomIn";
            itm.Image = Properties.Resources.o_zoom_in_32x32;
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
        }

        #region Methods

        /// <summary>
        /// Loads synchronously from the current ImageLocation into the hidden box, then redraws.
        /// </summary>
        public void Load()
        {
            pictureBoxOriginal.Load();
            Redraw(true);
        }

        public void Load(string url)
        {
            // Loads from url into the hidden box, which also makes url its ImageLocation.
            pictureBoxOriginal.Load(url);
            Redraw(true);
        }

        #endregion

        #region Events (Bubbled/Consumed)

        private void pictureBox_MouseUp(object sender, System.Windows.Forms.MouseEventArgs e)
        {
            if (e.Button == System.Windows.Forms.MouseButtons.Right)
            {
                // e is relative to the visible box, so adding its Location converts the point to
                // this control's coordinates for ShowContextMenu. When the control is scrolled,
                // that Location is negative, and the sum still lands under the cursor.
                var pos1 = pictureBox.Location;
                ShowContextMenu(new System.Drawing.Point(e.X + pos1.X, e.Y + pos1.Y));
            }
        }
        #endregion

        protected void ProcessCmd_ZoomIn()
        {
            // Goes through the property, so the result is clamped and redrawn. For example, 400
            // becomes 500, then 625 is clamped to 510, and zooming out from 0.1 stays at 0.1.
            this.ZoomFactor = this.ZoomFactor * 1.25f;
        }

        protected void ProcessCmd_ZoomOut()
        {
            this.ZoomFactor = this.ZoomFactor / 1.25f;
        }

        protected void ProcessCmd_FitPage()
        {
        }

        protected void ProcessCmd_FitWidth()
        {
        }

        protected void ProcessCmd_FitHeight()
        {
        }

        protected override bool ProcessCmdKey(ref Message msg, Keys keyData)
        {
            Point p1 = Point.Empty;
            Point p2 = Point.Empty;

            Debug.WriteLine("KEYS = " + keyData.ToString());
            Debug.WriteLine("AutoScrollPosition = " + this.AutoScrollPosition.ToString());

            // Uses the same key map as the PDF viewer control, but with no pass-through case.
            // Every key, including the paging keys, is either handled here or eaten by the default
            // branch.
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

                case Keys.Up:
                    // AutoScrollPosition reads back negative offsets but is set with positive
                    // ones, hence the sign flip. For example, reading (-20, -50) on Up sets (20,
                    // 40), which moves the view 10 pixels up.
                    p1 = this.AutoScrollPosition;
                    this.AutoScrollPosition = new Point(-p1.X, -p1.Y - 10);
                    break;
                case Keys.Down:
                    p1 = this.AutoScrollPosition;
                    this.AutoScrollPosition = new Point(-p1.X, -p1.Y + 10);
                    break;

                case Keys.Left:
                    p1 = this.AutoScrollPosition;
                    this.AutoScrollPosition = new Point(-p1.X - 10, -p1.Y);
                    break;

                case Keys.Right:
                    p1 = this.AutoScrollPosition;
                    this.AutoScrollPosition = new Point(-p1.X + 10, -p1.Y);
                    break;

                default:
                    Debug.WriteLine("KEYS = " + keyData.ToString());
                    return true; // eat it. key has been processed.
            }

            return true;
        }

        #region Helper

        protected void Redraw(bool fitToHeight)
        {
            Redraw2(fitToHeight);
        }

        protected void Redraw2(bool fitToHeight)
        {
            int px = 0;
            int py = 0;

            // The visible box always gets a full-size copy of the source. Scaling is done by
            // sizing the box, and SizeMode.Zoom draws the image to fill it.
            if (pictureBoxOriginal.Image != null)
            {
                // Clone original image
                using (var src = new System.Drawing.Bitmap(pictureBoxOriginal.Image))
                {
                    pictureBox.Image = new Bitmap(src);
                }

                // Zoom image
                px = Convert.ToInt32(pictureBox.Image.Width * _zoomFactor);
                // Convert.ToInt32 rounds to the nearest integer. An 800x600 source gives a
                // 1000x750 box at 1.25 and an 80x60 box at 0.1.
                py = Convert.ToInt32(pictureBox.Image.Height * _zoomFactor);

                pictureBox.Size = new Size(px, py);
            }
            else
            {
                // With no source, the shown copy is disposed and cleared, and a full garbage
                // collection is requested to reclaim the bitmap memory now.
                if (pictureBox.Image != null)
                {
                    // remove tshe image
                    pictureBox.Image.Dispose();
                    pictureBox.Image = null;
                    System.GC.Collect();
                }
            }
        }

        /// <summary>
        /// The constructor builds the menu, so it exists here; the position is in this control's
        /// client coordinates.
        /// </summary>
        protected void ShowContextMenu(System.Drawing.Point position)
        {
            // UI: show
            _contextMenuStrip.Show(this, position);
        }

        #endregion

        #region Component Designer generated code
        /// <summary>
        /// Disposes the components container if one exists; the base call disposes the child boxes
        /// along with the control.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Builds the two boxes: a visible one at the top left that listens for MouseUp, and a
        /// hidden one that holds the source. AutoScroll on the user control provides the scroll
        /// bars, and DPI scaling is based on 96 dpi.
        /// </summary>
        private void InitializeComponent()
        {
            this.pictureBox = new PictureBox();
            this.pictureBoxOriginal = new PictureBox();
            ((ISupportInitialize)(this.pictureBox)).BeginInit();
            ((ISupportInitialize)(this.pictureBoxOriginal)).BeginInit();
            this.SuspendLayout();
            this.pictureBox.Location = new System.Drawing.Point(3, 3);
            this.pictureBox.Name = "pictureBox";
            this.pictureBox.Size = new System.Drawing.Size(250, 176);
            this.pictureBox.SizeMode = PictureBoxSizeMode.Zoom;
            this.pictureBox.TabIndex = 0;
            this.pictureBox.TabStop = false;
            this.pictureBox.MouseUp += new System.Windows.Forms.MouseEventHandler(this.pictureBox_MouseUp);
            this.pictureBoxOriginal.Location = new System.Drawing.Point(335, 57);
            this.pictureBoxOriginal.Name = "pictureBoxOriginal";
            this.pictureBoxOriginal.Size = new System.Drawing.Size(62, 57);
            this.pictureBoxOriginal.TabIndex = 1;
            this.pictureBoxOriginal.TabStop = false;
            this.pictureBoxOriginal.Visible = false;
            this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
            this.AutoScaleMode = AutoScaleMode.Dpi;
            this.AutoScroll = true;
            this.Controls.Add(this.pictureBoxOriginal);
            this.Controls.Add(this.pictureBox);
            this.DoubleBuffered = true;
            this.Font = new System.Drawing.Font("Segoe UI", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, 0);
            this.Name = "PictureBoxEx";
            this.Size = new System.Drawing.Size(461, 264);
            ((ISupportInitialize)(this.pictureBox)).EndInit();
            ((ISupportInitialize)(this.pictureBoxOriginal)).EndInit();
            this.ResumeLayout(false);
        }

        #endregion
    }
}
