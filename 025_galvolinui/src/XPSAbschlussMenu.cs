/*
 * A bottom-docked bar holds a three-character selection box with its label, centered, and a row of
 * buttons that starts with Info and Hauptmenue and is placed from the right edge leftwards. Key
 * filtering on the box decides which keys it accepts. Edits and an Enter commit are passed on as
 * events. Buttons are created, ordered and positioned by AbschlussBtnList, which the control calls
 * on Resize and through Repos. Once placed on a form, the control hooks that form's KeyDown so
 * Alt+Enter runs the main-menu action, which closes the form when nobody handles
 * ButtonHauptmenuClick.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Linq;
using System.Windows.Forms;

namespace galvolin.ui {
	/// <summary>
	/// Bottom bar with a selection box and right-aligned buttons, forced to a transparent frame
	/// style without caption and docked at the bottom.
	/// </summary>
	[Category("galvolin.ui"), Description("SELVOLIO NET StatusStripe"), ToolboxBitmap(typeof(UIGlobalVars), "galvolin.ui.Resources.XPSAbschlussCtl.bmp")]
	public class XPSAbschlussMenu : XPFrame {

		#region Deklarationen

		/// <summary>
		/// Fixed bar height in pixels, applied once in initCtrl.
		/// </summary>
		private const int coiSAbschlussHeight = 35;
		/// <summary>
		/// Passed as the scaling flag for the Info button and for the Add overloads that take no
		/// flag of their own.
		/// </summary>
		private const bool cobPrevent_Scaling = true;

		/// <summary>
		/// One tooltip provider shared by the button list and every button in it; it is created
		/// before initCtrl because initCtrl passes it on.
		/// </summary>
		private ToolTip ttIntern = null;
		/// <summary>
		/// Index 0 is Info and index 1 is Hauptmenue, matching btnIds; buttons added later follow
		/// in insertion order.
		/// </summary>
		private AbschlussBtnList buttons = null;
		private System.Windows.Forms.Label lbAuswahl = null;
		private System.Windows.Forms.Label _lineOnTop = null;
		public XPTextBox Auswahl = null;
		/// <summary>
		/// Form whose KeyDown is hooked, kept so the handler can be removed again when the parent
		/// changes.
		/// </summary>
		private System.Windows.Forms.Form fParent = null;

		private bool bButtonsMitText = true;
		#endregion Deklarationen
		#region Konstruktor/Methoden

		/// <summary>
		/// Die Form wird einfach initialisiert
		/// </summary>
		public XPSAbschlussMenu() {
			this.ttIntern = new ToolTip();
			this.initCtrl();
		}

		/// <summary>
		/// initialisiert alle Komponenten der Form
		/// </summary>
		private void initCtrl() {
			SuspendLayout();

			// Only the flag is reset here; the buttons themselves are first updated by the
			// ButtonsMitText setter.
			this.bButtonsMitText = true;
			Height = coiSAbschlussHeight;
			base.Dock = DockStyle.Bottom;
			Style = XPFameStyle.Transparent;
			ShowCaption = false;
			this.ttIntern.Active = true;
			this.buttons = new AbschlussBtnList(this.ttIntern);

			// The order of these two calls fixes the list indexes that btnIds and every
			// ButtonInfo/ButtonHauptmenu member rely on.
			this.buttons.Add(XPButton.BtnStdType.Info, true, true, this.internButtonInfoClick, cobPrevent_Scaling);
			this.buttons.Add(XPButton.BtnStdType.Hauptmenue, true, true, this.internButtonHauptmenuClick, true);

			foreach (XPButton btn in buttons) {
				btn.Anchor = (AnchorStyles.Bottom | AnchorStyles.Right);
				this.Controls.Add(btn);
			}

			Auswahl = new XPTextBox() {
				BorderStyle = BorderStyle.FixedSingle,
				MaxLength = 3,
				Anchor = (AnchorStyles.Left | AnchorStyles.Top),
				Text = ""
			};
			Auswahl.KeyDown += new KeyEventHandler(internal_Auswahl_KeyDown);
			Auswahl.TextChanged += new EventHandler(internal_Auswahl_TextChanged);
			Auswahl.VisibleChanged += new EventHandler(internal_Auswahl_VisibleChanged);

			Auswahl.TabIndex = 0;
			Auswahl.CharacterCasing = CharacterCasing.Upper;
			Auswahl.TextAlign = HorizontalAlignment.Center;

			Graphics g = this.CreateGraphics();
			// The width fits three wide characters plus 2 pixels, matching MaxLength 3.
			Auswahl.Width = (int) g.MeasureString("W00", this.Font).Width + 2;
			g.Dispose();

			this.Controls.Add(this.Auswahl);

			lbAuswahl = new Label() {
				AutoSize = true,
				Anchor = (AnchorStyles.Left | AnchorStyles.Top),
				Text = "Ihre Auswahl:",
				TextAlign = ContentAlignment.BottomRight
			};
			this.Controls.Add(this.lbAuswahl);

			// Without a theme, a 1-pixel top line in the dark border color on a white background
			// separates the bar from the content above.
			if (!Themes.IsTheme) {
				this._lineOnTop = new Label() {
					AutoSize = false,
					Height = 1
				};
				this.Controls.Add(this._lineOnTop);
				this._lineOnTop.Top = 0;
				// Starts at the current width and then stretches with the bar through its left and
				// right anchors.
				this._lineOnTop.Width = this.Width;
				this._lineOnTop.Anchor = ((AnchorStyles.Left | AnchorStyles.Right) | AnchorStyles.Top);
				this._lineOnTop.BringToFront();

				this.BackColor = Color.White;
				this._lineOnTop.BackColor = UIGlobalVars.DefaultBorderColorDark;
			}

			this.Auswahl.Focus();
			this.AllowDrop = false;
			ResumeLayout(false);

			// Hooked after ResumeLayout, so size changes made earlier in initCtrl do not run the
			// layout handler.
			Resize += new EventHandler(internal_Resize);
		}

		/// <summary>
		/// Bei einem neuen Control soll auf die Theme-Eigenschaften geachted werden
		/// </summary>
		protected override void OnCreateControl() {
			base.OnCreateControl();
			// Replaces the white background set in initCtrl with the active theme's color once the
			// control is created.
			this.BackColor = Themes.Act.BackColor;
		}

		[Browsable(false), EditorBrowsable(EditorBrowsableState.Never), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		[DefaultValue(true), Obsolete("Bitte auf true setzen. Wird bald entfernt.")]
		public new bool UseBlackAndWhiteRenderer {
			// Always reports true; assignments are ignored.
			get { return true; }
			set { }
		}

		[Browsable(false), EditorBrowsable(EditorBrowsableState.Never), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Category("galvolin.ui"), Description("setzt den Style")]
		public new XPFameStyle Style {
			get { return XPFameStyle.Transparent; }
			set { base.Style = XPFameStyle.Transparent; }
		}

		/// <summary>
		/// Die Knöpfe werden bei einer Änderung der Form-Größe neu angeordnet
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="e"></param>
		private void internal_Resize(object sender, EventArgs e) {
			try {
				// Centers the box, e.g. bar width 600 and box width 30 give Left 285; the label
				// then ends 2 pixels left of the box, vertically centered.
				Auswahl.Left = (Width - Auswahl.Width) / 2;
				Auswahl.Top = (Height / 2) - (Auswahl.Height / 2);

				lbAuswahl.Left = Auswahl.Left - (lbAuswahl.Width + 2);
				lbAuswahl.Top = (Height / 2) - (lbAuswahl.Height / 2);

				// Any exception during this layout is swallowed, so a resize never throws.
				buttons.ReposButtons(Width);
			} catch (Exception) {
			}
		}

		/// <summary>
		/// With an empty box, letters, digits and editing keys pass. With text and the caret past
		/// the first position, only digits and editing keys pass, and Enter raises
		/// AuswahlTextCommited. With the caret at position 0 nothing is filtered. Alt or Control
		/// combinations always pass.
		/// </summary>
		private void internal_Auswahl_KeyDown(object sender, KeyEventArgs e) {
			if (String.IsNullOrEmpty(Auswahl.Text)) {
				// For letter keys KeyValue is the uppercase character code, so casting it to char
				// matches 'A' to 'Z'.
				if (!"ABCDEFGHIJKLMNOPQRSTUVWXYZ".Contains(((char) e.KeyValue).ToString()) &&
					e.KeyCode != Keys.Delete &&
					e.KeyCode != Keys.Back &&
					e.KeyCode != Keys.Tab &&
					e.KeyCode != Keys.Left &&
					e.KeyCode != Keys.Right &&
					e.KeyCode != Keys.Return &&
					e.KeyCode != Keys.D0 &&
					e.KeyCode != Keys.D1 &&
					e.KeyCode != Keys.D2 &&
					e.KeyCode != Keys.D3 &&
					e.KeyCode != Keys.D4 &&
					e.KeyCode != Keys.D5 &&
					e.KeyCode != Keys.D6 &&
					e.KeyCode != Keys.D7 &&
					e.KeyCode != Keys.D8 &&
					e.KeyCode != Keys.D9 &&
					e.KeyCode != Keys.NumPad0 &&
					e.KeyCode != Keys.NumPad1 &&
					e.KeyCode != Keys.NumPad2 &&
					e.KeyCode != Keys.NumPad3 &&
					e.KeyCode != Keys.NumPad4 &&
					e.KeyCode != Keys.NumPad5 &&
					e.KeyCode != Keys.NumPad6 &&
					e.KeyCode != Keys.NumPad7 &&
					e.KeyCode != Keys.NumPad8 &&
					e.KeyCode != Keys.NumPad9 &&
					!e.Alt && !e.Control
				) {
					// Setting both flags keeps the rejected character out of the box.
					e.Handled = true;
					e.SuppressKeyPress = true;
				}
			} else {
				if (Auswahl.SelectionStart > 0) {
					if (e.KeyCode != Keys.Delete &&
						e.KeyCode != Keys.Back &&
						e.KeyCode != Keys.Tab &&
						e.KeyCode != Keys.Left &&
						e.KeyCode != Keys.Right &&
						e.KeyCode != Keys.Return &&
						e.KeyCode != Keys.D0 &&
						e.KeyCode != Keys.D1 &&
						e.KeyCode != Keys.D2 &&
						e.KeyCode != Keys.D3 &&
						e.KeyCode != Keys.D4 &&
						e.KeyCode != Keys.D5 &&
						e.KeyCode != Keys.D6 &&
						e.KeyCode != Keys.D7 &&
						e.KeyCode != Keys.D8 &&
						e.KeyCode != Keys.D9 &&
						e.KeyCode != Keys.NumPad0 &&
						e.KeyCode != Keys.NumPad1 &&
						e.KeyCode != Keys.NumPad2 &&
						e.KeyCode != Keys.NumPad3 &&
						e.KeyCode != Keys.NumPad4 &&
						e.KeyCode != Keys.NumPad5 &&
						e.KeyCode != Keys.NumPad6 &&
						e.KeyCode != Keys.NumPad7 &&
						e.KeyCode != Keys.NumPad8 &&
						e.KeyCode != Keys.NumPad9 &&
						!e.Alt && !e.Control
					) {
						e.Handled = true;
						e.SuppressKeyPress = true;
					} else if (e.KeyValue == 13) {
						if (AuswahlTextCommited != null) {
							AuswahlTextCommited(sender, new EventArgs());
						}
					}
				}
			}
		}

		[Category("galvolin.ui")]
		public event System.EventHandler AuswahlTextChanged;

		private void internal_Auswahl_TextChanged(object sender, EventArgs e) {
			// Clearing the box raises no AuswahlTextChanged, so subscribers only see non-empty
			// text.
			if (!String.IsNullOrEmpty(Auswahl.Text)) {
				if (AuswahlTextChanged != null) {
					AuswahlTextChanged(sender, e);
				}

			}
		}

		private void internal_Auswahl_VisibleChanged(object sender, EventArgs e) {
			// Keeps the label's visibility in step with the box.
			lbAuswahl.Visible = Auswahl.Visible;
		}

		[Category("galvolin.ui")]
		public event System.EventHandler AuswahlTextCommited;

		protected override void OnSizeChanged(EventArgs e) {
			base.OnSizeChanged(e);
		}

		protected override void OnParentChanged(EventArgs e) {
			// The old form is unhooked first, so moving the bar between forms leaves no stale
			// handler; a new delegate for the same method and target removes the earlier
			// subscription.
			if (fParent != null) {
				fParent.KeyDown -= new KeyEventHandler(internal_Form_KeyDown);
			}
			fParent = this.FindForm();

			if (fParent != null) {
				fParent.KeyDown += new KeyEventHandler(internal_Form_KeyDown);
				// KeyPreview lets the form see keys before the focused child control, so the
				// shortcuts work from any field.
				fParent.KeyPreview = true;
			}

			base.OnParentChanged(e);
		}

		private void internal_Form_KeyDown(object sender, KeyEventArgs e) {

			// Shortcuts apply only while the Hauptmenue button is visible, Alt is held and Shift
			// is not.
			if (fParent != null && buttons[(int) btnIds.idHauptmenu].Visible && e.Alt && !e.Shift) {
				if (!e.Control && (e.KeyCode == Keys.Return)) {
					// Das Hauptmenü soll bei [Alt + Enter] ausgelöst werden.
					this.internButtonHauptmenuClick(this, new EventArgs());
				} else if (e.Control && e.KeyCode == Keys.Space) {
					// Zur indirekten Fokussierung des Hauptmenü-Buttons ist
					// auch [ALT + CTRL + SPACE] verfügbar...
					buttons[(int) btnIds.idHauptmenu].Focus();
				}
			}
		}

		#endregion Konstruktor/Methoden
		#region Events

		#region XPButtonsOnClick

		public delegate void XPButtonsOnClick(object sender, System.EventArgs e);

		[Category("galvolin.ui"), Description("Ereignis wird ausgelöst, sobald der 'Info' - Knopf betätigt wurde")]
		public event XPSAbschlussMenu.XPButtonsOnClick ButtonInfoClick;

		[Category("galvolin.ui"), Description("Ereignis wird ausgelöst, sobald der 'Hauptmenu' - Knopf betätigt wurde")]
		public event XPSAbschlussMenu.XPButtonsOnClick ButtonHauptmenuClick;

		#endregion XPButtonsOnClick

		private void internButtonInfoClick(object sender, EventArgs e) {
			if (this.ButtonInfoClick != null) {
				this.ButtonInfoClick(sender, e);
			}
		}

		/// <summary>
		/// A subscribed handler replaces the default behavior; only without one does the hosting
		/// form get closed.
		/// </summary>
		private void internButtonHauptmenuClick(object sender, EventArgs e) {
			if (this.ButtonHauptmenuClick != null) {
				this.ButtonHauptmenuClick(sender, e);
			} else {
				// ohne Event-Handler soll das Form einfach geschlossen werden
				if (fParent != null) {
					fParent.Close();
				}
			}
		}

		/// <summary>
		/// The button is created by the list, anchored, added to Controls, and the row is
		/// repositioned. The returned index is its position in the list, so the first added button
		/// gets 2, after the two standard ones.
		/// </summary>
		public int Add(XPButton.BtnStdType btnType, bool btnVisible, bool btnEnabled, string btnText, string btnToolTip, EventHandler btnClickHandler) {
			this.buttons.Add(btnType, btnVisible, btnEnabled, btnText, btnToolTip, btnClickHandler, cobPrevent_Scaling);
			XPButton newBtn = this.buttons[buttons.Count - 1];
			newBtn.Anchor = (AnchorStyles.Bottom | AnchorStyles.Right);
			this.Controls.Add(newBtn);

			this.Repos();

			return this.buttons.Count - 1;
		}

		public int Add(XPButton.BtnStdType btnType, bool btnVisible, bool btnEnabled, string btnText, string btnToolTip, Image btnImage, EventHandler btnClickHandler) {
			return this.Add(btnType, btnVisible, btnEnabled, btnText, btnToolTip, btnImage, btnClickHandler, cobPrevent_Scaling);
		}

		/// <summary>
		/// Same as the text-only overload, but it also places the image before the text, and the
		/// caller chooses the scaling flag.
		/// </summary>
		public int Add(XPButton.BtnStdType btnType, bool btnVisible, bool btnEnabled, string btnText, string btnToolTip, Image btnImage, EventHandler btnClickHandler, bool prevent_scaling) {
			this.buttons.Add(btnType, btnVisible, btnEnabled, btnText, btnToolTip, btnClickHandler, prevent_scaling);
			XPButton newBtn = this.buttons[buttons.Count - 1];
			newBtn.Anchor = (AnchorStyles.Bottom | AnchorStyles.Right);
			newBtn.Image = btnImage;
			newBtn.ImageAlign = ContentAlignment.TopLeft;
			newBtn.TextImageRelation = TextImageRelation.ImageBeforeText;
			newBtn.TextAlign = ContentAlignment.MiddleRight;
			this.Controls.Add(newBtn);

			this.Repos();

			return this.buttons.Count - 1;
		}

		/// <summary>
		/// Diese Property regelt, ob die Überschrift im Steuerelement
		/// eingeblendet wird, oder nicht.
		/// </summary>
		[Category("galvolin.ui"), DefaultValue(false), Description("Überschrift anzeigen")]
		public new bool ShowCaption {
			get {
				return (base.ShowCaption);
			}
			set {
				base.ShowCaption = value;
				OnSizeChanged(null);
			}
		}

		[Category("galvolin.ui"), DefaultValue(typeof(DockStyle), "Bottom"), Description("Der Seiten-Abschluss ist immer unten angedockt")]
		public new DockStyle Dock {
			get { return base.Dock; }
		}

		/// <summary>
		/// Legt fest, ob die Knöpfe mit Tex (true) oder nur als Icon
		/// angezeigt werden sollen.
		/// </summary>
		[Category("galvolin.ui"), DefaultValue(true), Description("Gibt zurück und legt fest, ob die Knöpfe mit Text oder nur als Icon dargestellt werden.")]
		public bool ButtonsMitText {
			get { return this.bButtonsMitText; }
			set {
				this.bButtonsMitText = value;
				// The body runs only when the list holds more than the two standard buttons; it
				// then sets the flag on every button, standard ones included.
				for (int i = 2; i < buttons.Count; i++) {
					foreach (XPButton b in buttons) {
						b.StandardButtonMitText = bButtonsMitText;
					}
				}
				this.Repos();
			}
		}

		/// <summary>
		/// The null check covers calls that arrive before initCtrl has built the list; Refresh
		/// repaints after the buttons move.
		/// </summary>
		internal void Repos() {
			if (buttons != null) {
				buttons.ReposButtons(this.Width);
				this.Refresh();
			}
		}

		/// <summary>
		/// Values are list indexes into buttons; Count is the number of standard buttons created in
		/// initCtrl.
		/// </summary>
		public enum btnIds {
			idInfo = 0,
			idHauptmenu = 1,
			Count = 2
		};

		/// <summary>
		/// Gibt den Button mit der angegebenen Id zurück.
		/// </summary>
		/// <param name="btnId"></param>
		/// <returns></returns>
		public XPButton Button(btnIds btnId) {
			return this.buttons[(int) btnId];
		}

		/// <summary>
		/// Blendet einen Knopf ein oder aus
		/// </summary>
		/// <param name="btnId"></param>
		/// <param name="value"></param>
		[Obsolete("Veraltet! Diese Methode wird nicht mehr gepflegt. Bitte benutze: .Button().Visible")]
		public void SetVisibility(btnIds btnId, bool value) {
			// Repositions explicitly; setting Visible through Button() relies on the button's
			// VisibleChanged handler, which repositions only when no theme is active.
			this.buttons[(int) btnId].Visible = value;
			this.Repos();
		}

		/// <summary>
		/// Aktiviert bzw. deaktiviert einen Knopf
		/// </summary>
		/// <param name="btnId"></param>
		/// <param name="value"></param>
		[Obsolete("Veraltet! Diese Methode wird nicht mehr gepflegt. Bitte benutze: .Button().Enabled")]
		public void SetEnabled(btnIds btnId, bool value) {
			if (this.buttons[(int) btnId].Enabled != value) {
				this.buttons[(int) btnId].Enabled = value;
			}
		}

		/// <summary>
		/// Setzt den Fokus auf den passenden Knopf
		/// </summary>
		/// <param name="btnId"></param>
		[Obsolete("Veraltet! Diese Methode wird nicht mehr gepflegt. Bitte benutze: .Button().Focus()")]
		public void SetFocus(btnIds btnId) {
			if (!this.buttons[(int) btnId].Focused) {
				this.buttons[(int) btnId].Focus();
			}
		}


		[Category("galvolin.ui"), DefaultValue(true)]
		public bool ButtonInfoEnabled {
			get { return buttons[(int) btnIds.idInfo].Enabled; }
			set { buttons[(int) btnIds.idInfo].Enabled = value; }
		}

		[Category("galvolin.ui"), DefaultValue(true)]
		public bool ButtonInfoVisible {
			get { return buttons[(int) btnIds.idInfo].Visible; }
			// Does not call Repos itself; repositioning depends on the button list's
			// VisibleChanged handler.
			set { buttons[(int) btnIds.idInfo].Visible = value; }
		}

		[Category("galvolin.ui"), DefaultValue(true), Obsolete("Veraltet! Diese Methode wird nicht mehr gepflegt. Bitte benutze: .Button(idAbbruch).Focus()")]
		public void ButtonInfoSetFocus() {
			this.SetFocus(btnIds.idInfo);
		}

		[Category("galvolin.ui"), DefaultValue(true)]
		public bool ButtonHauptmenuEnabled {
			get { return buttons[(int) btnIds.idHauptmenu].Enabled; }
			set { buttons[(int) btnIds.idHauptmenu].Enabled = value; }
		}

		[Category("galvolin.ui"), DefaultValue(true)]
		public bool ButtonHauptmenuVisible {
			get { return buttons[(int) btnIds.idHauptmenu].Visible; }
			set { buttons[(int) btnIds.idHauptmenu].Visible = value; }
		}

		[Category("galvolin.ui"), DefaultValue(true), Obsolete("Veraltet! Diese Methode wird nicht mehr gepflegt. Bitte benutze: .Button(idOK).Focus()")]
		public void ButtonHauptmenuSetFocus() {
			this.SetFocus(btnIds.idHauptmenu);
		}
		#endregion Events
	}

	#region daten

	/// <summary>
	/// List of bar buttons that builds each XPButton with theme-dependent look, assigns tab order,
	/// forwards clicks and lays the buttons out from the right edge.
	/// </summary>
	internal class AbschlussBtnList : List<XPButton> {

		#region Deklarationen

		private const int coiSAbschlussKnopfabstand = 0;

		/// <summary>
		/// Left edge of the last visible button placed by ReposButtons.
		/// </summary>
		private int iLeftEnd = 0;
		private ToolTip _tooltipprovider;

		public delegate void XPButtonsOnClick(object sender, System.EventArgs e);
		/// <summary>
		/// Wird ausgelöst, sobald einer der Knöpfe dieser Liste betätigt wurde.
		/// </summary>
		[Category("galvolin.ui")]
		public event XPButtonsOnClick ButtonClick;

		#endregion Deklarationen

		#region Konstruktor/Methoden

		internal AbschlussBtnList(ToolTip ToolTipProvider) {
			_tooltipprovider = ToolTipProvider;
		}

		/// <summary>
		/// Fügt eine neue XPButton-Instanz in diese Liste ein.
		/// </summary>
		/// <param name="btnType"></param>
		/// <param name="btnVisible"></param>
		/// <param name="btnEnabled"></param>
		/// <param name="btnText"></param>
		/// <param name="btnToolTip"></param>
		/// <param name="btnClickHandler"></param>
		public void Add(XPButton.BtnStdType btnType, bool btnVisible, bool btnEnabled, string btnText, string btnToolTip, EventHandler btnClickHandler, bool prevent_scaling) {
			// Builds the button through the other overload, then overrides its text; a tooltip is
			// set only for a non-empty string.
			this.Add(btnType, btnVisible, btnEnabled, btnClickHandler, prevent_scaling);

			this[this.Count - 1].Text = btnText;
			if (!String.IsNullOrEmpty(btnToolTip)) {
				this._tooltipprovider.SetToolTip(this[this.Count - 1], btnToolTip);
			}
		}

		/// <summary>
		/// Fügt eine neue XPButton-Instanz anhand des übergebenen BtnStdTypes in diese Liste ein.
		/// </summary>
		/// <param name="btnType"></param>
		/// <param name="btnVisible"></param>
		/// <param name="btnEnabled"></param>
		public void Add(XPButton.BtnStdType btnType, bool btnVisible, bool btnEnabled, EventHandler btnClickHandler, bool prevent_scaling) {

			XPButton newBtn = new XPButton(this._tooltipprovider, XPButton.BtnStyle.Flat, btnType, btnClickHandler, prevent_scaling) {
				Visible = btnVisible,
				Enabled = btnEnabled
			};

			// Existing buttons are renumbered from 9999 downwards and the new one gets the next
			// lower value, e.g. with two buttons present they get 9999 and 9998 and the new one
			// 9997.
			int i = 9999;
			foreach (XPButton b in this) {
				b.TabIndex = i--;
			}
			newBtn.TabIndex = i;

			newBtn.AutoSize = false;
			newBtn.FlatStyle = FlatStyle.Flat;
			newBtn.FlatAppearance.BorderColor = Themes.Act.BorderColor;

			// With a theme the button gets the theme's minimum size; without one its border is
			// reduced to a single left edge line, which separates adjacent buttons.
			if (Themes.IsTheme) {
				newBtn.MinimumSize = new Size(Themes.Act.ButtonWidth, Themes.Act.ButtonHeight);
			} else {
				newBtn.FlatAppearance.BorderSize = 0;
				newBtn.FlatAppearanceBorderWidths = new Padding(1, 0, 0, 0);
			}

			newBtn.Top = 0;

			newBtn.VisibleChanged += newBtn_VisibleChanged;
			newBtn.Click += newBtn_Click;

			// Height comes from the shared theme button height, see the Height property below.
			newBtn.Height = this.Height;

			// In text mode the button shows its default caption without an image and uses the
			// theme's text button width.
			if (UIGlobalVars.useTextNotIcons) {
				newBtn.TextAlign = ContentAlignment.MiddleCenter;
				newBtn.Text = XPButton.GetDefaultCaption(btnType);
				newBtn.SetImage(null);
				newBtn.Width = Themes.Act.ButtonWidthText;
			} else {
				newBtn.Width = Themes.Act.ButtonWidth;
				newBtn.ImageAlign = ContentAlignment.MiddleCenter;
			}

			// Added last, so the tab index loop above did not include the new button.
			base.Add(newBtn);
		}

		/// <summary>
		/// Leitet den Knopfdruck an das ButtonClick-Ereignis weiter.
		/// </summary>
		/// <param name="sender"></param>
		/// <param name="e"></param>
		private void newBtn_Click(object sender, EventArgs e) {
			// Clicks of all buttons are funneled into the single ButtonClick event with the
			// original sender.
			talrevik.central.Core.EventHelper.FireAndForgetEvent(ButtonClick, new object[] { sender, e });
		}
		/// <summary>
		/// Without a theme, a button whose visibility changes asks its parent bar to reposition all
		/// buttons. The parent is matched by full type name against the two bar types.
		/// </summary>
		protected void newBtn_VisibleChanged(object sender, EventArgs e) {
			if (
				!Themes.IsTheme &&
				sender != null &&
				sender.GetType().FullName == "galvolin.ui.XPButton" &&
				((XPButton) sender).Parent != null
				) {
				if (((XPButton) sender).Parent.GetType().FullName == "galvolin.ui.XPSAbschluss") {
					((XPSAbschluss) ((XPButton) sender).Parent).Repos();
				} else if (((XPButton) sender).Parent.GetType().FullName == "galvolin.ui.XPSAbschlussMenu") {
					((XPSAbschlussMenu) ((XPButton) sender).Parent).Repos();
				}
			}
		}

		/// <summary>
		/// Ordnet die Knöpfe im Steuerelement von rechts nach links neu an.
		/// </summary>
		public void ReposButtons(int iClientWidth) {
			// Each button is placed so its right edge overlaps the previous left edge by one
			// pixel, e.g. width 600 and 80-pixel buttons give Left 521, then 442. A hidden button
			// is still positioned but does not move iLeftEnd, so the next visible one takes its
			// place.
			this.iLeftEnd = iClientWidth;

			foreach (XPButton btn in this) {
				btn.Left = this.iLeftEnd - btn.Width + 1;
				if (btn.Visible) {
					this.iLeftEnd = btn.Left;
				}
			}
		}

		#endregion Konstruktor/Methoden
		#region Properties

		/// <summary>
		/// Gibt die linke Position im Kontrolle zurück, an der der letzte Knopf begint.
		/// </summary>
		public int LeftEnd {
			// Valid after ReposButtons; before the first call it is 0.
			get { return this.iLeftEnd; }
		}

		/// <summary>
		/// Diese Eigenschaft regelt die Höhe aller Knöpfe im Steuerelement.
		/// </summary>
		public int Height {
			// The height is read from and written to the active theme, so setting it affects every
			// button created later, not only this list. Existing buttons only get their minimum
			// height raised or lowered.
			get { return Themes.Act.ButtonHeight; }
			set {
				Themes.Act.ButtonHeight = value;

				foreach (XPButton btn in this) {
					btn.MinimumSize = new Size(btn.MinimumSize.Width, value);
				}
			}
		}
		#endregion Properties
	}

	#endregion daten
}
