/*
 * Builds a combo box out of a text box, a drop-down button, a hidden three-dots edit button and an
 * owner-drawn list box shown inside a ToolStripDropDown popup. Keys pressed in the text box move
 * the list selection directly, while other keystrokes are handed to a 50 ms timer that then does
 * prefix search, numeric selection or list filtering. Items are mostly XPComfoItem rows whose
 * Cells are drawn as columns, with widths cached in _arrWidth by calculate_dropdown_width.
 * Settings and items come from a mask via CopyFrom, either when Maske is set or when the mask list
 * reports a refresh, and CopyTo writes them back. In multi-select mode rows carry check boxes and
 * the displayed text is a summary of the checked rows.
 */
using System;
using System.Drawing;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using System.ComponentModel;
using System.Windows.Forms.Design;
using System.Windows.Forms;
using Selvolio;
using talrevik.central.Core;
using galvolin.common.contracts;
namespace galvolin.ui
{
    /// <summary>
    /// The control derives from ListControl but keeps its items in its own list box; Items,
    /// DataSource, FindString and similar members forward to _listBox.
    /// </summary>
    [DesignerCategory("galvolin.ui"), ToolboxBitmapAttribute(typeof(UIGlobalVars), "galvolin.ui.Resources.XPComboSimpleCtl.bmp"), Description("SELVOLIO NET ComfoBoxBase")]
	public class XPComfoBaseNew : ListControl
    {
	    #region Konstanten
	    /// <summary>
	    /// Upper limit in pixels for the popup list height, kept in step with the list box by the
	    /// DropDownHeight setter.
	    /// </summary>
	    int _dropDownHeight;

		/// <summary>
		/// Multi-select mode: rows show check boxes, the popup stays open after a pick, and the
		/// text becomes a summary of the checked rows.
		/// </summary>
		bool _multiselect;

		/// <summary>
		/// The text box is the edit area and keeps the keyboard focus, so all key handling begins
		/// in its KeyDown handler.
		/// </summary>
		InternalTextBoxBase _textBox;
		SquareButton _btnDropDown;
        SquareButton _btnEdit;
        InternalListBoxBase _listBox;
		/// <summary>
		/// The host wraps the list box so it can be placed in the popup; DroppedDown reads the
		/// popup's Visible flag.
		/// </summary>
		ToolStripControlHost _controlHost;
		ToolStripDropDown _popupControl;
	    protected const BorderStyle DefaultBorderStyle = BorderStyle.FixedSingle;
	    public FlatStyle FlatStyle;
	    

	    /// <summary>
	    /// The control's own copy of the selection; -1 means none, and the SelectedIndex setter
	    /// updates it only for values it accepts.
	    /// </summary>
	    int _selectedIndex = -1;

	    /// <summary>
	    /// Simple hides the drop-down button and makes the DroppedDown setter do nothing.
	    /// </summary>
	    ComboBoxStyle _dropDownStyle = ComboBoxStyle.DropDownList;
        [Category("Behavior"), Description("Occurs when IsDroppedDown changed to True.")]
	    public event EventHandler DropDown;
        public event EventHandler DropDownClosed;
	    /// <summary>
	    /// Stays true until OnCreateControl; while true, drawItem paints nothing, set_first_item
	    /// adds no entries to an empty list, and setDefaultSelection applies without being forced.
	    /// </summary>
	    bool _init = true;

        XPMasken _maske;
        ra.data.mask.Mask _mask;
        /// <summary>
        /// Starts with an empty delegate so raising the event never meets a null handler list.
        /// </summary>
        public event XPComfoItemEvent ItemCheckedChanged = delegate {};

        /// <summary>
        /// Text brush for enabled rows that are not highlighted; OnForeColorChanged replaces it.
        /// </summary>
        public SolidBrush ForeColorBrush = new SolidBrush(Color.Black);

        /// <summary>
        /// Numeric selection: rows get a 1-based counter and typed digits choose a row through
        /// findNum.
        /// </summary>
        internal bool _withNumSelect = false;
	    bool _ersterEintragAlle;
	    bool _ersterEintragLeer;
	    bool _useOnlyFirstCol = false;
	    /// <summary>
	    /// Toggled by F3; when true every row is drawn in blue and the text column is drawn as
	    /// well.
	    /// </summary>
	    bool _showAllData = false;
        /// <summary>
        /// Set by key navigation so that the next OnSelectedIndexChanged does not toggle a check in
        /// multi-select; that method resets it.
        /// </summary>
        bool somekeyPressed;
        /// <summary>
        /// Allows exactly one toggle per user action; toggleChecked clears it after toggling.
        /// </summary>
        bool oneToggle;
	    string _ersterEintragAlleText = "Alle";
        internal string _sComment = "";
        internal string _sEnum = "";
        internal string _sFilename = "";
        internal string _sFilenameComplete="";
        internal string _sFormatMaske = "";
        internal bool _noEdit = false;
        internal bool _noMove = false;
        internal bool _noInsert = false;
        internal bool _noDel = false;
        internal string _sValidChars = "";
        internal string _sColAttrib = "";

        internal string _sSearch = "";
        internal string _sSearch2 = "";
        internal string _sSearch3 = "";
        internal string _sExt = "";
        internal string _sExt2 = "";
        internal string _sExt3 = "";
        internal string _sName = "";
        internal string _sColCaptions = "";
        internal int _iImages;
        internal string _sSource = "";
        /// <summary>
        /// Number format for the row counter, rebuilt in calculate_dropdown_width with one zero per
        /// digit of the item count plus two spaces.
        /// </summary>
        string _sCounterFormat = "00 ";
	    int _iMaxRows = -1;
        int _iCounterWidth = 0;
        /// <summary>
        /// Column widths for drawing; element 0 set to -1 marks the cache as stale, which Add and
        /// Insert do and drawItem checks before painting.
        /// </summary>
        internal int[] _arrWidth = new int[20];
        internal int _iCols = 0;
        /// <summary>
        /// 1-based text column, 0 for none; that column is hidden when drawing unless _showAllData
        /// is set, gets 150 extra pixels in width calculation, and names the file for
        /// GetItemFilePath.
        /// </summary>
        internal int _iTextCol = 0;
        /// <summary>
        /// 1-based column whose cell holds a colour as three 3-digit numbers; 0 means no colour
        /// swatch.
        /// </summary>
        internal int _iColorCol;
        /// <summary>
        /// 1-based default row applied by setDefaultSelection; values below 1 or above the item
        /// count do nothing.
        /// </summary>
        internal int _iDefaultIndex = -1;
        internal string _sMaxLength = "";
        /// <summary>
        /// When set, the popup opens on Enter, on navigation keys and on typing.
        /// </summary>
        internal bool _bAutomAufklappen = false;
        /// <summary>
        /// 1-based column numbers to draw; an empty list means every column is drawn.
        /// </summary>
        List<int> _visibleCols = new List<int>();
        #endregion

        #region Construktor
        /// <summary>
        /// Builds the child controls, wraps the list box in the popup, then wires the events that
        /// route keys, clicks and drawing back into this class.
        /// </summary>
        public XPComfoBaseNew()
        {
            this.SuspendLayout();

            // Has to be set to false in order to stop responsing to keyboard input by staff other than
            // our textbox and list box.
            this.SetStyle(ControlStyles.Selectable, false);

            // The children are created before any property setter runs, because BackColor and
            // DropDownHeight below write straight into the buttons and the list box.
            _textBox = new InternalTextBoxBase();
            _btnDropDown = new SquareButton();
            _listBox = new InternalListBoxBase();
            _btnEdit = new SquareButton();

            this.SuspendLayout();

            _textBox.Dock = DockStyle.Fill;
            _textBox.Location = new Point(0, 0);
            _textBox.Size = new Size(403, 24);
            _textBox.TabIndex = 0;

            _btnDropDown.Dock = DockStyle.Right;
            _btnDropDown.Location = new Point(403, 0);
            _btnDropDown.Size = new Size(24, 24);
            _btnDropDown.TabStop = false;
            _btnDropDown.BackColor = Color.White;

            _btnEdit.Dock = DockStyle.Right;
            _btnEdit.Location = new Point(403, 0);
            _btnEdit.Size = new Size(24, 24);
            _btnEdit.TabStop = false;
            // The edit button stays hidden here; adjust_controls places both buttons side by side
            // once it becomes visible.
            _btnEdit.Type = SquareButtonType.ThreeDots;
            _btnEdit.Visible = false;
            _btnEdit.BackColor = Color.White;

            // OwnerDrawVariable makes the list box raise DrawItem for each row, which drawItem
            // paints.
            _listBox.IntegralHeight = true;
            _listBox.BorderStyle = BorderStyle.FixedSingle;
            _listBox.SelectionMode = SelectionMode.One;
            // The list box gets a BindingContext of its own instead of taking one from a parent
            // control.
            _listBox.BindingContext = new BindingContext();
            _listBox.TabIndex = 1;
            _listBox.DrawMode = DrawMode.OwnerDrawVariable;

            // popup host control
            _controlHost = new ToolStripControlHost(_listBox)
            { Padding = new Padding(0), Margin = new Padding(0), AutoSize = false };

            // popup drop-down control
            _popupControl = new ToolStripDropDown
            { Padding = new Padding(0), Margin = new Padding(0), AutoSize = true, DropShadowEnabled = true };
            _popupControl.Items.Add(_controlHost);
            _popupControl.TabStop = false;
            // With AutoClose off the popup does not close on an outside click; it is closed
            // through DroppedDown (leave, parent move, selection). The MultiSelect setter changes
            // this flag later.
            _popupControl.AutoClose = false;

            this.Controls.Add(_textBox);
            this.Controls.Add(_btnDropDown);
            this.Controls.Add(_btnEdit);
            // These setters run after the children exist, and BackColor also colours both buttons.
            BackColor = SystemColors.Window;
            Margin = new Padding(3, 2, 3, 2);
            MinimumSize = new Size(40, 10);
            Size = new Size(427, 24);
            DropDownHeight = 200;
            
            this.ResumeLayout(false);
            this.PerformLayout();

            // The list starts as wide as the control; OnResize and adjust_controls keep this in
            // step later on.
            _listBox.Width = this.Width;
            _btnDropDown.Click += new EventHandler(_button_Click);
            _listBox.MouseClick += new MouseEventHandler(_listBox_MouseClick);
            _listBox.DrawItem += new DrawItemEventHandler(_listBox_DrawItem);
            _textBox.KeyDown += new KeyEventHandler(_textBox_KeyDown);
            _textBox.TextChanged += _textBox_TextChanged;
            _popupControl.Opening += new System.ComponentModel.CancelEventHandler(_popupControl_Opening);
            _popupControl.Closed += new ToolStripDropDownClosedEventHandler(_popupControl_Closed);

            // DrawMode and FilterType forward to the list box, so these calls configure it.
            DrawMode = DrawMode.OwnerDrawVariable;
            FilterType = ComfoBoxFilterType.None;

            this.ResumeLayout();
            this.PerformLayout();
        }

