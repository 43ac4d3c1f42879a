/*
 * Implements a masked date entry box with a drop-down month calendar. Pattern builds a mask of '_'
 * prompt cells and a matching ToString format. ProcessCmdKey, OnKeyPress and OnMouseUp keep the
 * caret on prompt cells and overwrite one digit at a time, and _pos anchors shift-selections.
 * setValueFromText parses the shown text into _value on leave, on validation and before the
 * calendar opens; checkMinMax then sets _state or clamps the date through the Value setter, which
 * redraws the text via RefreshText. The calendar sits in a ToolStripDropDown that showCal toggles,
 * and its handlers write dates back through Value.
 */
using System;
using System.Drawing;
using System.Collections;
using System.Text.RegularExpressions;
using System.ComponentModel;
using System.Windows.Forms;
using galvolin.common.ramain;

namespace galvolin.ui
{
    /// <summary>
    /// Derives from XPTextBox and redeclares several text-box members, so callers see the
    /// date-shaped view of the text.
    /// </summary>
    [DesignerCategory("galvolin.ui")]
    [ToolboxBitmap(typeof(UIGlobalVars), "galvolin.ui.Resources.XPDatumCtl.bmp")]
    [Description("SELVOLIO NET DateEdit")]
    public class XPDateEdit : XPTextBox
    {

        #region Fields (22) 

        /// <summary>
        /// Win32 left-button-down message; WndProc catches it to open the calendar instead of
        /// placing the caret.
        /// </summary>
        private const int WM_LBUTTONDOWN = 0x0201;

        /// <summary>
        /// Result of the last parse or range check. StateText maps each value to a message, and
        /// RefreshText shows the bare mask instead of a date while this is DateIsNull.
        /// </summary>
        private XPDateEditState _state;

        /// <summary>
        /// Optional lower bound; when null, checkMinMax skips the lower check and the calendar
        /// falls back to its earliest allowed date.
        /// </summary>
        private DateTime? _minDate;
        /// <summary>
        /// When true, an out-of-range date is replaced by the bound it broke; when false, the date
        /// is kept and _state records which bound was broken.
        /// </summary>
        private bool _auto_set_to_min_max = true;

        private DateTime? _maxDate;
        /// <summary>
        /// Parsed date, null while the text does not parse. With AutoResetToLastValid it can still
        /// hold the last date while _state is DateIsNull.
        /// </summary>
        private DateTime? _value;

        /// <summary>
        /// Set by the mouse handlers, the button click and the navigation keys. showCal does
        /// nothing while this is false, and WndProc uses it to turn clicks into calendar toggles.
        /// </summary>
        private bool _mouse_over;
        /// <summary>
        /// Tracks whether the calendar popup is open, so showCal can act as a toggle.
        /// </summary>
        private bool _dropped_down;

        private XPMonthCalendar _monthCalendar;
        /// <summary>
        /// Popup that hosts the calendar; it is hidden on a date selection and by the closing
        /// branch of showCal.
        /// </summary>
        private ToolStripDropDown _contextMenuStripe;
        private Rectangle _comboButtonRect;
        /// <summary>
        /// Current pattern; it changes only through Pattern, which rebuilds _mask, _convert and
        /// m_posNdx together.
        /// </summary>
        private XPDateEditPattern _pat;
        /// <summary>
        /// Display template, e.g. '__.__.____' for ShortDate under a '.' culture separator. Its '_'
        /// cells are the only positions the caret is meant to stand on.
        /// </summary>
        private String _mask;
        /// <summary>
        /// Format string passed to DateTime.ToString to render _value in the same shape as the
        /// mask.
        /// </summary>
        private String _convert;
        private char _promptChar = '_';
        /// <summary>
        /// Anchor of the keyboard selection, the prompt cell where it started, so the shift keys
        /// know whether to grow or shrink the selection.
        /// </summary>
        private Int32 _pos;
        private bool _defaultToday;
        /// <summary>
        /// Lookup of prompt positions that OnKeyPress consults before accepting a digit; separator
        /// positions have no entry.
        /// </summary>
        private Hashtable m_posNdx;
        /// <summary>
        /// Each typed character must match this single-digit pattern.
        /// </summary>
        private string _regex = "[0-9]";
        /// <summary>
        /// Calendar button docked at the right edge; OnCreateControl sizes it to a Height by Height
        /// square.
        /// </summary>
        private SquareButton btnDD;
        /// <summary>
        /// BackColor saved when the control is disabled and restored when it is enabled again.
        /// </summary>
        private Color _org_bg_color;
        /// <summary>
        /// Read in OnGotFocus, which opens the calendar by sending an F4 keystroke.
        /// </summary>
        [Category("galvolin.ui"), DefaultValue(false), Description("Gibt zurück und legt fest, ob der Kalender beim Erhalt des Fokus automatisch aufklappt.")]
        public Boolean DropDownOnGotFocus;
        [Category("galvolin.ui"), DefaultValue(false), Description("Gibt zurück und legt fest, ob der Kalender beim Drücken der Leertaste aufklappt.")]
        public Boolean DropDownOnSpaceDown;
        /// <summary>
        /// Set when the parent form starts closing, so OnValidating leaves Cancel false once and
        /// then clears the flag.
        /// </summary>
        private bool closing;

        #endregion Fields 

        #region Delegates and Events (7) 

        // Events (5) 

        [Category("galvolin.ui")]
        public event InvalidDateEventHandler InvalidDate;
        /// <summary>
        /// Raised from OnValidating when the text parses to a date.
        /// </summary>
        [Category("galvolin.ui")]
        public event ValidDateEventHandler ValidDate;

