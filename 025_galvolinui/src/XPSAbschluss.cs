/*
 * Builds a bottom-docked closing strip for a form: seventeen preset buttons (Abbruch, Okay,
 * Maximieren, Minimieren, Diskette, Drucken, Clipboard, EVersand, EBrief, Brief, Excel, SMS, two
 * arrows, two toggle buttons, Touch), optional buttons added by callers, a status label, a
 * progress bar and a settings legend. The constructor builds everything in initCtrl, and the order
 * of its add calls fixes the list indices that internalBtnIds names. The public btnIds numbering
 * differs and is translated by getInternalBtnId. Each button click goes to a private handler that
 * raises the matching public event. Once the strip is on a form, it hooks that form's key and size
 * events, and every size, text or visibility change ends in Repos, which places the buttons from
 * the right and fits the progress bar into the space left of them.
 */
using System;
using System.Linq;
using System.Windows.Forms;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.ComponentModel;
using System.Design;
using System.Drawing.Design;
using System.Drawing.Imaging;
using System.IO;


namespace galvolin.ui
 {
    /// <summary>
    /// Derives from XPFrame and hides its Style, Padding, Margin, ShowCaption, Text and ButtonClick
    /// members with its own versions, so the strip stays transparent, reports zero padding and
    /// raises its own click event.
    /// </summary>
    [Category("galvolin.ui")]
    [ToolboxBitmap(typeof(UIGlobalVars), "galvolin.ui.Resources.XPSAbschlussCtl.bmp")]
    [Description("SELVOLIO NET StatusStripe")]
    public class XPSAbschluss : XPFrame
    {
        #region initializing Parent-Form
		/// <summary>
		/// One tooltip instance shared by all buttons in _buttons; initCtrl hands it to the
		/// AbschlussBtnList constructor.
		/// </summary>
		private ToolTip ttIntern;

        public XPSAbschluss()
        {
            // The tooltip must exist before initCtrl runs, because initCtrl passes it to the
            // button list it creates.
            ttIntern = new ToolTip();
            initCtrl();
        }

        /// <summary>
        /// Runs once the window handle exists. It applies the current theme's background, then
        /// re-runs the ButtonDruckerIconEVersandWeg setter with the value it already holds so that
        /// the print button icon is loaded now that the button's visibility is known, and finally
        /// lays the strip out.
        /// </summary>
        protected override void OnCreateControl()
        {
            base.OnCreateControl();
            this.BackColor = Themes.Act.BackColor;
            ButtonDruckerIconEVersandWeg = ButtonDruckerIconEVersandWeg;
            Repos();
        }

        /// <summary>
        /// Keeps the strip at least coiSAbschlussHeight (35) pixels tall: a resize to 20 is pushed
        /// back to 35, which enters OnResize again. Button height follows the strip, the top border
        /// line follows its width when no theme is active, and the legend is centred vertically,
        /// e.g. strip 35 and legend 18 gives Top (35 - 18) / 2 = 8. The null checks are needed
        /// because the Width and Height assignments in initCtrl land here before the child controls
        /// exist.
        /// </summary>
        protected override void OnResize(EventArgs e)
        {
            base.OnResize(e);
            if (this.Height < coiSAbschlussHeight)
                this.Height = coiSAbschlussHeight;
            if (_buttons != null)
                _buttons.Height = this.Height;
            if (!Themes.IsTheme && _lineOnTop != null)
                _lineOnTop.Width = this.Width;
            if (_elStatus != null)
                _elStatus.Top = (this.Height - _elStatus.Height) / 2;
            Repos();
        }

        private void InitializeComponent()
        {
            this.SuspendLayout();
            // 
            // SeitenabschlussCtl
            // 
            this.ResumeLayout(false);

        }
		/// <summary>
		/// Builds the whole strip while layout is suspended. The order of the _buttons.Add calls is
		/// binding: position 0 must be Abbruch, 1 Okay and so on up to 16 Touch, matching
		/// internalBtnIds, because every property and handler below indexes _buttons by that enum
		/// or by fixed numbers.
		/// </summary>
		private void initCtrl()
		{
			this.SuspendLayout();

			// Sets the field, not ButtonsMitText, because that property's setter loops over
			// _buttons, which does not exist yet.
			bButtonsMitText = true;
			// These two assignments reach OnResize and Repos while _buttons is still null; both
			// methods check for that and do nothing.
			this.Width = 600;
			this.Height = coiSAbschlussHeight;
			this.Dock = DockStyle.Bottom;
			// The ShowCaption setter calls setStatusText, which returns at once here because
			// _lbStatus is still null, and then OnSizeChanged.
			ShowCaption = false;
			// By default Alt+Enter clicks the OK button; internal_Form_KeyDown reads this value.
			AltEnterButtonID = btnIds.idOK;
			// Goes through the hiding Style property, whose setter always writes Transparent to
			// the base class.
			this.Style = XPFameStyle.Transparent;
			// The parent form is only known once the strip is placed in a container, so key and
			// size hooks are attached from parentChanged.
			this.ParentChanged += new EventHandler(parentChanged);
			ttIntern.Active = true;


			// _buttons is created before _pbStatus and _elStatus, but Repos checks only _buttons
			// and then reads the other two, so nothing may call Repos between this line and the
			// creation of the legend below.
			_buttons = new AbschlussBtnList(ttIntern);
			// Clicks reported by the list's own ButtonClick event are passed on to this control's
			// ButtonClick by _buttons_ButtonClick.
			_buttons.ButtonClick += new AbschlussBtnList.XPButtonsOnClick(_buttons_ButtonClick);

			// Arguments follow the order this class's own Add passes them on: type, visible,
			// enabled, optional text and tooltip, click handler, prevent_scaling. Only Abbruch and
			// Okay start visible.
			_buttons.Add(XPButton.BtnStdType.Abbruch, true, true, new EventHandler(internButtonAbbruchClick), cobPrevent_Scaling);
			_buttons.Add(XPButton.BtnStdType.Okay, true, true, new EventHandler(internButtonOKClick), cobPrevent_Scaling);
			// Maximieren and Minimieren are plain User buttons with text; in icon mode their
			// pictures are set further down.
			_buttons.Add(XPButton.BtnStdType.User, false, true, "Maximieren", "Maximieren", new EventHandler(internButtonMaximizeClick), cobPrevent_Scaling);
			_buttons.Add(XPButton.BtnStdType.User, false, true, "Minimieren", "Minimieren", new EventHandler(internButtonMinimizeClick), cobPrevent_Scaling);
			_buttons.Add(XPButton.BtnStdType.Diskette, false, true, new EventHandler(internButtonÜbernehmenClick), cobPrevent_Scaling);
			_buttons.Add(XPButton.BtnStdType.Drucken, false, true, new EventHandler(internButtonDruckerClick), cobPrevent_Scaling);
			_buttons.Add(XPButton.BtnStdType.Clipboard, false, true, new EventHandler(internButtonClipboardClick), cobPrevent_Scaling);

			// EVersand and EBrief share internButtonEBriefClick, so a click on either raises
			// ButtonEBriefClick.
			_buttons.Add(XPButton.BtnStdType.EVersand, false, true, new EventHandler(internButtonEBriefClick), cobPrevent_Scaling);
			_buttons.Add(XPButton.BtnStdType.EBrief, false, true, new EventHandler(internButtonEBriefClick), cobPrevent_Scaling);

			// The Brief button sits at index idEMail and raises ButtonEMailClick.
			_buttons.Add(XPButton.BtnStdType.Brief, false, true, new EventHandler(internButtonEMailClick), cobPrevent_Scaling);
			_buttons.Add(XPButton.BtnStdType.Excel, false, true, new EventHandler(internButtonExcelClick), cobPrevent_Scaling);
			_buttons.Add(XPButton.BtnStdType.SMS, false, true, new EventHandler(internButtonSMSClick), cobPrevent_Scaling);
			_buttons.Add(XPButton.BtnStdType.Pfeil_rechts, false, true, new EventHandler(internButtonPfeilRechtsClick), cobPrevent_Scaling);
			_buttons.Add(XPButton.BtnStdType.Pfeil_links, false, true, new EventHandler(internButtonPfeilLinksClick), cobPrevent_Scaling);
			// Indices 14 and 15 act as toggles for CheckBoxDruckenChecked and
			// CheckBoxEAkteChecked; their handlers flip the flag and raise no public event of
			// their own.
			_buttons.Add(XPButton.BtnStdType.User, false, true, new EventHandler(internButtonChkDruckenClick), cobPrevent_Scaling);
			_buttons.Add(XPButton.BtnStdType.User, false, true, new EventHandler(internButtonChkEAkteClick), cobPrevent_Scaling);
			_buttons.Add(XPButton.BtnStdType.Touch, false, true, new EventHandler(internButtonTouchClick), cobPrevent_Scaling);


			// Indices 14 and 15 are idChkDrucken and idChkEAkte. They get a caption next to a
			// check image instead of a background picture, with fixed widths of 100 and 120
			// pixels.
			_buttons[14].Text = "&Drucken";
			_buttons[14].TextImageRelation = TextImageRelation.ImageBeforeText;
			_buttons[14].BackgroundImage = null;
			_buttons[14].Width = 100;
			_buttons[15].Text = "E-&Speichern";
			_buttons[15].TextImageRelation = TextImageRelation.ImageBeforeText;
			_buttons[15].BackgroundImage = null;
			_buttons[15].Width = 120;
			// Setting both flags here loads the UnCheck image into the two toggle buttons.
			CheckBoxDruckenChecked = false;
			CheckBoxEAkteChecked = false;

            // In icon mode Maximieren and Minimieren show only an embedded 32x32 picture, and the
            // toggle buttons take the theme's font colour.
            if (!UIGlobalVars.useTextNotIcons)
            {
                _buttons[2].ImageAlign=ContentAlignment.MiddleCenter;
                _buttons[2].TextImageRelation = TextImageRelation.Overlay;
                _buttons[2].SetImage( new Bitmap(UIGlobalVars.mAssembly.GetManifestResourceStream("galvolin.ui.ico.Win-Maximieren_32x32.png")));
                _buttons[2].SetText("");
                _buttons[3].ImageAlign=ContentAlignment.MiddleCenter;
                _buttons[3].TextImageRelation = TextImageRelation.Overlay;
                _buttons[3].SetImage(new Bitmap(UIGlobalVars.mAssembly.GetManifestResourceStream("galvolin.ui.ico.Win-Minimieren_32x32.png")));
                _buttons[3].SetText("");

                _buttons[(int)internalBtnIds.idChkDrucken].ForeColor = Themes.Act.FontColor;
                _buttons[(int)internalBtnIds.idChkEAkte].ForeColor = Themes.Act.FontColor;
            }
            // First layout at the initial width of 600, before the buttons become child controls.
            _buttons.ReposButtons(this.Width);

            // Top and Right anchoring keeps the preset buttons at the right edge when the strip
            // widens; buttons added later through Add are anchored Bottom and Right instead.
            foreach (XPButton btn in _buttons)
			{
				btn.Anchor = AnchorStyles.Top | AnchorStyles.Right;
				this.Controls.Add(btn);
            }

				// Caption and status label at the left edge; it stays hidden until setStatusText
				// finds a reason to show it.
				_lbStatus = new Label
				{
					AutoSize = true,
					Left = 4,
					Top = _statusTextTop,
					Height = 16,
					Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right,
					Visible = false,
					Text = "",
					TextAlign = ContentAlignment.BottomLeft
				};
				this.Controls.Add(_lbStatus);

				// The bar initially spans up to 6 pixels short of the buttons (LeftEnd - 6); Repos
				// recomputes Left and Width later. Visible is set before the VisibleChanged
				// handler is attached, so this initial value does not call Repos.
				_pbStatus = new XPProgressBar
				{
					Left = 4,
					Top = 13,
					Width = _buttons.LeftEnd - 6,
					Height = 13,
					Anchor = AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right,
					Maximum = 100,
					Minimum = 0,
					Visible = false
				};
				// Showing or hiding the bar changes nothing about its size, but Repos runs so the
				// layout and repaint follow.
				_pbStatus.VisibleChanged += new EventHandler(_pbStatus_VisibleChanged);
				this.Controls.Add(_pbStatus);

				// Settings legend, centred with a nominal height of 16, giving Top (35 - 16) / 2 =
				// 9, although its Height is 18; OnResize later recentres it with the real height
				// to 8.
				_elStatus = new XPEinstellungenLegende
				{
					Left = 4,
					Top = (this.Height - 16) / 2,
					Width = _buttons.LeftEnd - 6,
					Height = 18,
					AutoSize = false,
					Anchor = AnchorStyles.Top | AnchorStyles.Left,
					Visible = false
				};
				this.Controls.Add(_elStatus);

            // Without a theme, a 1-pixel label in DefaultBorderColorDark draws a border along the
            // top; BringToFront keeps it above the buttons.
            if (!Themes.IsTheme)
            {
                _lineOnTop = new Label
                {
                    AutoSize = false,
                    Height = 1,
                    BackColor = UIGlobalVars.DefaultBorderColorDark
                };

                this.Controls.Add(_lineOnTop);
                _lineOnTop.Top = 0;
                _lineOnTop.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
                _lineOnTop.BringToFront();
            }
				
			
			this.AllowDrop = false;	
			this.CausesValidation = false;
			// With CausesValidation off on Abbruch, moving focus to it does not raise validation
			// of the control that had focus, so a form can be cancelled while an input is still
			// invalid.
			Button(btnIds.idAbbruch).CausesValidation = false;
			this.ResumeLayout(false);

            // _lineOnTop is only created when no theme is active, so this check has to match the
            // one that created it.
            if (!Themes.IsTheme)
                _lineOnTop.Width = this.Width;
        }


        /// <summary>
        /// Keeps the layout in step with the bar's visibility, whether it is changed through
        /// ProgBar or ProgBarVisible.
        /// </summary>
        private void _pbStatus_VisibleChanged(object sender, EventArgs e)
        {
            Repos();
        }

		/// <summary>
		/// Wenn ein Button gedrückt wird, werden die Events geweitergereicht.
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="e"></param>
		private void _buttons_ButtonClick(object sender, EventArgs e)
		{
			// Re-raises this control's ButtonClick with the original sender and arguments through
			// EventHelper.FireAndForgetEvent.
			talrevik.central.Core.EventHelper.FireAndForgetEvent(ButtonClick, new object[] { sender, e });
		}
        /// <summary>
        /// Form whose KeyDown and SizeChanged events are hooked; null until the strip is placed on
        /// a form.
        /// </summary>
        Form _fParent = null;
        /// <summary>
        /// Backing field of ButtonsMitText.
        /// </summary>
        bool bButtonsMitText;
        #endregion  

        #region public events
        /// <summary>
        /// Signature shared by ButtonClick and all per-button events of this control.
        /// </summary>
        public delegate void XPButtonsOnClick(object sender, EventArgs e);

        [Category("galvolin.ui")]
        public new event XPButtonsOnClick ButtonClick;
        /// <summary>
        /// Always reports true and discards any assigned value, so existing assignments keep
        /// compiling without effect.
        /// </summary>
        [Obsolete("Bitte auf true setzen. Wird bald entfernt.")]
        [DefaultValue(true)]
        public bool UseBlackAndWhiteRenderer
        {
            get { return true; }
            set { }
        }
		/// <summary>
		/// Moves the KeyDown hook from the previous form to the current one. KeyPreview makes the
		/// form see key presses before the focused child control, which lets Alt+Enter and Escape
		/// work from any input field. The maximize button image is set at once to match the form's
		/// current window state.
		/// </summary>
		private void parentChanged(object sender, EventArgs e)
		{
			if (_fParent != null)
			{
				_fParent.KeyDown -= new KeyEventHandler(internal_Form_KeyDown);
			}
			_fParent = this.FindForm();

            if (_fParent != null)
            {
                _fParent.KeyDown += new KeyEventHandler(internal_Form_KeyDown);
                _fParent.KeyPreview = true;
				SetImageMaximizeButton(_fParent.WindowState);
				_fParent.SizeChanged += new EventHandler(internal_Form_SizeChanged);
            }
		}

		/// <summary>
		/// Attaches the same hooks as parentChanged in the case where FindForm had no result when
		/// the parent changed; on later calls it only brings the maximize button image in line with
		/// the window state.
		/// </summary>
		private void internal_Form_SizeChanged(object sender, EventArgs e)
		{
			// wenn mit einem Delay initialisiert wird/wurde, bspw. durch AddCtrl().SetAbschlussToWinFormSA, haengt die Zuweisung bisher nach
			// PostInitControls() an, waehrend das ParentChanged-Event schon am Abarbeiten ist. Hier einfangen:
			if (_fParent==null)
			{
				_fParent = this.FindForm();
				if (_fParent != null)
				{
					_fParent.KeyDown += new KeyEventHandler(internal_Form_KeyDown);
					_fParent.KeyPreview = true;
					SetImageMaximizeButton(_fParent.WindowState);
					_fParent.SizeChanged += new EventHandler(internal_Form_SizeChanged);
				}
			}

			if (_fParent != null)
            {
                SetImageMaximizeButton(_fParent.WindowState);
            }
		}

        /// <summary>
        /// Handles shortcuts only while the strip sits on a form. Alt+Enter without Shift or Ctrl
        /// clicks the button at index (int)AltEnterButtonID, and Ctrl+Alt+Space focuses OK; both
        /// require OK (index 1) to be visible. The id is cast straight to a list index without
        /// getInternalBtnId; the two numberings agree for ids 0 to 6.
        /// </summary>
        private void internal_Form_KeyDown(object sender, KeyEventArgs e)
        {
            if (_fParent != null)
            {
                if (_buttons[1].Visible)
                {
                    // ALT+Enter löst "OK" aus, falls sichtbar.
                    if (e.Alt && !e.Shift)
                    {
                        if ((!e.Control) && e.KeyCode == Keys.Enter)
                            _buttons[(int)AltEnterButtonID].PerformClick();
                        else if (e.Control && e.KeyCode==Keys.Space)
                            _buttons[1].Focus(); // bei STRG+Space den Focus auf ok setzen. Space / enter löse dann schließen aus (fuer debuging)
                    }
                }
                // Escape with no modifier clicks Abbruch only while that button is visible and no
                // mouse button is held, as reported by Control.MouseButtons.
                if ((_buttons[0].Visible) )
                {
					// ESC löst "Abbruch" aus, falls sichtbar.
					if (!e.Control && !e.Shift && !e.Alt && e.KeyData == Keys.Escape)
						if (MouseButtons == MouseButtons.None)
							_buttons[0].PerformClick();
                } // end if ButtonAbbruchVisible
            } // end if _fParent not null
        }
        /// <summary>
        /// Each per-button event below is raised by the matching internButton...Click handler, with
        /// the clicked button as sender and the original event arguments.
        /// </summary>
        [Category("galvolin.ui")]
        [Description("Ereignis wird ausgelöst, sobald der 'Abbruch' - Knopf betätigt wurde")]
        public event XPButtonsOnClick ButtonAbbruchClick;
		[Category("galvolin.ui")]
		[Description("Ereignis wird ausgelöst, sobald der 'OK' - Knopf betätigt wurde")]
		public event XPButtonsOnClick ButtonOKClick;
        [Category("galvolin.ui")]
        [Description("Ereignis wird ausgelöst, sobald der 'Clipboard' - Knopf betätigt wurde")]
        public event XPButtonsOnClick ButtonClipboardClick;
        [Category("galvolin.ui")]
        [Description("Ereignis wird ausgelöst, sobald der 'Drucker' - Knopf betätigt wurde")]
        public event XPButtonsOnClick ButtonDruckerClick;
        [Category("galvolin.ui")]
        [Description("Ereignis wird ausgelöst, sobald der 'EMail' - Knopf betätigt wurde")]
        public event XPButtonsOnClick ButtonEMailClick;
        [Category("galvolin.ui")]
        [Description("Ereignis wird ausgelöst, sobald der 'Excel' - Knopf betätigt wurde")]
        public event XPButtonsOnClick ButtonExcelClick;
        [Category("galvolin.ui")]
        [Description("Ereignis wird ausgelöst, sobald der 'SMS' - Knopf betätigt wurde")]
        public event XPButtonsOnClick ButtonSMSClick;
        [Category("galvolin.ui")]
        [Description("Ereignis wird ausgelöst, sobald der 'E-Brief' - Knopf betätigt wurde")]
        public event XPButtonsOnClick ButtonEBriefClick;
        [Category("galvolin.ui")]
        [Description("Ereignis wird ausgelöst, sobald der 'PfeilLinks' - Knopf betätigt wurde")]
        public event XPButtonsOnClick ButtonPfeilLinksClick;
        [Category("galvolin.ui")]
        [Description("Ereignis wird ausgelöst, sobald der 'PfeilRechts' - Knopf betätigt wurde")]
        public event XPButtonsOnClick ButtonPfeilRechtsClick;
        [Category("galvolin.ui")]
        [Description("Ereignis wird ausgelöst, sobald der 'Übernehmen' - Knopf betätigt wurde")]
        public event XPButtonsOnClick ButtonÜbernehmenClick;
        [Category("galvolin.ui")]
        [Description("Ereignis wird ausgelöst, sobald der 'Maximize' - Knopf betätigt wurde")]
        public event XPButtonsOnClick ButtonMaximizeClick;
        [Category("galvolin.ui")]
        [Description("Ereignis wird ausgelöst, sobald der 'Minimize' - Knopf betätigt wurde")]
        public event XPButtonsOnClick ButtonMinimizeClick;
        [Category("galvolin.ui")]
        [Description("Ereignis wird ausgelöst, sobald der 'Touch' - Knopf betätigt wurde")]
        public event XPButtonsOnClick ButtonTouchClick;
        #endregion

        #region ButtonClick Events
            // Ereignisfunktionen (EventHandler) umleiten auf eigene (ggf. abgeleitetete) Ereignisse
        void internButtonAbbruchClick(object sender, EventArgs e)
        {
            // The null check skips the call when nobody subscribed; invoking a delegate field that
            // is null would throw.
            if (ButtonAbbruchClick != null)
                ButtonAbbruchClick.Invoke(sender, e);
        }
        void internButtonOKClick(object sender, EventArgs e)
        {
            if (ButtonOKClick != null)
                ButtonOKClick.Invoke(sender, e);
        }
        void internButtonClipboardClick(object sender, EventArgs e)
        {
            if (ButtonClipboardClick != null)
                ButtonClipboardClick.Invoke(sender, e);
        }
        void internButtonDruckerClick(object sender, EventArgs e)
        {
            if (ButtonDruckerClick != null)
                ButtonDruckerClick.Invoke(sender, e);
        }
        void internButtonEMailClick(object sender, EventArgs e)
        {
            if (ButtonEMailClick != null)
                ButtonEMailClick.Invoke(sender, e);
        }
        void internButtonEBriefClick(object sender, EventArgs e)
        {
            if (ButtonEBriefClick != null)
                ButtonEBriefClick.Invoke(sender, e);
        }

        void internButtonExcelClick(object sender, EventArgs e)
        {
            if (ButtonExcelClick != null)
                ButtonExcelClick.Invoke(sender, e);
        }
        void internButtonSMSClick(object sender, EventArgs e)
        {
            if (ButtonSMSClick != null)
                ButtonSMSClick.Invoke(sender, e);
        }
        void internButtonPfeilLinksClick(object sender, EventArgs e)
        {
            if (ButtonPfeilLinksClick != null)
                ButtonPfeilLinksClick.Invoke(sender, e);
        }
        void internButtonPfeilRechtsClick(object sender, EventArgs e)
        {
            if (ButtonPfeilRechtsClick != null)
                ButtonPfeilRechtsClick.Invoke(sender, e);
        }
       void internButtonÜbernehmenClick(object sender, EventArgs e)
        {
            if (ButtonÜbernehmenClick != null)
                ButtonÜbernehmenClick.Invoke(sender, e);
        }
       /// <summary>
       /// Subscribers run first, then the form toggles between Maximized and Normal; the resulting
       /// size change reaches internal_Form_SizeChanged, which switches the button's image and
       /// tooltip.
       /// </summary>
       void internButtonMaximizeClick(object sender, EventArgs e)
        {
            if (ButtonMaximizeClick != null)
            ButtonMaximizeClick.Invoke(sender,e);
           if (_fParent != null)
               _fParent.WindowState = (_fParent.WindowState == FormWindowState.Maximized) ? FormWindowState.Normal : FormWindowState.Maximized;
        }

        /// <summary>
        /// After subscribers run, the owning form is minimized; without a form only the event is
        /// raised.
        /// </summary>
        void internButtonMinimizeClick(object sender, EventArgs e)
        {
            if (ButtonMinimizeClick != null)
                ButtonMinimizeClick.Invoke(sender, e);
            if (_fParent != null)
                _fParent.WindowState = FormWindowState.Minimized;
        }
        /// <summary>
        /// Flipping the property also swaps the button image between Check and UnCheck.
        /// </summary>
        void internButtonChkDruckenClick(object sender, EventArgs e)
        {
            CheckBoxDruckenChecked = !CheckBoxDruckenChecked;
         }

        void internButtonChkEAkteClick(object sender, EventArgs e)
        {
            CheckBoxEAkteChecked = !CheckBoxEAkteChecked;
        }
        void internButtonTouchClick(object sender, EventArgs e)
        {
            if (ButtonTouchClick != null)
                ButtonTouchClick.Invoke(sender, e);
        }

        #endregion

        #region _buttons

        /// <summary>
        /// Adds a caller-defined button without an image; see the eight-argument overload for the
        /// returned index.
        /// </summary>
        public int Add(XPButton.BtnStdType btnType, bool btnVisible, bool btnEnabled, string btnText, string btnToolTip, System.EventHandler btnClickHandler)
        {
            return Add(btnType, btnVisible, btnEnabled, btnText, btnToolTip, null, btnClickHandler);
        }
        /// <summary>
        /// Adds a caller-defined button with an image; prevent_scaling is passed as true.
        /// </summary>
        public int Add(XPButton.BtnStdType btnType, bool btnVisible, bool btnEnabled, string btnText, string btnToolTip, Image btnImage, System.EventHandler btnClickHandler)
        {
            return Add(btnType, btnVisible, btnEnabled, btnText, btnToolTip, btnImage, btnClickHandler, true);
        }

        /// <summary>
        /// Appends a button after the preset ones, makes it a child control, lays the strip out and
        /// returns its list index, which is also stored in Tag. Right after construction the first
        /// call returns 17, and Button(17) reaches it because getInternalBtnId returns unknown
        /// values unchanged.
        /// </summary>
        public int Add(XPButton.BtnStdType btnType, bool btnVisible, bool btnEnabled, string btnText, string btnToolTip, Image btnImage, System.EventHandler btnClickHandler, bool prevent_scaling)
        {
                _buttons.Add(btnType, btnVisible, btnEnabled, btnText, btnToolTip, btnClickHandler, prevent_scaling);
                // The list appends, so the new button is its last entry.
                XPButton newBtn = _buttons[_buttons.Count - 1];

                newBtn.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
                // The image is set here on the button itself; the list's Add call above does not
                // receive it.
                newBtn.Image = btnImage;
                // entweder Icon und Tooltip oder Text und Tooltip anzeigen;
                if (btnType != XPButton.BtnStdType.Standard || newBtn.Image != null)
                {
                    // Tooltip
                    if ((string.IsNullOrEmpty(btnToolTip)))
                        btnToolTip = XPButton.GetToolTip(btnType); 
                    // Only for non-Standard types or buttons with an image: when neither the
                    // caller nor XPButton.GetToolTip supplies a tooltip, the button text without
                    // its '&' mnemonic marker becomes the tooltip, e.g. '&Senden' gives 'Senden'.
                    // A tooltip found by GetToolTip only decides this branch; the list received
                    // the caller's value.
                    if ((string.IsNullOrEmpty(btnToolTip)))
                    {
                        var text=newBtn.Text;
                        if (!string.IsNullOrEmpty(text=newBtn.Text))
                        {
                            newBtn.SetToolTip(text = newBtn.Text.Replace("&", ""));
                        }
                    }

                    // Text mode drops the image; icon mode blanks the text and centres the image
                    // over the whole button via Overlay.
                    if (UIGlobalVars.useTextNotIcons)
                    {
                        // Text
                        newBtn.SetImage(null);
                        newBtn.ImageAlign = ContentAlignment.MiddleCenter;
                        newBtn.TextImageRelation = TextImageRelation.TextAboveImage;
                    }
                    else
                    {
                        // Image                   
                        newBtn.SetText("");
                        newBtn.ImageAlign = ContentAlignment.MiddleCenter;
                        newBtn.TextImageRelation = TextImageRelation.Overlay;
                    }
                }
                
              // With a theme the flat border is removed and the button gets a border width of 1 on
              // the left side only.
              if (Themes.IsTheme)
                {
                    newBtn.FlatAppearance.BorderSize = 0;
                    newBtn.FlatAppearanceBorderWidths = new Padding(1,0,0,0);

                }
                // The button becomes a child and the strip is laid out before Tag is set; Tag then
                // holds the same index that is returned.
                this.Controls.Add(newBtn);
                Repos();
                newBtn.Tag = _buttons.Count - 1;
                // Keeps every button, including the new one, at the strip's current height.
                _buttons.Height = this.Height;
                return _buttons.Count - 1;
       }

        /// <summary>
        /// Setze das Image eines etwaigen <c>Maximieren-Buttons</c> abhängig vom Zustand von <c>windowState</c>.
        /// </summary>
        /// <param name="windowState"></param>
        private void SetImageMaximizeButton(FormWindowState windowState)
        {
            // Index idMaximize (2) is created in initCtrl, so this works from the first
            // parentChanged on. When the form is not maximized the button offers 'Maximieren';
            // when it is, 'Verkleinern' with the window picture. Text mode shows the word, icon
            // mode a 32x32 embedded picture read anew on each call.
            _buttons[(int)internalBtnIds.idMaximize].ImageAlign = ContentAlignment.MiddleCenter;
            _buttons[(int)internalBtnIds.idMaximize].TextImageRelation = TextImageRelation.Overlay;
            if (windowState != FormWindowState.Maximized)
            {
                _buttons[(int)internalBtnIds.idMaximize].SetToolTip("Maximieren");
                if (UIGlobalVars.useTextNotIcons)
                {
                    _buttons[(int)internalBtnIds.idMaximize].SetText("Maximieren");
                }
                else
                { 
                    _buttons[(int)internalBtnIds.idMaximize].SetImage(new Bitmap(UIGlobalVars.mAssembly.GetManifestResourceStream("galvolin.ui.ico.Win-Maximieren_32x32.png")));
                    _buttons[(int)internalBtnIds.idMaximize].SetText("");
                }
            }
            else
            {
                _buttons[(int)internalBtnIds.idMaximize].SetToolTip("Verkleinern");

                if (UIGlobalVars.useTextNotIcons)
                {
                    _buttons[(int)internalBtnIds.idMaximize].SetText("Verkleinern");
                }
                else
                {
                    _buttons[(int)internalBtnIds.idMaximize].SetImage(new Bitmap(UIGlobalVars.mAssembly.GetManifestResourceStream("galvolin.ui.ico.Win-Fenster_32x32.png")));
                    _buttons[(int)internalBtnIds.idMaximize].SetText("");
                }
            }
        }

	    /// <summary>
	    /// Shows or hides the Drucken toggle button directly; the strip is not laid out again here.
	    /// </summary>
	    [DefaultValue(false)]
	    public bool CheckBoxDruckenVisible { get => _buttons[(int)internalBtnIds.idChkDrucken].Visible; set => _buttons[(int)internalBtnIds.idChkDrucken].Visible = value; }

	    /// <summary>
	    /// Shows or hides the E-Akte toggle button directly; the strip is not laid out again here.
	    /// </summary>
	    [DefaultValue(false)]
	    public bool CheckBoxEAkteVisible { get => _buttons[(int)internalBtnIds.idChkEAkte].Visible; set => _buttons[(int)internalBtnIds.idChkEAkte].Visible = value; }

	    /// <summary>
	    /// Backing field of CheckBoxDruckenChecked; false after initCtrl.
	    /// </summary>
	    private bool _checkBoxDruckenChecked;
	 
        /// <summary>
        /// Setting stores the flag and updates the toggle button's image: Check for true, UnCheck
        /// for false.
        /// </summary>
        [DefaultValue(false)]
	    public bool CheckBoxDruckenChecked
        {
            get => _checkBoxDruckenChecked;
            set
            {
                _checkBoxDruckenChecked = value;
                set_checkbox_drucken_checked();
                _buttons[(int)internalBtnIds.idChkDrucken].Image = _checkBoxDruckenChecked ? ResUI.Check : ResUI.UnCheck; 
            }
        }
	    /// <summary>
	    /// Copies the stored Drucken flag into the toggle button's image.
	    /// </summary>
	    private void set_checkbox_drucken_checked()
	    {
	        if (_checkBoxDruckenChecked)
	            _buttons[(int)internalBtnIds.idChkDrucken].Image = ResUI.Check;
	        else
	            _buttons[(int)internalBtnIds.idChkDrucken].Image = ResUI.UnCheck;
	    }

		/// <summary>
		/// Backing field of CheckBoxEAkteChecked; false after initCtrl.
		/// </summary>
		private bool _checkBoxEAkteChecked;
		/// <summary>
		/// Setting stores the flag and lets set_checkbox_eakte_checked update the image.
		/// </summary>
		[DefaultValue(false)]
		public bool CheckBoxEAkteChecked
		{
			get => _checkBoxEAkteChecked;
		    set
            {
                _checkBoxEAkteChecked = value;
                set_checkbox_eakte_checked();
            }
		}

	    /// <summary>
	    /// Copies the stored E-Akte flag into the toggle button's image.
	    /// </summary>
	    private void set_checkbox_eakte_checked()
	    {
	        if (_checkBoxEAkteChecked)
	            _buttons[(int)internalBtnIds.idChkEAkte].Image = ResUI.Check;
	        else
	            _buttons[(int)internalBtnIds.idChkEAkte].Image = ResUI.UnCheck;
	    }


	    /// <summary>
	    /// Counts preset and added buttons alike, so it is 17 right after construction.
	    /// </summary>
	    public int ButtonCount { get => _buttons.Count; }
		/// <summary>
		/// Backing field of ButtonDruckerIconEVersandWeg; kept even when the setter cannot apply
		/// the icon yet.
		/// </summary>
		private bool _button_drucken_icon_e_versandweg;
		#endregion
		#region Properties
		/// <summary>
		/// Gibt zurück und legt fest, welcher Knopf ein Click Ereigniss erhält, wenn ALT + Enter gedrückt werden (default: btnIds.idOK) 
		/// </summary>
		[Category("galvolin.ui")]
		[DefaultValue(btnIds.idOK)]
		[Description("Gibt zurück und legt fest, welcher Knopf ein Click Ereigniss erhält, wenn ALT + Enter gedrückt werden (default: btnIds.idOK)")]
		public btnIds AltEnterButtonID { get; set; }


		/// <summary>
		/// Gibt zurück und legt fest, ob die Knöpfe mit Text oder nur als Icon dargestellt werden.
		/// Ausnahme: Abbruch und OK werden oben immer mit Text angezeigt.
		/// </summary>
		[Category("galvolin.ui")]
		[DefaultValue(true)]
		[Description("Gibt zurück und legt fest, ob die Knöpfe mit Text oder nur als Icon dargestellt werden.")]
		public bool ButtonsMitText
		{
			get { return bButtonsMitText; }
			set {
				bButtonsMitText = value;
				// Each button except those of type Abbruch and Okay gets the new
				// StandardButtonMitText value, then Repos places the buttons again.
				for (int idBtn = 2; idBtn < _buttons.Count; idBtn++)
				{
					foreach (XPButton btn in _buttons)
					{
						if (btn.StandardButtonType != XPButton.BtnStdType.Abbruch && btn.StandardButtonType != XPButton.BtnStdType.Okay)
							btn.StandardButtonMitText = bButtonsMitText;
					}
				}
				Repos();
			}
		}
		/// <summary>
		/// Zeigt an und bestimmt den Typ des OK-Knopfes.
		/// </summary>
		[Category("galvolin.ui")]
		[DefaultValue(BtnStdOKType.Okay)]
		[Description("Zeigt an und bestimmt den Typ des OK-Knopfes.")]
		public BtnStdOKType ButtonOKType
		{
		    // The two enums share numeric values, so a cast converts between them, e.g.
		    // BtnStdOKType.Go (7) becomes BtnStdType value 7. A button type with no BtnStdOKType
		    // name comes back as an unnamed enum value.
		    get => (BtnStdOKType) _buttons[(int)internalBtnIds.idOK].StandardButtonType; 
			set
			{
				// Nothing happens when the type is unchanged. In text mode the caption comes from
				// the type's tooltip with each '+' turned into a line break, e.g.
				// 'Speichern+Schließen' becomes two lines; if that yields nothing,
				// GetDefaultCaption is used the same way. In icon mode only the type changes.
				XPButton.BtnStdType btnIcons = (XPButton.BtnStdType)value;
				if (_buttons[(int)internalBtnIds.idOK].StandardButtonType!=btnIcons)
				{
					_buttons[(int)internalBtnIds.idOK].StandardButtonType=btnIcons;
				    if (UIGlobalVars.useTextNotIcons)
                    {
                        _buttons[(int)internalBtnIds.idOK].SetImage(null);
				        _buttons[(int)internalBtnIds.idOK].SetText(XPButton.GetToolTip(btnIcons).Replace("+", "\r\n"));
				        if (string.IsNullOrEmpty(_buttons[(int)internalBtnIds.idOK].Text))
				            _buttons[(int)internalBtnIds.idOK].SetText(XPButton.GetDefaultCaption(btnIcons).Replace("+", "\r\n"));
				    }
				}
			}
		}
		/// <summary>
		/// Zeigt an und bestimmt, ob die Einstellungen-Dialog-Legende im Seitenabschluss angezeigt wird.
		/// </summary>
		[Category("galvolin.ui")]
		[DefaultValue(false)]
		[Description("Zeigt an und bestimmt, ob die Einstellungen-Dialog-Legende im Seitenabschluss angezeigt wird.")]
		public bool IsEinstellungenDialogAbschluss
		{
            // Backed by the legend's own Visible flag; no separate field is kept.
            get => _elStatus.Visible; 
			set
			{
				if (_elStatus.Visible != value)
					_elStatus.Visible = value;
			}
		}
        #endregion


        #region Progress Bar
        /// <summary>
        /// Direct access to the bar; the ProgBar... properties below only pass values through to
        /// it.
        /// </summary>
        [Category("galvolin.ui")]
        public XPProgressBar ProgBar { get => _pbStatus; }


        /// <summary>
        /// Passes the maximum through; the comparison skips the write when the value is unchanged.
        /// </summary>
        [Category("galvolin.ui")]
        [DefaultValue(100)]
        [Obsolete("Please use ProgBar itself!")]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        [Browsable(false)]
	    [EditorBrowsable(EditorBrowsableState.Never)]
        public int ProgBarMax { get => _pbStatus.Maximum; 
            set
            {
                if (_pbStatus.Maximum != value)
                {
                    _pbStatus.Maximum = value;
					
				}            }
        }

        [Category("galvolin.ui")]
        [DefaultValue(0)]
        [Obsolete("Please use ProgBar itself!")]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        [Browsable(false)]
	    [EditorBrowsable(EditorBrowsableState.Never)]
        public int ProgBarMin { get => _pbStatus.Minimum; set => _pbStatus.Minimum = value; }


        /// <summary>
        /// Passes the value through without clamping here; range handling is left to XPProgressBar.
        /// </summary>
        [Category("galvolin.ui")]
        [DefaultValue(0)]
        [Obsolete("Please use ProgBar itself!")]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        [Browsable(false)]
	    [EditorBrowsable(EditorBrowsableState.Never)]
        public int ProgBarValue
        {
            get => _pbStatus.Value;
            set
            {
               _pbStatus.Value = value;
            }
        }

		/// <summary>
		/// Text drawn before the value inside the bar, passed through to XPProgressBar.
		/// </summary>
		[Category("galvolin.ui")]
		[DefaultValue("")]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		[Browsable(false)]
	    [EditorBrowsable(EditorBrowsableState.Never)]
        public string ProgBarValuePreText {
			get => _pbStatus.PreText;
			set => _pbStatus.PreText = value;
		}
		/// <summary>
		/// Text drawn after the value inside the bar, passed through to XPProgressBar.
		/// </summary>
		[Category("galvolin.ui")]
		[DefaultValue("")]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		[Browsable(false)]
	    [EditorBrowsable(EditorBrowsableState.Never)]
        public string ProgBarValuePostText {
			get => _pbStatus.PostText;
		    set => _pbStatus.PostText = value;
		}

		[Category("galvolin.ui")]
        [DefaultValue(false)]
        [Obsolete("Please use ProgBar itself!")]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        [Browsable(false)]
	    [EditorBrowsable(EditorBrowsableState.Never)]
        public bool ProgBarShowPercent { get => _pbStatus.ShowPercent; set => _pbStatus.ShowPercent = value; }

        /// <summary>
        /// Always reports false and ignores assignments; no field backs it.
        /// </summary>
        [Category("galvolin.ui")]
        [DefaultValue(false)]
        [Obsolete("Please use ProgBar itself!")]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        [Browsable(false)]
	    [EditorBrowsable(EditorBrowsableState.Never)]
        public bool ProgBarShowText { get=> false; // DefaultValue, kein privates Feld
	        set { }
	    }

        [Category("galvolin.ui")]
        [DefaultValue(false)]
        [Obsolete("Please use ProgBar itself!")]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        [Browsable(false)]
	    [EditorBrowsable(EditorBrowsableState.Never)]
        public bool ProgBarShowValue { get => _pbStatus.ShowValue; set => _pbStatus.ShowValue = value; }

        /// <summary>
        /// Writes only on change, which raises VisibleChanged and thereby Repos.
        /// </summary>
        [Category("galvolin.ui")]
        [DefaultValue(false)]
        [Obsolete("Please use ProgBar itself!")]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        [Browsable(false)]
	    [EditorBrowsable(EditorBrowsableState.Never)]
        public bool ProgBarVisible { get => _pbStatus.Visible; 
            set
            {
                if (value != _pbStatus.Visible)
                {
                    _pbStatus.Visible = value;
                }
            }
        }
        #endregion

        #region Statustext
        /// <summary>
        /// Status text kept separately from the caption; setStatusText joins both into the label.
        /// </summary>
        string _statusText = "";
        /// <summary>
        /// Vertical position of the status label in pixels, 9 by default.
        /// </summary>
        int _statusTextTop = 9;

		/// <summary>
		/// Always Transparent: reading returns it and any assignment sets base.Style to Transparent
		/// whatever value is given.
		/// </summary>
		[Browsable(false)]
		[EditorBrowsable(EditorBrowsableState.Never)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		[Category("galvolin.ui")]
		[Description("setzt den Style")]
		public new XPFameStyle Style
		{
			get
			{
				return XPFameStyle.Transparent;
			}
			set
			{
				base.Style= XPFameStyle.Transparent;
			}
		}
		/// <summary>
		/// Zero padding returned by both Padding and Margin; their setters ignore assigned values.
		/// </summary>
		private Padding _padding = new Padding(0);

		[Browsable(false)]
		[EditorBrowsable(EditorBrowsableState.Never)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public new Padding Padding
		{
			get
			{
				return _padding;
			}
			set
			{
			}
		}
		[Browsable(false)]
		[EditorBrowsable(EditorBrowsableState.Never)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public new Padding Margin
		{
			get
			{
				return _padding;
			}
			set
			{
			}
		}

		/// <summary>
		/// Re-composes the label, then calls OnSizeChanged(null) directly, so SizeChanged handlers
		/// receive null event arguments from here.
		/// </summary>
		[Category("galvolin.ui")]
		[DefaultValue(false)]
		[Description("Überschrift anzeigen")]
		public new bool ShowCaption
		{
			get
			{
				return base.ShowCaption;
			}
			set
			{
				base.ShowCaption = value;
				setStatusText();
				OnSizeChanged(null);
			}
		}

		/// <summary>
		/// The base Text is the caption; it appears in the label only while ShowCaption is true.
		/// </summary>
		[Category("galvolin.ui")]
		[Description("Überschrift")]
		public new string Text
		{
			get
			{
				return base.Text;
			}
			set
			{
				base.Text = value;
				setStatusText();
			}
		}
		/// <summary>
		/// Moves the label to the new top and raises OnSizeChanged(null) like ShowCaption does.
		/// </summary>
		[Category("galvolin.ui")]
		[DefaultValue(9)]
		[Description("Vertikale Position des Status-Textes. Standard ist 9.")]
		public int StatusTextTop
		{
			get
			{
				return _statusTextTop;
			}
			set
			{
				_statusTextTop = value;
				setStatusText();
				OnSizeChanged(null);
			}
		}
		#endregion

		#region Visibilities
		/// <summary>
		/// Minimum and initial height of the strip, enforced in OnResize.
		/// </summary>
		static readonly int coiSAbschlussHeight = 35;
		/// <summary>
		/// Passed as prevent_scaling to every preset button.
		/// </summary>
		static readonly bool cobPrevent_Scaling = true;
		/// <summary>
		/// List indices of the preset buttons in the order initCtrl adds them. Up to idClipboard
		/// (6) they match btnIds; here idEVersand is 7, while btnIds puts it last at 16 and shifts
		/// the rest down by one.
		/// </summary>
		enum internalBtnIds
		{
			idAbbruch, idOK, idMaximize, idMinimize, idUEbernehmen, idDrucker, idClipboard, idEVersand, idEBrief, idEMail, idExcelExport, idSMS,
			idPfeilRechts, idPfeilLinks, idChkDrucken, idChkEAkte, idTouch
		}

		/// <summary>
		/// Translates a btnIds value to a list index, e.g. btnIds.idEBrief (7) gives 8,
		/// btnIds.idPfeilLinks (12) gives 13 and btnIds.idEVersand (16) gives 7. Ids 0 to 6 map to
		/// themselves. Any other int is returned unchanged, which is how indices returned by Add
		/// (17 and up) reach their buttons.
		/// </summary>
		private int getInternalBtnId(int val)
		{
			switch(val)
			{
				case (int)btnIds.idAbbruch				: return (int)internalBtnIds.idAbbruch;
				case (int)btnIds.idOK					: return (int)internalBtnIds.idOK;
				case (int)btnIds.idMaximize				: return (int)internalBtnIds.idMaximize;
				case (int)btnIds.idMinimize				: return (int)internalBtnIds.idMinimize;
				case (int)btnIds.idUEbernehmen			: return (int)internalBtnIds.idUEbernehmen;
				case (int)btnIds.idDrucker				: return (int)internalBtnIds.idDrucker;
				case (int)btnIds.idClipboard			: return (int)internalBtnIds.idClipboard;
				case (int)btnIds.idEVersand				: return (int)internalBtnIds.idEVersand;
				case (int)btnIds.idEBrief				: return (int)internalBtnIds.idEBrief;
				case (int)btnIds.idEMail				: return (int)internalBtnIds.idEMail;
				case (int)btnIds.idExcelExport			: return (int)internalBtnIds.idExcelExport;
				case (int)btnIds.idSMS					: return (int)internalBtnIds.idSMS;
				case (int)btnIds.idPfeilLinks			: return (int)internalBtnIds.idPfeilLinks;
				case (int)btnIds.idPfeilRechts			: return (int)internalBtnIds.idPfeilRechts;
				case (int)btnIds.idChkDrucken			: return (int)internalBtnIds.idChkDrucken;
				case (int)btnIds.idChkEAkte				: return (int)internalBtnIds.idChkEAkte;
				case (int)btnIds.idTouch				: return (int)internalBtnIds.idTouch;
    
				default: return val;
			}
		}

		/// <summary>
		/// Setting re-composes the label; the text shows only while StatusTextVisible is true.
		/// </summary>
		[Category("galvolin.ui")]
		[DefaultValue("")]
		public string StatusText
		{
			get
			{
				return _statusText;
			}
			set
			{
				_statusText = value;
				setStatusText();
			}
		}

		/// <summary>
		/// Shares _statusTextVisible with StatusVisible; both names read and write the same flag.
		/// </summary>
		[Category("galvolin.ui")]
		[DefaultValue(false)]
		public bool StatusTextVisible
		{
			get
			{
				return _statusTextVisible;
			}
			set
			{
				_statusTextVisible = value;
				setStatusText();
			}
		}

		/// <summary>
		/// Same flag as StatusTextVisible.
		/// </summary>
		[Category("galvolin.ui")]
		[DefaultValue(false)]
		public bool StatusVisible
		{
			get
			{
				return _statusTextVisible;
			}
			set
			{
				_statusTextVisible = value;
				setStatusText();
			}
		}

		/// <summary>
		/// Places the buttons for the current width, then fits the progress bar. The first branch
		/// matches the case where setStatusText joins caption and status text on two lines: the bar
		/// starts 3 pixels right of the label, e.g. label Left 4 and Width 120 gives Left 127 and
		/// Width LeftEnd - 131. Otherwise it runs from 4 to LeftEnd - 4. Once _buttons exists,
		/// _pbStatus and _elStatus must exist too.
		/// </summary>
		internal void Repos()
		{
            
                if (_buttons != null)
                {
                    _buttons.ReposButtons(this.Width);
                    // The legend copies the bar's width before the bar is resized below, so it
                    // takes the width from the previous layout pass.
                    _elStatus.Width = _pbStatus.Width;
                    if (StatusTextVisible && !string.IsNullOrEmpty(_statusText) && ShowCaption && !string.IsNullOrEmpty(base.Text))
                    {
                        _pbStatus.Left = _lbStatus.Left + _lbStatus.Width + 3;
                        _pbStatus.Width = _buttons.LeftEnd - _pbStatus.Left - 4;
                    }
                    else
                    {
                        _pbStatus.Left = 4;
                        _pbStatus.Width = _buttons.LeftEnd - 8;
                    }

                     // Repaints at once so the new positions show without waiting for the next
                     // paint cycle.
                     this.Refresh();

                }
        }
		/// <summary>
		/// Builds the label text from the caption and the status text. With ShowCaption true, Text
		/// 'Kunde', StatusTextVisible true and status '3 Treffer' the label reads 'Kunde' and '3
		/// Treffer' on two lines; with only one of them shown, just that part. Does nothing before
		/// initCtrl has created the label.
		/// </summary>
		private void setStatusText()
		{
			if (_lbStatus != null)
			{
				string lcStatusText = "";
				if (ShowCaption && !string.IsNullOrEmpty(base.Text))
				{
					lcStatusText += base.Text;
				}
				if (StatusTextVisible && !string.IsNullOrEmpty(_statusText))
				{
					if (ShowCaption && !string.IsNullOrEmpty(base.Text))
					{
						lcStatusText += "\r\n";
					}
					lcStatusText += _statusText;
				}
				// Visibility follows the flags, not the text: ShowCaption true with an empty Text
				// still shows an empty label.
				_lbStatus.Visible = ShowCaption || _statusTextVisible;
				_lbStatus.Top = _statusTextTop;
				_lbStatus.Text = lcStatusText;
				_lbStatus.Refresh();
                
				// The auto-sized label may have changed width, and the progress bar's position
				// depends on it.
				Repos();
			}
		}

		#endregion

		#region Buttons

		#region Buttons einzeln ansteuern

		/// <summary>
		/// Public numbering used by Button(btnIds) and translated by getInternalBtnId. Aliases
		/// share values, e.g. btnSpeich, Ok and btnOK are all idOK (1), and btnCancel, Abbruch and
		/// btnIdCancel are idAbbruch (0).
		/// </summary>
		public enum btnIds {
			idAbbruch, idOK, idMaximize, idMinimize, idUEbernehmen, idDrucker, idClipboard, idEBrief, idEMail, idExcelExport, idSMS,
			idPfeilRechts, idPfeilLinks, idChkDrucken, idChkEAkte, idTouch, idEVersand,
			btnAbbruch = idAbbruch, Ok = idOK, btnOK = idOK, btnIdCancel = idAbbruch, btnSpeich = idOK, Abbruch = idAbbruch, btnCancel = idAbbruch,
			// Buttons 010's forms name (delete, choose window) that their bars do not hold here: they stand for the minimize
			// button, which the bar never shows (ButtonMinimizeVisible), so enabling or disabling them changes nothing.
			cmdLÖschen = idMinimize, FensterWaehlen = idMinimize
		}
		/// <summary>
		/// Values are XPButton.BtnStdType numbers, which ButtonOKType relies on when casting
		/// between the two enums; Start is an alias of Go (7).
		/// </summary>
		public enum BtnStdOKType {
			Okay = 1, 
			Go = 7, 
			DruckerGruen = 21, 
			DisketteGruen = 26, 
			PfeilGruen_rechts = 29, 
			EmailGruen = 56, 
			EBrief = 70,
			Start = Go
		}

		/// <summary>
		/// Both overloads take the public numbering. Button(int) also accepts indices returned by
		/// Add, which getInternalBtnId passes through unchanged.
		/// </summary>
		public XPButton Button(btnIds btnId) { return _buttons[getInternalBtnId((int)btnId)]; }
        public XPButton Button(int btnId) { return _buttons[getInternalBtnId(btnId)]; }

        #region Buttons Zusaetzliche Funktions und Methoden
        /// <summary>
        /// Unlike the ...Visible properties below, this also calls Repos after changing visibility.
        /// </summary>
        [Obsolete("Veraltet! Diese Methode wird nicht mehr gepflegt. Bitte benutze: .Button().Visible")]
		public void SetVisibility(btnIds btnId, bool value) { Button(btnId).Visible = value; Repos(); }
		[Obsolete("Veraltet! Diese Methode wird nicht mehr gepflegt. Bitte benutze: .Button().Enabled")]
		public void SetEnabled(btnIds btnId, bool value) { if (Button(btnId).Enabled != value) Button(btnId).Enabled = value; }

		/// <summary>
		/// Calls Focus only when the button does not already have focus.
		/// </summary>
		[Obsolete("Veraltet! Diese Methode wird nicht mehr gepflegt. Bitte benutze: .Button().Focus()")]
		public void SetFocus(btnIds btnId) { if (!Button(btnId).Focused) Button(btnId).Focus(); }

		#endregion

		#region Buttons einzeln ansteuern

		/// <summary>
		/// Each property from here on reads or writes one preset button at its internalBtnIds
		/// index; none of the Visible setters calls Repos.
		/// </summary>
		[Category("galvolin.ui")]
		[DefaultValue(true)]
		public bool ButtonCancelEnabled
		{
			get { return _buttons[(int)internalBtnIds.idAbbruch].Enabled; }
			set { _buttons[(int)internalBtnIds.idAbbruch].Enabled = value; }
		}
		[Category("galvolin.ui")]
		[DefaultValue(true)]
		public bool ButtonCancelVisible
		{
			get { return _buttons[(int)internalBtnIds.idAbbruch].Visible; }
			set { _buttons[(int)internalBtnIds.idAbbruch].Visible = value; }
		}
		/// <summary>
		/// Focuses the Abbruch button through Button, without the focus check SetFocus makes.
		/// </summary>
		[Obsolete("Veraltet! Diese Methode wird nicht mehr gepflegt. Bitte benutze: .Button(idAbbruch).Focus()")]
		public void ButtonCancelSetFocus()
		{
			Button(btnIds.idAbbruch).Focus();
		}
		[Category("galvolin.ui")]
		[DefaultValue(true)]
		public bool ButtonClipboardEnabled
		{
			get { return _buttons[(int)internalBtnIds.idClipboard].Enabled; }
			set { _buttons[(int)internalBtnIds.idClipboard].Enabled = value; }
		}

		[Category("galvolin.ui")]
		[DefaultValue(false)]
		public bool ButtonClipboardVisible
		{
			get { return _buttons[(int)internalBtnIds.idClipboard].Visible; }
			set { _buttons[(int)internalBtnIds.idClipboard].Visible = value; }
		}
		/// <summary>
		/// Goes through SetFocus, which skips Focus when the button already has it.
		/// </summary>
		[Obsolete("Veraltet! Diese Methode wird nicht mehr gepflegt. Bitte benutze: .Button(idClipboard).Focus()")]
		public void ButtonClipboardSetFocus()
		{
			SetFocus(btnIds.idClipboard);
		}
		[Category("galvolin.ui")]
		[DefaultValue(true)]
		public bool ButtonDruckerEnabled
		{
			get { return _buttons[(int)internalBtnIds.idDrucker].Enabled; }
			set { _buttons[(int)internalBtnIds.idDrucker].Enabled = value; }
		}

		[Category("galvolin.ui")]
		[DefaultValue(false)]
		public bool ButtonDruckerVisible
		{
			get { return _buttons[(int)internalBtnIds.idDrucker].Visible; }
			set { _buttons[(int)internalBtnIds.idDrucker].Visible = value; }
		}
		[Obsolete("Veraltet! Diese Methode wird nicht mehr gepflegt. Bitte benutze: .Button(idDrucker).Focus()")]
		public void ButtonDruckerSetFocus()
		{
			SetFocus(btnIds.idDrucker);
		}

		/// <summary>
		/// Switches the print button's picture between the EBrief and Drucken images. It only acts
		/// while the print button is visible and icons are in use; otherwise it just stores the
		/// flag, which OnCreateControl applies again once the control is created.
		/// </summary>
		[Category("galvolin.ui")]
		[DefaultValue(false)]
		public bool ButtonDruckerIconEVersandWeg
		{
			get { return _button_drucken_icon_e_versandweg; }
			set
			{
				System.Drawing.Image img = null;

				_button_drucken_icon_e_versandweg = value;
				if (_buttons[(int)internalBtnIds.idDrucker].Visible && !UIGlobalVars.useTextNotIcons)
				{
					if (_button_drucken_icon_e_versandweg)
					{
						// A theme bitmap file on disk is preferred and scaled to a square of the
						// theme's ImageButtonHeight; if the file does not exist, the embedded
						// picture is set directly without scaling.
						string lcFilePath = Themes.GetDefaultBitmapPath(XPButton.BtnStdType.EBrief);
						if (File.Exists(lcFilePath))
						{
							img = new System.Drawing.Bitmap(lcFilePath);
						}
						else
						{
							_buttons[(int)internalBtnIds.idDrucker].SetImage(new System.Drawing.Bitmap(UIGlobalVars.mAssembly.GetManifestResourceStream("galvolin.ui.ico._07_2022.e-versand (ACHTUNG - Icon wird noch einmal ersetzt).png")));
						}

					}
					else
					{
						string lcFilePath = Themes.GetDefaultBitmapPath(XPButton.BtnStdType.Drucken);
						if (File.Exists(lcFilePath))
						{
							img = new System.Drawing.Bitmap(lcFilePath);
						}
						else
						{
							_buttons[(int)internalBtnIds.idDrucker].SetImage(new System.Drawing.Bitmap(UIGlobalVars.mAssembly.GetManifestResourceStream("galvolin.ui.ico._07_2022.drucken.png")));
						}
						
						
					}

					// img stays null in both fallback branches and when ScaleImage fails, so
					// SetImage is skipped in those cases.
					if (img != null)
					{
						img = ScaleImage(img, Themes.Act.ImageButtonHeight, Themes.Act.ImageButtonHeight);
						_buttons[(int)internalBtnIds.idDrucker].SetImage(img);
					}
					_buttons[(int)internalBtnIds.idDrucker].Refresh();
				}
			}
		}

		/// <summary>
		/// Skaliert Bitmaps bei Bedarf derart, dass diese in das angegebene Rechteck passen (aspect ratio bleibt erhalten; passt also die Breite, aber in der Höhe keinen Platz mehr
		/// hat, dann bleibt trotzdem der gleiche Bildausschnitt erhalten)
		/// </summary>
		/// <param name="image"></param>
		/// <param name="maxWidth"></param>
		/// <param name="maxHeight"></param>
		/// <returns></returns>
		private Image ScaleImage(Image image, int maxWidth, int maxHeight)
		{
			try
			{
				// Uses the smaller ratio so both sides fit: 64x32 into 24x24 gives ratioX 0.375,
				// ratioY 0.75, ratio 0.375 and a 24x12 result. Smaller images are enlarged the
				// same way, and sizes are truncated to whole pixels.
				var ratioX = (double)maxWidth / image.Width;
				var ratioY = (double)maxHeight / image.Height;
				var ratio = Math.Min(ratioX, ratioY);

				var newWidth = (int)(image.Width * ratio);
				var newHeight = (int)(image.Height * ratio);

				// A 1x100 image into 24x24 gives width (int)0.24 = 0, new Bitmap then throws, and
				// the catch returns null.
				var newImage = new Bitmap(newWidth, newHeight);
				Graphics.FromImage(newImage).DrawImage(image, 0, 0, newWidth, newHeight);
				return newImage;
			}
			catch (Exception)
			{
				return null;
			}
		}

		[Category("galvolin.ui")]
		[DefaultValue(true)]
		public bool ButtonEMailEnabled
		{
			get { return _buttons[(int)internalBtnIds.idEMail].Enabled; }
			set { _buttons[(int)internalBtnIds.idEMail].Enabled = value; }
		}

		[Category("galvolin.ui")]
		[DefaultValue(false)]
		public bool ButtonEMailVisible
		{
			get { return _buttons[(int)internalBtnIds.idEMail].Visible; }
			set { _buttons[(int)internalBtnIds.idEMail].Visible = value; }
		}
		[Obsolete("Veraltet! Diese Methode wird nicht mehr gepflegt. Bitte benutze: .Button(idEMail).Focus()")]
		public void ButtonEMailSetFocus()
		{
			SetFocus(btnIds.idEMail);
		}
		[Category("galvolin.ui")]
		[DefaultValue(true)]
		public bool ButtonExcelExportEnabled
		{
			get { return _buttons[(int)internalBtnIds.idExcelExport].Enabled; }
			set { _buttons[(int)internalBtnIds.idExcelExport].Enabled = value; }
		}

		[Category("galvolin.ui")]
		[DefaultValue(false)]
		public bool ButtonExcelExportVisible
		{
			get { return _buttons[(int)internalBtnIds.idExcelExport].Visible; }
			set { _buttons[(int)internalBtnIds.idExcelExport].Visible = value; }
		}
		[Obsolete("Veraltet! Diese Methode wird nicht mehr gepflegt. Bitte benutze: .Button(idExcelExport).Focus()")]
		public void ButtonExcelExportSetFocus()
		{
			Button(btnIds.idExcelExport).Focus();
		}
		[Category("galvolin.ui")]
		[DefaultValue(true)]
		public bool ButtonOKEnabled
		{
			get { return _buttons[(int)internalBtnIds.idOK].Enabled; }
			set { _buttons[(int)internalBtnIds.idOK].Enabled = value; }
		}

		[Category("galvolin.ui")]
		[DefaultValue(true)]
		public bool ButtonOKVisible
		{
			get { return _buttons[(int)internalBtnIds.idOK].Visible; }
			set { _buttons[(int)internalBtnIds.idOK].Visible = value; }
		}
        [Obsolete("Veraltet! Diese Methode wird nicht mehr gepflegt. Bitte benutze: .Button(idOK).Focus()")]
        public void ButtonOKSetFocus()
		{
			SetFocus(btnIds.idOK);
		}
		[Category("galvolin.ui")]
		[DefaultValue(true)]
		public bool ButtonPfeilLinksEnabled
		{
			get { return _buttons[(int)internalBtnIds.idPfeilLinks].Enabled; }
			set { _buttons[(int)internalBtnIds.idPfeilLinks].Enabled = value; }
		}

		[Category("galvolin.ui")]
		[DefaultValue(false)]
		public bool ButtonPfeilLinksVisible
		{
			get { return _buttons[(int)internalBtnIds.idPfeilLinks].Visible; }
			set { _buttons[(int)internalBtnIds.idPfeilLinks].Visible = value; }
		}
        [Obsolete("Veraltet! Diese Methode wird nicht mehr gepflegt. Bitte benutze: .Button(idPfeilLinks).Focus()")]
        public void ButtonPfeilLinksSetFocus()
		{
			SetFocus(btnIds.idPfeilLinks);
		}
		[Category("galvolin.ui")]
		[DefaultValue(true)]
		public bool ButtonPfeilRechtsEnabled
		{
			get { return _buttons[(int)internalBtnIds.idPfeilRechts].Enabled; }
			set { _buttons[(int)internalBtnIds.idPfeilRechts].Enabled = value; }
		}

		[Category("galvolin.ui")]
		[DefaultValue(false)]
		public bool ButtonPfeilRechtsVisible
		{
			get { return _buttons[(int)internalBtnIds.idPfeilRechts].Visible; }
			set { _buttons[(int)internalBtnIds.idPfeilRechts].Visible = value; }
		}
		[Obsolete("Veraltet! Diese Methode wird nicht mehr gepflegt. Bitte benutze: .Button(idPfeilRechts).Focus()")]
		public void ButtonPfeilRechtsSetFocus()
		{
			SetFocus(btnIds.idPfeilRechts);
		}
		[Category("galvolin.ui")]
		[DefaultValue(true)]
		public bool ButtonSMSEnabled
		{
			get { return _buttons[(int)internalBtnIds.idSMS].Enabled; }
			set { _buttons[(int)internalBtnIds.idSMS].Enabled = value; }
		}


		/// <summary>
		/// Shows or hides the SMS button; the strip is not laid out again here.
		/// </summary>
		[Category("galvolin.ui")]
		[DefaultValue(false)]
		public bool ButtonSMSVisible
		{
			get { return _buttons[(int)internalBtnIds.idSMS].Visible; }
			set { _buttons[(int)internalBtnIds.idSMS].Visible = value; }
		}
		[Obsolete("Veraltet! Diese Methode wird nicht mehr gepflegt. Bitte benutze: .Button(idPfeilRechts).Focus()")]
		public void ButtonSMSSetFocus()
		{
			SetFocus(btnIds.idSMS);
		}

		[Category("galvolin.ui")]
		[DefaultValue(true)]
		public bool ButtonEBriefEnabled
		{
			get { return _buttons[(int)internalBtnIds.idEBrief].Enabled; }
			set { _buttons[(int)internalBtnIds.idEBrief].Enabled = value; }
		}

		/// <summary>
		/// Shows or hides the EBrief button at internal index 8; btnIds.idEBrief reaches the same
		/// button.
		/// </summary>
		[Category("galvolin.ui")]
		[DefaultValue(false)]
		public bool ButtonEBriefVisible
		{
			get { return _buttons[(int)internalBtnIds.idEBrief].Visible; }
			set { _buttons[(int)internalBtnIds.idEBrief].Visible = value; }
		}

		[Category("galvolin.ui")]
		[DefaultValue(true)]
		public bool ButtonÜbernehmenEnabled
		{
			get { return _buttons[(int)internalBtnIds.idUEbernehmen].Enabled; }
			set { _buttons[(int)internalBtnIds.idUEbernehmen].Enabled = value; }
		}

		[Category("galvolin.ui")]
		[DefaultValue(false)]
		public bool ButtonÜbernehmenVisible
		{
			get { return _buttons[(int)internalBtnIds.idUEbernehmen].Visible; }
			set { _buttons[(int)internalBtnIds.idUEbernehmen].Visible = value; }
		}
		[Obsolete("Veraltet! Diese Methode wird nicht mehr gepflegt. Bitte benutze: .Button(idUEbernehmen).Focus()")]
		public void ButtonÜbernehmenSetFocus()
		{
			SetFocus(btnIds.idUEbernehmen);
		}
		[Category("galvolin.ui")]
		[DefaultValue(true)]
		public bool ButtonMinimizeEnabled
		{
			get { return _buttons[(int)internalBtnIds.idMinimize].Enabled; }
			set { _buttons[(int)internalBtnIds.idMinimize].Enabled = value; }
		}

		/// <summary>
		/// Always reports false and hides the button whatever is assigned, so this property can
		/// never show the minimize button.
		/// </summary>
		[Category("galvolin.ui")]
		[DefaultValue(false)]
		public bool ButtonMinimizeVisible
		{
			get { return false; }
			set { _buttons[(int)internalBtnIds.idMinimize].Visible = false; }
		}

		[Category("galvolin.ui")]
		[DefaultValue(true)]
		public bool ButtonMaximizeEnabled
		{
			get { return _buttons[(int)internalBtnIds.idMaximize].Enabled; }
			set { _buttons[(int)internalBtnIds.idMaximize].Enabled = value; }
		}

		/// <summary>
		/// Always reports false and hides the button whatever is assigned, so this property can
		/// never show the maximize button.
		/// </summary>
		[Category("galvolin.ui")]
		[DefaultValue(false)]
		public bool ButtonMaximizeVisible
		{
			get { return false; }
			set { _buttons[(int)internalBtnIds.idMaximize].Visible = false; }
		}
		[Category("galvolin.ui")]
		[DefaultValue(true)]
		public bool ButtonTouchEnabled
		{
			get { return _buttons[(int)internalBtnIds.idTouch].Enabled; }
			set { _buttons[(int)internalBtnIds.idTouch].Enabled = value; }
		}

		/// <summary>
		/// Shows or hides the Touch button at internal index 16.
		/// </summary>
		[Category("galvolin.ui")]
		[DefaultValue(false)]
		public bool ButtonTouhVisible
		{
			get { return _buttons[(int)internalBtnIds.idTouch].Visible; }
			set { _buttons[(int)internalBtnIds.idTouch].Visible = value; }
		}

		#endregion


		#endregion

		#endregion

		#region Statustext

		/// <summary>
		/// Single flag behind both StatusTextVisible and StatusVisible.
		/// </summary>
		bool _statusTextVisible;

		#endregion


		#region private objects
		/// <summary>
		/// Top border line; null while a theme is active, which is why every use checks
		/// Themes.IsTheme first.
		/// </summary>
		Label _lineOnTop;

		/// <summary>
		/// Ordered list of all buttons; its indices follow internalBtnIds for the preset ones and
		/// count on from 17 for added ones.
		/// </summary>
		AbschlussBtnList _buttons;
		/// <summary>
		/// Caption and status label, auto-sized; its width drives the progress bar position in
		/// Repos.
		/// </summary>
		Label _lbStatus;
		/// <summary>
		/// Progress bar whose position and width Repos recomputes on each layout pass.
		/// </summary>
		XPProgressBar _pbStatus;
		/// <summary>
		/// Settings legend shown through IsEinstellungenDialogAbschluss; its width follows the
		/// progress bar.
		/// </summary>
		XPEinstellungenLegende _elStatus;
        #endregion
    }
}