        /// <summary>
        /// Moving the parent form closes the popup, which would otherwise stay where it was shown.
        /// </summary>
        void _parent_form_Move(object sender, EventArgs e)
        {
            DroppedDown = false;
        }
        /// <summary>
        /// Attached to the parent form's Deactivate in OnCreateControl, with no action.
        /// </summary>
        void _parent_form_Deactivate(object sender, EventArgs e)
        {
        }
        #endregion
        /// <summary>
        /// Gives related classes direct access to the two buttons.
        /// </summary>
        internal SquareButton btnMaskEdit { get { return _btnEdit; } }
        internal SquareButton btnDropDown { get { return _btnDropDown; } }
        #region eigene Properties
        #region Events

        #endregion

        #endregion

        #region eigene Funktionen
        #region Events
        /// <summary>
        /// Focus goes on to the text box, since the control itself is not selectable; the buttons
        /// are told first so they can change their look.
        /// </summary>
        protected override void OnEnter(EventArgs e) {
            base.OnEnter(e);
            _btnDropDown.TextHasFocus(true);
            _btnEdit.TextHasFocus(true);
            if (_bAutomAufklappen) {
                DroppedDown = true;                
            }
            _textBox.Focus();
        }
        /// <summary>
        /// The popup is closed before the base class raises Leave.
        /// </summary>
        protected override void OnLeave(EventArgs e) {
            DroppedDown = false;
            _btnDropDown.TextHasFocus(false);
            _btnEdit.TextHasFocus(false);

            base.OnLeave(e);
        }
        /// <summary>
        /// Besides the control itself, the colour goes to both buttons; OnBackColorChanged passes
        /// it on to the text box and the list box.
        /// </summary>
        [DefaultValue("Window")]
        public override Color BackColor {
            get {
                return base.BackColor;
            }
            set {
                base.BackColor = value;
                _btnDropDown.BackColor = value;
                _btnEdit.BackColor = value;
            }
        }
        /// <summary>
        /// Raises this control's TextChanged whenever the inner text box text changes.
        /// </summary>
        void _textBox_TextChanged(object sender, EventArgs e) {
            this.OnTextChanged(e);
        }

	    /// <summary>
	    /// Shown with Shift+F3: lists the mask name, numeric mode, column and item counts, the pool
	    /// path and the product version of the assembly that holds this code.
	    /// </summary>
	    internal virtual void ShowVersionInfo() {
            string sInfo= "Maske=" + _sEnum + _sFilename;
            sInfo += "\nZiffernwahl=" + _withNumSelect.ToString();
            sInfo += "\nCols=" + _iCols.ToString("0");
            sInfo += "\nCount=" + Items.Count.ToString("0 \n") + RA.PoolPath;
            sInfo += "\nui-Version=" + System.Diagnostics.FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly().Location).ProductVersion;
            MessageBox.Show(this,
                sInfo, ".Net XPComfoBaseNew", MessageBoxButtons.OK, MessageBoxIcon.Information);
        }

		/// <summary>
		/// Handles navigation and command keys at once; any key that is not suppressed goes on to
		/// post_key_down for delayed search or filtering.
		/// </summary>
		void _textBox_KeyDown(object sender, KeyEventArgs e)
		{
            switch ( e.KeyCode ) {
                case Keys.F3:
		                // Shift+F3 shows the info box and forwards the key; plain F3 flips
		                // _showAllData, reopens the popup and returns before any delayed
		                // processing.
		                if (e.Shift) {
                            ShowVersionInfo();
                            OnKeyDown(e);
                        } else {
                            _showAllData = !_showAllData;
                            e.Handled = true;
                            e.SuppressKeyPress = true;
                            // If already open, the items are refreshed before DroppedDown
                            // recomputes the popup height.
                            if (DroppedDown) RefreshItems();
                            DroppedDown = true;
                            return;
                        }
                        break;

                    // PageUp, Up, PageDown and Down differ only in the two flags passed to
                    // getNextEnabledItem; each suppresses the key so the text box caret does not
                    // move.
                    case Keys.PageUp:
		            e.Handled = true;
		            e.SuppressKeyPress = true;

		            // Marks the selection change as keyboard-driven so multi-select does not
		            // toggle the row's check.
		            somekeyPressed = true;

		            if (DroppedDown == false && _bAutomAufklappen) {
		                DroppedDown = true;
		            }

		            // No move when the first row or no row is selected (index 0 or -1).
		            if (_listBox.SelectedIndex > 0) {
		                // A result of -1 from the list box means no enabled row was found, and the
		                // selection stays as it is.
		                int intTempIndex = _listBox.getNextEnabledItem(false, true);
		                if (intTempIndex > -1) {
		                    SetSelectedIndex(intTempIndex);
		                }
		            }

                    break;

                case Keys.PageDown:
		            e.Handled = true;
		            e.SuppressKeyPress = true;

		            somekeyPressed = true;

		            if (DroppedDown == false && _bAutomAufklappen) {
		                DroppedDown = true;
		            }

		            // With no selection (-1) and items present the move goes ahead; at the last
		            // row nothing happens.
		            if (_listBox.SelectedIndex < _listBox.Items.Count - 1) {
		                int intTempIndex = _listBox.getNextEnabledItem(true, true);
		                if (intTempIndex > -1) {
		                    SetSelectedIndex(intTempIndex);
		                }
		            }
		            break;

		        case Keys.Up:
		            e.Handled = true;
		            e.SuppressKeyPress = true;

		            somekeyPressed = true;

		            if (DroppedDown == false && _bAutomAufklappen) {
		                DroppedDown = true;
		            }

		            if (_listBox.SelectedIndex > 0) {
		                int intTempIndex = _listBox.getNextEnabledItem(false, false);
		                if (intTempIndex > -1) {
		                    SetSelectedIndex(intTempIndex);
		                }
		            }
		            break;

		        case Keys.Down:
		            e.Handled = true;
		            e.SuppressKeyPress = true;

		            somekeyPressed = true;

		            if (DroppedDown == false && _bAutomAufklappen) {
		                DroppedDown = true;
		            }
                    if (_listBox.SelectedIndex < _listBox.Items.Count - 1) {
		                int intTempIndex = _listBox.getNextEnabledItem(true, false);
		                if (intTempIndex > -1) {
		                    SetSelectedIndex(intTempIndex);
		                }
		            }
		            break;

		        // In multi-select, Space toggles the current row's check and is swallowed;
		        // otherwise it falls through so the space reaches the text box and the delayed
		        // search.
		        case Keys.Space:
		            if (DroppedDown == false && _bAutomAufklappen) {
		                DroppedDown = true;
		            }
		        // oneToggle is set so toggleChecked toggles exactly once for this key.
		        if ( this.MultiSelect ) {
                    oneToggle = true;
                    toggleChecked(SelectedIndex);
                            e.Handled = true;
                            e.SuppressKeyPress = true;
                            RefreshItems();
                        return;
		            }
                    // weiter in die Verarbeitung schicken, wenn nicht toggled wird
                    break;

		        // Tab is offered to this control's KeyDown subscribers and then suppressed, so
		        // post_key_down is skipped for it.
		        case Keys.Tab:
		            {
		                OnKeyDown(e);
		                e.Handled = true;
		                e.SuppressKeyPress = true;
		            }
		            break;

		        // Return with a valid selection copies the list text into the text box; the key is
		        // marked handled but not suppressed, so the timer still runs and skips auto-open
		        // and filtering for Return.
		        case Keys.Return:
		            if (_listBox.SelectedIndex >= 0 && _listBox.SelectedIndex <= _listBox.Items.Count - 1) {
		                e.Handled = true;
                        _textBox.Text = _listBox.Text;
		                
		                // Multi-select keeps the popup open so more rows can be checked.
		                if (_multiselect == false) {
		                    DroppedDown = false;
		                }
		            }
		            break;
		    }
            
            // Failures in the delayed processing are logged, not thrown back into the key event.
            try {
                if (e.SuppressKeyPress == false) post_key_down(e);
            }
            catch (Exception ex) {
                Logger.AppendEx(ex);
            }
        }

        /// <summary>
        /// Stores the latest key and enables a 50 ms timer created on first use; the delay lets the
        /// text box apply the keystroke to its Text before the tick reads it.
        /// </summary>
        void post_key_down(KeyEventArgs key_event_args)
        {
            post_key_down_key_event_args = key_event_args;
            if (post_key_down_timer is null) {
                post_key_down_timer = new Timer()
                { Interval = 50 };
                post_key_down_timer.Tick += post_key_down_timer_Tick;
            }
            post_key_down_timer.Enabled = true;
        }

        /// <summary>
        /// The timer is disabled first so the tick runs once per enable.
        /// </summary>
        void post_key_down_timer_Tick(object sender, EventArgs e)
        {
            post_key_down_timer.Enabled = false;
            // Selects the first row whose text starts with the typed text; FindString returns -1
            // when none matches, which clears the list selection.
            _listBox.SelectedIndex = _listBox.FindString(_textBox.Text);
            // Typing opens the popup in auto-open mode, but not for Return, Tab or an empty key
            // code.
            if (DroppedDown == false && _bAutomAufklappen && post_key_down_key_event_args.KeyData != Keys.None &&
                    post_key_down_key_event_args.KeyCode != Keys.Return && post_key_down_key_event_args.KeyCode != Keys.Tab) {
                DroppedDown = true;
            }

            somekeyPressed = true;

            // Ziffern-Auswahl
            if (_withNumSelect == true) {
                // Numeric selection replaces filtering: findNum handles the typed digits and the
                // filter is left unchanged.
                findNum();
                return;
            }

            // Suchen nach Buchstaben-Folgen
            if (FilterType != ComfoBoxFilterType.None && post_key_down_key_event_args.KeyCode != Keys.Return && post_key_down_key_event_args.KeyCode != Keys.Tab) {
                // The typed text becomes the list filter for plain keys, and for Delete even with
                // Alt or Control held.
                if ((post_key_down_key_event_args.Alt == false && post_key_down_key_event_args.Control == false) || post_key_down_key_event_args.KeyCode == Keys.Delete) {
                    // set filter
                    _listBox.Filter = _textBox.Text;
                }
            }
        }

