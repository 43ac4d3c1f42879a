/*
 * Builds a right-aligned row of eight standard buttons on a WinForms ToolStrip and lets callers
 * append their own buttons, drop-downs, text boxes, combo boxes, check boxes, labels and
 * separators, then find and toggle them by name or index. The constructors call initCtrl, which
 * adds the standard buttons before anything else, so they occupy Items 0 to 7; the code that reads
 * Items[0], Items[1] and the first eight items depends on that order. Clicks flow through
 * intern_ItemClicked, which raises ItemClicked, ButtonClick or MenuClick, while each standard
 * button also has its own event. An item's Tag may hold a copy of its image, which layout and
 * resize use to switch between text-only and icon display. With HIgMM and the global mobile view
 * both set, the first two standard buttons act as maximize and minimize buttons for the parent
 * form.
 */
using System;
using System.Windows.Forms;
using System.Drawing;
using System.ComponentModel;
using System.Collections.Generic;
using System.Drawing.Drawing2D;

namespace galvolin.ui
{
	[System.ComponentModel.DesignerCategory("galvolin.ui")]
	[ToolboxBitmap(typeof(UIGlobalVars), "galvolin.ui.Resources.XPToolBarCtl.bmp")]
	[Description("SELVOLIO NET ToolBar")]
	public class XPToolBar : ToolStrip
	{
		// ToolBar Styles
		public enum TBControlTyp
		{
			/// <summary>
			/// Each value selects one branch of the switch in AddToolCtrl; tbtButtonState makes a
			/// button that toggles its checked state on click.
			/// </summary>
			tbtTrenner = 0,
			tbtButton = 1,
			tbtTextBox = 2,
			tbtComboBox = 3,
			tbtCheckBox = 4,
			tbtLabel = 8,
			tbtButtonCombo = 9,
			tbtButtonState = 10,
			/// <summary>
			/// EXE takes the implicit value 11 and has no case of its own in AddToolCtrl, so it
			/// falls to the default branch and yields a plain ToolStripButton.
			/// </summary>
			EXE
		};

		/// <summary>
		/// Signature of the per-button events such as ButtonOKClick, which pass on the sender and
		/// EventArgs of the underlying click unchanged.
		/// </summary>
		public delegate void XPButtonsOnClick(object sender, System.EventArgs e);
		/// <summary>
		/// Signature of ButtonClick and MenuClick, which carry the index and names of the clicked
		/// tool in XPToolBarClickEventArgs.
		/// </summary>
		public delegate void XPMenuClick(object sender, XPToolBarClickEventArgs e);

		// eigene Variablen
		private ToolTip ttIntern;
		/// <summary>
		/// While both this flag and _doch_mit_icons are false, OnLayout and the resize handler turn
		/// image items that have text into text-only items.
		/// </summary>
		private bool _mit_icons = false;
		/// <summary>
		/// The form hosting the toolbar, found lazily by check_frm and cleared by parentChanged; it
		/// stays null while no form is reachable.
		/// </summary>
		private Form _frmParent = null;
		/// <summary>
		/// Records the last state set for each standard button, keyed by (int)BtnIds, so the Mit...
		/// getters can report it; a missing key reads as hidden.
		/// </summary>
		private Dictionary<int, bool> visibility = null;
		/// <summary>
		/// Backing field of DochMitIcons; when true, the resize handler puts the image saved in Tag
		/// back onto each item.
		/// </summary>
		private bool _doch_mit_icons = false;
		/// <summary>
		/// Fixed at construction. Only together with UIGlobalVars.ismobileview does it turn Info
		/// and Hilfe into maximize and minimize buttons for the parent form.
		/// </summary>
		private bool HIgMM
		{
			get;
			set;
		}
		/// <summary>
		/// Lower bound on the toolbar height, enforced by the MinimumSize setter.
		/// </summary>
		private int coiToolBarHeight = 26;
		/// <summary>
		/// Target height passed to Themes.ScaleImageToFit for standard button icons; initCtrl
		/// lowers it to 22 when no theme is active.
		/// </summary>
		private int coiToolBarIconHeight = 26;
		/// <summary>
		/// Border style saved by check_frm in mobile mode and put back by setMaximierenBtn when the
		/// form leaves the maximized state.
		/// </summary>
		private System.Windows.Forms.FormBorderStyle _oldFormBorderStyle = FormBorderStyle.Sizable;
		private bool bButtonsMitText = true;
		/// <summary>
		/// Initial visibility of Info and Hilfe outside mobile mode, later kept by MitHilfeInfo.
		/// </summary>
		private bool bMitHilfeUndInfo = true;
		/// <summary>
		/// Backing field of ResetText; when true, AddStdButton drops the caption of icon buttons
		/// and keeps only the tooltip.
		/// </summary>
		private bool _reset_text = true;

		public XPToolBar()
		{
			HIgMM = false;
			SuspendLayout();
			initCtrl();
			ResumeLayout(false);
		}

		/// <summary>
		/// HIgMM is only set outside design mode. It must be set before initCtrl runs, because
		/// addStdButtons reads it.
		/// </summary>
		public XPToolBar(bool higmm)
		{
			HIgMM = (!DesignMode && higmm);
			SuspendLayout();
			initCtrl();
			ResumeLayout(false);
		}

		/// <summary>
		/// Accepts every drop effect on both DragEnter and DragOver, so the toolbar never refuses a
		/// drag while the cursor is over it.
		/// </summary>
		private void dragEnter(object sender, DragEventArgs e)
		{
			e.Effect = DragDropEffects.All;
		}

		private void addStdButtons()
		{
			// The dictionary starts empty, so every Mit... getter reports false until its setter
			// runs.
			if (visibility == null)
			{
				visibility = new Dictionary<int, bool>();
			}


			// This suspension is resumed at the end of initCtrl, after the rest of the setup.
			SuspendLayout();

			// In mobile mode with HIgMM, Info and Hilfe become generic, always visible buttons;
			// setMaximierenBtn later sets their icons and visibility.
			if (HIgMM && UIGlobalVars.ismobileview)
			{
				AddStdButton(this, BtnIds.idInfo, XPButton.BtnStdType.User, true, true, UIGlobalVars.useTextNotIcons);
				AddStdButton(this, BtnIds.idHilfe, XPButton.BtnStdType.User, true, true, UIGlobalVars.useTextNotIcons);

				// Items[1] is the Hilfe button added just above, because these are the first items
				// in the collection; its minimize icon is scaled by scaleImage to the current
				// height.
				Items[1].Image = (Image)scaleImage(new Bitmap(UIGlobalVars.mAssembly.GetManifestResourceStream("galvolin.ui.ico.Win-Minimieren_32x32.png")));
				Items[1].ToolTipText = "Minimieren";
			}
			else
			{
				AddStdButton(this, BtnIds.idInfo, XPButton.BtnStdType.Info, this.bMitHilfeUndInfo, true, UIGlobalVars.useTextNotIcons);
				AddStdButton(this, BtnIds.idHilfe, XPButton.BtnStdType.Hilfe, this.bMitHilfeUndInfo, true, UIGlobalVars.useTextNotIcons);
			}
			// The remaining six buttons start hidden; Suchen, Kurzfilm, Abbruch and OK are shown
			// through their Mit... properties. Together with the two above, these are the eight
			// items that ButtonsMitText walks by index.
			AddStdButton(this, BtnIds.idSuchen, XPButton.BtnStdType.Suche2, false, true, UIGlobalVars.useTextNotIcons);
			AddStdButton(this, BtnIds.idKurzfilm, XPButton.BtnStdType.Kurzfilm, false, true, UIGlobalVars.useTextNotIcons);
			AddStdButton(this, BtnIds.idClip, XPButton.BtnStdType.User, false, true, UIGlobalVars.useTextNotIcons);
			AddStdButton(this, BtnIds.idBenutzer, XPButton.BtnStdType.User, false, true, UIGlobalVars.useTextNotIcons);
			AddStdButton(this, BtnIds.idAbbruch, XPButton.BtnStdType.Abbruch, false, true, UIGlobalVars.useTextNotIcons);
			AddStdButton(this, BtnIds.idOK, XPButton.BtnStdType.Okay, false, true, UIGlobalVars.useTextNotIcons);


		}