        // Delegates (5) 

        [Category("galvolin.ui")]
        public delegate void InvalidDateEventHandler(object sender, EventArgs e);
        /// <summary>
        /// Parameter shape for OnValueChanged, which passes no sender.
        /// </summary>
        public delegate void SimpleEvent(EventArgs e);
        /// <summary>
        /// Raised through Control.Invoke after every completed validation, whether or not the date
        /// changed.
        /// </summary>
        public event SimpleEvent OnValueChanged;

        [Category("galvolin.ui")]
        public delegate void ValidDateEventHandler(object sender, EventArgs e);

        #endregion Delegates and Events 

        #region Constructors (1) 

        /// <summary>
        /// Builds the child controls first, then sets Pattern, whose setter builds the mask and
        /// writes it into the text. The state starts as DateInvalid because no date has been parsed
        /// yet.
        /// </summary>
        [Category("galvolin.ui")]
        public XPDateEdit()
        {
            initCtrl();
            _state = XPDateEditState.DateInvalid;
            Pattern = XPDateEditPattern.ShortDate;
            // An empty ContextMenu replaces the standard edit menu, so right-clicking offers no
            // cut or paste commands that would bypass the key handling.
            this.ContextMenu = new ContextMenu();
        }

        #endregion Constructors 

        #region Methods (41) 

        // Public Methods (2) 

        public void RefreshText()
        {
            // A date is shown only when one is held and the state is not DateIsNull; in every
            // other case the bare mask is shown.
            if (_value.HasValue && _state != XPDateEditState.DateIsNull)
                base.Text = _value.Value.ToString(_convert);
            else
                base.Text = _mask;
        }

       // Private Methods (25) 