        /// <summary>
        /// Forwards to the text box; adjust_controls decides from this flag whether the text box
        /// follows the control height or the reverse.
        /// </summary>
        [DefaultValue(false)]
	    public bool AutoSizeFont {
            get { return _textBox.AutoSizeFont; }
	        set { _textBox.AutoSizeFont = value; }
	    }

        [DefaultValue(200)]
        public int DropDownHeight
        {
            get { return _dropDownHeight; }
            set
            {
                // The list height is set at once; opening the popup later recomputes it within
                // this limit.
                _dropDownHeight = value;
                _listBox.Height = _dropDownHeight;
                _listBox.DropDownHeight = _dropDownHeight;
            }
        }

        public ComboBoxStyle DropDownStyle
        {
            get { return _dropDownStyle; }
            set
            {
                _dropDownStyle = value;
                // Only the button is affected here; DroppedDown checks for Simple on its own.
                _btnDropDown.Visible = (_dropDownStyle != ComboBoxStyle.Simple);

                this.Invalidate(true);
            }
        }

        /// <summary>
        /// This is the list box width; calculate_dropdown_width widens it when the popup opens,
        /// while OnResize and adjust_controls set it back to the control width.
        /// </summary>
        [DefaultValue(0)]
        public int DropDownWidth
        {
            get
            {
                return _listBox.Width;
            }
            set
            {
                _listBox.Width = value;
            }
        }

		/// <summary>
		/// Caps how many rows DroppedDown counts when sizing the popup.
		/// </summary>
		int _maxDropDownItems = 8;
		/// <summary>
		/// Gets or sets the maximum number of items to be shown in the drop-down list.
		/// </summary>
        [DefaultValue(8)]
        public int MaxDropDownItems
		{
			get { return _maxDropDownItems; }
			set { _maxDropDownItems = value; }
		}

        /// <summary>
        /// After the base resize, children are re-laid out and the list width follows the control.
        /// </summary>
        protected override void OnResize(EventArgs e)
        {
			base.OnResize(e);
            adjust_controls();
            _listBox.Width = Width;
        }
        /// <summary>
        /// Re-lays out the children after a size or font change and sets the list width to the
        /// control width.
        /// </summary>
        void adjust_controls()
        {
			// With AutoSizeFont the text box takes the control's height and its font is copied
			// back to the control and the list; otherwise the control snaps to the text box
			// height.
			if(_textBox.AutoSizeFont) {
                _textBox.Height = Height;
                base.Font = _textBox.Font;
                _listBox.Font = _textBox.Font;
                _listBox.Width = _textBox.Width;
			}
			else {
				this.Height = _textBox.Height;
			}

            // Buttons are placed from the right edge; with Width 427 and 24-pixel buttons the edit
            // button sits at 403 and the drop-down button at 379.
            if (_btnEdit.Visible) {
                _btnEdit.Left = Width - _btnDropDown.Width;
                _btnDropDown.Left = Width - _btnDropDown.Width - _btnEdit.Width;
            }
            else {
                _btnDropDown.Left = Width - _btnDropDown.Width;
            }
            _listBox.Width = Width;
        }

        public bool DroppedDown
        {
            // Open state is simply the popup's visibility.
            get {return _popupControl.Visible;}
            set 
            {
                // Nothing opens in Simple style or at design time.
                if (_dropDownStyle == ComboBoxStyle.Simple || isDesignMode()) {
                    return;
                }

                // The popup is shown at calculate_drop_position before this open's list height is
                // set.
                if (value) {
                    // drop position
                    _popupControl.Show(this, calculate_drop_position());
                    
                    if (_listBox.Items.Count > 0) {
                        // calculate drop height
                        int tempHeight = 0, count = 0, virtualHeight = 0, maxItemHeight = 0;
                        // Sums row heights plus 3 pixels of padding each, counting at most
                        // MaxDropDownItems rows. With 8 rows allowed and 13-pixel rows, eight rows
                        // give 128, the ninth adds to tempHeight and breaks, so virtualHeight
                        // stays 128.
                        foreach (object item in _listBox.Items) {
                            int thisItemHeight = _listBox.GetItemHeight(count) + 3;

                            if (maxItemHeight < thisItemHeight) {
                                maxItemHeight = thisItemHeight;
                            }

                            tempHeight += thisItemHeight;
                            if (count > MaxDropDownItems - 1) break;
                            
                            virtualHeight = tempHeight;
                            count++;
                        }

                        // Capped at DropDownHeight, otherwise the summed height, but never below
                        // the tallest row; a single 16-pixel row gives 16.
                        if (virtualHeight > DropDownHeight) {
                            _listBox.Height = DropDownHeight;
                        } else if (virtualHeight > maxItemHeight) {
                            _listBox.Height = virtualHeight;
                        } else {
                            _listBox.Height = maxItemHeight;
                        }
                    }
                    else {
                        // An empty list still gets a 15-pixel strip.
                        _listBox.Height = 15;
                    }
                }
                else {
                    // Closing raises DropDownClosed through the popup's Closed handler, not here.
                    _popupControl.Close();
                }

                Invalidate();
                
                // fire event
                if (_popupControl.Visible) {
                    OnDroppedDown(this, EventArgs.Empty);
                    _textBox.Focus();
                }
            }
        }

        /// <summary>
        /// Keeps the text box and list box on the same background as the control.
        /// </summary>
        protected override void OnBackColorChanged(EventArgs e)
        {
            base.OnBackColorChanged(e);
            _textBox.BackColor = base.BackColor;
            _listBox.BackColor = base.BackColor;
        }

		public override Font Font {
            get { return base.Font; }
            set 
            {
                base.Font = value;
                _textBox.Font = value;
                _listBox.Font = value;
                // A new font can change the text box height, so the layout is redone.
                adjust_controls();
            }
		}

        /// <summary>
        /// Text box and list text follow the control colour, and a matching brush is built for
        /// drawItem.
        /// </summary>
        protected override void OnForeColorChanged(EventArgs e)
        {
            base.OnForeColorChanged(e);
            _textBox.ForeColor = this.ForeColor;
            _listBox.ForeColor = this.ForeColor;
            ForeColorBrush = new System.Drawing.SolidBrush(ForeColor);
        }

        /// <summary>
        /// Wheel down moves forward; the SelectedIndex setter ignores values past the last row, so
        /// the end is a no-op. Wheel up stops at index 0.
        /// </summary>
        protected override void OnMouseWheel(MouseEventArgs e)
        {
            if (e.Delta < 0) {
                SelectedIndex = SelectedIndex + 1;
            }
            else if (e.Delta > 0 && SelectedIndex > 0) {
                SelectedIndex = SelectedIndex - 1;
            }
            base.OnMouseWheel(e);
        }

        /// <summary>
        /// Reading Text overwrites the text box with getText (multi-select summary, first column,
        /// or base.Text), so reading has a side effect on the visible text.
        /// </summary>
        public override string Text
        {
            get
            {
                _textBox.Text = getText();
                
                return _textBox.Text;
            }
            set
            {
                _textBox.Text = value;
                base.Text = _textBox.Text;
            }
        }
        /// <summary>
        /// Only a click that leaves exactly one list row selected is taken; the SelectedIndex
        /// setter then updates the text, closes a single-select popup and raises the change event.
        /// </summary>
        void _listBox_MouseClick(object sender, MouseEventArgs e)
        {
            if (_listBox.Items.Count == 0) {
                return;
            }

            if (_listBox.SelectedItems.Count != 1) {
                return;
            }
            SelectedIndex = _listBox.SelectedIndex;
        }

        void _listBox_DrawItem(object sender, DrawItemEventArgs e)
        {
            drawItem(e);
        }

        /// <summary>
        /// DropDownClosed is raised through EventHelper with the popup as sender, then the control
        /// repaints with its children.
        /// </summary>
        void _popupControl_Closed(object sender, ToolStripDropDownClosedEventArgs e)
        {
            EventHelper.FireAndForgetEvent(DropDownClosed, new[] { sender, e });
            Invalidate(true);
        }

        /// <summary>
        /// Places the popup below the control, or above it when it would pass the bottom of the
        /// primary screen's working area. Example: screen Y 700, height 24, host 200, working area
        /// 880 gives 924 &gt; 880, so Y becomes -207.
        /// </summary>
        private Point calculate_drop_position() {
            Point point = new Point(0, Height);

            // Bottom of combolist truncated by bottom of screen.
            if (PointToScreen(new Point(0, 0)).Y + Height + _controlHost.Height
                > Screen.PrimaryScreen.WorkingArea.Height) {
                    point.Y = -_controlHost.Height-7;
            }

            return point;
        }

        /// <summary>
        /// The drop-down button toggles the popup.
        /// </summary>
        void _button_Click (object sender, EventArgs e)
        {
            DroppedDown = !DroppedDown;
        }

        /// <summary>
        /// Besides row height, ItemHeight sizes the counter gap, image, check box and colour slots
        /// in drawItem.
        /// </summary>
        public int ItemHeight
        {
            get { return _listBox.ItemHeight; }
            set { _listBox.ItemHeight = value; }
        }

        /// <summary>
        /// Called from the DroppedDown setter after a successful open.
        /// </summary>
        public virtual void OnDroppedDown(object sender, EventArgs e)
        {
            if(DropDown != null) {
                DropDown(this, e);
            }
        }

        [Browsable(false),Category("Behavior"),Description("Indicates whether the code or the OS will handle the drawing of elements in the list.")]
        public DrawMode DrawMode
        {
            get { return _listBox.DrawMode; }
            set { _listBox.DrawMode = value; }
        }

        public ListBox.ObjectCollection Items
        {
            get { return _listBox.Items; }
        }