		private void initCtrl()
		{
			ttIntern = new ToolTip();

			CanOverflow = true;
			GripStyle = ToolStripGripStyle.Hidden;
			this.Padding = new Padding(0);

			// The standard buttons are added before the ItemAdded handler is attached, so
			// intern_ItemAdded never sees them.
			addStdButtons();

			this.ItemAdded += new ToolStripItemEventHandler(intern_ItemAdded);
			// This subscribes to the base class event because the public ItemClicked declared
			// below hides it; intern_ItemClicked then decides which of this class's events to
			// raise.
			base.ItemClicked += new ToolStripItemClickedEventHandler(intern_ItemClicked);
			// Finding the form again on every parent change keeps _frmParent and its SizeChanged
			// subscription in step with the toolbar's current position.
			this.ParentChanged += new System.EventHandler(parentChanged);
			this.Renderer = new XPToolBarRendererBW();


			// Wir sagen, daß alle Drops erlaubt sind.
			this.AllowDrop = true;
			this.DragEnter += new DragEventHandler(dragEnter);
			this.DragOver += new DragEventHandler(dragEnter);
			this.Resize += new EventHandler(XPToolBar_Resize);

			// AutoSize lets the strip grow with its items, while the MinimumSize override keeps it
			// at least coiToolBarHeight tall.
			AutoSize = true;
			MinimumSize = new Size(0, this.coiToolBarHeight);
			Dock = DockStyle.Top;

			// coiToolBarIconHeight = 26 gibt hässliche Abstände unter und über den Bildern
			// Nach langem Tüfteln lasse ich die Farbe und das Icon im Toolbar durch 
			// kleine Ausdehnungen in die Transparenz unscharf hindurch schimmern.
			if (!Themes.IsTheme)
			{
				coiToolBarIconHeight = 22;
			}
			ttIntern.Active = true;

			ResumeLayout(false);
		}

		protected override void OnLayout(LayoutEventArgs e)
		{
			base.OnLayout(e);

			// Colors are read from the current theme on every layout pass, so a theme change shows
			// at the next layout.
			ForeColor = Themes.Act.FontColor;
			BackColor = Themes.Act.BackColor;

			// Each item that has both an image and text is switched to text-only, unless icons are
			// wanted, design mode is on, or the item is right-aligned, as all standard buttons
			// are. The image moves into Tag so the resize handler can restore it when DochMitIcons
			// is set.
			foreach (ToolStripItem ctl in Items)
			{
				// An exception from one item is swallowed so the remaining items are still
				// processed.
				try
				{
					// Wenn die Anzeige der Icons unterdrückt werden soll, muß aus dem Image ein Text gemacht werden.
					if (!DesignMode && !_mit_icons && !_doch_mit_icons && ctl.Image != null)
					{
						if (!String.IsNullOrEmpty(ctl.Text) || !String.IsNullOrEmpty(ctl.Text))
						{
							// Die Labels in Client.Designer bleiben unberührt, da man die eh transparent machen kann.
							if (ctl.Alignment != ToolStripItemAlignment.Right)
							{
								ctl.DisplayStyle = ToolStripItemDisplayStyle.Text;
								ctl.Tag = ctl.Image;
								ctl.Image = null;
								if (String.IsNullOrEmpty(ctl.Text))
								{
									ctl.Text = ctl.ToolTipText;
								}
							}
						}
					}
				}
				catch { }
			}
		}


		private void XPToolBar_Resize(object sender, EventArgs e)
		{
			int high = Height;
			// Runs the same text-only conversion as OnLayout on every resize. Then, when
			// DochMitIcons is set, it puts back each image kept in Tag and shows image and text
			// together.
			foreach (ToolStripItem ctl in Items)
			{
				try
				{
					// Doch nochmal den Text durch Icons ersetzen, falls die Bilder versteckt wurden.
					if (ctl is ToolStripButton)
					{
						ToolStripButton btn = ctl as ToolStripButton;
						if (btn.Image != null && (Bitmap)btn.Tag != null && String.IsNullOrEmpty(btn.Text))
						{
							try
							{
								Bitmap bmpOld = (Bitmap)btn.Tag;
								if (bmpOld == null)
								{
									try { bmpOld = XPButton.GetDefaultBitmap(((XPToolBarButton)btn).StandardButtonType); }
									catch { }
								}
								if (bmpOld == null)
								{
									try { bmpOld = new Bitmap(btn.Image); }
									catch { }
								}
							}
							catch { }
						}
					}
					if (!DesignMode && !_mit_icons && !_doch_mit_icons && ctl.Image != null)
					{
						if (!String.IsNullOrEmpty(ctl.Text) || !String.IsNullOrEmpty(ctl.Text))
						{
							// Die Labels in Client.Designer bleiben unberührt, da man die eh transparent machen kann.
							if (ctl.Alignment != ToolStripItemAlignment.Right)
							{
								ctl.DisplayStyle = ToolStripItemDisplayStyle.Text;
								ctl.Tag = ctl.Image;
								ctl.Image = null;
								if (String.IsNullOrEmpty(ctl.Text))
								{
									ctl.Text = ctl.ToolTipText;
								}
							}
						}
					}
					// Tag must hold an Image here; any other object makes the cast throw, and the
					// catch below swallows that for the item.
					if (_doch_mit_icons && ctl.Tag != null)
					{
						ctl.Image = (Image)ctl.Tag;
						ctl.DisplayStyle = ToolStripItemDisplayStyle.ImageAndText;
					}
				}
				catch { }
			}
		}

		public override Size MinimumSize
		{
			get
			{
				return base.MinimumSize;
			}
			set
			{
				// A height below coiToolBarHeight is raised to it while the width is kept, e.g.
				// (0, 20) becomes (0, 26); larger heights pass through unchanged.
				if (value.Height < coiToolBarHeight)
					base.MinimumSize = new Size(value.Width, coiToolBarHeight);
				else
					base.MinimumSize = value;
			}
		}