        private void _contextMenuStripe_Opening(object sender, CancelEventArgs e)
        {
            // In month-and-year mode the native calendar is switched to its year view through
            // MCM_SETCURRENTVIEW, so the user picks a month rather than a day.
            if (_pat == XPDateEditPattern.MonthAndYear)
                Win32API.SendMessage(_monthCalendar.Handle, MSG.MCM_SETCURRENTVIEW, 0, 1);
            _dropped_down = true;
        }
        /// <summary>
        /// Keeps a month-and-year mouse-up from closing the popup. DateChanged sets it after a year
        /// change or after it has already closed the popup, and each MouseUp consumes and clears
        /// it. It starts true, so the first mouse-up after construction never closes the popup.
        /// </summary>
        bool do_not_close = true;
        private void _monthCalendar_MouseUp(object sender, MouseEventArgs e)
        {
            // In month-and-year mode, a mouse-up that did not follow a year change or an earlier
            // close takes the current calendar selection as the chosen date and closes the popup.
            if (_pat == XPDateEditPattern.MonthAndYear && !do_not_close)
            {
                _monthCalendat_DateSelected(sender, new DateRangeEventArgs(_monthCalendar.SelectionStart, _monthCalendar.SelectionEnd));
            }

            do_not_close = false;
        }
        /// <summary>
        /// While the popup is open in month-and-year mode, choosing a different month in the
        /// current date's year closes it at once: with Value 15.03.2024, a change to 01.05.2024
        /// selects May and returns. A change of year only sets do_not_close. In every other case
        /// the new start date goes through Value, which range-checks and redraws it.
        /// </summary>
        private void _monthCalendar_DateChanged(object sender, DateRangeEventArgs e)
        {
            if (_dropped_down)
            {
                if (_pat == XPDateEditPattern.MonthAndYear)
                {
                    // When Value is null, Date is DateTime.MinValue, which is year 1, so this test
                    // passes only for a calendar date in year 1; that keeps Value.Value below from
                    // being read without a date.
                    if (Date.Year == e.Start.Year)
                    {
                        if (Value.Value.Month != e.Start.Month)
                        {
                            _monthCalendat_DateSelected(sender, e);
                            // Set after the close, so the mouse-up that ends this click does not
                            // select a second time.
                            do_not_close = true;
                            return;
                        }
                    }
                }

                // Moving to another year counts as navigation, not a choice; the flag stops the
                // next mouse-up from closing the popup.
                if (Date.Year != e.Start.Year)
                    do_not_close = true;

                Value = e.Start;
            }
            else
            {
                Value = e.Start;
            }
        }
        /// <summary>
        /// Walks the pattern one part at a time. The first letter of each part sets the number of
        /// prompt cells (two for d and M, four for y), and each part is followed by the culture
        /// date separator. After each part IndexOf looks for the next separator; when none is left
        /// it returns -1, posn becomes 0 and the loop ends. With '.' as the separator, 'dd.MM.yyyy'
        /// yields '__.__.____.', and the trailing separator is cut to leave 10 characters.
        /// </summary>
        private void buildFormat()
        {
            _mask = "";
            _convert = GetPatternString(_pat);

            string sep = System.Globalization.DateTimeFormatInfo.CurrentInfo.DateSeparator;
            string tmpMask = GetPatternString(_pat);
            int posn = 0;
            string posnVal = tmpMask[posn].ToString();
            for (int argCount = 0; argCount < 3;)
            {
                switch (posnVal)
                {
                    case "d":
                        _mask += _promptChar + "" + _promptChar + sep;
                        break;
                    case "M":
                        _mask += _promptChar + "" + _promptChar + sep;
                        break;
                    case "y":
                        _mask += _promptChar + "" + _promptChar + "" + _promptChar + "" + _promptChar + sep;
                        break;
                }
                posn = tmpMask.IndexOf(sep, posn) + 1;
                posnVal = tmpMask[posn].ToString();
                if (posn == 0)
                    argCount = 3;
                else
                    argCount++;
            }
            _mask = _mask.Substring(0, _mask.Length - 1);
            // MaxLength also serves as the mask length for next() and for the End key handling.
            MaxLength = _mask.Length;
            base.Text = _mask;

            // Month-and-year input uses '/'. The format escapes it as a literal so
            // DateTime.ToString does not replace it with the culture separator, and
            // setValueFromText turns it back into the culture separator before parsing.
            if (_pat == XPDateEditPattern.MonthAndYear)
            {
                _mask = _mask.Replace(sep, "/");
                _convert = _convert.Replace(sep, @"\/");
            }

            buildPosNdx();
        }
        /// <summary>
        /// Because j advances on every character, each prompt index maps to itself and separator
        /// indexes get no key: '__.__.____' gives keys 0, 1, 3, 4 and 6 to 9. The same table is
        /// cleared and reused when the pattern changes.
        /// </summary>
        private void buildPosNdx()
        {
            String buf = _mask;
            if (m_posNdx == null)
                m_posNdx = new Hashtable();
            else
                m_posNdx.Clear();
            int j = 0;
            for (int i = 0; i < buf.Length; i++)
            {
                if (buf[i] == _promptChar)
                    m_posNdx.Add(j++, i);
                else
                    j++;
            }
        }
        /// <summary>
        /// Sets _mouse_over first because showCal ignores calls while it is false.
        /// </summary>
        private void btnDD_Click(object sender, EventArgs e)
        {
            _mouse_over = true;
            showCal();
        }
        /// <summary>
        /// Starts from DateOk and only downgrades it. When a bound is broken it shows a message if
        /// ShowMessages is set, then either writes the bound through Value, which re-enters this
        /// method with an in-range date, or keeps the date and records DateLessMin or
        /// DateGreaterMax. The message dates are written as dd.MM.yyyy whatever the Pattern.
        /// </summary>
        private void checkMinMax(DateTime value)
        {
            _state = XPDateEditState.DateOk;

            if (_minDate.HasValue)
            {
                if (value < _minDate)
                {
                    msg("Ein Datum vor dem " + _minDate?.ToString("dd.MM.yyyy") + " ist unzulässig.");
                    if (_auto_set_to_min_max)
                        Value = _minDate;
                    else
                        _state = XPDateEditState.DateLessMin;
                }
            }

            if (_maxDate.HasValue)
            {
                if (value > _maxDate)
                {
                    msg("Ein Datum nach dem " + _maxDate?.ToString("dd.MM.yyyy") + " ist unzulässig.");
                    if (_auto_set_to_min_max)
                        Value = _maxDate;
                    else
                        _state = XPDateEditState.DateGreaterMax;
                }
            }
        }
        /// <summary>
        /// Handles the calendar's DateSelected event and the month-and-year paths above: it clears
        /// the open flag, hides the popup, then writes the start of the range through Value.
        /// </summary>
        private void _monthCalendat_DateSelected(object sender, DateRangeEventArgs ea)
        {
            _dropped_down = false;
            _contextMenuStripe.Hide();
            Value = ea.Start;
        }
        /// <summary>
        /// Any pattern other than MonthAndYear falls back to the day-month-year form.
        /// </summary>
        private String GetPatternString(XPDateEditPattern pat)
        {
            switch (pat)
            {
                case XPDateEditPattern.ShortDate: return "dd.MM.yyyy";
                case XPDateEditPattern.MonthAndYear: return "MM.yyyy";
                default: return "dd.MM.yyyy";
            }
        }
        /// <summary>
        /// Only the character is tested; pos is not used, so every prompt cell accepts the same
        /// digits. A regex exception counts as a rejection.
        /// </summary>
        private bool IsValidChar(char input, int pos)
        {
            try
            {
                return Regex.IsMatch(input.ToString(), _regex);
            }
            catch
            {
                return false;
            }
        }
        /// <summary>
        /// Hooks the pointer tracking handlers and hosts the calendar in a ToolStripDropDown
        /// through a ToolStripControlHost with zero padding and margins. It then docks the calendar
        /// button on the right. Layout is suspended during the setup and performed once at the end.
        /// </summary>
        private void initCtrl()
        {
            SuspendLayout();
            DropDownOnGotFocus = DropDownOnSpaceDown = false;
            MouseEnter += new EventHandler(this_dropDownMouseEnter);
            MouseHover += new EventHandler(this_dropDownMouseEnter);
            MouseMove += new MouseEventHandler(this_dropDownMouseEnter);
            MouseLeave += new EventHandler(this_dropDownMouseLeave);
            Cursor = Cursors.Default;

            _monthCalendar = new XPMonthCalendar();

            _monthCalendar.DateChanged += new DateRangeEventHandler(_monthCalendar_DateChanged);
            _monthCalendar.DateSelected += new DateRangeEventHandler(_monthCalendat_DateSelected);
            _monthCalendar.MouseUp += new MouseEventHandler(_monthCalendar_MouseUp);
            ToolStripControlHost monthCalendarItem = new ToolStripControlHost(_monthCalendar)
            {
                Padding = new Padding(0, 0, 0, 0),
                Margin = new Padding(0, 0, 0, 0)
            };
            _contextMenuStripe = new ToolStripDropDown()
            {
                ShowItemToolTips = false,
                Padding = new Padding(0, 0, 0, 0),
                Margin = new Padding(0, 0, 0, 0),
                AutoSize = true,
                DropShadowEnabled = true
            };
            _contextMenuStripe.Items.Add(monthCalendarItem);
            _contextMenuStripe.Opening += new CancelEventHandler(_contextMenuStripe_Opening);

            btnDD = new SquareButton()
            {
                Type = SquareButtonType.Calendar,
                Dock = DockStyle.Right
            };

            btnDD.Click += new EventHandler(btnDD_Click);
            Controls.Add(btnDD);
            ResumeLayout(false);
            PerformLayout();
        }