        /// <summary>
        /// Forwards to the list box and raises DataSourceChanged; Add resets this to null before
        /// adding rows.
        /// </summary>
        public object DataSource
        {
            get {return _listBox.DataSource;}
            set
            {
                _listBox.DataSource = value;
                OnDataSourceChanged(EventArgs.Empty);
            }
        }

        [DefaultValue(false)]
        public bool IntegralHeight
        {
            get { return _listBox.IntegralHeight; }
            set { _listBox.IntegralHeight = value; }
        }

        [DefaultValue(0)]
        public int PreferredHeight
        {
            get { return _listBox.PreferredHeight; }
        }

        [DefaultValue(false)]
        public bool Sorted
        {
            get { return _listBox.Sorted; }
            set { _listBox.Sorted = value; }
        }

        /// <summary>
        /// Add, Insert and CopyFrom wrap their changes in BeginUpdate/EndUpdate so the list
        /// repaints once.
        /// </summary>
        public void BeginUpdate()
        {
            _listBox.BeginUpdate();
        }

        public void EndUpdate()
        {
            _listBox.EndUpdate();
        }

        public int FindStringExact(string s)
        {
            return _listBox.FindStringExact(s);
        }

        public int FindStringExact(string s, int startIndex)
        {
            return _listBox.FindStringExact(s, startIndex);
        }

        /// <summary>
        /// The delayed key processing uses this to align the list selection with the typed text.
        /// </summary>
        public int FindString(string s)
        {
            return _listBox.FindString(s);
        }

        public int FindString(string s, int startIndex)
        {
            return _listBox.FindString(s, startIndex);
        }

        public int GetItemHeight(int index)
        {
            return _listBox.GetItemHeight(index);
        }

        /// <summary>
        /// Stores the index only for values the list can take, then syncs the list box, text and
        /// popup; the change event is raised even when the index did not change.
        /// </summary>
        [DefaultValue(-1),Browsable(false)]
        public override int SelectedIndex
        {
            get { return _selectedIndex; }
            set
            {
                // An empty list rejects every value, including -1.
                if (_listBox != null) {
                    if (_listBox.Items.Count == 0)
                        return;
                    // While bound to a DataSource, -1 is refused, so the selection cannot be
                    // cleared this way.
                    if ((DataSource != null) && value == -1)
                        return;

                    // Values at or above Count, or below -1, are ignored.
                    if (value < _listBox.Items.Count &&
                            value >= -1) {
                        if(_listBox.SelectedIndex != value) {
                            _listBox.SelectedIndex = value;
                        }
                        _selectedIndex = value;
                        // Single-select shows the chosen row's text and closes the popup;
                        // multi-select leaves both as they are.
                        if (_multiselect == false) {
                            _textBox.Text = _listBox.GetItemText(_listBox.SelectedItem);
                            DroppedDown = false;
                        }
                        OnSelectedIndexChanged(EventArgs.Empty);
                    }
                }
            }
        }

        /// <summary>
        /// The list box resolves the object, and its resulting index then passes through the
        /// SelectedIndex setter.
        /// </summary>
        [DefaultValue(null), Browsable(false)]
        public object SelectedItem
        {
            get { return _listBox.SelectedItem; }
            set
            {
                _listBox.SelectedItem = value;
                SelectedIndex = _listBox.SelectedIndex;
            }
        }

        /// <summary>
        /// Hides the base member but passes straight through to ListControl's own implementation.
        /// </summary>
        [DefaultValue(null), Browsable(false)]
        public new object SelectedValue
        {
            get {
                return base.SelectedValue;
            }
            set {
                base.SelectedValue = value;
            }
        }

        [DefaultValue(null)]
        public AutoCompleteStringCollection AutoCompleteCustomSource
        {
            get { return _textBox.AutoCompleteCustomSource; }
            set { _textBox.AutoCompleteCustomSource = value; }
        }

        [DefaultValue(AutoCompleteMode.None)]
        public AutoCompleteMode AutoCompleteMode
        {
            get { return _textBox.AutoCompleteMode; }
            set { _textBox.AutoCompleteMode = value; }
        }

        [DefaultValue(AutoCompleteSource.None)]
        public AutoCompleteSource AutoCompleteSource
        {
            get { return _textBox.AutoCompleteSource; }
            set
            {
                // For ListItems the text box's source setting is left as it was; only its custom
                // list is replaced by a snapshot of the current item texts, so later item changes
                // are not reflected.
                if (value == AutoCompleteSource.ListItems) {
                    set_auto_complete_custom_source();
                }
                else {
                    _textBox.AutoCompleteSource = value;
                }
            }
        }

        void set_auto_complete_custom_source()
        {
            AutoCompleteStringCollection collection = new AutoCompleteStringCollection();
            // The foreach casts each entry to XPComfoItem, so every item must be of that type
            // here.
            foreach (XPComfoItem item in _listBox.Items) {
                collection.Add(item.ToString());
            }

            _textBox.AutoCompleteCustomSource = collection;
        }

        /// <summary>
        /// Limits typed input in the text box only.
        /// </summary>
        public int MaxLength
        {
            get { return _textBox.MaxLength; }
            set { _textBox.MaxLength = value; }
        }

        [DefaultValue(0), Browsable(false)]
        public int SelectionStart
        {
            get { return _textBox.SelectionStart; }
            set { _textBox.SelectionStart = value; }
        }

        [DefaultValue(0), Browsable(false)]
        public int SelectionLength
        {
            get { return _textBox.SelectionLength; }
            set { _textBox.SelectionLength = value; }
        }

        [Browsable(false)]
        public string SelectedText
        {
            get { return _textBox.SelectedText; }
            set { _textBox.SelectedText = value; }
        }

        public void SelectAll()
        {
            _textBox.SelectAll();
        }

        public void Select(int start, int length)
        {
            _textBox.Select(start, length);
        }

        /// <summary>
        /// Children are re-laid out before the repaint; the BorderColor setter relies on this.
        /// </summary>
        public override void Refresh()
        {
            adjust_controls();
            base.Refresh();
        }
        /// <summary>
        /// Once the handle exists, hooks the parent form, subscribes to mask refreshes and ends the
        /// init phase that blocks drawing.
        /// </summary>
        protected override void OnCreateControl()
        {
            base.OnCreateControl();
            // Without a parent form, popup closing on form moves is not wired.
            _parent_form = FindForm();
            if (_parent_form != null) {
                _parent_form.Deactivate += new EventHandler(_parent_form_Deactivate);
                _parent_form.Move += new EventHandler(_parent_form_Move);
            }

            ra.data.mask.MaskList.MaskRefreshed += new ra.data.mask.MaskList.MaskRefreshedEvent(MaskList_MaskRefreshed);
            // From here on drawItem paints and set_first_item may add first entries to an empty
            // list.
            _init = false;
        }

        /// <summary>
        /// Reloads the shared mask and repopulates this control only when the refreshed mask is
        /// this control's and not the icon mask.
        /// </summary>
        void MaskList_MaskRefreshed(XPMasken maske)
        {
            if (Maske == maske && Maske != XPMasken.eMaskIcons) {
                Mask.ReloadMaske();
                CopyFrom(Mask);
            }
        }

        /// <summary>
        /// Either the component's DesignMode or the static helper is enough to count as design
        /// time.
        /// </summary>
        protected bool isDesignMode()
        {
            return (DesignMode || staticFuncs.IsDesignMode());
        }

        /// <summary>
        /// Insert an item to index position
        /// </summary>
        /// <param name="index">Position</param>
        /// <param name="value">Object or XPComfoItem</param>
        public void Insert(int index, object value)
        {
            // Inserts a row at index; negative indexes become 0, an index above Count makes the
            // items collection throw, and a null value throws on ToString.
            BeginUpdate();
            // Marks the width cache as stale so the next paint measures again.
            _arrWidth[0] = -1;
            ra.data.mask.XPComfoItem item;
            if (value is ra.data.mask.XPComfoItem) {
                item = (ra.data.mask.XPComfoItem)value;
            } else {
                // Unlike Add, a wrapped value here gets no ItemData.
                item = new ra.data.mask.XPComfoItem(value.ToString());
            }

            if (index < 0) {
                index = 0;
            }

            Items.Insert(index, item);
            EndUpdate();
        }

        /// <summary>
        /// Add multiple items
        /// </summary>
        /// <param name="values">array of objects</param>
        public void Add(object[] values)
        {
            // Each value goes through Add(object), so DataSource is cleared and non-items are
            // wrapped one by one.
            BeginUpdate();
            foreach (var obj in values) {
                Add(obj);
            }
            EndUpdate();
        }

        /// <summary>
        /// Returns the new row's index from the items collection.
        /// </summary>
        public int Add(object value) {
            BeginUpdate();
            // The list box's items cannot be changed while bound, so any DataSource is dropped
            // first.
            DataSource = null;
            _arrWidth[0] = -1;
            ra.data.mask.XPComfoItem item;
            if (value is ra.data.mask.XPComfoItem) {
                item = (ra.data.mask.XPComfoItem)value;
            } else {
                // Plain values become XPComfoItem rows showing their ToString text, with the
                // original object kept in ItemData.
                item = new ra.data.mask.XPComfoItem(value.ToString()) { ItemData = value };
            }
            int result = Items.Add(item);
            EndUpdate();
            return result;
        }

        /// <summary>
        /// Liefert den vollständigen Pfad zu der Datei, auf die sich das Item mit dem angegeben ItemIndex bezieht, zurück.
        /// </summary>
        /// <param name="iIndex">Der Index des gewünschten Items</param>
        /// <returns>Den vollständigen Pfad</returns>
        [Browsable(true), Category("galvolin.ui"), Description("Git den vollständigen Pfad zu der Datei, auf die sich das Item mit dem angegeben ItemIndex bezieht, zurück.")]
        public string GetItemFilePath(int iIndex)
        {
            // Returns "" unless a mask is loaded, the index is in range and a text column is set.
            string sPath = "";
            // The item cast below throws for rows that are not XPComfoItem.
            if(_mask != null && iIndex > -1 && iIndex < Items.Count && _iTextCol > 0) {
                // das Item am index
                ra.data.mask.XPComfoItem item = (ra.data.mask.XPComfoItem)Items[iIndex];
                // der Inhalt der Spalte mit dem Dateinamen
                string sDatei = item.Cells[_iTextCol - 1];
                // der komplette Pfad
                sPath = _mask.GetFilePath(sDatei);
            }

            return sPath;
        }