		/// <summary>
		/// überschreibt Sichtbarkeite der Symbole und Texte: - privat -
		/// </summary>
		[Browsable(false)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		[EditorBrowsable(EditorBrowsableState.Never)]
		[DefaultValue(false)]
		public bool DochMitIcons
		{
			get { return _doch_mit_icons; }
			set { _doch_mit_icons = value; }

		}

		/// <summary>
		/// Always reports true and ignores writes; initCtrl sets the renderer to
		/// XPToolBarRendererBW regardless.
		/// </summary>
		[DefaultValue(true)]
		[Obsolete("Bitte auf true setzen. Wird bald entfernt.")]
		public bool UseBlackAndWhiteRenderer { get { return true; } set { } }

		/// <summary>
		/// Shorthand with showText false, so a standard bitmap, when one is found, is set as the
		/// image.
		/// </summary>
		protected void AddStdButton(ToolStrip mnuMain, BtnIds toolBarId, XPButton.BtnStdType btnType, bool btnVisible, bool btnEnabled)
		{
			AddStdButton(mnuMain, toolBarId, btnType, btnVisible, btnEnabled, false);
		}

		protected void AddStdButton(ToolStrip mnuMain, BtnIds toolBarId, XPButton.BtnStdType btnType, bool btnVisible, bool btnEnabled, bool showText)
		{
			// The name StdBtn_ plus the id is what Button() and setVisibility look up, so there
			// must be only one such button per id.
			ToolStripButton btn = new ToolStripButton
			{
				Visible = btnVisible,
				Enabled = btnEnabled,
				ImageScaling = ToolStripItemImageScaling.None,
				Name = "StdBtn_" + toolBarId.ToString()
			};
			System.Drawing.Bitmap normalBitmap;
			// Tag and Image each get their own scaled copy, and the copy in Tag is what the resize
			// handler restores when DochMitIcons is set. The second scaling argument is 0 with a
			// theme and 4 without.
			System.Drawing.Bitmap bmp = XPButton.GetDefaultBitmap(btnType);
			if (Themes.IsTheme)
			{
				btn.Tag = Themes.ScaleImageToFit(coiToolBarIconHeight, 0, bmp);
				normalBitmap = Themes.ScaleImageToFit(coiToolBarIconHeight, 0, bmp);
			}
			else
			{
				btn.Tag = Themes.ScaleImageToFit(coiToolBarIconHeight, 4, bmp);
				normalBitmap = Themes.ScaleImageToFit(coiToolBarIconHeight, 4, bmp);
			}

			string toolTip = XPButton.GetToolTip(btnType);
			// Icon-only case, which needs showText false, a bitmap and ResetText: the caption is
			// cleared, the tooltip keeps the explanatory text, and wider side padding (6 with a
			// theme, 19 without) surrounds the icon. Otherwise the default caption is shown with
			// narrow padding.
			if (!showText && normalBitmap != null && ResetText)
			{
				if (String.IsNullOrEmpty(toolTip))
				{
					toolTip = btn.Text;
				}
				btn.Text = "";
				btn.Margin = new Padding(0);
				if (Themes.IsTheme)
				{
					btn.Padding = new Padding(6, 0, 6, 0);
				}
				else
				{
					btn.Padding = new Padding(19, 0, 19, 0);
				}
			}
			else
			{
				btn.Text = XPButton.GetDefaultCaption(btnType);
				btn.Padding = new Padding(2, 0, 2, 0);
			}
			btn.ToolTipText = toolTip;
			// Trotz 16x16 Bitmap wird 24x24 angezeigt,
			// so bleiben die Icon 24x24 (und nicht skaliert).
			if (!showText && normalBitmap != null)
			{
				btn.Image = normalBitmap;
			}
			// Standard buttons are right-aligned; OnLayout relies on this to leave them untouched.
			// They can also move into the overflow menu when space runs out.
			btn.Alignment = ToolStripItemAlignment.Right;
			btn.Overflow = ToolStripItemOverflow.AsNeeded;
			btn.Anchor = AnchorStyles.Right;
			mnuMain.Items.Add(btn);
		}

		private void check_frm()
		{
			try
			{
				// Does its work once per parent: while _frmParent is set, later calls return at
				// once. The form is looked up through the toolbar first, then through its parent.
				if (_frmParent == null)
				{
					_frmParent = this.FindForm();
					if (_frmParent == null && this.Parent != null)
					{
						_frmParent = this.Parent.FindForm();
					}
					if (_frmParent != null)
					{
						// KeyPreview makes the form receive key events before its focused control.
						_frmParent.KeyPreview = true;
						if (HIgMM && UIGlobalVars.ismobileview)
						{
							// The border style is saved before setMaximierenBtn may set it to
							// None. Because _frmParent is already assigned, the nested check_frm
							// call inside setMaximierenBtn returns without doing anything.
							_oldFormBorderStyle = _frmParent.FormBorderStyle;
							setMaximierenBtn();
							// SizeChanged keeps the maximize icon and border in step with the
							// window state, including changes made outside the toolbar.
							_frmParent.SizeChanged += new EventHandler(frmParent_SizeChanged);
						}
					}
				}
			}
			catch { }
		}

		protected override void OnCreateControl()
		{
			base.OnCreateControl();

			this.Font = UIGlobalVars.fontButton;

			check_frm();

			// Each standard button's click goes to an intern handler that raises the matching
			// public event. Button() finds all eight, because addStdButtons ran in the
			// constructor.
			Button(BtnIds.idInfo).Click += new System.EventHandler(internButtonInfoClick);
			Button(BtnIds.idSuchen).Click += new System.EventHandler(internButtonSuchenClick);
			Button(BtnIds.idKurzfilm).Click += new System.EventHandler(internButtonKurzfilmClick);
			Button(BtnIds.idHilfe).Click += new System.EventHandler(internButtonHilfeClick);
			Button(BtnIds.idClip).Click += new System.EventHandler(internButtonClipClick);
			Button(BtnIds.idBenutzer).Click += new System.EventHandler(internButtonBenutzerClick);
			Button(BtnIds.idAbbruch).Click += new System.EventHandler(internButtonAbbruchClick);
			Button(BtnIds.idOK).Click += new System.EventHandler(internButtonOKClick);

		}


		private new ToolStripRenderer Renderer
		{
			get
			{ return base.Renderer; }
			set
			{ base.Renderer = value; }
		}

		protected override void Dispose(bool disposing)
		{
			base.Dispose(disposing);
		}

		public ToolStripButton Button(BtnIds btnId)
		{
			try
			{
				// Looks the button up by its StdBtn_ name first and falls back to position
				// (int)btnId in Items. A missing index or an item that is not a ToolStripButton
				// ends in the catch and yields null.
				if (Items.ContainsKey("StdBtn_" + btnId.ToString()))
				{
					return (ToolStripButton)Items["StdBtn_" + btnId.ToString()];
				}
				else
					return (ToolStripButton)Items[(int)btnId];
			}
			catch
			{
				return null;
			}
		}

		public ToolStripItem AddToolCtrl(TBControlTyp tbcType, string strCaption)
		{
			return AddToolCtrl(tbcType, strCaption, XPButton.BtnStdType.User, null, null, null);
		}

		/// <summary>
		/// The AddTool overloads return Items.Count - 1, the index of the item just appended, which
		/// can be used with Tool(int) and the index-based setters.
		/// </summary>
		public int AddTool(TBControlTyp tbcType, string strCaption)
		{
			AddToolCtrl(tbcType, strCaption, XPButton.BtnStdType.User, null, null, null);
			return Items.Count - 1;
		}

		public ToolStripItem AddToolCtrl(TBControlTyp tbcType, string strCaption, EventHandler ehClick)
		{
			return AddToolCtrl(tbcType, strCaption, XPButton.BtnStdType.User, null, null, ehClick);
		}

		public int AddTool(TBControlTyp tbcType, string strCaption, EventHandler ehClick)
		{
			AddToolCtrl(tbcType, strCaption, XPButton.BtnStdType.User, null, null, ehClick);
			return Items.Count - 1;
		}

		public ToolStripItem AddToolCtrl(TBControlTyp tbcType, XPButton.BtnStdType btnStdType, EventHandler ehClick)
		{
			return AddToolCtrl(tbcType, null, btnStdType, null, null, ehClick);
		}

		public int AddTool(TBControlTyp tbcType, XPButton.BtnStdType btnStdType, EventHandler ehClick)
		{
			AddToolCtrl(tbcType, null, btnStdType, null, null, ehClick);
			return Items.Count - 1;
		}

		public ToolStripItem AddToolCtrl(TBControlTyp tbcType, string strCaption, XPButton.BtnStdType btnStdType, EventHandler ehClick)
		{
			return AddToolCtrl(tbcType, strCaption, btnStdType, null, null, ehClick);
		}

		public int AddTool(TBControlTyp tbcType, string strCaption, XPButton.BtnStdType btnStdType, EventHandler ehClick)
		{
			AddToolCtrl(tbcType, strCaption, btnStdType, null, null, ehClick);
			return Items.Count - 1;
		}

		public ToolStripItem AddToolCtrl(TBControlTyp tbcType, string strCaption, XPButton.BtnStdType btnStdType, Image imgBild, EventHandler ehClick)
		{
			return AddToolCtrl(tbcType, strCaption, btnStdType, imgBild, null, ehClick);
		}

		public int AddTool(TBControlTyp tbcType, string strCaption, XPButton.BtnStdType btnStdType, Image imgBild, EventHandler ehClick)
		{
			AddToolCtrl(tbcType, strCaption, btnStdType, imgBild, null, ehClick);
			return Items.Count - 1;
		}

		public int AddTool(TBControlTyp tbcType, string strCaption, XPButton.BtnStdType btnStdType, Image imgBild, string strName, EventHandler ehClick)
		{
			AddToolCtrl(tbcType, strCaption, btnStdType, imgBild, strName, ehClick);
			return Items.Count - 1;
		}

		public ToolStripItem AddToolCtrl(TBControlTyp tbcType, string strCaption, XPButton.BtnStdType btnStdType, Image imgBild, string strName, EventHandler ehClick)
		{
			// imgBild2 keeps the unscaled original for Tag, while imgBild becomes a copy scaled to
			// the current toolbar height.
			Image imgBild2 = imgBild;

			ToolStripItem item = null;

			if (imgBild != null)
			{
				imgBild = scaleImage(new Bitmap(imgBild));
			}
			// Caption, image, handler and name reach only the button kinds, through their
			// constructors. Text boxes, combo boxes, check boxes and labels get their name,
			// caption and image in the common step below and never receive the click handler.
			switch (tbcType)
			{
				case TBControlTyp.tbtTrenner:
					ToolStripSeparator sep = new ToolStripSeparator();
					Items.Add(sep);
					item = sep;
					break;
				case TBControlTyp.tbtButton:
					ToolStripButton btn = new ToolStripButton(strCaption, imgBild, ehClick, strName);
					btn.ImageScaling = ToolStripItemImageScaling.None;
					Items.Add(btn);
					item = btn;
					break;
				case TBControlTyp.tbtButtonState:
					ToolStripButton btnState = new ToolStripButton(strCaption, imgBild, ehClick, strName);
					// A state button toggles Checked on every click, and internalCheckedChanged
					// colors it orange while it is checked.
					btnState.CheckedChanged += new EventHandler(internalCheckedChanged);
					btnState.CheckOnClick = true;
					btnState.ImageScaling = ToolStripItemImageScaling.None;
					Items.Add(btnState);
					item = btnState;
					break;
				case TBControlTyp.tbtButtonCombo:
					ToolStripDropDownButton ddBtn = new ToolStripDropDownButton(strCaption, imgBild, ehClick, strName);
					ddBtn.ImageScaling = ToolStripItemImageScaling.None;

					Items.Add(ddBtn);
					item = ddBtn;
					break;
				case TBControlTyp.tbtTextBox:
					ToolStripTextBox txtBox = new ToolStripTextBox();
					Items.Add(txtBox);
					item = txtBox;
					break;
				case TBControlTyp.tbtComboBox:
					ToolStripComboBox cbo = new ToolStripComboBox();
					Items.Add(cbo);
					item = cbo;
					break;
				case TBControlTyp.tbtCheckBox:
					CheckBox ipCheck = new CheckBox();
					// Set_ToolChecked and Get_ToolChecked reach the hosted CheckBox's Checked
					// state through the host's Control.
					ToolStripControlHost cb = new ToolStripControlHost(ipCheck);
					cb.BackColor = Color.Transparent;
					Items.Add(cb);
					item = cb;
					break;
				case TBControlTyp.tbtLabel:
					ToolStripLabel lbl = new ToolStripLabel();
					Items.Add(lbl);
					item = lbl;
					break;
				// EXE and any value without its own case become a plain button, without the
				// ImageScaling.None setting used above.
				default:
					ToolStripButton ctlBtn = new ToolStripButton(strCaption, imgBild, ehClick, strName);
					Items.Add(ctlBtn);
					item = ctlBtn;
					break;
			}
			if (item != null)
			{
				item.Overflow = ToolStripItemOverflow.AsNeeded;

				// A standard type supplies the caption of a toolbar-style XPButton and, if no
				// image was passed, its default bitmap scaled to the current height. An explicit
				// caption below still takes precedence.
				if (btnStdType != XPButton.BtnStdType.User)
				{
					XPButton xpBtn = new XPButton(XPButton.BtnStyle.Toolbar, btnStdType, true);

					item.Text = xpBtn.Text;
					if (imgBild == null)
					{
						// Das Standard-Bitmap kann größer sein als das Toolbar-Format,
						// deshalb wird es hier passend skaliert.
						imgBild2 = (Image)XPButton.GetDefaultBitmap(btnStdType);
						imgBild = scaleImage((Bitmap)imgBild2);									// eh' im AddToolCtrl passiert, nur hier doppelt. Um die XPBUtton oberhalb korrekt zu füllen.
					}
				}
				if (strName != null && strName.Length > 0)
					item.Name = strName;
				if (strCaption != null && strCaption.Length > 0)
					item.Text = strCaption;
				if (imgBild != null)
				{
					// Tag receives the unscaled image or default bitmap, and Image receives the
					// scaled copy.
					item.Tag = imgBild2;
					item.Image = imgBild;
				}
				if (item.Image != null)
				{
					// On tall toolbars the side padding centers the image within about 100 pixels:
					// a 32-pixel image gets (100 - 32) / 2 = 34 on each side. Below that height,
					// each side gets 19.
					if (this.Height > 50)
					{
						int leftRightPaddingRound = (int)(100 - (int)item.Image.Width) / 2;
						item.Padding = new Padding(leftRightPaddingRound, 0, leftRightPaddingRound, 0);
					}
					else
					{
						item.Padding = new Padding(19, 0, 19, 0);
					}
				}
			}
			return item;
		}

		[Browsable(false)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public bool ResetText
		{
			// Read only by AddStdButton, where true lets icon buttons drop their caption.
			get
			{
				return _reset_text;
			}
			set
			{
				_reset_text = value;
			}
		}

		// Add Kontextmenü

		public bool Add(ContextMenuStrip cmsToAdd)
		{
			// Only the strip's Text and Name are used, to create an empty drop-down button; the
			// strip's items are not copied. A null argument throws inside the try, so the result
			// is false.
			bool bOK = false;

			try
			{
				ToolStripItem tsb = AddToolCtrl(TBControlTyp.tbtButtonCombo, cmsToAdd.Text, XPButton.BtnStdType.User, null, cmsToAdd.Name, null);
				bOK = true;
			}
			catch { }

			return bOK;
		}

		private void internalCheckedChanged(object sender, EventArgs e)
		{
			// Only senders of exactly type ToolStripButton are recolored; subclasses keep their
			// colors.
			if (sender.GetType() == typeof(ToolStripButton))
			{
				ToolStripButton btn = (ToolStripButton)sender;
				if (btn != null)
				{
					if (btn.Checked)
					{
						btn.BackColor = System.Drawing.Color.Orange;
					}
					else
					{
						btn.BackColor = Color.Transparent;
					}
				}
			}
		}

		private void intern_ItemAdded(object sender, ToolStripItemEventArgs e)
		{
			// Matches drop-down buttons by type name, either the exact type or a direct subclass,
			// and routes their entry clicks to intern_ItemClicked so menu entries reach the same
			// dispatcher as top-level items.
			if (e.Item.GetType().BaseType.Name == "ToolStripDropDownButton" || e.Item.GetType().Name == "ToolStripDropDownButton")
			{
				((ToolStripDropDownButton)e.Item).DropDownItemClicked += new ToolStripItemClickedEventHandler(intern_ItemClicked);
			}
		}
		/// <summary>
		/// Hides the base ItemClicked; while anyone subscribes here, ButtonClick and MenuClick are
		/// not raised.
		/// </summary>
		[Category("galvolin.ui"), Browsable(true)]
		public new event ToolStripItemClickedEventHandler ItemClicked;

		/// <summary>
		/// Raised for clicks on drop-down entries when ItemClicked has no subscribers.
		/// </summary>
		[Category("galvolin.ui"), Browsable(true)]
		public event XPMenuClick MenuClick;

		/// <summary>
		/// Raised for clicks on items owned directly by this toolbar when ItemClicked has no
		/// subscribers.
		/// </summary>
		[Category("galvolin.ui"), Browsable(true)]
		public event XPMenuClick ButtonClick;



		private void intern_ItemClicked(object sender, ToolStripItemClickedEventArgs e)
		{
			// With an ItemClicked subscriber, the event receives the raw arguments with this
			// toolbar as sender.
			if (ItemClicked != null)
			{
				// For a drop-down entry, the open drop-down is closed, tooltips are cleared and
				// pending messages are processed first. For a top-level item, OwnerItem is null,
				// the cast throws and these steps are skipped.
				try
				{
					((ToolStripDropDownButton)e.ClickedItem.OwnerItem).DropDown.Close();
					ttIntern.RemoveAll();
					System.Windows.Forms.Application.DoEvents();
				}
				catch
				{
				}
				ItemClicked(this, e);
			}
			else
			{
				XPToolBarClickEventArgs ipWin = new XPToolBarClickEventArgs();
				// Items whose owner is exactly XPToolBar, compared by full type name so subclasses
				// do not match, go to ButtonClick with their index in Items. Everything else is
				// handled as a menu entry.
				if (e.ClickedItem.Owner.GetType().FullName == "galvolin.ui.XPToolBar")
				{
					if (ButtonClick != null && e.ClickedItem != null)
					{
						ipWin.iToolID = Items.IndexOf(e.ClickedItem);
						ipWin.sToolName = e.ClickedItem.Name;
						ipWin.sMenuName = "";
						ButtonClick(sender, ipWin);
					}
				}
				else
				{
					if (MenuClick != null)
					{
						ToolStripItem clickedItem = e.ClickedItem;
						if (e.ClickedItem != null)
						{
							// For a menu entry, sMenuName is the entry's name, sToolName the
							// drop-down button's name and iToolID that button's index in its own
							// strip; an entry under the third item gives iToolID 2.
							ipWin.sMenuName = e.ClickedItem.Name;
							ipWin.sToolName = e.ClickedItem.OwnerItem.Name;
							ipWin.iToolID = e.ClickedItem.OwnerItem.Owner.Items.IndexOf(e.ClickedItem.OwnerItem);

							((ToolStripDropDownButton)e.ClickedItem.OwnerItem).DropDown.Close();
							// The drop-down is closed and messages are pumped twice, so the close
							// is processed before MenuClick runs.
							System.Windows.Forms.Application.DoEvents();
							System.Windows.Forms.Application.DoEvents();
							MenuClick(sender, ipWin);
						}
					}
				}
			}
		}

		public int AddSubMenuEintrag(string strToolName, string strCaption, string strMenuEintragName)
		{
			return AddSubMenuEintrag(strToolName, strCaption, strMenuEintragName, null);
		}
		public int AddSubMenuEintrag(string strToolName, string strCaption, string strMenuEintragName, EventHandler ehClick)
		{
			ToolStripItem item = Tool(strToolName);
			// An unknown name gives a new ToolStripButton, which fails the drop-down type test
			// below, so nothing is added and -1 is returned.
			if (item == null) item = new ToolStripButton { Name = strToolName };

			if (item != null)
			{
				ToolStripItem subItem = null;
				// A caption of exactly "-" makes a separator instead of a menu item; its name and
				// handler are still set.
				if (strCaption == "-")
				{
					subItem = new ToolStripSeparator();
				}
				else
				{
					subItem = new ToolStripMenuItem();
				}

				subItem.Name = strMenuEintragName;
				subItem.Text = strCaption;
				if (ehClick != null)
				{
					subItem.Click += new EventHandler(ehClick);
				}
				// Only an exact ToolStripDropDownButton, as created by AddToolCtrl with
				// tbtButtonCombo, accepts entries. The return value is the entry's index in its
				// drop-down.
				if (item.GetType() == typeof(ToolStripDropDownButton))
				{
					((ToolStripDropDownButton)item).DropDownItems.Add(subItem);
					return ((ToolStripDropDownButton)item).DropDownItems.Count - 1;
				}
			}
			return -1;
		}

		public int AddSubMenuEintrag(int iToolIndex, string strCaption, string strMenuEintragName)
		{
			return AddSubMenuEintrag(iToolIndex, strCaption, strMenuEintragName, null);
		}

		public int AddSubMenuEintrag(int iToolIndex, string strCaption, string strMenuEintragName, EventHandler ehClick)
		{
			ToolStripItem item = Tool(iToolIndex);
			// An index outside Items gives a new ToolStripDropDownButton that is not part of this
			// toolbar; the entry is added to it and its index is returned, but it does not appear
			// on the toolbar.
			if (item == null) item = new ToolStripDropDownButton();

			if (item != null)
			{
				ToolStripItem subItem = null;

				if (strCaption == "-")
				{
					subItem = new ToolStripSeparator();
				}
				else
				{
					subItem = new ToolStripMenuItem();
				}

				subItem.Name = strMenuEintragName;
				subItem.Text = strCaption;
				if (ehClick != null)
				{
					subItem.Click += new EventHandler(ehClick);
				}

				if (item.GetType() == typeof(ToolStripDropDownButton))
				{
					((ToolStripDropDownButton)item).DropDownItems.Add(subItem);
					return ((ToolStripDropDownButton)item).DropDownItems.Count - 1;
				}
			}
			return -1;
		}


		/// <summary>
		///  liefert das bestimmte parameter zurück bzw. null 
		/// </summary>
		/// <param name="ControlId">Index des Tools</param>
		/// <returns>gibt ein ToolStripItem zurück</returns>
		public ToolStripItem Get_Tool(int ControlId)
		{
			return Tool(ControlId);
		}
		public ToolStripItem Tool(string MenuName)
		{
			if (Items.ContainsKey(MenuName))
				return Items[MenuName];
			else
				return null;
		}
		public ToolStripItem Tool(int index)
		{
			// Indexes outside 0 to Count - 1, such as -1 or Items.Count, give null instead of
			// throwing.
			if (index >= 0 && index < Items.Count)
				return Items[index];
			else
				return null;
		}
		/// <summary>
		/// Hat keine Wirkung.
		/// </summary>
		/// <param name="sToolName"></param>
		/// <param name="bValue"></param>
		[Obsolete("Hat keine Wirkung und wird demnächst entfernt - bitte löschen !")]
		internal void Set_ButtonClickIsDropDownClick(string sToolName, bool bValue)
		{
			ToolStripItem item = Tool(sToolName);
			if (item != null)
			{
			}

		}
		public ToolStripItem GetSubMenuEintrag(string strToolName, string strMenuEintragName)
		{
			ToolStripItem subItem = null;

			ToolStripItem item = Tool(strToolName);
			if (item != null)
			{
				// Only the two exact drop-down types are searched; any other kind of item, or an
				// unknown entry name, gives null.
				if (item.GetType() == typeof(ToolStripDropDownButton))
				{
					if (((ToolStripDropDownButton)item).DropDownItems.ContainsKey(strMenuEintragName))
					{
						subItem = ((ToolStripDropDownButton)item).DropDownItems[strMenuEintragName];
					}
				}
				else if (item.GetType() == typeof(XPToolBarDropDownButton))
				{
					if (((XPToolBarDropDownButton)item).DropDownItems.ContainsKey(strMenuEintragName))
					{
						subItem = ((XPToolBarDropDownButton)item).DropDownItems[strMenuEintragName];
					}
				}
			}

			return subItem;
		}

		public void Set_SubMenuVisible(string strToolName, string strMenuEintragName, bool bValue)
		{
			ToolStripItem subItem = GetSubMenuEintrag(strToolName, strMenuEintragName);
			if (subItem != null)
			{
				subItem.Visible = bValue;
			}
		}

		public void Set_SubMenuEnabled(string strToolName, string strMenuEintragName, bool bValue)
		{
			ToolStripItem subItem = GetSubMenuEintrag(strToolName, strMenuEintragName);
			if (subItem != null)
			{
				subItem.Enabled = bValue;
			}
		}

		public void Set_SubMenuChecked(string strToolName, string strMenuEintragName, bool bValue)
		{
			ToolStripItem subItem = GetSubMenuEintrag(strToolName, strMenuEintragName);
			if (subItem != null)
			{
				// Only menu items and hosted check boxes carry a check state; separators and other
				// kinds are left alone, and Get_SubMenuChecked reports false for them.
				if (subItem.GetType() == typeof(ToolStripMenuItem))
				{
					((ToolStripMenuItem)subItem).Checked = bValue;
				}
				else if (subItem.GetType() == typeof(ToolStripControlHost))
				{
					ToolStripControlHost btn = (ToolStripControlHost)subItem;
					if (btn.Control.GetType() == typeof(CheckBox))
					{
						((CheckBox)btn.Control).Checked = bValue;
					}
				}
			}
		}

		public bool Get_SubMenuChecked(string strToolName, string strMenuEintragName)
		{
			ToolStripItem subItem = GetSubMenuEintrag(strToolName, strMenuEintragName);
			if (subItem != null)
			{
				if (subItem.GetType() == typeof(ToolStripMenuItem))
				{
					return ((ToolStripMenuItem)subItem).Checked;
				}
				else if (subItem.GetType() == typeof(ToolStripControlHost))
				{
					ToolStripControlHost btn = (ToolStripControlHost)subItem;
					if (btn.Control.GetType() == typeof(CheckBox))
					{
						return ((CheckBox)btn.Control).Checked;
					}
				}
			}
			return false;
		}


		public void Set_ToolChecked(string strToolName, bool bValue)
		{
			ToolStripItem item = Tool(strToolName);
			if (item != null)
			{
				// Exact type tests match a plain ToolStripButton or a ToolStripControlHost
				// wrapping a CheckBox, as created by AddToolCtrl. Subclasses and other kinds are
				// ignored, and the getters return false for them.
				if (item.GetType() == typeof(ToolStripButton))
				{
					((ToolStripButton)item).Checked = bValue;
				}
				else if (item.GetType() == typeof(ToolStripControlHost))
				{
					ToolStripControlHost btn = (ToolStripControlHost)item;
					if (btn.Control.GetType() == typeof(CheckBox))
					{
						((CheckBox)btn.Control).Checked = bValue;
					}
				}
			}
		}

		public bool Get_ToolChecked(string strToolName)
		{
			ToolStripItem item = Tool(strToolName);
			if (item != null)
			{
				if (item.GetType() == typeof(ToolStripButton))
				{
					return ((ToolStripButton)item).Checked;
				}
				else if (item.GetType() == typeof(ToolStripControlHost))
				{
					ToolStripControlHost btn = (ToolStripControlHost)item;
					if (btn.Control.GetType() == typeof(CheckBox))
					{
						return ((CheckBox)btn.Control).Checked;
					}
				}
			}
			return false;
		}

		public void Set_ToolChecked(int iToolIndex, bool bValue)
		{
			ToolStripItem item = Tool(iToolIndex);
			if (item != null)
			{
				if (item.GetType() == typeof(ToolStripButton))
				{
					((ToolStripButton)item).Checked = bValue;
				}
				else if (item.GetType() == typeof(ToolStripControlHost))
				{
					ToolStripControlHost btn = (ToolStripControlHost)item;
					if (btn.Control.GetType() == typeof(CheckBox))
					{
						((CheckBox)btn.Control).Checked = bValue;
					}
				}
			}
		}

		public bool Get_ToolChecked(int iToolIndex)
		{
			ToolStripItem item = Tool(iToolIndex);
			if (item != null)
			{
				if (item.GetType() == typeof(ToolStripButton))
				{
					return ((ToolStripButton)item).Checked;
				}
				else if (item.GetType() == typeof(ToolStripControlHost))
				{
					ToolStripControlHost btn = (ToolStripControlHost)item;
					if (btn.Control.GetType() == typeof(CheckBox))
					{
						return ((CheckBox)btn.Control).Checked;
					}
				}
			}
			return false;
		}

		/// <summary>
		/// Raised by the Info button outside mobile mode; with no subscriber, the button sends
		/// Alt+F1 instead.
		/// </summary>
		[Category("galvolin.ui")]
		public event XPButtonsOnClick ButtonInfoClick;

		/// <summary>
		/// The Suchen, Kurzfilm, Clip, Benutzer, Abbruch and OK events are raised only when
		/// subscribed; otherwise those clicks do nothing.
		/// </summary>
		[Category("galvolin.ui")]
		public event XPButtonsOnClick ButtonSuchenClick;

		[Category("galvolin.ui")]
		public event XPButtonsOnClick ButtonKurzfilmClick;

		/// <summary>
		/// Raised by the Hilfe button outside mobile mode; with no subscriber, the button sends F1
		/// instead.
		/// </summary>
		[Category("galvolin.ui")]
		public event XPButtonsOnClick ButtonHilfeClick;

		[Category("galvolin.ui")]
		public event XPButtonsOnClick ButtonClipClick;

		[Category("galvolin.ui")]
		public event XPButtonsOnClick ButtonBenutzerClick;

		[Category("galvolin.ui")]
		public event XPButtonsOnClick ButtonAbbruchClick;

		[Category("galvolin.ui")]
		public event XPButtonsOnClick ButtonOKClick;

		private void internButtonInfoClick(object sender, System.EventArgs e)
		{
			// In mobile mode, Info toggles the form between Maximized and Normal. The resulting
			// SizeChanged runs setMaximierenBtn, which swaps the icon and border style.
			if (HIgMM && UIGlobalVars.ismobileview)
			{
				check_frm();
				if (_frmParent != null)
				{
					if (_frmParent.WindowState != FormWindowState.Maximized)
					{
						_frmParent.WindowState = FormWindowState.Maximized;
					}
					else
					{
						_frmParent.WindowState = FormWindowState.Normal;
					}
				}
			}
			else
			{
				// In SendKeys syntax "%" stands for Alt, so the fallback sends Alt+F1 to the
				// active window.
				if (ButtonInfoClick != null)
				{
					ButtonInfoClick(sender, e);
				}
				else
					SendKeys.Send("%{F1}");
			}
		}

		private void internButtonSuchenClick(object sender, System.EventArgs e)
		{
			if (ButtonSuchenClick != null)
			{
				ButtonSuchenClick(sender, e);
			}
		}

		private void internButtonKurzfilmClick(object sender, System.EventArgs e)
		{
			if (ButtonKurzfilmClick != null)
			{
				ButtonKurzfilmClick(sender, e);
			}
		}

		private void internButtonHilfeClick(object sender, System.EventArgs e)
		{
			// In mobile mode, Hilfe minimizes the form; otherwise it raises ButtonHilfeClick or
			// falls back to sending F1.
			if (HIgMM && UIGlobalVars.ismobileview)
			{
				check_frm();
				if (_frmParent != null)
				{
					_frmParent.WindowState = FormWindowState.Minimized;
				}
			}
			else
			{
				if (ButtonHilfeClick != null)
				{
					ButtonHilfeClick(sender, e);
				}
				else
					SendKeys.Send("{F1}");
			}
		}

		private void internButtonClipClick(object sender, System.EventArgs e)
		{
			if (ButtonClipClick != null)
			{
				ButtonClipClick(sender, e);
			}
		}

		private void internButtonBenutzerClick(object sender, System.EventArgs e)
		{
			if (ButtonBenutzerClick != null)
			{
				ButtonBenutzerClick(sender, e);
			}
		}

		private void internButtonAbbruchClick(object sender, System.EventArgs e)
		{
			if (ButtonAbbruchClick != null)
			{
				ButtonAbbruchClick(sender, e);
			}
		}

		private void internButtonOKClick(object sender, System.EventArgs e)
		{
			if (ButtonOKClick != null)
			{
				ButtonOKClick(sender, e);
			}
		}

		private void parentChanged(object sender, System.EventArgs e)
		{
			if (_frmParent != null)
			{
				try
				{
					// Removing a new delegate with the same target and method detaches the earlier
					// subscription, so a toolbar moved between forms stops updating the old one.
					_frmParent.SizeChanged -= new EventHandler(frmParent_SizeChanged);
				}
				catch { }
			}
			// Clearing the cache makes check_frm search again from the new parent.
			_frmParent = null;
			check_frm();
		}

		private void frmParent_SizeChanged(object sender, System.EventArgs e)
		{
			setMaximierenBtn();
		}

		private void setMaximierenBtn()
		{
			check_frm();
			if (_frmParent != null && HIgMM && UIGlobalVars.ismobileview)
			{
				// Items[0] is Info and Items[1] is Hilfe, as added first by addStdButtons; their
				// visibility mirrors the form's MaximizeBox and MinimizeBox.
				Items[1].Visible = _frmParent.MinimizeBox;
				Items[0].Visible = _frmParent.MaximizeBox;

				// When the form is not maximized, this shows the maximize icon and restores the
				// saved border. When it is maximized, it shows the restore icon and removes the
				// border entirely. The icon is loaded from the resource and scaled again on every
				// call.
				if (_frmParent.WindowState != FormWindowState.Maximized)
				{
					Items[0].Image = (Image)scaleImage(new Bitmap(UIGlobalVars.mAssembly.GetManifestResourceStream("galvolin.ui.ico.Win-Maximieren_32x32.png")));
					Items[0].ToolTipText = "Maximieren";

					_frmParent.FormBorderStyle = _oldFormBorderStyle;
				}
				else
				{
					Items[0].Image = (Image)scaleImage(new Bitmap(UIGlobalVars.mAssembly.GetManifestResourceStream("galvolin.ui.ico.Win-Fenster_32x32.png")));
					Items[0].ToolTipText = "Verkleinern";
					_frmParent.FormBorderStyle = FormBorderStyle.None;
				}
			}
		}

		private Bitmap scaleImage(Bitmap bitmap)
		{
			Bitmap destBmp = bitmap;

			// Picks a square size from the toolbar height: below 26 gives 16x16, below 32 gives
			// 20x20 and below 40 gives 26x26, so height 28 gives 20. From 40 up, and for null
			// input, the given bitmap is returned unchanged.
			if (bitmap != null)
			{
				if (this.Height < 26)
				{
					destBmp = new Bitmap(16, 16);
					Graphics graph = Graphics.FromImage((Image)destBmp);
					graph.InterpolationMode = InterpolationMode.HighQualityBicubic;
					graph.DrawImage(bitmap, 0, 0, 16, 16);
				}
				else if (this.Height < 32)
				{
					destBmp = new Bitmap(20, 20);
					Graphics graph = Graphics.FromImage((Image)destBmp);
					graph.InterpolationMode = InterpolationMode.HighQualityBicubic;
					graph.DrawImage(bitmap, 0, 0, 20, 20);
				}
				else if (this.Height < 40)
				{
					destBmp = new Bitmap(26, 26);
					Graphics graph = Graphics.FromImage((Image)destBmp);
					graph.InterpolationMode = InterpolationMode.HighQualityBicubic;
					graph.DrawImage(bitmap, 0, 0, 26, 26);
				}
			}
			return destBmp;
		}

		[Category("galvolin.ui")]
		[DefaultValue(true)]
		[Description("Gibt zurück und legt fest, ob die Knöpfe (XPButtons) mit Text darstellen werden.")]
		public bool ButtonsMitText
		{
			get
			{
				return bButtonsMitText;
			}
			set
			{
				bButtonsMitText = value;
				// Walks the first eight items, which are the standard buttons, and switches
				// between image with text and image only; it relies on those items existing and
				// being ToolStripButtons.
				for (int i = 0; i < 8; i++)
				{
					ToolStripButton btn = (ToolStripButton)Items[i];
					if (bButtonsMitText)
					{
						btn.DisplayStyle = ToolStripItemDisplayStyle.ImageAndText;
					}
					else
					{
						btn.DisplayStyle = ToolStripItemDisplayStyle.Image;
					}
				}
			}
		}

		private bool getVisibility(BtnIds btnId)
		{
			// False when nothing has been recorded for the id, which matches the
			// DefaultValue(false) of the Mit... properties.
			return (visibility != null) && (visibility.ContainsKey((int)btnId)) && (visibility[(int)btnId]);
		}

		private void setVisibility(BtnIds btnId, bool value)
		{
			// The button is shown or hidden if it exists, and the value is recorded either way so
			// the getter reflects it.
			if (Items != null && Items.ContainsKey("StdBtn_" + btnId.ToString()))
			{
				Items["StdBtn_" + btnId.ToString()].Visible = value;
			}
			if (visibility == null)
			{
				visibility = new Dictionary<int, bool>();
			}
			if (visibility.ContainsKey((int)btnId))
			{
				visibility[(int)btnId] = value;
			}
			else
			{
				visibility.Add((int)btnId, value);
			}
		}
		[Category("galvolin.ui")]
		[DefaultValue(false)]
		[Description("Gibt zurück und legt fest, ob der Knopf \"Abbruch\" angezeigt werden soll.")]
		public bool MitAbbruch
		{
			get
			{
				return getVisibility(BtnIds.idAbbruch);
			}
			set
			{
				setVisibility(BtnIds.idAbbruch, value);
			}
		}

		[Category("galvolin.ui")]
		[DefaultValue(true)]
		[Description("Gibt zurück und legt fest, ob die Knöpfe \"Hilfe\" und \"Info\" angezeigt werden sollen.")]
		public bool MitHilfeInfo
		{
			get
			{
				// Reads the field, not the visibility dictionary.
				return bMitHilfeUndInfo;
			}
			set
			{
				// In mobile mode Info and Hilfe serve as window buttons, so they cannot be hidden.
				if (HIgMM && UIGlobalVars.ismobileview)
					value = true;
				bMitHilfeUndInfo = value;
				setVisibility(BtnIds.idInfo, value);
				setVisibility(BtnIds.idHilfe, value);
			}
		}
		[Category("galvolin.ui")]
		[DefaultValue(false)]
		[Description("Gibt zurück und legt fest, ob der Knopf \"Kurzfilm\" angezeigt werden soll.")]
		public bool MitKurzfilm
		{
			get
			{
				return getVisibility(BtnIds.idKurzfilm);
			}
			set
			{
				setVisibility(BtnIds.idKurzfilm, value);
			}
		}

		[Category("galvolin.ui")]
		[DefaultValue(false)]
		[Description("Gibt zurück und legt fest, ob der Knopf \"OK\" angezeigt werden soll.")]
		public bool MitOK
		{
			get
			{
				return getVisibility(BtnIds.idOK);
			}
			set
			{
				setVisibility(BtnIds.idOK, value);
			}
		}

		[Category("galvolin.ui")]
		[DefaultValue(false)]
		[Description("Gibt zurück und legt fest, ob der Knopf \"Suchen\" angezeigt werden soll.")]
		public bool MitSuchen
		{
			get
			{
				return getVisibility(BtnIds.idSuchen);
			}
			set
			{
				setVisibility(BtnIds.idSuchen, value);
			}
		}

		/// <summary>
		/// The override adds DefaultValue(true), matching the value set in initCtrl, so the
		/// designer treats true as the default.
		/// </summary>
		[DefaultValue(true)]
		public override bool AllowDrop
		{
			get
			{
				return base.AllowDrop;
			}
			set
			{
				base.AllowDrop = value;
			}
		}

		/// <summary>
		/// ClickEventArs für Toolbar Buttonclick und MenuClick
		/// </summary>
		public class XPToolBarClickEventArgs
		{
			/// <summary>
			/// ID des angeklickten Tools
			/// </summary>
			public int iToolID = -1;
			/// <summary>
			/// Header des angeklickten Tools. Falls Toolgruppe vorhanden, dann ist dieses Feld leer.
			/// </summary>
			public string sToolName = string.Empty;
			/// <summary>
			/// Nur falls Menüeintrag angeklickt wird, dann gefüllt, ansonsten leer
			/// </summary>
			public string sMenuName = string.Empty;

			/// <summary>
			/// bei Buttonclick
			/// </summary>
			public XPToolBarClickEventArgs()
			{
			}

			/// <summary>
			/// Fills only the index; both names stay empty.
			/// </summary>
			public XPToolBarClickEventArgs(int intToolID)
			{
				//bei Buttonclick
				iToolID = intToolID;
			}

			/// <summary>
			/// Fills only the names; iToolID stays -1.
			/// </summary>
			public XPToolBarClickEventArgs(string strMenuName, string strMenuItemName)
			{
				//bei MenuClick
				sToolName = strMenuName;
				sMenuName = strMenuItemName;
			}
		}
	}
}