        /// <summary>
        /// Keeps the colour from before disabling in _org_bg_color and paints the shared disabled
        /// colour; re-enabling restores the saved colour.
        /// </summary>
        protected override void OnEnabledChanged(EventArgs e)
        {
            base.OnEnabledChanged(e);
            if (Enabled)
                BackColor = _org_bg_color;
            else
            {
                _org_bg_color = BackColor;
                BackColor = UIGlobalVars.DefaultDisabledBGColor;
            }
        }
        /// <summary>
        /// Runs once the handle exists and is skipped in the designer. DefaultToday writes _value
        /// directly, bypassing the Value setter, but still range-checks it, which can clamp it
        /// through Value. The closing hook is attached to whatever form contains the control at
        /// this moment.
        /// </summary>
        protected override void OnCreateControl()
        {
            base.OnCreateControl();

            if (!DesignMode)
            {
                btnDD.Location = new Point(Width - Height, 0);
                btnDD.Height = Height;

                if (_defaultToday)
                {
                    _value = DateTime.Today;
                    base.Text = _value.Value.ToString(_convert);
                    checkMinMax(_value.Value);
                }
                Form f = this.FindForm();
                if (f != null)
                    f.FormClosing += new FormClosingEventHandler(parentClosing);
            }
        }
        /// <summary>
        /// A left click while _mouse_over is set toggles the calendar and is swallowed, so the text
        /// box never moves the caret for it.
        /// </summary>
        protected override void WndProc(ref Message m)
        {
            if (m.Msg == WM_LBUTTONDOWN && _mouse_over)
            {
                showCal();
                m.Result = IntPtr.Zero;
                return;
            }
            base.WndProc(ref m);
        }
        /// <summary>
        /// Resets the text to the mask only when a handler is attached; without one, the invalid
        /// text stays visible.
        /// </summary>
        [Category("galvolin.ui")]
        protected void OnInvalidDate(EventArgs e)
        {
            if (InvalidDate != null)
            {
                InvalidDate(this, e);
                base.Text = _mask;
            }
        }
        /// <summary>
        /// Messages appear only when ShowMessages is set; otherwise range violations are reported
        /// through State alone.
        /// </summary>
        private void msg(string text)
        {
            if (ShowMessages)
                RARuntime.Instance.RAMsgBoxEx(text, "Datumseingabe", MessageBoxButtons.OK);
        }
        [Category("galvolin.ui")]
        protected void OnValidDate(EventArgs e)
        {
            if (ValidDate != null)
                ValidDate(this, e);
        }
        /// <summary>
        /// Only sets the flag; OnValidating consumes it.
        /// </summary>
        private void parentClosing(object sender, EventArgs ea)
        {
            closing = true;
        }
        /// <summary>
        /// Scans left for the nearest prompt cell before startPos and returns startPos unchanged if
        /// there is none. With '__.__.____', prev(3) is 1, prev(10) is 9 and prev(0) is 0.
        /// </summary>
        private Int32 prev(int startPos)
        {
            int pos = startPos;
            int save = pos;
            while (pos > 0)
            {
                pos--;
                if (_mask[pos] == _promptChar)
                    return pos;
            }

            return save;
        }
        /// <summary>
        /// Scans right up to MaxLength-1 for the next prompt cell, returning startPos if none
        /// follows. With '__.__.____', next(-1) is 0, next(1) is 3 and next(9) stays 9.
        /// </summary>
        private Int32 next(int startPos)
        {
            int pos = startPos;
            int save = pos;
            while (pos < MaxLength - 1)
            {
                pos++;
                if (_mask[pos] == _promptChar)
                    return pos;
            }

            return save;
        }
        /// <summary>
        /// Drops prompt characters and parses with the current culture, so '12.3_.2024' becomes
        /// '12.3.2024'. In month-and-year mode day 01 is prefixed and '/' is turned into the
        /// culture separator, so '03/2024' becomes '01.03.2024' under a '.' culture. On success
        /// _value is set directly, without a redraw, and then range-checked; any failure or
        /// exception clears _value and sets DateInvalid.
        /// </summary>
        private bool setValueFromText(string text)
        {
            try
            {
                string tmp = text.Replace("_", "");
                if (_pat == XPDateEditPattern.MonthAndYear)
                    tmp = ("01/" + tmp).Replace("/", System.Globalization.DateTimeFormatInfo.CurrentInfo.DateSeparator);
                DateTime result;
                if (DateTime.TryParse(tmp, out result))
                {
                    _value = result;
                    checkMinMax(Date);
                    return true;
                }
            }
            catch { }

            _value = null;
            _state = XPDateEditState.DateInvalid;
            return false;
        }
        /// <summary>
        /// Acts as a toggle and only while _mouse_over is set: an open popup is hidden, a closed
        /// one is shown.
        /// </summary>
        private void showCal()
        {
            if (_mouse_over)
            {
                if (_dropped_down)
                {
                    _contextMenuStripe.Hide();
                    _dropped_down = false;
                    this.Refresh();
                }
                else
                {
                    // The popup opens only if the control holds focus afterwards, so a control
                    // that cannot take focus never shows the calendar.
                    if (!this.ContainsFocus && this.CanFocus)
                        this.Focus();

                    if (this.ContainsFocus)
                    {
                        // The typed text is parsed first so the calendar opens on the date
                        // currently shown.
                        setValueFromText(Text);

                        if (_value.HasValue)
                        {
                            // MonthCalendar rejects dates outside its MinDate and MaxDate; the
                            // empty catch blocks leave the selection as it was in that case.
                            try { _monthCalendar.SelectionStart = _value.Value; } catch { }
                            try { _monthCalendar.SelectionEnd = _value.Value; } catch { }
                        }

                        // Anchored at the bottom-right corner and opened below-left, so the
                        // popup's right edge lines up with the control's right edge.
                        _contextMenuStripe.Show(this, new Point(Width, Height), ToolStripDropDownDirection.BelowLeft);
                        _dropped_down = true;
                    }
                }
            }
        }