        /// <summary>
        /// The mask last loaded by CopyFrom or created by MaskenDaten; null until then.
        /// </summary>
        public ra.data.mask.Mask Mask
        {
            get { return _mask; }
        }

        /// <summary>
        /// Replaces the items and copies every setting from the mask; a null mask leaves the
        /// control unchanged.
        /// </summary>
        internal void CopyFrom(ra.data.mask.Mask source)
        {
            if(source == null)
                return;
            // Failures while clearing (for example while bound to a DataSource) are ignored.
            try {
                Items.Clear();
            } catch { }
            _mask = source;
            _sComment = source.Comment;
            _sEnum = source.Enum;
            _sFilename = source.Filename;
            _sFormatMaske = source.FormatMaske;
            _withNumSelect = source.WithNumSelect;
            // OR-ed with the current value, so a control that already had an empty first entry
            // keeps it even if the mask does not ask for one.
            _ersterEintragLeer = _ersterEintragLeer || source.ErsterEintragLeer;
            _bAutomAufklappen = source.AutomAufklappen;
            _sFilenameComplete = source.FilenameComplete;
            // A mask style of Simple leaves the control's current style in place.
            switch (source.DropDownStyle) {
                case ra.data.mask.ComfoBoxDropDownStyle.DropDown:
                    DropDownStyle = ComboBoxStyle.DropDown;
                    break;
                case ra.data.mask.ComfoBoxDropDownStyle.DropDownList:
                    DropDownStyle = ComboBoxStyle.DropDownList;
                    break;
                case ra.data.mask.ComfoBoxDropDownStyle.Simple:
                    break;
            }
            // Also OR-ed, so the control's own setting survives a mask without it.
            UseOnlyFirstCol = source.UseOnlyFirstCol || UseOnlyFirstCol;
            _sName = source.Name;
            _sColCaptions = source.ColCaptions;
            // Rebuilt from the mask so drawItem and width calculation use the mask's visible
            // columns.
            _visibleCols.Clear();
            foreach (int iCol in source.VisibleCols)
            {
                _visibleCols.Add(iCol);
            }
            _noEdit = source.NoEdit;
            _noMove = source.NoMove;
            _noInsert = source.NoInsert;
            _noDel = source.NoDel;
            _sValidChars = source.ValidChars;
            _sColAttrib = source.ColAttrib;
            _sMaxLength = source.MaxLength;

            _sSearch = source.Search;
            _sSearch2 = source.Search2;
            _sSearch3 = source.Search3;
            _sExt = source.Ext;
            _sExt2 = source.Ext2;
            _sExt3 = source.Ext3;
            _sSource = source.Source;
            _iTextCol = source.TextCol;
            _iMaxRows = source.MaxRows;
            _iCols = source.Cols;
            // The mask's width array is used directly, so width calculation writes into it.
            _arrWidth = source.ArrWidth;
            _iColorCol = source.ColorCol;

            // The mask's item objects are added themselves, so checking a row here also changes
            // the mask's row; at design time no items are loaded.
            BeginUpdate();
            if (source.Items != null) {
                foreach (ra.data.mask.XPComfoItem item in source.Items) {
                    if (isDesignMode() == false) Items.Add(item);
                }
            }
            EndUpdate();

            // Set after the items load, so a later setDefaultSelection can find the row.
            _iDefaultIndex = source.DefaultIndex;
            _sMaskenDataUserdef = source.MaskenDataUserdef;
        }

        /// <summary>
        /// The same flag the mask provides as AutomAufklappen.
        /// </summary>
        public bool AutomatischAufklappen {
            get {
                return _bAutomAufklappen;
            }
            set {
                _bAutomAufklappen = value;
            }
        }

        /// <summary>
        /// Writes the control's settings and rows into its current mask, or into a new one when
        /// none is loaded.
        /// </summary>
        internal ra.data.mask.Mask CopyTo() {
            ra.data.mask.Mask result;
            if(_mask != null) {
                result = _mask;
            } else {
                result = new ra.data.mask.Mask();
            }
            result.Comment = _sComment;
            result.Enum = _sEnum;
            result.Filename = _sFilename;
            result.FormatMaske = _sFormatMaske;
            result.WithNumSelect = _withNumSelect;
            result.ErsterEintragLeer = _ersterEintragLeer;
            result.AutomAufklappen = _bAutomAufklappen;
            result.FilenameComplete = _sFilenameComplete;

            switch (DropDownStyle) {
                case ComboBoxStyle.DropDown:
                    result.DropDownStyle = ra.data.mask.ComfoBoxDropDownStyle.DropDown;
                    break;
                case ComboBoxStyle.DropDownList:
                    result.DropDownStyle = ra.data.mask.ComfoBoxDropDownStyle.DropDownList;
                    break;
                case ComboBoxStyle.Simple:
                    result.DropDownStyle = ra.data.mask.ComfoBoxDropDownStyle.Simple;
                    break;
            }
            result.UseOnlyFirstCol = UseOnlyFirstCol;
            result.Name = _sName;
            result.ColCaptions = _sColCaptions;
            // Cleared and refilled so the mask holds exactly the control's visible columns.
            result.VisibleCols.Clear();
            foreach (var iCol in _visibleCols)
            {
                result.VisibleCols.Add(iCol);
            }
            result.NoEdit = _noEdit;
            result.NoMove = _noMove;
            result.NoInsert = _noInsert;
            result.NoDel = _noDel;
            result.ValidChars = _sValidChars;
            result.ColAttrib = _sColAttrib;
            result.MaxLength = _sMaxLength;

            result.Search = _sSearch;
            result.Search2 = _sSearch2;
            result.Search3 = _sSearch3;
            result.Ext = _sExt;
            result.Ext2 = _sExt2;
            result.Ext3 = _sExt3;
            result.Source = _sSource;
            result.TextCol = _iTextCol;
            result.MaxRows = _iMaxRows;
            result.Cols = _iCols;
            result.ArrWidth = _arrWidth;
            result.ColorCol = _iColorCol;

            // The mask receives every current row, including any empty or "all" entry added by
            // set_first_item; each row must be an XPComfoItem for the cast.
            result.Items.Clear();
            foreach (ra.data.mask.XPComfoItem o in Items) {
                if (isDesignMode() == false) result.Items.Add(o);
            }

            result.DefaultIndex = _iDefaultIndex;

            // The mask gets this field's value, not what MaskenDaten may have written to the mask
            // directly.
            result.MaskenDataUserdef = _sMaskenDataUserdef;

            return result;
        }

        #region Eigenschaften die nur von XPComboBoxNew aus verändert werden
        /// <summary>
        /// Gibt zurück oder legt fest, welcher Filter angewendet wird.
        /// </summary>
        [Browsable(true), DefaultValue(ComfoBoxFilterType.None), Category("galvolin.ui"),
         Description("Gibt zurück oder legt fest, welcher Filter angewendet wird.")]
        public ComfoBoxFilterType FilterType
        {
            // Stored in the list box; when not None, typing turns the text into the list filter.
            get { return _listBox.FilterType; }
            set { _listBox.FilterType = value; }
        }
        /// <summary>
        /// Gibt zurück oder legt fest, ob aus dem String, der sich aus der Auswahl des Users ergibt,
        /// der erste Tabulator und der Rest der Zeichenfolge entfernt wird.
        /// </summary>
        [DefaultValue(false), Category("galvolin.ui")]
        public bool UseOnlyFirstCol {
            // getText and drawItem use it only together with DropDownList style.
            get { return _useOnlyFirstCol; }
            set {
                _useOnlyFirstCol = value;
            }
        }
        /// <summary>
        /// Gibt zurück oder legt fest, ob der erste Eintrag "leer" ist.
        /// </summary>
        [DefaultValue(false), Category("galvolin.ui")]
        public bool ErsterEintragLeer {
            get { return _ersterEintragLeer; }
            set {
                _ersterEintragLeer = value;
                // The first entry is added or removed at once to match the new flag.
                set_first_item();
            }
        }
        /// <summary>
        /// Gibt zurück oder legt fest, ob der erste Eintrag "alle" ist.
        /// </summary>
        [DefaultValue(false), Category("galvolin.ui")]
        public bool ErsterEintragAlle {
            get { return _ersterEintragAlle; }
            set {
                _ersterEintragAlle = value;
                set_first_item();
            }
        }
        /// <summary>
        /// Gibt zurück oder legt fest, wie der Eintrag "alle" heißt.
        /// </summary>
        [DefaultValue("Alle"), Category("galvolin.ui")]
        public string ErsterEintragAlleText {
            // set_first_item finds the "all" entry by comparing against this text, so it must
            // match the text that was inserted.
            get { return _ersterEintragAlleText; }
            set { _ersterEintragAlleText = value; }
        }
		/// <summary>
		/// Gibt zurück oder legt fest, ob die Zehnertastaturwahl möglich ist.
		/// </summary>
        [Browsable(true), DefaultValue(false), Category("galvolin.ui")]
		public bool Ziffernwahl
		{
			// Same flag as _withNumSelect, read by the delayed key handling and by drawItem.
			get	{return _withNumSelect;	}
			set	{_withNumSelect = value;}
		}
        /// <summary>
        /// Gibt zurück oder legt fest, ob eine MultiSelect ist.
        /// </summary>
        [DefaultValue(false), Category("galvolin.ui")]
        public bool MultiSelect
        {
            get { return _multiselect; }
            set { _multiselect = value;
                  // Single-select lets the popup close on outside clicks; multi-select keeps it
                  // open while rows are checked.
                  _popupControl.AutoClose = !_multiselect;
                  // The default row is reapplied, as a check in multi-select or as the selection
                  // otherwise.
                  setDefaultSelection(true);
            }
        }

        /// <summary>
        /// Copied in by CopyFrom and written back by CopyTo.
        /// </summary>
        internal string _sMaskenDataUserdef = "";
        internal string getMaskenDaten() {
            return _sMaskenDataUserdef;
        }

