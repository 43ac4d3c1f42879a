/*
 * Replaces the standard Windows caption with a web browser strip across the top TOOLBAR_HEIGHT
 * pixels, which shows title text, icon and caption buttons from an embedded HTML page driven
 * through InvokeScript. The constructor creates the browser and navigates to about:blank. Once the
 * handle exists, the first DocumentCompleted loads the page into it, and the page's own
 * DocumentCompleted then wires its DOM events back to the form. WndProc removes the system frame
 * in WM_NCCALCSIZE, answers WM_NCHITTEST with its own resize and caption zones, and tracks
 * maximizing so the page can swap its maximize and restore buttons. Title colors come from the DWM
 * registry values on each activation and deactivation. An SVG icon is rasterized in a hidden
 * second browser. Focus that a click into the browser takes away is handed back through a short
 * timer.
 */
using System;
using System.IO;
using System.Reflection;
using System.Linq;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Windows.Forms;
using Microsoft.Win32;
using System.Windows.Forms.VisualStyles;
using System.Runtime.InteropServices;
using galvolin.common.ramain;
using System.ComponentModel;
using System.Text;
using static galvolin.ui.staticFuncs;
using System.Web.UI.WebControls;
using System.Xml.Linq;
using System.Drawing.Imaging;

namespace galvolin.ui
{
    /// <summary>
    /// Hides Form's ControlBox, MinimizeBox, MaximizeBox, HelpButton, ShowIcon, Icon and Padding
    /// with its own members. At runtime base.ControlBox is switched off, so the button flags only
    /// reach the HTML toolbar and the system menu filter in WndProc.
    /// </summary>
    public class XPForm :
        Form
    {
        //
        // Fields
        //
        // Define a fixed and numeric width of a toolbar button
        // When a new button is added or removed, only change this number and all other calculations remain
        static readonly int TOOLBAR_BUTTON_WIDTH = 46;
        /// <summary>
        /// Gap added to each button width when the close button's caption zone is measured in
        /// HitTestNCA.
        /// </summary>
        static readonly int TOOLBAR_BUTTON_LEFT_MARGIN = 1;
        /// <summary>
        /// Used by HitTestNCA to size the zone at the right end of the toolbar band (46 + 1 = 47
        /// pixels).
        /// </summary>
        static readonly int TOOLBAR_BUTTON_WIDTH_PLUS_LEFT_MARGIN = TOOLBAR_BUTTON_WIDTH + TOOLBAR_BUTTON_LEFT_MARGIN;

        /// <summary>
        /// Thickness in pixels of the resize bands that HitTestNCA measures from each window edge;
        /// for example a point with Y below 9 falls into a top edge zone.
        /// </summary>
        private static readonly int _p = 9;

        /// <summary>
        /// WM_HELP is swallowed in WndProc, so the base class never receives it.
        /// </summary>
        private const int WM_HELP = 0x0053;
        /// <summary>
        /// Compared against the WParam of WM_SYSCOMMAND in WndProc, so minimize and maximize
        /// requests can be dropped when the matching box is off.
        /// </summary>
        private const int SC_MINIMIZE = 0xF020;
        private const int SC_MAXIMIZE = 0xF030;
       
        /// <summary>
        /// Hosts the HTML title bar. It stays null in design mode because InitializeBrowser returns
        /// early there, which is why the painting and sizing helpers check it for null.
        /// </summary>
        private NoScaleBrowser webBrowser1;

        /// <summary>
        /// Set once in the constructor from checkGlassEnabled, and it chooses
        /// _clear_background_color.
        /// </summary>
        private bool _aeroEnabled;
        /// <summary>
        /// These three brushes are rebuilt by colorsChanged on every color change and disposed in
        /// OnClosed.
        /// </summary>
        private System.Drawing.Brush _title_background_brush;
        private System.Drawing.Brush _title_foreground_brush;
        private System.Drawing.Brush _title_background_hover_brush;
        /// <summary>
        /// Only used in OnActivated to choose between black and white title text by weighted
        /// brightness.
        /// </summary>
        private System.Drawing.Color _title_accent_color;
        private System.Drawing.Color _title_background_color;
        private System.Drawing.Color _title_foreground_color;
        private System.Drawing.Color _title_background_hover_color;
        /// <summary>
        /// Transparent when DWM composition was on at construction, otherwise a fixed light blue.
        /// </summary>
        private System.Drawing.Color _clear_background_color;
        private System.Drawing.SolidBrush _background_brush;
        private System.Drawing.Pen _border_pen;
        /// <summary>
        /// Height of the browser strip, the minimum top padding, the DWM frame extension and the
        /// height passed to the page's style script.
        /// </summary>
        private int TOOLBAR_HEIGHT = 31;
        /// <summary>
        /// title_text_MouseDown ignores presses at or above this Y, so the top 3 pixel rows neither
        /// start a drag nor count toward a double click.
        /// </summary>
        private int scale_border_width = 3;
        /// <summary>
        /// Returned as is by SizeFromClientSize.
        /// </summary>
        private Size _bordersize = new Size(2, 2);
        /// <summary>
        /// Time of the last single title click; a second press within 300 ms toggles maximize.
        /// </summary>
        private DateTime _last_title_click;
        /// <summary>
        /// Base64 image of the current Icon. It is used as a PNG data URI whenever no SVG icon is
        /// set.
        /// </summary>
        private string _icon_base64;
        /// <summary>
        /// SVG markup with the XML header, kept so colorsChanged can render the icon again on the
        /// new taskbar color.
        /// </summary>
        private string _icon_svg_org;

        /// <summary>
        /// Set in OnHandleCreated. init_browser does nothing until it is true.
        /// </summary>
        private bool controls_initialized = false;
        /// <summary>
        /// Set once the DOM handlers are attached, so init_browser never attaches them a second
        /// time.
        /// </summary>
        private bool browser_events_connected = false;
        /// <summary>
        /// Set after the embedded page has been loaded into the browser. All script calls except
        /// the title icon helper are skipped until then.
        /// </summary>
        private bool browser_initialized = false;
        private bool init = false;
        private int form_top_offset = 0;

        private string SVGbtnSettings = "<span title='Einstellungen'><svg id='btnSettings' class='button'>\r\n<path d='M2.5 0.5 h2 v1 h2 v-1 h2 v2 h2 v2 h-1 v2 h1 v2 h-2 v2 h-2 v-1 h-2 v1 h-2 v-2 h-2 v-2 h1 v-2 h-1 v-2 h2 v-2 h1'/>\r\n<path d='M4 3.5 7 3.5 M7.5 4 7.5 7 M4 7.5 7 7.5 M3.5 4 3.5 7'/>\r\n</svg></span>";
        private string SVGbtnHelp = "<span title='Hilfe'><svg id='btnHelp' class='button'>\r\n<rect x='2' y='2' width='1' height='1'/>\r\n<rect x='2' y='1' width='2' height='1'/>\r\n<rect x='3' y='0' width='5' height='1'/>\r\n<rect x='7' y='1' width='1' height='1'/>\r\n<rect x='8' y='1' width='1' height='3'/>\r\n<rect x='7' y='3' width='1' height='2'/>\r\n<rect x='6' y='4' width='1' height='2'/>\r\n<rect x='5' y='5' width='1' height='4'/>\r\n<rect x='5' y='10' width='1' height='1'/>\r\n</svg></span>";
        /// <summary>
        /// Background used when the SVG is rendered, and the color later made transparent in the
        /// bitmap.
        /// </summary>
        private Color _taskbar_color;
        private Color _old_taskbar_color;
        /// <summary>
        /// Hidden browser that setIconSVG creates on first use to draw SVG markup into a bitmap.
        /// </summary>
        private WebBrowser _icon_wb;
        /// <summary>
        /// Edge length of the final icon bitmap. The SVG is drawn at three times this size (192)
        /// and scaled down.
        /// </summary>
        private int iconsize = 64;
        /// <summary>
        /// Cached result of WindowsVersion: 7, 8 or 10. It selects the taskbar color source and the
        /// size deltas.
        /// </summary>
        private int winVersion = 0;
        /// <summary>
        /// Set when the window reaches Minimized or Maximized. The next size change then starts the
        /// focus restore, and the next SetBoundsCore call shrinks the requested bounds.
        /// </summary>
        private bool has_been_extreme = false;
        /// <summary>
        /// Last focused control other than the browser, given focus again after clicks in the title
        /// strip.
        /// </summary>
        private Control lastActiveControl = null;
        /// <summary>
        /// Shared one-shot timer created by restoreFocusTimer.
        /// </summary>
        private Timer focTimer;

        /// <summary>
        /// Visibility flags for the HTML toolbar buttons. Only minimize, maximize and the control
        /// box start out on.
        /// </summary>
        private bool showSettingsButton = false;
        private bool showInfodeskButton = false;
        private bool showVideoButton = false;
        private bool showTutorialButton = false;
        private bool showHelpButton = false;
        private bool showMinimizekButton = true;
        private bool showMaximizeButton = true;
        private bool showControlBox = true;

        /// <summary>
        /// Base64 of the SVG markup sent to the page as an SVG data URI. An empty value makes every
        /// caller fall back to _icon_base64.
        /// </summary>
        private string _icon_svg;

        /// <summary>
        /// Set during a WM_NCCALCSIZE pass when the proposed rectangle is larger than the work area
        /// in both directions, and cleared at the end of that same pass.
        /// </summary>
        private bool maximizing;
        /// <summary>
        /// Maximized state as last shown by the page, so the maximize and restore buttons are
        /// swapped only on a change.
        /// </summary>
        private bool maximized;



        //
        // Methods
        //
        public XPForm() :
            base()
        {
            // Repaints the whole form on every resize, so OnPaint refills the background over the
            // new area.
            this.SetStyle(System.Windows.Forms.ControlStyles.ResizeRedraw, true);

            // Cached before OnLoad and colorsChanged read winVersion.
            winVersion = WindowsVersion();

            // Scales child layouts by the screen DPI relative to a 96 DPI design.
            AutoScaleMode = AutoScaleMode.Dpi;
            AutoScaleDimensions = new SizeF(96, 96);

            // default enable all functions
            ControlBox = true;
            // These assignments go through the hiding properties. browser_button_update returns at
            // once here because the browser is not initialized yet.
            MinimizeBox = true;
            MaximizeBox = true;

            // Reserves the top strip for the browser; the Padding property never lets it become
            // smaller.
            Padding = new Padding(1, TOOLBAR_HEIGHT, 1, 1);
            Name = "XPForm";

            // In the designer there is no browser, and the standard control box stays in place.
            if (!IsDesignMode()) 
            {
                this.InitializeBrowser();

                // Removes the system caption buttons; the buttons in the HTML page take their
                // place.
                base.ControlBox = false;
            }

            // Background brush for OnPaint, replaced whenever BackColor changes.
            _background_brush = new SolidBrush(this.BackColor);
            _aeroEnabled = this.checkGlassEnabled();

            if (_aeroEnabled && !DesignMode)
            {
                _clear_background_color = System.Drawing.Color.Transparent;
            }
            else
            {
                _clear_background_color = System.Drawing.Color.FromArgb(194, 217, 247);
            }

            // Sets the default blue title colors if colorization is off and builds the brushes
            // before the first paint.
            this.windowsColorsChanged();
            this.ResumeLayout();
            this.PerformLayout();
        }

        /// <summary>
        /// Determines the version of Windows by checking the Registry
        /// </summary>
        /// <returns>
        /// Returns 7 or 8 for those versions, otherwise 10.
        /// </returns>
        private int WindowsVersion()
        {
            // The registry is read only once; later calls return the cached number.
            if (winVersion == 0)
            {
                RegistryKey localKey = Registry.LocalMachine.OpenSubKey(@"SOFTWARE\Microsoft\Windows NT\CurrentVersion");
                var pname = (String)localKey.GetValue("ProductName");
                // Matched by prefix, so any ProductName not starting with "Windows 8" or "Windows
                // 7" yields 10.
                if (pname.StartsWith("Windows 8"))
                    winVersion = 8;
                else if (pname.StartsWith("Windows 7"))
                    winVersion = 7;
                else
                    winVersion = 10;
            }
            return winVersion;

        }

        [DllImport("user32")]
        private static extern IntPtr GetWindowDC(IntPtr hwnd);

        [DllImport("user32")]
        private static extern IntPtr ReleaseDC(IntPtr hwnd, IntPtr hdc);

        /// <summary>
        /// Raised by colorsChanged after the brushes and pen are rebuilt, so handlers can read the
        /// Titlebar properties with their new values.
        /// </summary>
        public event EventHandler ColorsChanged;

        /// <summary>
        /// Releases the GDI brushes and pen after the base close handling has run.
        /// </summary>
        protected override void OnClosed(EventArgs e)
        {
            base.OnClosed(e);

            if (this._title_background_brush != null)
            {
                this._title_background_brush.Dispose();
            }
            if (this._title_foreground_brush != null)
            {
                this._title_foreground_brush.Dispose();
            }
            if (this._title_background_hover_brush != null)
            {
                this._title_background_hover_brush.Dispose();
            }
            if (this._background_brush != null)
            {
                this._background_brush.Dispose();
            }
            if (this._border_pen != null)
            {
                this._border_pen.Dispose();
            }
        }

        /// <summary>
        /// Hides Form.Padding so that every read and write passes through CheckPadding.
        /// </summary>
        [DefaultValue(typeof(Padding), "1, 31, 1, 1")]
        public Padding Padding
        {
            get
            {
                // The getter clamps as well, so callers never see a top padding below
                // TOOLBAR_HEIGHT.
                Padding value = CheckPadding(base.Padding);
                return value;
            }
            set
            {
                Padding newvalue = CheckPadding(value);
                base.Padding = newvalue;
            }
        }

        /// <summary>
        /// Takes each side as the larger of the given value and the minimum (1, TOOLBAR_HEIGHT, 1,
        /// 1). For example (0, 10, 5, 0) becomes (1, 31, 5, 1).
        /// </summary>
        private Padding CheckPadding(Padding value)
        {
            var min_padding = new Padding(1, TOOLBAR_HEIGHT, 1, 1);
            if (value.Left > min_padding.Left) min_padding.Left = value.Left;
            if (value.Top > min_padding.Top) min_padding.Top = value.Top;
            if (value.Right > min_padding.Right) min_padding.Right = value.Right;
            if (value.Bottom > min_padding.Bottom) min_padding.Bottom = value.Bottom;

            return min_padding;
        }

        internal void InitializeBrowser()
        {
            if (IsDesignMode())
                return;

            this.webBrowser1 = new NoScaleBrowser();

            // Anchored to the top, left and right, so the width follows the form while the height
            // stays fixed.
            this.webBrowser1.Anchor = ((System.Windows.Forms.AnchorStyles)(((AnchorStyles.Top | AnchorStyles.Left)
            | AnchorStyles.Right)));
            this.webBrowser1.CausesValidation = false;

            this.webBrowser1.Location = Point.Empty;

            this.webBrowser1.Size = new System.Drawing.Size(this.ClientSize.Width, TOOLBAR_HEIGHT);
            this.webBrowser1.MinimumSize = new System.Drawing.Size(20, TOOLBAR_HEIGHT);
            // A maximum width of 0 means no width limit in WinForms, while the height is pinned to
            // TOOLBAR_HEIGHT.
            this.webBrowser1.MaximumSize = new System.Drawing.Size(0, TOOLBAR_HEIGHT);
            this.webBrowser1.Name = "webBrowser1";
            // Kept out of the tab order so keyboard focus moves only among the form's own
            // controls.
            this.webBrowser1.TabIndex = 999999;
            this.webBrowser1.TabStop = false; 

            // Navigating to about:blank gives the browser a document; its DocumentCompleted starts
            // the two-step setup in init_browser.
            this.webBrowser1.DocumentCompleted += this.WebBrowser1_DocumentCompleted;
            this.webBrowser1.Navigate("about:blank");

            this.Controls.Add(this.webBrowser1);
        }

        /// <summary>
        /// Runs the one-time window setup on the first handle creation, before the base raises
        /// HandleCreated.
        /// </summary>
        protected override void OnHandleCreated(EventArgs e)
        {
            if (!this.browser_initialized)
            {
                // Turns off window ghosting for the whole process, so Windows does not swap an
                // unresponsive window for a ghost copy.
                XPForm.DisableProcessWindowsGhosting();

                if (!IsDesignMode()) 
                {
                    // Loads the page only if about:blank has already completed; otherwise
                    // init_browser loads it once the document arrives.
                    this.browser_update();

                    // Extends the DWM frame down over the toolbar height.
                    Dwm.MARGINS margins = new Dwm.MARGINS() { cyTopHeight = TOOLBAR_HEIGHT };
                    Dwm.DwmExtendFrameIntoClientArea(Handle, ref margins);
                }
                // From here on init_browser is allowed to proceed.
                controls_initialized = true;

                Padding = new Padding(1, TOOLBAR_HEIGHT, 1, 1);
            }

            base.OnHandleCreated(e);
        }

        [DllImport("user32.dll")]
        public static extern void DisableProcessWindowsGhosting();

        /// <summary>
        /// The browser is hidden while the base computes the preferred size, then shown again. In
        /// design mode there is no browser to toggle.
        /// </summary>
        public override System.Drawing.Size GetPreferredSize(System.Drawing.Size proposedSize)
        {
            if (!IsDesignMode())
                this.webBrowser1.Visible = false;

            var s = base.GetPreferredSize(proposedSize);

            if (!IsDesignMode())
                this.webBrowser1.Visible = true;

            return s;
        }

        protected override void OnTextChanged(EventArgs e)
        {
            base.OnTextChanged(e);
            // Ignored until the page is loaded; init_browser pushes the current Text once the
            // handlers are wired.
            this.browser_set_title_text(Text);
        }


        protected override void OnSizeChanged(EventArgs e)
        {
            base.OnSizeChanged(e);

            // Any size change after a minimized or maximized state schedules a focus restore 100
            // ms later.
            if (has_been_extreme)
            {
                restoreFocusTimer();
            }

            if (this.WindowState == FormWindowState.Minimized || this.WindowState == FormWindowState.Maximized)
            {
                // Records the focused control before the state change, while it is still active.
                rememberLastActiveControl();
                has_been_extreme = true;
            }

            if (this.AutoSize)
                this.PerformLayout();
            else
                this.Refresh();

            // Keeps the browser as wide as the client area.
            paintBorder();

            // Brings a top padding above TOOLBAR_HEIGHT back down to it, keeping the other sides.
            if (Padding.Top > TOOLBAR_HEIGHT)
            {
                Padding = new Padding(Padding.Left, TOOLBAR_HEIGHT, Padding.Right, Padding.Bottom);
            }
        }

        protected override void OnBackColorChanged(EventArgs e)
        {
            base.OnBackColorChanged(e);
            // The old brush is disposed before the new one replaces it, so OnPaint always fills
            // with the current BackColor.
            if (this._background_brush != null)
            {
                this._background_brush.Dispose();
            }
            this._background_brush = new SolidBrush(BackColor);
        }

        private void WebBrowser1_DocumentCompleted(object sender, WebBrowserDocumentCompletedEventArgs e)
        {
            this.init_browser();
        }

        /// <summary>
        /// Runs on every DocumentCompleted. The first completed document (about:blank) loads the
        /// embedded page and marks the browser initialized. The completion of that page then wires
        /// the DOM events and pushes title, icon, style and button state. It requires
        /// controls_initialized and a document body.
        /// </summary>
        private void init_browser()
        {
            if (!init && this.controls_initialized)
            {
                if (this.webBrowser1.Document != null && this.webBrowser1.Document.Body != null)
                {
                    // browser_update sets DocumentText, which raises DocumentCompleted again and
                    // re-enters this method in the else branch.
                    if (!this.browser_initialized)
                    {
                        this.browser_update();
                        this.browser_initialized = true;
                    }
                    else if (!this.browser_events_connected)
                    {
                        this.PerformLayout(this.webBrowser1, "size");


                        // Only sizable border styles get resize handlers on the three top line
                        // elements. The other styles lose the resize cursors instead, which works
                        // only if the inline style text matches these fragments exactly.
                        if (this.FormBorderStyle == FormBorderStyle.Sizable || this.FormBorderStyle == FormBorderStyle.SizableToolWindow)
                        {
                            this.webBrowser1.Document.GetElementById("topLeftLine").MouseDown += this.topLeftLine_MouseDown1;
                            this.webBrowser1.Document.GetElementById("topRightLine").MouseDown += this.topRightLine_MouseDown1;
                            this.webBrowser1.Document.GetElementById("topLine").MouseDown += this.topLine_MouseDown1;
                        }
                        else
                        {
                            this.webBrowser1.Document.GetElementById("topLeftLine").Style = this.webBrowser1.Document.GetElementById("topLeftLine").Style.Replace("cursor: nw-resize;", "");
                            this.webBrowser1.Document.GetElementById("topRightLine").Style = this.webBrowser1.Document.GetElementById("topRightLine").Style.Replace("cursor: ne-resize;", "");
                            this.webBrowser1.Document.GetElementById("topLine").Style = this.webBrowser1.Document.GetElementById("topLine").Style.Replace("cursor: n-resize;", "");
                        }

                        this.browser_set_title_text(Text);
                        // The SVG icon takes precedence over the PNG whenever one is set.
                        if (!string.IsNullOrEmpty(_icon_svg))
                        {
                            this.browser_set_title_icon("data:image/svg+xml;base64," + this._icon_svg);
                        }
                        else
                        {
                            this.browser_set_title_icon("data:image/png;base64," + this._icon_base64);
                        }
                        this.browser_style_update();

                        // A press on the title text starts a window drag or a double click
                        // maximize; dragging the body itself is cancelled.
                        this.webBrowser1.Document.GetElementById("title_text").MouseDown += this.title_text_MouseDown;
                        this.webBrowser1.Document.GetElementById("title_text").MouseUp += this.title_text_MouseUp;
                        this.webBrowser1.Document.Body.Drag += this.Body_Drag;

                        // Each of these ids must exist in the embedded page. Maximize and restore
                        // (btnMaximizeNorm) share one handler.
                        this.webBrowser1.Document.GetElementById("btnVideo"        ).Click += this.btnVideo_Click;
                        this.webBrowser1.Document.GetElementById("btnTutorial"     ).Click += this.btnTutorial_Click;
                        this.webBrowser1.Document.GetElementById("btnSettings"     ).Click += this.btnSettings_Click;
                        this.webBrowser1.Document.GetElementById("btnHelp"         ).Click += this.btnHelp_Click;
                        this.webBrowser1.Document.GetElementById("btnInfodesk"     ).Click += this.btnInfodesk_Click;
                        this.webBrowser1.Document.GetElementById("btnMinimize"     ).Click += this.btnMinimize_Click;
                        this.webBrowser1.Document.GetElementById("btnMaximize"     ).Click += this.btnMaximize_Click;
                        this.webBrowser1.Document.GetElementById("btnMaximizeNorm" ).Click += this.btnMaximize_Click;
                        this.webBrowser1.Document.GetElementById("btnClose"        ).Click += this.btnClose_Click;

                        this.webBrowser1.Document.MouseMove += this.Document_MouseMove;
                        this.webBrowser1.Document.MouseUp += this.Document_MouseUp;

                        // Applies the button visibility flags now that the page's scripts can be
                        // called.
                        this.browser_button_update();

                        this.browser_events_connected = true;
                    }
                }
            }
        }

        /// <summary>
        /// Passes the press to Windows as a non-client press on the top left corner, so the
        /// system's own sizing loop runs. When maximized, the press counts as a caption press and
        /// moves the window instead.
        /// </summary>
        private void topLeftLine_MouseDown1(object sender, HtmlElementEventArgs e)
        {
            if (WindowState == FormWindowState.Maximized)
                Win32API.SendMessage(Handle, MSG.WM_NCLBUTTONDOWN, HT.CAPTION, 0);
            else if (FormBorderStyle == FormBorderStyle.Sizable || FormBorderStyle == FormBorderStyle.SizableToolWindow)
                Win32API.SendMessage(Handle, MSG.WM_NCLBUTTONDOWN, HT.TOPLEFT, 0);
        }

        private void topRightLine_MouseDown1(object sender, HtmlElementEventArgs e)
        {
            if (WindowState == FormWindowState.Maximized)
                Win32API.SendMessage(Handle, MSG.WM_NCLBUTTONDOWN, HT.CAPTION, 0);
            else if (FormBorderStyle == FormBorderStyle.Sizable || FormBorderStyle == FormBorderStyle.SizableToolWindow)
                Win32API.SendMessage(Handle, MSG.WM_NCLBUTTONDOWN, HT.TOPRIGHT, 0);
        }

        private void topLine_MouseDown1(object sender, HtmlElementEventArgs e)
        {
            if (WindowState == FormWindowState.Maximized)
                Win32API.SendMessage(Handle, MSG.WM_NCLBUTTONDOWN, HT.CAPTION, 0);
            else if (FormBorderStyle == FormBorderStyle.Sizable || FormBorderStyle == FormBorderStyle.SizableToolWindow)
                Win32API.SendMessage(Handle, MSG.WM_NCLBUTTONDOWN, HT.TOP, 0);
        }

        /// <summary>
        /// Returning false cancels HTML drag and drop inside the title strip.
        /// </summary>
        private void Body_Drag(object sender, HtmlElementEventArgs e)
        {
            e.ReturnValue = false;
        }

        /// <summary>
        /// Keeps lastActiveControl up to date while the mouse is over the strip, before a click
        /// moves focus into the browser.
        /// </summary>
        private void Document_MouseMove(object sender, HtmlElementEventArgs e)
        {
            this.rememberLastActiveControl();
        }

        private void rememberLastActiveControl()
        {
            // Only controls other than the browser are recorded, so the browser never becomes the
            // control that focus is restored to.
            var alc = ActiveControl;
            if (alc != null)
            {
                if (alc != webBrowser1)
                    if (lastActiveControl != alc)
                        lastActiveControl = alc;
            }
        }

        /// <summary>
        /// Focuses the grandparent, then the parent, then the control itself, so nested containers
        /// pass focus down to it. Nothing happens if the control cannot take focus.
        /// </summary>
        private void restoreFocus()
        {
            if (lastActiveControl != null)
                if (lastActiveControl.CanFocus)
                {
                    if (lastActiveControl.Parent != null && lastActiveControl.Parent.Parent != null && lastActiveControl.Parent.Parent.CanFocus)
                        lastActiveControl.Parent.Parent.Focus();
                    if (lastActiveControl.Parent != null && lastActiveControl.Parent.CanFocus)
                        lastActiveControl.Parent.Focus();
                    lastActiveControl.Focus();
                }
        }

        /// <summary>
        /// Creates the timer once and restarts it on each call. Focus is moved back 100 ms later,
        /// outside the browser's own event handling.
        /// </summary>
        private void restoreFocusTimer()
        {
            if (focTimer == null)
            {
                focTimer = new Timer();
                focTimer.Interval = 100;
                focTimer.Tick += FocTimer_Tick;
            }
            focTimer.Start();
        }

        private void Document_MouseUp(object sender, HtmlElementEventArgs e)
        {
            restoreFocusTimer();
        }

        private void FocTimer_Tick(object sender, EventArgs e)
        {
            // Stopped first, so each Start gives exactly one restore.
            focTimer.Stop();
            restoreFocus();
        }

        private void title_text_MouseUp(object sender, HtmlElementEventArgs e)
        {
            // Focus is returned at once on release, before the non-client message is sent.
            restoreFocus();
            Win32API.SendMessage(Handle, MSG.WM_NCLBUTTONDOWN, HT.NOWHERE, 0);
        }

        /// <summary>
        /// Left button only. A press within 300 ms of the stored click toggles maximize. Otherwise
        /// the time is stored and a caption press is sent so Windows drags the window. The stored
        /// time is not refreshed after a toggle, so presses at 0, 250 and 280 ms toggle twice.
        /// </summary>
        private void title_text_MouseDown(object sender, HtmlElementEventArgs e)
        {
            if (e.MouseButtonsPressed == MouseButtons.Left)
            {
                if (e.MousePosition.Y > this.scale_border_width)
                {
                    if (DateTime.Now - this._last_title_click < new TimeSpan(0, 0, 0, 0, 300))
                    {
                        restoreFocusTimer();
                        doMaximimeClick();
                    }
                    else
                    {
                        _last_title_click = DateTime.Now;
                        Win32API.SendMessage(Handle, MSG.WM_NCLBUTTONDOWN, HT.CAPTION, 0);
                        Focus();
                        restoreFocusTimer();
                    }
                }
            }
        }
        public event EventHandler ClickedVideo;
        public event EventHandler ClickedTutorial;
        public event EventHandler ClickedSettings;
        public event EventHandler ClickedHelp;
        public event EventHandler ClickedInfodesk;

        private void btnSettings_Click(object sender, HtmlElementEventArgs e)
        {
            if (ClickedSettings != null)
                ClickedSettings(sender, e);
        }

        private void btnTutorial_Click(object sender, HtmlElementEventArgs e)
        {
            if (ClickedTutorial != null)
                ClickedTutorial(sender, e);
        }

        private void btnVideo_Click(object sender, HtmlElementEventArgs e)
        {
            if (ClickedVideo != null)
                ClickedVideo(sender, e);
        }

        /// <summary>
        /// With no subscriber, the form is focused and an F1 keystroke is sent to it instead.
        /// </summary>
        internal void btnHelp_Click(object sender, HtmlElementEventArgs e)
        {
            if (ClickedHelp != null)
                ClickedHelp(sender, e);
            else
            {
                this.Focus();
                SendKeys.Send("{F1}");
            }
        }

        /// <summary>
        /// With no subscriber, a Ctrl+Alt+F1 KeyEventArgs and the window handle formatted as "HWND"
        /// plus eight hex digits (0x1A2B becomes "HWND00001A2B") are passed to RA_Keys.
        /// </summary>
        private void btnInfodesk_Click(object sender, HtmlElementEventArgs e)
        {
            if (ClickedInfodesk != null)
                ClickedInfodesk(sender, e);
            else 
            {
                this.Focus();
                RAclsRAKeys cls = new RAclsRAKeys();
                KeyEventArgs evnt = new KeyEventArgs(System.Windows.Forms.Keys.Control | System.Windows.Forms.Keys.Alt | System.Windows.Forms.Keys.F1);
                if (cls != null)
                    cls.RA_Keys(true, evnt, "HWND" + this.Handle.ToString("X8"));
            }
        }

        /// <summary>
        /// Does nothing while MinimizeBox is off or the window is already minimized.
        /// </summary>
        private void btnMinimize_Click(object sender, HtmlElementEventArgs e)
        {
            if (MinimizeBox)
            {
                if (WindowState != FormWindowState.Minimized)
                    WindowState = FormWindowState.Minimized;
            }
        }

        private void btnMaximize_Click(object sender, HtmlElementEventArgs e)
        {
            doMaximimeClick();
        }

        /// <summary>
        /// Toggles between Maximized and Normal; shared by the maximize button and the title double
        /// click. It does nothing while MaximizeBox is off.
        /// </summary>
        private void doMaximimeClick()
        {
            if (MaximizeBox)
            {
                if (WindowState != FormWindowState.Maximized)
                    WindowState = FormWindowState.Maximized;
                else
                    WindowState = FormWindowState.Normal;
            }
        }

        /// <summary>
        /// Validation is turned off on the form itself before the close request.
        /// </summary>
        private void btnClose_Click(object sender, HtmlElementEventArgs e)
        {
            this.CausesValidation = false;
            this.Close();
        }

        protected override void OnActivated(EventArgs e)
        {
            base.OnActivated(e);

            this.init = false;

            // With colorization active, the title uses the DWM colorization color with the accent
            // color, both forced opaque; otherwise a fixed blue.
            if (this.getColorizeActive())
            {
                this._title_background_color = this.getColorizeColor(true);
                this._title_accent_color = this.getAccentColor(true);
            }
            else
            {
                this._title_background_color = Color.FromArgb(0, 114, 198);
                this._title_accent_color = Color.FromArgb(0, 114, 198);
            }
            // Weighted brightness decides the text color. The default blue (0, 114, 198) gives 0 +
            // 67.26 + 35.64 = 102.9, which is at most 130, so the text is white. Pure white gives
            // about 266.5, so the text is black.
            if (this._title_accent_color.R * 0.275 + this._title_accent_color.G * 0.59 + this._title_accent_color.B * 0.18 > 130.0)
            {
                this._title_foreground_color = Color.Black;
            }
            else
            {
                this._title_foreground_color = Color.White;
            }

            this.colorsChanged();
        }

        /// <summary>
        /// An inactive window always gets grey text on white, whatever the system colors are.
        /// </summary>
        protected override void OnDeactivate(EventArgs e)
        {
            base.OnDeactivate(e);

            this.init = false;
            this._title_foreground_color = Color.FromArgb(198, 198, 198);
            this._title_background_color = Color.White;

            this.colorsChanged();
        }

        /// <summary>
        /// Hides Form.Icon so every change also refreshes the PNG copy and, once the page is
        /// loaded, the title icon.
        /// </summary>
        public new Icon Icon
        {
            get
            {
                return base.Icon;
            }
            set
            {
                base.Icon = value;

                // The bitmap copy is kept even when an SVG is set, as the fallback for a later
                // empty IconSVG.
                this._icon_base64 = GetBase64StringFromImage(value.ToBitmap());

                if (this.browser_initialized)
                {
                    if (!string.IsNullOrEmpty(_icon_svg))
                    {
                        this.browser_set_title_icon("data:image/svg+xml;base64," + this._icon_svg);
                    }
                    else
                    {
                        this.browser_set_title_icon("data:image/png;base64," + this._icon_base64);
                    }
                    this.browser_style_update();
                }
            }
        }

        /// <summary>
        /// Fills the client area with the BackColor brush, ignoring drawing errors, then lets the
        /// base paint.
        /// </summary>
        protected override void OnPaint(PaintEventArgs e)
        {
            if (this._background_brush != null)
            {
                try
                {
                    e.Graphics.FillRectangle(this._background_brush, ClientRectangle);
                }
                catch { }
            }

            base.OnPaint(e);

            this.paintBorder();

            // In the designer, a red line marks the bottom of the toolbar strip, and a centered
            // one-line warning text, cut off with an ellipsis, asks that the strip be left unused.
            if (staticFuncs.IsDesignMode())
            {
                try
                {
                    e.Graphics.DrawLine(System.Drawing.Pens.Red, 0, TOOLBAR_HEIGHT, this.Width, TOOLBAR_HEIGHT);
                }
                catch { }

                try
                {
                    using (var sf = new StringFormat())
                    using (var font = new Font("Segoe UI", 14, GraphicsUnit.Pixel))
                    {

                        sf.Alignment = StringAlignment.Center;
                        sf.Trimming = StringTrimming.EllipsisCharacter;
                        sf.FormatFlags = StringFormatFlags.NoWrap;
                        e.Graphics.DrawString($"Hallo {Environment.UserName}, bitte diesen Bereich nicht benutzen.", font, UIBrushes.Red, new Rectangle(5, 5, this.Width - 16, TOOLBAR_HEIGHT), sf);
                    }
                }
                catch { }
            }
        }

        protected override void OnStyleChanged(EventArgs e)
        {
            // Border style changes reach the page only after it is loaded.
            base.OnStyleChanged(e);
            if (this.browser_initialized)
            {
                this.browser_style_update();
            }
        }

        /// <summary>
        /// Whatever client size is requested, the fixed _bordersize (2×2) is returned.
        /// </summary>
        protected override Size SizeFromClientSize(Size clientSize)
        {
            return this._bordersize;
        }

        public bool AeroEnabled
        {
            get
            {
                return this._aeroEnabled;
            }
        }

        /// <summary>
        /// Asks DWM only on OS versions above 6.1, for example 6.2 or 10.0; version 6.1 and below
        /// return false at once. Composition counts as on only when the output value is exactly 1.
        /// </summary>
        private bool checkGlassEnabled()
        {
            if (Environment.OSVersion.Version.Major > 6 || (Environment.OSVersion.Version.Major == 6 && Environment.OSVersion.Version.Minor > 1))
            {
                int checkVar2 = 0;
                int flag = Dwm.DwmIsCompositionEnabled(ref checkVar2);
                var composition_on = checkVar2 == 1;
                return composition_on;
            }
            else
            {
                return false;
            }
        }

        /// <summary>
        /// With colorization off, the colors are reset to the blue defaults. With it on, the
        /// current colors are kept and only rebuilt; OnActivated reads the new registry values.
        /// Called from the constructor and on a DWM colorization change.
        /// </summary>
        private void windowsColorsChanged()
        {
            if (!this.getColorizeActive())
            {
                this._title_background_color = Color.FromArgb(0, 114, 198);
                this._title_accent_color = Color.FromArgb(0, 114, 198);
                this._title_foreground_color = Color.White;
            }
            this.colorsChanged();
        }

        /// <summary>
        /// Rebuilds all brushes and the pen from the current colors, raises ColorsChanged, restyles
        /// the page and renders the SVG icon again if the taskbar color changed.
        /// </summary>
        private void colorsChanged()
        {
            if (this._title_foreground_brush != null)
            {
                this._title_foreground_brush.Dispose();
            }
            this._title_foreground_brush = new SolidBrush(this._title_foreground_color);
            if (this._title_background_brush != null)
            {
                this._title_background_brush.Dispose();
            }
            this._title_background_brush = new SolidBrush(this._title_background_color);
            // The hover color is the foreground color at alpha 10 of 255.
            this._title_background_hover_color = System.Drawing.Color.FromArgb(10, this._title_foreground_color);
            if (this._title_background_hover_brush != null)
            {
                this._title_background_hover_brush.Dispose();
            }
            this._title_background_hover_brush = new SolidBrush(this._title_background_hover_color);

            if (this._border_pen != null)
            {
                this._border_pen.Dispose();
            }
            this._border_pen = new System.Drawing.Pen(this._title_background_color);

            if (ColorsChanged != null) ColorsChanged(this, new EventArgs());

            if (this.browser_initialized)
            {
                this.browser_style_update();
            }

            Color c;
            if (winVersion == 8 || winVersion == 7)
                c = ColorHack.GetTaskBarColorWindows8();
            else
                c = ColorHack.GetTaskBarColor();

            // The SVG is rendered again only when one was set and the taskbar color is more than
            // half opaque. Because the previous _taskbar_color is stored, not c, a first change to
            // X renders twice: first with old Empty, then with old Empty again (old becomes X).
            // From the third call on it stops.
            if (!string.IsNullOrEmpty(_icon_svg_org) && _old_taskbar_color != c && c.A > 128)
            {
                _old_taskbar_color = _taskbar_color;
                _taskbar_color = c;
                setIconSVG(_icon_svg_org);
            }
        }

        /// <summary>
        /// Each visibility setter calls browser_button_update, which does nothing before the page
        /// is loaded; init_browser applies the flags afterwards.
        /// </summary>
        [Category("WindowStyle")]
        public bool SettingsButton
        {
            get
            {
                return this.showSettingsButton;
            }
            set
            {
                this.showSettingsButton = value;
                this.browser_button_update();
            }
        }

        [Category("WindowStyle")]
        public bool InfodeskButton
        {
            get
            {
                return this.showInfodeskButton;
            }
            set
            {
                this.showInfodeskButton = value;
                this.browser_button_update();
            }
        }

        [Category("WindowStyle")]
        public bool VideoButton
        {
            get
            {
                return this.showVideoButton;
            }
            set
            {
                this.showVideoButton = value;
                this.browser_button_update();
            }
        }

        [Category("WindowStyle")]
        public bool TutorialButton
        {
            get
            {
                return this.showTutorialButton;
            }
            set
            {
                this.showTutorialButton = value;
                this.browser_button_update();
            }
        }

        public bool HelpButton
        {
            get
            {
                return this.showHelpButton;
            }
            set
            {
                this.showHelpButton = value;
                this.browser_button_update();
            }
        }

        public bool MinimizeBox
        {
            get
            {
                return this.showMinimizekButton;
            }
            set
            {
                this.showMinimizekButton = value;
                this.browser_button_update();
            }
        }

        public bool MaximizeBox
        {
            get
            {
                return this.showMaximizeButton;
            }
            set
            {
                this.showMaximizeButton = value;
                this.browser_button_update();
            }
        }

        /// <summary>
        /// Turning the control box off hides every toolbar button and the icon, whatever the single
        /// flags say.
        /// </summary>
        public bool ControlBox
        {
            get
            {
                return this.showControlBox;
            }
            set
            {
                this.showControlBox = value;
                this.browser_button_update();
            }
        }

        /// <summary>
        /// Sets base.ShowIcon as usual and also shows or hides the icon in the HTML strip.
        /// </summary>
        public new bool ShowIcon
        {
            get
            {
                return base.ShowIcon;
            }
            set
            {
                base.ShowIcon = value;
                this.browser_button_update();
            }
        }

        [Category("WindowStyle")]
        public string IconSVG
        {
            get
            {
                return _icon_svg;
            }
            // Empty or whitespace input clears both SVG fields, so the title falls back to the PNG
            // icon. Other input gets an XML header if it lacks one.
            set
            {
                if (string.IsNullOrWhiteSpace(value))
                {
                    _icon_svg = string.Empty;
                    _icon_svg_org = string.Empty;
                }
                else
                {
                    if (!value.StartsWith("<?xml"))
                    {
                        value = "<?xml version=\"1.0\" encoding=\"utf-8\"?>\r\n" + value;
                    }
                    _icon_svg_org = value;

                    // setIconSVG sets the window icon. Only if that rendering works is the base64
                    // of the markup stored, with one exact inline background style attribute
                    // removed.
                    if (setIconSVG(value))
                        this._icon_svg = GetBase64StringFromString(value.Replace("style=\"background-color:#304050;\"", ""));
                }
                if (this.browser_initialized)
                {
                    if (!string.IsNullOrEmpty(_icon_svg))
                    {
                        this.browser_set_title_icon("data:image/svg+xml;base64," + this._icon_svg);
                    }
                    else
                    {
                        this.browser_set_title_icon("data:image/png;base64," + this._icon_base64);
                    }
                    this.browser_style_update();
                }
            }
        }

        [Category("WindowStyle")]
        public string IconSVGFile
        {
            get
            {
                return _icon_svg;
            }
            // A path that does not exist is ignored and leaves the icon unchanged.
            set
            {
                if (File.Exists(value))
                    IconSVG = File.ReadAllText(value);
            }
        }

        [Category("WindowStyle")]
        public string IconSVGResource
        {
            get
            {
                return _icon_svg;
            }
            // Searches the assembly that called this setter. Exactly one resource name must end
            // with value, otherwise Single throws.
            set
            {
                System.Reflection.Assembly asm = System.Reflection.Assembly.GetCallingAssembly();
                string res = asm.GetManifestResourceNames().Single(str => str.EndsWith(value));
                if (!string.IsNullOrEmpty(res))
                {
                    using (Stream stream = asm.GetManifestResourceStream(res))
                    using (StreamReader sr = new StreamReader(stream))
                    {
                        IconSVG = sr.ReadToEnd();
                    }
                }
            }
        }

        /// <summary>
        /// Loads the embedded page galvolin.ui.XPForm.base.html as UTF-8 into the browser; setting
        /// DocumentText raises DocumentCompleted again. It does nothing until about:blank has
        /// produced a body.
        /// </summary>
        private void browser_update()
        {
            if (this.webBrowser1 != null)
            {
                if (this.webBrowser1.Document != null && this.webBrowser1.Document.Body != null)
                {
                    using (Stream stream = UIGlobalVars.mAssembly.GetManifestResourceStream("galvolin.ui.XPForm.base.html"))
                    using (StreamReader reader = new StreamReader(stream, Encoding.UTF8))
                    {
                        var html = reader.ReadToEnd();
                        this.webBrowser1.DocumentText = html;
                    }
                    this.webBrowser1.Document.BackColor = this._title_background_color;
                }
            }
        }

        /// <summary>
        /// Pairs each flag with the page's set_visible slots: 0 settings, 1 help, 2 infodesk, 3
        /// minimize, 4 maximize, 5 restore, 6 close, 7 tutorial, 8 video, plus "icon". Minimize
        /// shows if either box is on but is enabled only by MinimizeBox. For example, MinimizeBox
        /// off and MaximizeBox on leaves minimize visible but disabled.
        /// </summary>
        private void browser_button_update()
        {
            if (this.browser_initialized && this.webBrowser1 != null)
            {
                if (this.webBrowser1.Document != null)
                {
                    var _settings = ControlBox && SettingsButton;
                    var _help = ControlBox && HelpButton;
                    var _infodesk = ControlBox && InfodeskButton;
                    var _min = ControlBox && (MinimizeBox || MaximizeBox);
                     
                    this.webBrowser1.Document.InvokeScript("set_visible", new object[] {0, _settings});
                    this.webBrowser1.Document.InvokeScript("set_visible", new object[] {1, _help});
                    this.webBrowser1.Document.InvokeScript("set_visible", new object[] {2, _infodesk});
                    this.webBrowser1.Document.InvokeScript("set_visible", new object[] {3, _min});
                    // Maximize and restore are shown alternately according to maximized; WndProc
                    // swaps them when the state changes.
                    this.webBrowser1.Document.InvokeScript("set_visible", new object[] {4, _min && !maximized }); //max
                    this.webBrowser1.Document.InvokeScript("set_visible", new object[] {5, _min && maximized }); //rest
                    this.webBrowser1.Document.InvokeScript("set_visible", new object[] {6, ControlBox});
                    this.webBrowser1.Document.InvokeScript("set_visible", new object[] {7, ControlBox && TutorialButton });
                    this.webBrowser1.Document.InvokeScript("set_visible", new object[] {8, ControlBox && VideoButton });
                    this.webBrowser1.Document.InvokeScript("set_visible", new object[] { "icon", ControlBox && ShowIcon });
                    this.webBrowser1.Document.InvokeScript("set_enabled", new object[] {3, MinimizeBox});
                    this.webBrowser1.Document.InvokeScript("set_enabled", new object[] {4, MaximizeBox});
                    this.webBrowser1.Document.InvokeScript("set_enabled", new object[] {5, MaximizeBox});
                }
            }
        }

        private void browser_set_title_text(string value)
        {
            if (this.browser_initialized && this.webBrowser1 != null)
            {
                this.webBrowser1.Document.InvokeScript("set_title_text", new string[] { value });
            }
        }

        /// <summary>
        /// Has no guard of its own. Its callers only reach it once the page is loaded.
        /// </summary>
        private void browser_set_title_icon(string value)
        {
            this.webBrowser1.Document.InvokeScript("set_title_icon", new string[] { value });
        }

        private void browser_style_update()
        {
            if (this.browser_initialized && this.webBrowser1 != null)
            {
                if (this.webBrowser1.Document != null)
                {
                    // Masking with 0xFFFFFF drops alpha, and X6 pads to six digits; white becomes
                    // "#FFFFFF" and (0, 114, 198) becomes "#0072C6". The third string holds the
                    // background color.
                    string titlebarColourHex = string.Format("#{0:X6}", this._title_foreground_color.ToArgb() & 0xFFFFFF);
                    string titlebarColourCss = string.Format("rgba({0},{1},{2},0.10)", this._title_foreground_color.R, this._title_foreground_color.G, this._title_foreground_color.B);
                    string titlebarText = string.Format("#{0:X6}", this._title_background_color.ToArgb() & 0xFFFFFF);

                    // Arguments in the order the page's set_theStyle takes them: foreground hex,
                    // foreground at 10% opacity, background hex, toolbar height, button width.
                    this.webBrowser1.Document.InvokeScript("set_theStyle", new object[]{
                        titlebarColourHex,
                        titlebarColourCss,
                        titlebarText,
                        TOOLBAR_HEIGHT, TOOLBAR_BUTTON_WIDTH
                    });

                    this.webBrowser1.Document.BackColor = this._title_background_color;
                }
            }
        }

        public Color TitlebarForeColor
        {
            get
            {
                return this._title_foreground_color;
            }
        }

        /// <summary>
        /// The brush properties return the current instances, which colorsChanged disposes and
        /// replaces; read them again after ColorsChanged instead of keeping them.
        /// </summary>
        public Brush TitlebarForeBrush
        {
            get
            {
                return this._title_foreground_brush;
            }
        }

        public Color TitlebarBackgroundColor
        {
            get
            {
                return this._title_background_color;
            }
        }

        public Brush TitlebarBackgroundBrush
        {
            get
            {
                return this._title_background_brush;
            }
        }

        public Color TitlebarBackgroundHoverColor
        {
            get
            {
                return this._title_background_hover_color;
            }
        }

        public Brush TitlebarBackgroundHoverBrush
        {
            get
            {
                return this._title_background_hover_brush;
            }
        }

        /// <summary>
        /// Pixels subtracted from the requested width and height on the first bounds change after a
        /// minimized or maximized state; dwn1 and dhn1 are their 96 DPI base values.
        /// </summary>
        int deltaWidth;
        int deltaHeight;
        int dwn1;
        int dhn1;

        /// <summary>
        /// Right after a minimized or maximized state, the requested size is shrunk by the deltas
        /// and the next call is dropped entirely. Otherwise bounds pass through unchanged. At 96
        /// DPI on 10, a request of 800×600 becomes 786×562.
        /// </summary>
        protected override void SetBoundsCore(int x, int y, int width, int height, BoundsSpecified specified)
        {
            if (has_been_extreme)
            {
                has_been_extreme = false;
                has_have_been_extreme = true;
                SetDeltas();
                base.SetBoundsCore(x, y, width - deltaWidth, height - deltaHeight, specified);
                return;
            }
            if (!has_have_been_extreme)
            {
                base.SetBoundsCore(x, y, width, height, specified);
                return;
            }
            has_have_been_extreme = false;
        }
        protected override void OnLoad(EventArgs e)
        {
            base.OnLoad(e);
            // Base values per Windows version; the default case and 8 use the same numbers.
            switch (winVersion)
            {
                default:
                    dwn1 = 14;
                    dhn1 = 38;
                    break;
                case 7:
                    dwn1 = 14;
                    dhn1 = 37;
                    break;
                case 8:
                    dwn1 = 14;
                    dhn1 = 38;
                    break;
            }
            SetDeltas();
        }

        /// <summary>
        /// Scales dwn1 and dhn1 from 96 DPI to the current DPI and rounds half up. On Windows 7 the
        /// base values are first chosen by DPI; other DPI values keep the previous numbers. At 120
        /// DPI on 8, 14 × 1.25 + 0.5 = 18 and 38 × 1.25 + 0.5 = 48, each minus 2, giving 16 and 46.
        /// </summary>
        private void SetDeltas()
        {
            Graphics g = CreateGraphics();
            if (winVersion == 7)
            {
                switch ((float)g.DpiX)
                {
                    case 96f:
                        dwn1 = 14;
                        dhn1 = 37;
                        break;
                    case 120f:
                        dwn1 = 13;
                        dhn1 = 35;
                        break;
                    case 144f:
                        dwn1 = 13;
                        dhn1 = 36;
                        break;
                }
                deltaWidth = (int)((dwn1 * g.DpiX / 96) + 0.5);
                deltaHeight = (int)((dhn1 * g.DpiY / 96) + 0.5);
            }
            else if (winVersion == 8 && g.DpiX == 120)
            {
                deltaWidth = (int)((dwn1 * g.DpiX / 96) + 0.5) - 2;
                deltaHeight = (int)((dhn1 * g.DpiY / 96) + 0.5) - 2;
            }
            else
            {
                deltaWidth = (int)((dwn1 * g.DpiX / 96) + 0.5);
                deltaHeight = (int)((dhn1 * g.DpiY / 96) + 0.5);
            }
        }

        /// <summary>
        /// While set, the next SetBoundsCore call is skipped and the flag is cleared.
        /// </summary>
        bool has_have_been_extreme = false;

        /// <summary>
        /// The debugger steps over this method because it receives very many messages.
        /// </summary>
        [System.Diagnostics.DebuggerStepThrough()]
        protected override void WndProc(ref Message m)
        {
            if (this.DesignMode)
            {
                base.WndProc(ref m);
                return;
            }

            long RetValue;
            IntPtr setres;
            // DWM gets every message first. A colorization change is handled before the result
            // check, so it runs even when DWM answers the message.
            RetValue = Dwm.DwmDefWindowProc(m.HWnd, m.Msg, m.WParam, m.LParam, out setres);
            switch (m.Msg)
            {
                case WM.DWMCOLORIZATIONCOLORCHANGED:
                    windowsColorsChanged();
                    break;
            }

            // A return of 1 means DWM handled the message; its result is used and no further
            // handling is done.
            if (RetValue == 1)
            {
                m.Result = setres;
                return;
            }

            // With wParam 1, the proposed window rectangle in rect0 becomes the client rectangle,
            // which removes the system frame.
            if (m.Msg == WM.NCCALCSIZE && (int)m.WParam == 1) //WM_NCCALCSIZE
            {
                NCCALCSIZE_PARAMS p = (NCCALCSIZE_PARAMS)Marshal.PtrToStructure(m.LParam, typeof(NCCALCSIZE_PARAMS));

                var border = 1;

                // The screen is chosen by the center of the proposed rectangle, so a window that
                // spans two monitors uses the one that holds most of its middle.
                var center = new Point(p.rect0.Left + (p.rect0.Right - p.rect0.Left) / 2, p.rect0.Top + (p.rect0.Bottom - p.rect0.Top) / 2);
                var current_screen = Screen.FromPoint(center); //always use the center to find the screen

                // Larger than the work area in both directions counts as maximizing; for example a
                // proposed 1936×1056 on a 1920×1040 work area.
                if (p.rect0.Bottom - p.rect0.Top > current_screen.WorkingArea.Height)
                    if (p.rect0.Right - p.rect0.Left > current_screen.WorkingArea.Width) // detect if window frame exceeding monitor region
                        if (!maximizing)
                        {
                            maximizing = true;
                        }

                if (maximizing)	// is maximizing
                {
                    // The maximize and restore buttons are swapped only when the state actually
                    // changes.
                    if (!maximized)
                    {
                        maximized = true;
                        webBrowser1.Document.InvokeScript("set_visible", new object[] { 4, ControlBox && !maximized && (MinimizeBox || MaximizeBox) });
                        webBrowser1.Document.InvokeScript("set_visible", new object[] { 5, ControlBox && maximized && (MinimizeBox || MaximizeBox) });
                    }
                    // A maximized window is clamped to the work area, which leaves the taskbar
                    // uncovered.
                    p.rect0.Top = current_screen.WorkingArea.Top;
                    p.rect0.Left = current_screen.WorkingArea.Left;
                    p.rect0.Right = current_screen.WorkingArea.Right;
                    p.rect0.Bottom = current_screen.WorkingArea.Bottom;

                    m.Result = IntPtr.Zero;
                }
                else // not maximizing
                {
                    if (maximized)
                    {
                        maximized = false;
                        webBrowser1.Document.InvokeScript("set_visible", new object[] { 4, ControlBox && !maximized && (MinimizeBox || MaximizeBox) });
                        webBrowser1.Document.InvokeScript("set_visible", new object[] { 5, ControlBox && maximized && (MinimizeBox || MaximizeBox) });
                    }
                    // With border 1, the top stays where it is, the bottom moves up one pixel and
                    // the sides move in one pixel; (100, 100, 900, 700) becomes (101, 100, 899,
                    // 699).
                    p.rect0.Top -= border - 1;
                    p.rect0.Bottom -= 1;
                    p.rect0.Left = p.rect0.Left + border;
                    p.rect0.Right = p.rect0.Right - border;

                    m.Result = IntPtr.Zero;
                }

                // Writes the changed rectangle back for Windows. maximizing is cleared so every
                // pass judges the size afresh.
                Marshal.StructureToPtr(p, m.LParam, true);
                maximizing = false;

                return;
            }

            if (m.Msg == WM.NCPAINT) // Window redraw?
            {
                base.WndProc(ref m);
                // After the default non-client painting, the browser width is synced to the client
                // width again.
                this.paintBorder();
                return;
            }

            if (m.Msg == WM.NCHITTEST)
            {
                // Own hit testing applies only while AutoSize is off.
                if (!AutoSize)//this causes errors with Splitted Control, not really sure why
                {
                    m.Result = this.HitTestNCA(m.HWnd, m.WParam, m.LParam);
                    return;
                }
            }
            else if (m.Msg == WM_HELP)
            {
                return;
            }
            else if (m.Msg == WM.SYSCOMMAND)
            {
                // Drops system maximize or minimize commands while the matching box is off; all
                // other system commands go to the base.
                if (!MaximizeBox && m.WParam == new IntPtr(SC_MAXIMIZE))
                    return;
                if (!MinimizeBox && m.WParam == new IntPtr(SC_MINIMIZE))
                    return;
                base.WndProc(ref m);
            }
            else
            {
                base.WndProc(ref m);
            }
        }

        protected override void OnMove(EventArgs e)
        {
            base.OnMove(e);
            // If the window ends up maximized by any route while MaximizeBox is off, it is
            // returned to Normal.
            if (!MaximizeBox && WindowState != FormWindowState.Minimized && WindowState != FormWindowState.Normal)
                WindowState = FormWindowState.Normal;
        }

        /// <summary>
        /// Keeps the browser exactly as wide as the client area. Called on size change, paint and
        /// non-client paint.
        /// </summary>
        private void paintBorder()
        {
            if (this.webBrowser1 != null)
            {
                if (webBrowser1.Width != ClientSize.Width)
                {
                    webBrowser1.Width = ClientSize.Width;
                }
            }
        }

        private System.IntPtr HitTestNCA(System.IntPtr hwnd, System.IntPtr wparam, System.IntPtr lparam)
        {
            // lparam holds screen coordinates, which new Point(int) splits into low and high word
            // before conversion to client coordinates.
            Point point = PointToClient(new Point(lparam.ToInt32()));

            HT result;
            // For an 800×600 window: Y below 9 is a top zone, Y above 600 − 9 − 28 = 563 a bottom
            // zone, X below 9 the left edge and X above 791 the right edge. Corners are taken
            // within the top and bottom bands.
            if (point.Y < _p)
            {
                if (point.X < _p)
                { result = HT.TOPLEFT; }
                else if (point.X > Width - _p)
                { result = HT.TOPRIGHT; }
                else { result = HT.TOP; }
            }
            else if (point.Y > Height - _p - 28)
            {
                if (point.X < _p)
                { result = HT.BOTTOMLEFT; }
                else if (point.X > Width - _p)
                { result = HT.BOTTOMRIGHT; }
                else { result = HT.BOTTOM; }
            }
            else if (point.X < _p)
            {
                result = HT.LEFT;
            }
            else if (point.X > Width - _p)
            {
                result = HT.RIGHT;
            }
            else if (point.Y <= TOOLBAR_HEIGHT)
            {
                //no borders on control buttons or icon
                int _buttonSize = TOOLBAR_BUTTON_WIDTH;
                // Every branch inside the toolbar band yields HT.CAPTION.
                if (ShowIcon && point.X < _buttonSize)
                {
                    result = HT.CAPTION;
                }
                else if (ControlBox && point.X > Width - TOOLBAR_BUTTON_WIDTH_PLUS_LEFT_MARGIN)
                {
                    result = HT.CAPTION;
                }
                else if ((MinimizeBox || MaximizeBox) && (point.X > Width - (_buttonSize * 2)))
                {
                    result = HT.CAPTION;
                }
                else result = HT.CAPTION;
            }
            else
            {
                result = HT.CLIENT;
            }
            // Without a sizable border style, every edge and corner result becomes HT.NOWHERE, so
            // the window cannot be resized from its edges.
            if (FormBorderStyle != FormBorderStyle.Sizable && FormBorderStyle != FormBorderStyle.SizableToolWindow)
            {
                //ignore borders
                if (result != HT.CAPTION && result != HT.CLIENT && result != HT.SYSMENU)
                {
                    result = HT.NOWHERE;
                }
            }
            return (new IntPtr((int)result));
        }

        /// <summary>
        /// A missing value reads as 0 and gives false; a missing key or a non-integer value throws
        /// and is caught, also giving false.
        /// </summary>
        bool getColorizeActive()
        {
            try
            {
                return ((int)Registry.GetValue(@"HKEY_CURRENT_USER\Software\Microsoft\Windows\DWM", "ColorPrevalence", 0) != 0);
            }
            catch
            {
                return false;
            }
        }

        /// <summary>
        /// ColorizationColor is read as ARGB; 0x80102030 gives R 0x10, G 0x20, B 0x30. With opaque
        /// set, the stored alpha is replaced by 0xFF.
        /// </summary>
        Color getColorizeColor(bool opaque)
        {
            var argb = (int)Registry.GetValue(@"HKEY_CURRENT_USER\Software\Microsoft\Windows\DWM", "ColorizationColor", 0);
            return Color.FromArgb((byte)(opaque ? 0xFF : argb >> 24), (byte)(argb >> 16), (byte)(argb >> 8), (byte)argb);
        }

        /// <summary>
        /// AccentColor keeps red in the lowest byte, so the bytes are read in the reverse order of
        /// getColorizeColor; 0xFF302010 gives R 0x10, G 0x20, B 0x30.
        /// </summary>
        Color getAccentColor(bool opaque)
        {
            var argb = (int)Registry.GetValue(@"HKEY_CURRENT_USER\Software\Microsoft\Windows\DWM", "AccentColor", 0);
            return Color.FromArgb((byte)(opaque ? 0xFF : argb >> 24), (byte)argb, (byte)(argb >> 8), (byte)(argb >> 16));
        }

        Rectangle iconCopyRect = new Rectangle();

        /// <summary>
        /// Draws the SVG at 192 pixels in the hidden browser on the taskbar color, turns that color
        /// transparent, scales down to 64 pixels and sets the result as Icon. Returns true only
        /// when that works. If the markup never shows up, the fallback resource icon is set and
        /// false is returned; exceptions also give false.
        /// </summary>
        private bool setIconSVG(string value)
        {
            try
            {
                var iconhightdpi = iconsize * 3;
                if (this._icon_wb == null)
                {
                    this._icon_wb = new WebBrowser();
                    this._icon_wb.Navigate("about:blank");
                    // Messages are pumped so the first navigation can proceed before any content
                    // is set.
                    Application.DoEvents();
                    Application.DoEvents();
                    Application.DoEvents();
                    this._icon_wb.ScrollBarsEnabled = false;
                    this._icon_wb.Size = new Size(iconhightdpi, iconhightdpi);
                }

                // Adds a style giving the svg element the taskbar color as background; (16, 32,
                // 48) gives "#102030". Every closing svg tag receives the style.
                this._icon_wb.DocumentText = value.Replace("</svg>",
                    "<style>svg{background-color:#" +
                    _taskbar_color.R.ToString("X2") + _taskbar_color.G.ToString("X2") + _taskbar_color.B.ToString("X2") +
                    "}</style></svg>");
                Application.DoEvents();
                int i = 100;
                // Pumps messages up to 100 times until the markup appears in DocumentText. i
                // reaching 0 means it never did.
                while (!_icon_wb.DocumentText.Contains("<svg") && i > 0) { i--; Application.DoEvents(); }

                if (i > 0)
                {
                    Bitmap bitmapIcon = new Bitmap(iconhightdpi, iconhightdpi, PixelFormat.Format32bppArgb);
                    this._icon_wb.DrawToBitmap(bitmapIcon, new Rectangle(0, 0, iconhightdpi, iconhightdpi));
                    // Only pixels exactly equal to the taskbar color become transparent.
                    bitmapIcon.MakeTransparent(_taskbar_color);

                    Bitmap bitmapIcon32 = new Bitmap(iconsize, iconsize, PixelFormat.Format32bppArgb);
                    using (Graphics g = Graphics.FromImage(bitmapIcon32))
                    {
                        g.SmoothingMode = SmoothingMode.HighQuality;
                        g.InterpolationMode = InterpolationMode.HighQualityBicubic;
                        g.PixelOffsetMode = PixelOffsetMode.HighQuality;
                        g.DrawImage(bitmapIcon, 0, 0, iconsize, iconsize);
                    }

                    // Goes through the hiding Icon setter, which refreshes _icon_base64 and, once
                    // the page is loaded, the title icon.
                    this.Icon = Icon.FromHandle(bitmapIcon32.GetHicon());

                    return true;
                }
                else
                    this.Icon = ResUI.Huetchen_all_sizes;

            }
            catch
            { }
            return false;
        }
    }
}