        #region Evt Handlers 
        /// <summary>
        /// Serves MouseEnter, MouseHover and MouseMove. It recomputes whether the pointer lies
        /// inside _comboButtonRect and repaints only when that answer changes.
        /// </summary>
        private void this_dropDownMouseEnter(object sender, EventArgs ea)
        {
            bool new_mouse_over = _comboButtonRect.Contains(PointToClient(Control.MousePosition));

            if (_mouse_over != new_mouse_over)
            {
                _mouse_over = new_mouse_over;
                this.Refresh();
            }
        }
        /// <summary>
        /// Clears the flag on leave and repaints only if it was set.
        /// </summary>
        private void this_dropDownMouseLeave(object sender, EventArgs ea)
        {
            if (_mouse_over)
            {
                _mouse_over = false;
                this.Refresh();
            }
        }

        #endregion Evt Handlers 

        #endregion Methods 
        /// <summary>
        /// Read only in OnCreateControl, so setting it after the control is created does not fill
        /// in the date.
        /// </summary>
        [Category("galvolin.ui"), DefaultValue(false), Description("Gibt zurück und legt fest, ob als Vorgabe das heutige Datum gefüllt wird.")]
        public bool DefaultToday
        {
            get { return _defaultToday; }
            set { _defaultToday = value; }
        }

        /// <summary>
        /// Each assignment rebuilds the mask, the format and the position table, and resets the
        /// text to the empty mask.
        /// </summary>
        [Category("galvolin.ui"), DefaultValue(XPDateEditPattern.ShortDate), Description("Gibt zurück und legt fest, das Muster für die Datumswerte.")]
        public XPDateEditPattern Pattern
        {
            get
            {
                return _pat;
            }
            set
            {
                _pat = value;
                buildFormat();
            }
        }

        #region Props (12) 

        /// <summary>
        /// Also limits the calendar; null restores 1 January 1753, the earliest date the WinForms
        /// calendar accepts. The current value is not rechecked when the bound changes.
        /// </summary>
        [Category("galvolin.ui"), DefaultValue(null), Description("Gibt zurück und legt fest, das kleinste gültige Datum (Nothing / null ist erlaubt).")]
        public DateTime? MinDate
        {
            get
            {
                return _minDate;
            }
            set
            {
                if (_minDate != value)
                {
                    _minDate = value;
                    if (_minDate.HasValue)
                        _monthCalendar.MinDate = _minDate.Value;
                    else
                        _monthCalendar.MinDate = new DateTime(1753, 1, 1);
                }
            }
        }

        /// <summary>
        /// Null gives the calendar DateTime.MaxValue. As with MinDate, the current value is not
        /// rechecked.
        /// </summary>
        [Category("galvolin.ui"), DefaultValue(null), Description("Gibt zurück und legt fest, das größte gültige Datum (Nothing / null ist erlaubt).")]
        public DateTime? MaxDate
        {
            get
            {
                return _maxDate;
            }
            set
            {
                if (_maxDate != value)
                {
                    _maxDate = value;
                    if (_maxDate.HasValue)
                        _monthCalendar.MaxDate = _maxDate.Value;
                    else
                        _monthCalendar.MaxDate = DateTime.MaxValue;
                }
            }
        }