        public string MaskenDaten
        {
            set
            {
                // The setter creates a mask if none exists and writes to it, without changing
                // _sMaskenDataUserdef.
                if (_mask == null)
                    _mask = new ra.data.mask.Mask();
                _mask.MaskenDataUserdef = value;
            }
        }
        /// <summary>
        /// Gibt an (setzt auf true), ob der Inhalt der Combobox editierbar ist.
        /// </summary>
        [Browsable(false)]
        public bool NoEdit {
            // NoEdit, NoMove, NoInsert and NoDel are stored and carried through CopyFrom and
            // CopyTo.
            get { return _noEdit; }
            set { _noEdit = value; }
        }
        /// <summary>
        /// Gibt an (setzt auf true), ob der Inhalt der Combobox verschiebbar ist.
        /// </summary>
        [Browsable(false)]
        public bool NoMove {
            get { return _noMove; }
            set { _noMove = value; }
        }
        /// <summary>
        /// Gibt an (setzt auf true), ob der Inhalt der Combobox neu eingegeben werden kann.
        /// </summary>
        [Browsable(false)]
        public bool NoInsert {
            get { return _noInsert; }
            set { _noInsert = value; }
        }
        /// <summary>
        /// Gibt an (setzt auf true), ob der Inhalt der Combobox gelöscht werden kann.
        /// </summary>
        [Browsable(false)]
        public bool NoDel {
            get { return _noDel; }
            set { _noDel = value; }
        }


        /// <inheritdoc />
        protected override void OnLostFocus(EventArgs e)
        {
            try {
                // On focus loss the control's Text becomes the summary or first-column text from
                // getText.
                base.Text = getText();
                base.OnLostFocus(e);
            }
            catch (Exception exp) {
                Logger.AppendEx(exp);
            }
        }

        /// <inheritdoc />
        protected override void OnSelectedIndexChanged(EventArgs e)
        {
            try {
                base.OnSelectedIndexChanged(e);
                // A selection that did not come from a key, such as a click, toggles the row's
                // check once in multi-select.
                if (MultiSelect && !somekeyPressed && !oneToggle) {
                    oneToggle = true;
                    toggleChecked(SelectedIndex);
                }

                // The key flag lasts for one selection change only.
                somekeyPressed = false;

                // Raises this class's own SelectedIndexChanged, which hides the base event; the
                // base call above raised that one.
                SelectedIndexChanged?.Invoke(this, e);
            }
            catch (Exception exp) {
                Logger.AppendEx(exp);
            }
        }

        private void _popupControl_Opening(object sender, System.ComponentModel.CancelEventArgs e)
        {
            try {
                // Before the popup shows, the first entry is reconciled and column widths are
                // measured again.
                set_first_item();
                calculate_dropdown_width();
            }
            catch (Exception exp) {
                Logger.AppendEx(exp);
            }
        }

        /// <summary>
        /// sucht einen String beginnend bei einem Index im Item der angegebenen Spalte
        /// </summary>
        /// <param name="iStartIndex">der Start-Index</param>
        /// <param name="sSearchString">der zu suchende String</param>
        /// <param name="iCol">die zu durchsuchende Spalte im Item</param>
        /// <returns>der gefundene Index</returns>
		public int FindStringCol(int iStartIndex, string sSearchString, int iCol)
		{
            // Case-insensitive prefix search on one cell from iStartIndex; the first prefix match
            // is kept unless a later cell matches in full. With cells "Abc","Ab" and search "ab",
            // index 0 is remembered and index 1 wins.
            try {
                int intCount = 0;
                int intLenght = sSearchString.Length;
                int intFoundIndex = -1;
                string sSearch = sSearchString.ToLower();

                // An empty search finds nothing; a null search, a bad column or a non-XPComfoItem
                // row ends in the catch and also gives -1.
                if (intLenght == 0)
                    return -1;

                foreach (ra.data.mask.XPComfoItem item in Items) {
                    if (intCount >= iStartIndex &&
                        item.Cells[iCol].Length >= intLenght &&
                        sSearch == item.Cells[iCol].Substring(0, intLenght).ToLower()) {
                        // merken, wenn noch kein Index gefunden ist
                        if (intFoundIndex == -1)
                            intFoundIndex = intCount;
                        // alles gefunden und muss auch übereinstimmen
                        if (item.Cells[iCol].Length == intLenght) {
                            intFoundIndex = intCount;
                            break;
                        }
                    }
                    intCount++;
                }
                return intFoundIndex;
            } catch {
                return -1;
            }
        }

        public int FindString(int iStartIndex, string sSearchString, int iExact)
        {
            // Works like FindStringCol but tests the prefix against item.Text and the full match
            // against the first cell.
            try {
                int intCount = 0;
                int intLenght = sSearchString.Length;
                int intFoundIndex = -1;
                string sSearch = sSearchString.ToLower();

                if (intLenght == 0)
                    return -1;
                foreach (ra.data.mask.XPComfoItem item in Items) {
                    if (intCount >= iStartIndex &&
                        item.Text.Length >= intLenght &&
                        sSearch == item.Text.Substring(0, intLenght).ToLower()) {
                        // merken, wenn noch kein Index gefunden ist
                        if (intFoundIndex == -1)
                            intFoundIndex = intCount;
                        // alles gefunden und muss auch übereinstimmen
                        if (sSearch == item.Cells[0].ToLower()) {
                            // A full match on the first cell wins over an earlier prefix match.
                            intFoundIndex = intCount;
                            break;
                        }
                    }
                    intCount++;
                }
                return intFoundIndex;
            }
            catch {
                return -1;
            }
        }

        // build strings of concatenated text for multi select combo boxes
        private string getText() {
            // Only the first checked row is compared with the "all" text.
            bool firstIsDefault = true;

            // At design time the text is always empty.
            if (isDesignMode()) {
                return "";
            }

            if (MultiSelect) {
                // All checked rows are collected, including a checked first entry.
                List<ra.data.mask.XPComfoItem> checkedList = GetCheckedItems(false);

                if (checkedList.Count > 0) {
                    string sItems = "";

                    foreach (var item in checkedList) {
                        string text = item.Text.Split('\t')[0];
                        // if first entry in checkedList is the first entry in combo box
                        if (firstIsDefault) {
                            firstIsDefault = false;

                            // If the first checked row is the "all" entry, only its text is shown.
                            if ( text == ErsterEintragAlleText.Split('\t')[0] ) {
                                // simply print that the first item in a multi select has been checked.
                                sItems = text;
                                break;
                            }
                        }

                        // Rows are appended while the text stays narrower than the control minus
                        // 40 pixels; with Width 200 the text must stay under 160 pixels.
                        if (staticFuncs.TextWidth(this, (sItems + text).ToString()) < this.Width - 40) {
                            sItems = sItems + text + ", ";
                        }
                        else {
                            // If previous item was too wide (as it overwrites the popup controler),
                            // print it and opt out.
                            sItems = sItems.TrimEnd(", ".ToCharArray());
                            // On overflow the trailing separator is removed and "  u.a." marks
                            // that more rows are checked.
                            sItems += "  u.a.";
                            break;
                        }

                    }

                    if (string.IsNullOrEmpty(sItems) == false) {
                        // TrimEnd removes every trailing comma or space, including any at the end
                        // of the last row's own text.
                        sItems = sItems.TrimEnd(", ".ToCharArray());
                    }

                    return sItems;
                }
                    // Multi-select with no checked rows shows nothing.
                    return "";
            }

            // if UseOnlyFirstCol is set and user has selected a table row with multiple columns, chop it.
            if (_useOnlyFirstCol && DropDownStyle == ComboBoxStyle.DropDownList) {
                // Only the text before the first tab is shown.
                return base.Text.Split('\t')[0];
            }

            return base.Text;
        }

	    /// <summary>
	    /// wählt den Index anhand einer Ziffern-Eingabe aus und liefert true, wenn dies erfolgreich war
	    /// </summary>
        /// <returns>Ob es geklappt hat</returns>
        bool findNum () {
            // Selects a 1-based row from the typed digits, but only once as many digits are typed
            // as the item count has. With 25 items "7" does nothing, "07" selects index 6, and
            // "30" clears the selection.
            bool blRet = false;
            int intTest;
            if ( !string.IsNullOrEmpty(_textBox.Text) &&
                    int.TryParse(_textBox.Text, out intTest) ) {
                // The typed number is 1-based, the index 0-based; "00" becomes -1.
                intTest--;
                // Numbers with fewer digits than the count are ignored, so the user types leading
                // zeros.
                if (_textBox.Text.Length == Items.Count.ToString().Length) {
                    DroppedDown = true;
                    if (intTest < this.Items.Count) {
                        this.SelectedIndex = intTest;
                        blRet = true;
                    }
                    else {
                        // A number past the end asks for no selection; the SelectedIndex setter
                        // refuses this while bound to a DataSource.
                        this.SelectedIndex = -1;
                    }
                }
            }

            return blRet;
        }

        /// <summary>
        /// Setzt den neuen Index.
        /// </summary>
        /// <param name="value">der einzustellende Index</param>
        void SetSelectedIndex(int value) {
            // Maps any invalid or failing index to -1 instead of throwing.
            try {
                if (value > -1 && this.Items != null && value < this.Items.Count) {
                    SelectedIndex = value;
                }
                else {
                    SelectedIndex = -1;
                }
            }
            catch {
                SelectedIndex = -1;
            }
        }

        #endregion // Eigenschaften die nur von XPComboBoxNew aus verändert werden

        /// <summary>
        /// Called when the mask reports a checked row; a 50 ms timer then reconciles the first
        /// entry once instead of on every check.
        /// </summary>
        internal void ItemChecked()
        {
            // The timer is static, created and wired on the first call from any instance.
            if (checkedTimer is null) {
                checkedTimer = new Timer()
                { Interval = 50 };
                checkedTimer.Tick += checkedTimer_Tick;
            }
            checkedTimer.Enabled = true; 

            // Repaints so the summary text in the edit area updates.
            Invalidate();
        }

        /// <summary>
        /// One-shot: disables itself before reconciling the first entry.
        /// </summary>
        void checkedTimer_Tick(object sender, EventArgs e)
        {
            checkedTimer.Enabled = false;
            set_first_item();
        }