        /// <summary>
        /// Read-only, non-null view of Value that returns DateTime.MinValue when no date is held.
        /// </summary>
        [Category("galvolin.ui"), Description("Gibt zurück und legt fest, den Datums-Wert (im Zweifel System.DateTime.MinValue)."), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public DateTime Date
        {
            get { return Value ?? DateTime.MinValue; }
        }

        /// <summary>
        /// Read by the Value setter: when true, assigning null keeps the previous date in _value.
        /// </summary>
        [Category("galvolin.ui"), DefaultValue(false), Description("Gibt zurück und legt fest, ob der Datumswert auf den letzten gültigen Wert zurückgesetzt wird, wenn die Eingabe ungültig ist.")]
        public bool AutoResetToLastValid { get; set; }

        [Category("galvolin.ui"), DefaultValue(null), Description("Gibt zurück und legt fest, den Datums-Wert (Nothing / null ist erlaubt)."), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public DateTime? Value
        {
            get
            {
                return _value;
            }
            set
            {
                // The previous value is captured before any change so that a null assignment can
                // keep it.
                DateTime? new_val = AutoResetToLastValid ? Value : null;
                // Assigning the value already held does nothing, not even a redraw.
                if (_value != value)
                {
                    // With AutoResetToLastValid, null keeps the old date but still marks
                    // DateIsNull, so RefreshText shows the empty mask: Value 05.03.2024 set to
                    // null leaves Value 05.03.2024 and text '__.__.____'.
                    if (value == null)
                    {
                        _state = XPDateEditState.DateIsNull;
                        _value = AutoResetToLastValid ? new_val : value;
                        RefreshText();
                    }
                    else
                    {
                        _value = value.Value;
                        // checkMinMax may assign a bound back through this setter; the RefreshText
                        // after it then redraws the same clamped date.
                        checkMinMax(_value.Value);
                        RefreshText();
                    }
                }
            }
        }

        [Category("galvolin.ui"), DefaultValue(false), Description("Gibt zurück und legt fest, ob Hinweismeldungen angezeit werden.")]
        public bool ShowMessages { get; set; }

        /// <summary>
        /// Backed by _auto_set_to_min_max, which checkMinMax reads; true by default.
        /// </summary>
        [Category("galvolin.ui"), DefaultValue(true)]
        public bool AutoSetToMinMax
        {
            get { return _auto_set_to_min_max; }
            set { _auto_set_to_min_max = value; }
        }
        [Category("galvolin.ui"), Description("Gibt den Status des Datums-Wertes zurück."), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public XPDateEditState State
        {
            get { return _state; }
        }
        /// <summary>
        /// Text for the current _state; an unlisted state gives a generic fallback.
        /// </summary>
        [Category("galvolin.ui"), Description("Gibt den Status-Text des Datums-Wertes zurück."), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public string StateText
        {
            get
            {
                switch (_state)
                {
                    case XPDateEditState.DateOk: return "Das eingegebene Datum ist gut.";
                    case XPDateEditState.DateLessMin: return "Das eingegebene Datum liegt vor dem frühesten gültigen Datum.";
                    case XPDateEditState.DateGreaterMax: return "Das eingegebene Datum liegt nach dem spätesten gültigen Datum.";
                    case XPDateEditState.DateIsNull: return "Kein Datumswert angegeben.";
                    case XPDateEditState.DateInvalid: return "Die Eingabe ist kein Datumswert.";
                    default: return "Ungültiger Status";
                }
            }
        }

        #endregion Props 

        #region Properties (17) 
        /// <summary>
        /// Writes are parsed with the current culture and go through Value, which redraws the text
        /// in mask form; strings that do not parse are ignored. Code in this class writes base.Text
        /// to get past this.
        /// </summary>
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public override String Text
        {
            get { return base.Text; }
            set
            {
                DateTime result = new DateTime();
                if (DateTime.TryParse(value, out result))
                {
                    if (Value != result)
                        Value = result;
                }
            }
        }

        /// <summary>
        /// Hidden from designer serialization, so forms do not store a multiline setting for this
        /// control.
        /// </summary>
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public override bool Multiline
        {
            get { return base.Multiline; }
        }

        /// <summary>
        /// Redeclared with a getter only, so code in this class moves the caret through
        /// base.SelectionStart.
        /// </summary>
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public new int SelectionStart
        {
            get { return base.SelectionStart; }
        }
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public override int SelectionLength
        {
            get { return base.SelectionLength; }
        }

        public override int MaxLength
        {
            get
            {
                return base.MaxLength;
            }
        }


        #endregion Properties 

        #region Overrides (2) 

        #region ProcessCmdKey 
        /// <summary>
        /// Handles navigation and editing keys before the text box sees them; each handled key
        /// returns true so the default caret movement never runs. If the caret sits on a separator,
        /// pos is first snapped to the first prompt cell. posn is the last selected index and _pos
        /// the selection anchor: the shift keys grow the selection on the anchor's far side or
        /// shrink it back toward the anchor.
        /// </summary>
        protected override bool ProcessCmdKey(ref Message msg, Keys keyData)
        {
            int pos = SelectionStart;
            int posSelLen = SelectionLength;
            int posn = pos + SelectionLength - 1;
            String str = Text;
            Int32 newPos;

            if (pos < _mask.Length && _mask[pos] != _promptChar)
            {
                pos = next(-1);
                posSelLen = 1;
            }
            // F4 toggles the calendar. Up first marks it open so showCal closes it, and Down marks
            // it closed so showCal opens it. _mouse_over is set only for the call, because showCal
            // ignores calls without it.
            switch (keyData)
            {
                case Keys.F4:
                    _mouse_over = true;
                    showCal();
                    _mouse_over = false;
                    return true;
                case Keys.Up:
                    _mouse_over = true;
                    _dropped_down = true;
                    showCal();
                    _mouse_over = false;
                    return true;
                case Keys.Down:
                    _mouse_over = true;
                    _dropped_down = false;
                    showCal();
                    _mouse_over = false;
                    return true;
                // Moves to the previous prompt cell and selects it; at the first cell the caret
                // stays put.
                case Keys.Left:
                    newPos = prev(pos);
                    if (newPos != pos)
                    {
                        base.SelectionStart = newPos;
                        SelectionLength = 1;
                    }
                    _pos = newPos;
                    return true;
                // At or left of the anchor the selection grows left by one prompt cell. Otherwise
                // its right end is pulled back to the previous prompt cell: selection 3..6 with
                // anchor 3 gives prev(6)=4 and length 4-(6-4)=2, so it becomes 3..4.
                case Keys.Shift | Keys.Left:
                    if (pos < _pos || (pos == _pos && posSelLen <= 1))
                    {
                        newPos = prev(pos);
                        base.SelectionStart = SelectionStart - (pos - newPos);
                        SelectionLength = posSelLen + (pos - newPos);
                    }
                    else
                        SelectionLength = posSelLen - (posn - prev(posn));
                    return true;
                // A separator key on position 1 or 4, the second cell of day or month in
                // dd.MM.yyyy, jumps to the next part, so typing '5.' moves on to the month.
                case Keys.OemPeriod:
                case Keys.Decimal:
                case Keys.Oemcomma:
                    newPos = pos;
                    if (pos == 1 || pos == 4)
                        newPos = next(pos);
                    if (newPos != pos)
                    {
                        base.SelectionStart = newPos;
                        SelectionLength = 1;
                    }
                    _pos = newPos;
                    return true;
                // Moves to the next prompt cell and selects it; at the last cell the caret stays
                // put.
                case Keys.Right:
                    newPos = next(pos);
                    if (newPos != pos)
                    {
                        base.SelectionStart = newPos;
                        SelectionLength = 1;
                    }
                    _pos = newPos;
                    return true;
                // Left of the anchor the left end moves right to the next prompt cell; at the
                // anchor the right end extends to the prompt cell after posn.
                case Keys.Shift | Keys.Right:
                    if (pos < _pos)
                    {
                        newPos = next(pos);
                        base.SelectionStart = SelectionStart + (newPos - pos);
                        SelectionLength = posSelLen - (newPos - pos);
                    }
                    else if (pos == _pos)
                    {
                        newPos = next(posn);
                        SelectionLength = posSelLen + (newPos - posn);
                    }
                    return true;
                // Shift+Delete is swallowed so that a cut cannot remove characters from the mask.
                case Keys.Shift | Keys.Delete:
                    return true;
                // The selected cells are replaced by the same slice of the mask, restoring prompts
                // and separators without shifting the text: '12.03.2024' with cells 3..4 selected
                // becomes '12.__.2024'.
                case Keys.Delete:
                    base.Text = str.Substring(0, pos) + _mask.Substring(pos, posSelLen) + str.Substring(pos + posSelLen);
                    base.SelectionStart = pos;
                    SelectionLength = 1;
                    _pos = pos;
                    return true;
                // Jumps to the first prompt cell and makes it the new anchor.
                case Keys.Home:
                case Keys.Control | Keys.Home:
                case Keys.Control | Keys.Left:
                    base.SelectionStart = next(-1);
                    SelectionLength = 1;
                    _pos = SelectionStart;
                    return true;
                // From the anchor with a single cell selected, the selection grows back to the
                // first prompt cell; otherwise it spans from the first prompt cell to the anchor.
                case Keys.Shift | Keys.Home:
                    if (pos <= _pos && posSelLen <= 1)
                    {
                        newPos = next(-1);
                        base.SelectionStart = SelectionStart - (pos - newPos);
                        SelectionLength = posSelLen + (pos - newPos);
                    }
                    else
                    {
                        newPos = next(-1);
                        base.SelectionStart = newPos;
                        SelectionLength = _pos - newPos + 1;
                    }
                    return true;
                // prev(MaxLength) is the last prompt cell, which becomes the new anchor.
                case Keys.End:
                case Keys.Control | Keys.End:
                case Keys.Control | Keys.Right:
                    base.SelectionStart = prev(MaxLength);
                    SelectionLength = 1;
                    _pos = SelectionStart;
                    return true;
                // Left of the anchor the selection is rebuilt from the anchor to the last prompt
                // cell; at the anchor its right end is extended to that cell.
                case Keys.Shift | Keys.End:
                    if (pos < _pos)
                    {
                        newPos = prev(MaxLength);
                        base.SelectionStart = _pos;
                        SelectionLength = newPos - _pos + 1;
                    }
                    else if (pos == _pos)
                    {
                        newPos = prev(MaxLength);
                        SelectionLength = posSelLen + (newPos - posn);
                    }
                    return true;
                // Clipboard text replaces the selection, and the result is used only if it parses;
                // it is then redrawn from the date, so '1.3.2024' pasted over the whole field
                // shows '01.03.2024' under a day-first '.' culture. Text that does not parse
                // leaves the display unchanged but clears _value.
                case Keys.Control | Keys.V:
                case Keys.Shift | Keys.Insert:
                    IDataObject iData = Clipboard.GetDataObject();
                    String ov = str.Substring(0, pos) + (String)iData.GetData(DataFormats.Text) + str.Substring(pos + posSelLen);
                    if (setValueFromText(ov))
                    {
                        RefreshText();
                        base.SelectionStart = pos;
                        SelectionLength = posSelLen;
                    }
                    return true;
            }
            return base.ProcessCmdKey(ref msg, keyData);
        }
        #endregion ProcessCmdKey 

        /// <summary>
        /// DropDownOnGotFocus opens the calendar by queueing an F4 keystroke, which ProcessCmdKey
        /// turns into a showCal toggle.
        /// </summary>
        protected override void OnGotFocus(EventArgs e)
        {
            if (NichtAutomatischSelektieren)
                SelectionLength = 1;

            if (DropDownOnGotFocus)
                SendKeys.Send("{F4}");

            base.OnGotFocus(e);
        }
        /// <summary>
        /// Parses and redraws the text, so partial input such as '1_.3_.2024' is shown as
        /// '01.03.2024' under a day-first '.' culture, while input that does not parse falls back
        /// to the empty mask.
        /// </summary>
        protected override void OnLeave(EventArgs e)
        {
            setValueFromText(Text);
            base.OnLeave(e);
            _dropped_down = false;

            RefreshText();
        }

        #region OnKeyPress 
        /// <summary>
        /// Every key is marked handled, so the text box never inserts characters itself. Backspace
        /// clears the prompt cell before the caret and moves there; a digit overwrites the cell at
        /// the caret, resets the rest of the selection to the mask and advances to the next prompt
        /// cell.
        /// </summary>
        protected override void OnKeyPress(KeyPressEventArgs e)
        {
            int pos = SelectionStart;
            int posSelLen = SelectionLength;
            if (posSelLen < 1)
                posSelLen = 1;
            if (e.KeyChar == '\b')
            {
                Int32 prevPos;
                String buf = Text;
                prevPos = prev(pos);
                if (prevPos != pos)
                {
                    // With '12.03.2024' and the caret at 3, prev gives 1 and the text becomes
                    // '1_.03.2024' with cell 1 selected.
                    base.Text = buf.Substring(0, prevPos) + _promptChar + buf.Substring(prevPos + 1);
                    base.SelectionStart = prevPos;
                    SelectionLength = 1;
                }
                _pos = prevPos;
                e.Handled = true;
                return;
            }
            if (pos < Text.Length)
            {
                // m_posNdx has keys only for prompt cells, so this lookup expects the caret to
                // stand on one.
                if (IsValidChar(e.KeyChar, (int)m_posNdx[pos]))
                {
                    String buf = Text.Substring(0, pos);
                    buf += e.KeyChar;

                    // When the selection reaches the end, everything after the typed digit comes
                    // from the mask; otherwise only the rest of the selection does and the text
                    // beyond it is kept. '__.__.____' with cell 0 selected and '1' typed gives
                    // '1_.__.____', and the caret moves to 1.
                    if (pos + posSelLen != MaxLength)
                    {
                        buf += _mask.Substring(pos + 1, posSelLen - 1);
                        buf += Text.Substring(pos + posSelLen);
                    }
                    else
                    {
                        buf += _mask.Substring(pos + 1);
                    }

                    base.Text = buf;
                    pos = next(pos);
                    base.SelectionStart = pos;
                    _pos = pos;
                    SelectionLength = 1;
                }
            }
            e.Handled = true;
        }
        #endregion OnKeyPress 
        #region OnMouseUp 
        /// <summary>
        /// Clicks while _mouse_over is set are left to WndProc. Otherwise a caret on a separator or
        /// at the end moves to the next prompt cell, or to the previous one when none follows. An
        /// empty selection becomes one cell wide, and a selection ending on a separator is widened
        /// to the next prompt cell. The result becomes the anchor _pos.
        /// </summary>
        protected override void OnMouseUp(MouseEventArgs e)
        {
            if (_mouse_over == false)
            {
                int pos = SelectionStart;
                int spn = pos;
                int posSelLen = SelectionLength;
                if (pos == MaxLength || _mask[pos] != _promptChar)
                {
                    if (next(pos) == pos)
                        pos = prev(pos);
                    else
                        pos = next(pos);
                    base.SelectionStart = pos;
                }
                if (posSelLen < 1)
                    SelectionLength = 1;
                else if (_mask[spn + posSelLen - 1] != _promptChar)
                {
                    posSelLen += next(pos + posSelLen) - (pos + posSelLen);
                    SelectionLength = posSelLen;
                }
                _pos = pos;
                base.OnMouseUp(e);
            }
        }
        #endregion OnMouseUp 

        /// <summary>
        /// Parses the text and raises ValidDate or InvalidDate before the base Validating event
        /// runs. While the form is closing, Cancel is forced back to false after the base handlers
        /// have run, so a validation handler cannot keep the form open; the flag is then cleared.
        /// </summary>
        protected override void OnValidating(CancelEventArgs e)
        {
            if (setValueFromText(Text))
            {
                if (Value.HasValue)
                    OnValidDate(EventArgs.Empty);
                else
                    OnInvalidDate(EventArgs.Empty);
            }
            else
            {
                _value = null;
                OnInvalidDate(EventArgs.Empty);
            }

            base.OnValidating(e);

            if (closing)
            {
                e.Cancel = false;
                closing = false;
            }
        }

        /// <summary>
        /// OnValueChanged is called through Invoke on the control's thread after the base Validated
        /// event.
        /// </summary>
        protected override void OnValidated(EventArgs e)
        {
            base.OnValidated(e);
            if (OnValueChanged != null)
                Invoke(OnValueChanged, new object[] { new EventArgs() });
        }

        /// <summary>
        /// Turning it on forces single-line mode, switches AutoSizeFont off and sizes the control
        /// to the mask width.
        /// </summary>
        [Browsable(true), DefaultValue(false)]
        public override bool AutoSize
        {
            get
            {
                return base.AutoSize;
            }
            set
            {
                base.AutoSize = value;
                if (value == true)
                {
                    base.Multiline = false;
                    if (AutoSizeFont == true)
                    {
                        AutoSizeFont = false;
                    }
                    Size = PreferredSize;
                }

            }
        }

        /// <summary>
        /// Snaps back to PreferredSize whenever an undocked, auto-sized control is resized.
        /// </summary>
        protected override void OnResize(EventArgs e)
        {
            if (AutoSize && Dock == DockStyle.None && Size != this.PreferredSize)
            {
                Size = PreferredSize;
            }
            base.OnResize(e);
        }
        /// <summary>
        /// Measures the mask with every '_' drawn as '8', so '__.__.____' is measured as
        /// '88.88.8888', then adds Height for the square calendar button. Declared with new, so
        /// this value applies only through this type, as in OnResize and AutoSize.
        /// </summary>
        public new Size PreferredSize
        {
            get
            {
                if (AutoSize)
                {
                    Size r = MyExtensions.MeasureString(this, _mask.Replace("_", "8"));
                    return new Size(r.Width + this.Height, this.Height);
                }
                else
                    return base.PreferredSize;
            }
        }

        #endregion Overrides 
    }
}