        /// <summary>
        /// Adds or removes an empty or "all" first entry so the list matches ErsterEintragLeer and
        /// ErsterEintragAlle; every check uses the first text as read before any change.
        /// </summary>
        void set_first_item()
        {
            if (isDesignMode() == false) {
                if (Items.Count > 0) {
                    // Placeholder kept only if reading the first item fails both ways, so none of
                    // the checks below match it.
                    string sFirstItem = "NOTTHIS";
                    try {
                        sFirstItem = ((ra.data.mask.XPComfoItem)Items[0]).Text;
                    }
                    catch {
                        try {
                            sFirstItem = Items[0].ToString();
                        }
                        catch { }
                    }
                    // kündigen
                    if ( !_ersterEintragLeer && string.IsNullOrEmpty(sFirstItem) ) {
                        // Without the empty-entry flag, an empty first row is removed.
                        Items.RemoveAt(0);
                    }
                    // zuweisen
                    if ( _ersterEintragLeer && !string.IsNullOrEmpty(sFirstItem) ) {
                        // With the flag and a non-empty first row, an empty row is put in front.
                        Insert(0, "");
                    }
                    // kündigen
                    if ( !_ersterEintragAlle && sFirstItem == _ersterEintragAlleText ) {
                        // Without the "all" flag, a first row equal to the "all" text is removed.
                        Items.RemoveAt(0);
                    }
                    // zuweisen
                    if ( _ersterEintragAlle && sFirstItem != _ersterEintragAlleText ) {
                        // With the flag set and first row "Müller", the list becomes
                        // "Alle","Müller".
                        Insert(0, _ersterEintragAlleText);
                    }
                }
                else {
                    // An empty list gets first entries only after the control is created, not
                    // while it is being built.
                    if ( _init == false ) {
                        // zuweisen
                        if ( _ersterEintragLeer ) {
                            Insert(0, "");
                        }
                        // zuweisen
                        if ( _ersterEintragAlle ) {
                            Insert(0, _ersterEintragAlleText);
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Gibt zurück oder legt fest, welche Maske verwendet wird.
        /// </summary>
        [Category("galvolin.ui"), DefaultValue(XPMasken.eFalse), DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
        public XPMasken Maske {
            // The mask enum; at design time only the enum is stored.
            get { return _maske;}
            set {
                try {
                    _maske = value;
                    if (isDesignMode() == false) {
                        // Loads the shared mask, copies it in and listens for its check and
                        // default-selection notices.
                        _mask = ra.data.mask.MaskList.GetMaske(value);
                        CopyFrom(_mask);
                        _mask.ItemChecked += _maske_ItemChecked;
                        _mask.SetDefaultSelection += _maske_SetDefaultSelection;
                    }
                    // Forced, because _init may already be false when the mask is set after
                    // creation.
                    setDefaultSelection(true);
                }
                catch(Exception exp) {
                    Logger.AppendEx(exp);
                }
            }
        }

        void _maske_SetDefaultSelection()
        {
            setDefaultSelection(true);
        }

        void _maske_ItemChecked()
        {
            ItemChecked();
        }
        
        /// <summary>
        /// Applies the 1-based default row, either during init or when forced. Example:
        /// DefaultIndex 3 checks row 2 in multi-select, or selects index 2 otherwise.
        /// </summary>
        internal void setDefaultSelection(bool force=false) {
            // Skipped at design time and when the default is 0, negative or above the item count.
            if ((_init || force) && isDesignMode() == false && _iDefaultIndex > 0 && _iDefaultIndex <= Items.Count) {
                if(MultiSelect) {
                    (Items[_iDefaultIndex-1] as ra.data.mask.XPComfoItem).Checked = true;
                } else {
                    SetSelectedIndex(_iDefaultIndex - 1);
                }
            }
        }

        /// <summary>
        /// Paints one list row: counter, image slot, check box, colour swatch and the visible cells
        /// side by side, each advancing the x position.
        /// </summary>
        protected void drawItem(DrawItemEventArgs e)
        {
            // Nothing is painted before the control is created.
            if(_init)
                return;
            try {
                // A stale width cache is measured again before any row is placed.
                if(_arrWidth[0] < 0)
                    calculate_dropdown_width();
                // Negative indexes occur for an empty area and are skipped.
                if(e.Index < 0)
                    return;
                float X, Y;
                float intImageX = 0;
                float intColorX = 0;
                Brush backgroundBrush, foregroundBrush;

                ra.data.mask.XPComfoItem item = null;

                // Plain strings and other objects are wrapped for drawing; in multi-select the
                // wrapper replaces the list entry so its check state persists.
                if (Items[e.Index] is ra.data.mask.XPComfoItem) {
                    item = (ra.data.mask.XPComfoItem)Items[e.Index];
                    if (item is null)
                        return;
                } else if (Items[e.Index] is String) {
                    item = new ra.data.mask.XPComfoItem((String)Items[e.Index]);
                    if (MultiSelect)
                        Items[e.Index] = item;
                } else {
                    try {
                        item = new ra.data.mask.XPComfoItem(Items[e.Index].ToString());
                        if (MultiSelect)
                            Items[e.Index] = item;
                    } catch {}
                }
                // Rows hidden by the list box, for example by its filter, are not painted.
                if(!_listBox.isItemVisible(item))
                    return;
                // edit area of a multi select or first-column-only list shows the display text only
                if (MultiSelect || (_useOnlyFirstCol && DropDownStyle == ComboBoxStyle.DropDownList)) {
                    // The edit-area state shows the summary text from getText instead of columns.
                    if ((e.State & DrawItemState.ComboBoxEdit) == DrawItemState.ComboBoxEdit) {
                        e.Graphics.DrawString(getText(), e.Font, new SolidBrush(ForeColor),
                            e.Bounds.X, e.Bounds.Y);
                        return;
                    }
                }
                
                Y = (float)e.Bounds.Y;
                // With integer division, rows as tall as ItemHeight give an offset of 0.
                float intTextVCenter = e.Bounds.Y + ((ItemHeight - e.Bounds.Height) / 2);
                X = 0f;

                // Highlight colours apply only to a selected, enabled row while the control has
                // focus or the popup is open.
                if (Focused || DroppedDown) {
                    if ((e.State & DrawItemState.Selected) == DrawItemState.Selected && item.bItemEnabled == true) {
                        backgroundBrush = UIBrushes.Highlight;
                        foregroundBrush =  UIBrushes.HighlightText;
                    }
                    else {
                        backgroundBrush = new SolidBrush(this.BackColor);
                        // In show-all mode every non-highlighted row is blue; otherwise disabled
                        // rows are light gray.
                        if (_showAllData) {
                            foregroundBrush = UIBrushes.Blue;
                        }
                        else if (item.bItemEnabled == true) {
                            foregroundBrush = ForeColorBrush;
                        } else {
                            foregroundBrush = UIBrushes.LightGray;
                        }
                    }
                }
                else {
                    backgroundBrush = new SolidBrush(this.BackColor);
                    if (_showAllData) {
                        foregroundBrush = UIBrushes.Blue;
                    } else if (item.bItemEnabled == true) {
                        foregroundBrush = ForeColorBrush;
                    } else {
                        foregroundBrush = UIBrushes.LightGray;
                    }
                }

                // The background is filled before any text, so each row is fully repainted.
                e.Graphics.FillRectangle(backgroundBrush, e.Bounds);

                // Counter text such as "005  " for the fifth row when the format is "000  ",
                // followed by the measured counter width.
                if (_withNumSelect == true) {
                    e.Graphics.DrawString((e.Index + 1).ToString(_sCounterFormat), e.Font, foregroundBrush, X, intTextVCenter);
                    X += _iCounterWidth;
                }

                // Image, check box and colour slots each take ItemHeight + 1 pixels; the first
                // element on a row starts at 2. With ItemHeight 16, counter 20 and all three
                // slots, image is at 20, check box at 37, colour at 54, and text starts at 71.
                if (_iImages > 0) {
                    if(X == 0) {
                        X = 2f;
                    }
                    intImageX = X;
                    X += ItemHeight + 1;
                }

                float intCheckboxX = 0;
                if (_multiselect) {
                    if(X == 0) { X = 2f; }
                    intCheckboxX = X;
                    X += ItemHeight + 1;
                }

                if (_iColorCol > 0) {
                    if (X == 0) { X = 2f; }
                    intColorX = X;
                    X += ItemHeight + 1;
                }

                // Cells are drawn in order; hidden columns take no space.
                for (int i = 0; i < item.Cells.Length; i++) {
                    if (_visibleCols.Count == 0 || _visibleCols.Contains(i + 1)) {
                        // The colour column reserves another ItemHeight + 1 instead of drawing its
                        // digits.
                        if (i != _iColorCol - 1) {
                            // The text column is shown only in show-all mode.
                            if (i != _iTextCol - 1 || _showAllData) {
                                e.Graphics.DrawString(item.Cells[i], e.Font, foregroundBrush, X, intTextVCenter);
                                // Each column advances by its cached width plus a quarter of
                                // ItemHeight (4 pixels for 16).
                                X += _arrWidth[i] + (ItemHeight / 4);
                            }
                        } else { 
                            X += ItemHeight + 1;
                        }
                    }
                }

                // Slots are painted after the text, 2 pixels into their reserved space and
                // ItemHeight - 2 square.
                if (intImageX > 0) {
                    if(item.imgItemPicture != null) {
                        Rectangle intImageRect = new Rectangle((int)intImageX + 2, (int)Y + 1, ItemHeight - 2, ItemHeight - 2);
                        e.Graphics.DrawImage(item.imgItemPicture, intImageRect);
                    }
                }
                if(intColorX > 0) {
                    if (item.Cells.Length >= _iColorCol && string.IsNullOrEmpty(item.Cells[_iColorCol - 1]) == false) {
                        // Parsed as three 3-digit values; because FromArgb receives them reversed,
                        // "000128255" becomes red 255, green 128, blue 0.
                        string sColor = item.Cells[_iColorCol - 1]; // as num3,num2,num1
                        int R = int.Parse(sColor.Substring(0, 3));
                        int G = int.Parse(sColor.Substring(3, 3));
                        int B = int.Parse(sColor.Substring(6, 3));
                        Brush colorBrush = new SolidBrush(Color.FromArgb(B, G, R));
                        Rectangle colorRect = new Rectangle((int)intColorX + 2, (int)Y + 1, ItemHeight - 2, ItemHeight - 2);
                        e.Graphics.FillRectangle(colorBrush, colorRect);
                    }
                }
                // Disabled rows always show an inactive box, whatever their check state.
                if (intCheckboxX > 0) {
                    Rectangle checkboxRect = new Rectangle((int)intCheckboxX + 2, (int)Y + 1, ItemHeight - 2, ItemHeight - 2);
                    ButtonState state = ButtonState.Flat;
                    if (item.ItemEnabled) {
                        if (item.Checked) {
                            state = state | ButtonState.Checked;
                        }
                    }
                    else {
                        state = state | ButtonState.Inactive;
                    }
                    ControlPaint.DrawCheckBox(e.Graphics, checkboxRect, state);
                }
            }
            catch {}
        }

        /// <summary>
        /// Measures counter, slots and column widths, then sets the popup width to their total or
        /// at least the control width.
        /// </summary>
        private void calculate_dropdown_width()
        {
            try {
                // intTemp holds the total width; the finally block turns it into DropDownWidth
                // even when measuring fails part-way.
                int intTemp = 0;
                try {
                    try {
                        using (Graphics g = this.CreateGraphics()) {
                            // One zero per digit of the item count: 120 rows give "000  ".
                            _sCounterFormat = new string('0', Items.Count.ToString().Length) + "  ";
                            _iCounterWidth = (int)g.MeasureString(_sCounterFormat, base.Font).Width;
                            // Only the first ten widths are reset and summed.
                            for (int i = 0; i < 10; i++) {
                                _arrWidth[i] = 0;
                            }
                            // Stays -1 if no row supplies a first cell, so the next paint measures
                            // again.
                            _arrWidth[0] = -1;
                            _iImages = 0;
                            // Plain entries are split on tabs; XPComfoItem rows use their cells
                            // and count images.
                            foreach (object o in Items) {
                                string[] s;
                                if (o is ra.data.mask.XPComfoItem) {
                                    s = ((ra.data.mask.XPComfoItem)o).Cells;
                                    if (((ra.data.mask.XPComfoItem)o).imgItemPicture != null) {
                                        _iImages++;
                                    }
                                }
                                else {
                                    s = ((string)o).Split(staticFuncs.chrTab);
                                }
                                for (int i = 0; i < s.Length; i++) {
                                    // The colour column is as wide as a row is tall; hidden
                                    // columns count as zero.
                                    if (i == _iColorCol - 1) {
                                        intTemp = ItemHeight;
                                    }
                                    else if (_visibleCols.Count == 0 || _visibleCols.Contains(i + 1)) {
                                        intTemp = (int)g.MeasureString(s[i], base.Font).Width;
                                    }
                                    else {
                                        intTemp = 0;
                                        _arrWidth[i] = 0;
                                    }
                                    // The text column gets 150 extra pixels.
                                    if (i == this._iTextCol - 1) {
                                        intTemp += 150;
                                    }
                                    if (intTemp > _arrWidth[i]) {
                                        _arrWidth[i] = intTemp;
                                    }
                                }
                            }
                            // The counter width is included even when numeric selection is off.
                            intTemp = _iCounterWidth;
                            if (_iImages > 0) {
                                intTemp += ItemHeight + 1;
                            }
                            if(_multiselect) {
                                intTemp += ItemHeight + 1;
                            }
                            // Example for the finally block: Width 427 and a 17-pixel scrollbar
                            // give a minimum of 410 and a DropDownWidth of 427.
                            for (int i = 0; i < 10; i++) {
                                intTemp += _arrWidth[i];
                            }
                        }
                    }
                    catch { }
                }
                finally {
                    // minimum size is combo box width
                    if (intTemp < this.Width - System.Windows.Forms.SystemInformation.VerticalScrollBarWidth)
                        intTemp = this.Width - System.Windows.Forms.SystemInformation.VerticalScrollBarWidth;

                    // schreibzugriff in sync halten
                    if (DropDownWidth != intTemp + System.Windows.Forms.SystemInformation.VerticalScrollBarWidth)
                        DropDownWidth = intTemp + System.Windows.Forms.SystemInformation.VerticalScrollBarWidth;
                }
            }
            catch { }
        }

        /// <summary>
        /// Returns the checked XPComfoItem rows in list order; excludeFirstItem skips row 0, such
        /// as an "all" entry, and other item types are skipped.
        /// </summary>
        public List<ra.data.mask.XPComfoItem> GetCheckedItems(bool excludeFirstItem = false) {
            List<ra.data.mask.XPComfoItem> result = new List<ra.data.mask.XPComfoItem>();

            int i = 0;

            if (excludeFirstItem)
                i = 1;
            
            for ( ; i < Items.Count; i++ ) {
                var tempItem = Items[i];
                if (tempItem is ra.data.mask.XPComfoItem) {
                    ra.data.mask.XPComfoItem item = (ra.data.mask.XPComfoItem)tempItem;
                    if (item.Checked)
                        result.Add(item);
                }
            }
            return result;
        }

        /// <summary>
        /// An item not in the list gives index -1; the lookup then fails inside the try and only
        /// the text is refreshed.
        /// </summary>
        public void SetItemChecked(ra.data.mask.XPComfoItem item, bool checkedState, bool fireEvent = true, bool toggleValue = false) {
            int index = Items.IndexOf(item);
            SetItemChecked(index, checkedState, fireEvent, toggleValue);
        }


        /// <summary>
        /// Sets or toggles one row's check, keeps an "all" first row in line with the rest, raises
        /// ItemCheckedChanged and refreshes the summary text; failures are swallowed.
        /// </summary>
        public void SetItemChecked(int index, bool checkedState, bool fireEvent=true, bool toggleValue=false) {
            try {
                // Plain entries are first turned into XPComfoItem rows that keep the original in
                // ItemData.
                if (!(Items[index] is ra.data.mask.XPComfoItem)) {
                    ra.data.mask.XPComfoItem item = new ra.data.mask.XPComfoItem(this.Items[index].ToString()) { ItemData = Items[index] };
                    Items[index] = item;
                }
            } catch { }
            try {
                if (Items[index] is ra.data.mask.XPComfoItem) {
                    // Toggling reads the state of the SelectedIndex row, not of index.
                    if (toggleValue) {
                        checkedState = !((ra.data.mask.XPComfoItem)Items[SelectedIndex]).Checked;
                    }

                    // Disabled rows keep their state, but the event below is still raised.
                    if ((Items[index] as ra.data.mask.XPComfoItem).ItemEnabled == true)
                    {
                        (Items[index] as ra.data.mask.XPComfoItem).Checked = checkedState;
                    }

                    if (fireEvent) {
                        // Applies only when an "all" row without an empty row sits at index 0.
                        if (ErsterEintragAlle && !ErsterEintragLeer) {
                            if (index == 0) {
                                // Checking or unchecking "all" sets every other row the same way,
                                // with events off to avoid recursion.
                                for (int i = 1; i < Items.Count; i++) {
                                    SetItemChecked(i, checkedState, false);
                                }
                            } else {
                                // Otherwise "all" becomes checked exactly when all other rows are;
                                // with "Alle","A","B" and both A and B checked, "Alle" is checked.
                                bool checkedAll = true;
                                for (int i = 1; i < Items.Count; i++) {
                                    if (!(Items[i] as ra.data.mask.XPComfoItem).Checked) {
                                        checkedAll = false;
                                        break;
                                    }
                                }
                                SetItemChecked(0, checkedAll, false);
                            }
                        }
                        // Raised through EventHelper with this control and the changed row.
                        EventHelper.FireAndForgetEvent(ItemCheckedChanged, new[] { this, Items[index] });
                    }
                }
            } catch { }

            // The control text always ends as the current summary.
            base.Text = getText();
        }

        /// <summary>
        /// Acts on the current SelectedIndex and toggles only while oneToggle is set, clearing it
        /// afterwards.
        /// </summary>
        private void toggleChecked(int selectedIndex) {
            if (this.SelectedIndex > -1) {
                if (oneToggle) {
                    this.SetItemChecked(SelectedIndex, true, true, true);
                    oneToggle = false;
                    _listBox.Invalidate();
                }
            }
        }


        #region BorderColor
        /// <summary>
        /// Gibt zurück oder legt fest, die Farbe des Rahmens (wenn BorderStyle = "FixedSingle".
        /// </summary>
        [DefaultValue(typeof(Color), "0x494949"), Category("galvolin.ui"), Description("Gibt zurück und legt fest, die Farbe des Rahmens (wenn BorderStyle = 'FixedSingle'.")]
        public Color BorderColor {
            // The text box holds the value; the setter passes changes to both buttons and re-lays
            // out.
            get {
                return _textBox.BorderColor;
            }
            set {
                // An unchanged colour avoids a refresh.
                if(_textBox.BorderColor != value) {
                    _textBox.BorderColor = value;
                    _btnDropDown.BorderColor = value;
                    _btnEdit.BorderColor = value;
                    this.Refresh();
                }
            }
        }

        #endregion

        #region überschriebene und "nich vorhandene" Funktionen
        /// <inheritdoc />
        protected override void RefreshItem(int index) {
            // ListControl's item hooks are forwarded to the list box that holds the items.
            _listBox.RefreshItem(index);
        }

        /// <inheritdoc />
        protected override void SetItemsCore(IList items) {
            _listBox.SetItemsCore(items);
        }
        #endregion
        #endregion
        #endregion

		#region events
        #region delegates
        /// <summary>
        /// Handler signature for ItemCheckedChanged: the control and the affected row.
        /// </summary>
        public delegate void XPComfoItemEvent(object sender, ra.data.mask.XPComfoItem item);
        #endregion

        #region events
        /// <summary>
        /// Tritt ein, wenn sich die SelectedIndex-Eigenschaft geändert hat.
        /// </summary>
        [Category("Behavior"), Description("Occurs when the SelectedIndex property changes.")]
        public new event EventHandler SelectedIndexChanged;
        #endregion
        #endregion 
        
        /// <summary>
        /// Found in OnCreateControl; its Move closes the popup.
        /// </summary>
        Form _parent_form;
        /// <summary>
        /// Created on first delayed key and reused; the args field holds the key the next tick
        /// processes.
        /// </summary>
        Timer post_key_down_timer;
        KeyEventArgs post_key_down_key_event_args;

        /// <summary>
        /// Static, so one timer instance is shared by every control of this type.
        /// </summary>
        static Timer checkedTimer;

        delegate void ri();
    }
}
