/*
 * Owner-drawn combo box that fills its items from a shared table of predefined list definitions,
 * from a per-list text file, or from a user-supplied multi-line string, and draws each item as
 * columns with an optional counter, image, checkbox and colour swatch. The Maske setter drives
 * loading: it fills the nested GlbMasken registry, copies the matching template's settings through
 * CopyFrom, and then readMaske reads the list file, whose first line holds key=value options and
 * whose other lines become XPComfoItem entries. Key handlers keep a filter string and a
 * typed-number buffer, and RefreshItems2 makes the list measure its items again. isItemVisible
 * hides items that fail the filter by giving them zero height. Column widths are cached in
 * _arrWidth by calculateDropDownWidth, with slot 0 set to -1 to mark the cache stale. In
 * MultiSelect mode the checked state lives on the items and is summarised into the edit text.
 */
using System;
using System.ComponentModel;
using System.Collections.Generic;
using System.Collections;
using System.ComponentModel.Design;
using System.Diagnostics;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.IO;
using System.Linq;
using System.Text;
using System.Windows.Forms;
using System.Windows.Forms.Design;
using talrevik.central.Core;
using galvolin.common.contracts;


namespace galvolin.ui
{
    [Description("SELVOLIO NET ComfoBoxBase")]
    [ToolboxBitmap(typeof(UIGlobalVars), "galvolin.ui.Resources.XPComboSimpleCtl.bmp")]
    [DesignerCategory("galvolin.ui")]
    public class XPComfoBase : XPComboSimple
    {

        #region fields of private use
        /// <summary>
        /// Stays true until OnCreateControl has finished. WndProc, parent_move and the MultiLine
        /// setter ignore their work while it is set, and setDefaultSelection only applies unforced
        /// while it is set. reloadMaske raises it again for the same reason.
        /// </summary>
        private bool _init = true;                                          // OnCreateControl() is not finished!
        /// <summary>
        /// Caption of the optional "all" first entry. SetFirstItem inserts it, and getText and
        /// OnGotFocus compare texts against it, so changing it after the entry exists does not
        /// rename that entry.
        /// </summary>
        private string _ersterEintragAlleText = "Alle";
        /// <summary>
        /// Sum of the heights of the visible items, in pixels. calculateDropDownHeight recomputes
        /// it, and CalculateAndSetDropDownHeight reads it.
        /// </summary>
        private int _all_item_height;
        /// <summary>
        /// Backing value returned by the DropDownWidth property. calculateDropDownWidth writes
        /// base.DropDownWidth directly and leaves this field alone, so the two can differ.
        /// </summary>
        private int _drop_down_width;
        private bool _withCheckboxes;
        /// <summary>
        /// Numeric selection mode, also exposed as Ziffernwahl and set from the ZWahl= key. When
        /// set, each row gets a zero-padded counter, and typed digits are routed to findNum.
        /// </summary>
        internal bool _withNumSelect;
        /// <summary>
        /// The "all" and "empty" first-entry flags are kept mutually exclusive by their setters.
        /// CopyFrom ORs them in directly and does not go through that check.
        /// </summary>
        private bool _ersterEintragAlle;
        internal bool _ersterEintragLeer;
        /// <summary>
        /// In DropDownList style, when set, the edit part shows only the text before the first tab
        /// of the selected item.
        /// </summary>
        private bool _useOnlyFirstCol;
        private bool _multiLine;
        /// <summary>
        /// Toggled by F3. When set, the text column gets a width (150 pixels extra in
        /// calculateDropDownWidth) and is drawn, and non-selected rows use a blue brush.
        /// </summary>
        private bool _showAllData;
        #endregion

        #region fields for internal use
        /// <summary>
        /// Current list id. DS_Userdefined_Maske and DS__Undefiniert mean the items come from user
        /// data or from another control rather than from a list file.
        /// </summary>
        internal galvolin.common.contracts.XPMasken _maske;
        internal string _sComment;
        internal string _sEnum;
        internal string _sFilename;        
        /// <summary>
        /// Set by readMaske to the candidate path under RA.PoolPath, even when the file is then
        /// taken from RA.DatPath.
        /// </summary>
        internal string _sFilenameComplete = "";
        /// <summary>
        /// NoEdit, NoMove, NoInsert and NoDel come from the NotEdit=, NotMove=, NotInsert= and
        /// NotDel= keys. Any non-zero value sets them, and this class only stores and exposes them.
        /// </summary>
        internal bool _noEdit;
        internal bool _noMove;
        internal bool _noInsert;
        internal bool _noDel;
        /// <summary>
        /// Search patterns and extensions are read only when a text column is configured (TextCol
        /// &gt; 0). GetFilePath uses the first two patterns and the first two extensions.
        /// </summary>
        internal string _sSearch;
        internal string _sSearch2;
        internal string _sSearch3;
        internal string _sExt;
        internal string _sExt2;
        internal string _sExt3;
        internal string _sName;
        /// <summary>
        /// Column captions separated by '#'. calculateDropDownWidth widens a column to at least its
        /// caption's measured width.
        /// </summary>
        internal string _sColCaptions;
        /// <summary>
        /// Number of items that carry a picture, recounted by calculateDropDownWidth. Any value
        /// above zero reserves an image slot of ItemHeight + 1 pixels in every row.
        /// </summary>
        internal int _iImages;
        /// <summary>
        /// The raw first line of the list file, from which ZWahl= and Default= are read.
        /// </summary>
        internal string _sFormatMaske = "";
        internal string _sValidChars = "";
        internal string _sColAttrib = "";
        internal string _sSource;
        /// <summary>
        /// Pixel width and numeric format of the row counter. OnLayout and calculateDropDownWidth
        /// rebuild both from the item count.
        /// </summary>
        private int _iCounterWidth;
        private string _sCounterFormat = "00 ";
        /// <summary>
        /// _iTextCol and _iColorCol are 1-based column numbers, and 0 means "none". Code that
        /// indexes Cells therefore subtracts 1.
        /// </summary>
        internal int _iCols;
        internal int _iTextCol;
        internal int _iColorCol;
        internal int _iMaxRows = -1;
        /// <summary>
        /// 1-based index of the item chosen by default, from Default=. A value of -1 or 0 means no
        /// default.
        /// </summary>
        internal int _iDefaultIndex = -1;
        /// <summary>
        /// Minimum column widths separated by '#', parsed as integers in calculateDropDownWidth.
        /// </summary>
        internal string _sMaxLength;
        /// <summary>
        /// When set, the list opens automatically on focus or typing in editable styles.
        /// </summary>
        internal bool _bAutomAufklappen;        
        /// <summary>
        /// Cached pixel width per column, with room for 20 columns. Slot 0 set to -1 tells
        /// OnDrawItem that the widths must be recalculated.
        /// </summary>
        internal int[] _arrWidth = new int[20];
        /// <summary>
        /// 1-based numbers of the columns to draw, taken from View=. An empty list means every
        /// column is drawn.
        /// </summary>
        internal List<int> _visibleCols = new List<int>();        
        /// <summary>
        /// Text that isItemVisible matches items against. The key handlers and _CheckCaretPosition
        /// build it.
        /// </summary>
        private string _filter = "";
        internal string _sMaskenDataUserdef = "";
        private bool _do_not_scale_images;
        private bool _only_list_items_are_valid;
        private ComfoBoxColorShape _color_shape;        
        /// <summary>
        /// Number of text lines the closed control shows in multi-line mode, applied through
        /// OnLayout and GetPreferredSize.
        /// </summary>
        private int _text_lines = 1;
        private int _item_height = 13;
        /// <summary>
        /// Event-state flags. somekeyPressed marks typing, bDropDown marks an open list in checkbox
        /// mode for WndProc, and oneToggle lets exactly one toggle through toggleChecked.
        /// </summary>
        private bool somekeyPressed;
        private bool bDropDown;
        private bool oneToggle;
        #endregion

        /// <summary>
        /// Raised by SetItemChecked after an item's checked state has been set with fireEvent true.
        /// </summary>
        public event XPComfoItemEvent ItemCheckedChanged;

        /// <summary>
        /// Digits typed in DropDownList numeric mode. inputTimer_Tick clears them one second after
        /// the first key, so digits typed with a longer pause start a new number.
        /// </summary>
        private String inputString = "";		// Input bis zu einer Pause von 1000 ms
        private Timer inputTimer;
        /// <summary>
        /// Last SelectionStart seen by _CheckCaretPosition, used to detect caret movement.
        /// </summary>
        private int caretPosition = -1;
        /// <summary>
        /// Keys that OnKeyUp never turns into filter input or number entry.
        /// </summary>
        private Keys[] keysNotToFilter = { Keys.Tab, Keys.Control, Keys.ControlKey, Keys.Up, Keys.Down, Keys.Shift, Keys.ShiftKey,
            Keys.End, Keys.Home, Keys.Left, Keys.Right};

        /// <summary>
        /// Variable owner draw is required: it makes the list call OnMeasureItem per item, which is
        /// how filtered items get zero height. The base drop-down height starts at 106 pixels.
        /// </summary>
        public XPComfoBase() : base()
        {
            base.DrawMode = DrawMode.OwnerDrawVariable;
            this.FilterType = ComfoBoxFilterType.None;            
            base.DropDownHeight = 106;
        }

        /// <summary>
        /// Runs once the window exists. The form's Move event is hooked so the list is closed
        /// whenever the form moves, and _init is cleared last so that handlers stay inert during
        /// creation.
        /// </summary>
        protected override void OnCreateControl()
        {
            SuspendLayout();
            base.OnCreateControl();

            if (this.Items.Count == 0)
            {
                this.Maske = _maske;
            }

            if (FindForm() != null)
            {
                FindForm().Move += new EventHandler(parent_move);
            }

            AutoSize = false;
            ResumeLayout();
            _init = false;
        }


        /// <summary>
        /// While the list is open in checkbox mode after creation, message 273 is answered here and
        /// not passed to the base. The items are refreshed with doRepaint cleared, and
        /// OnSelectedIndexChanged does not toggle a checkbox while doRepaint is false.
        /// </summary>
        protected override void WndProc(ref Message m)
        {            
            if (m.Msg == 273 && !_init && bDropDown && _withCheckboxes)
            {
                doRepaint = false;
                RefreshItems2();
                doRepaint = true;

                m.Result = IntPtr.Zero;
                return;
            }

            base.WndProc(ref m);
        }

        /// <summary>
        /// Closes the open list when the owning form moves. This does nothing until OnCreateControl
        /// has finished.
        /// </summary>
        private void parent_move(object sender, EventArgs ea)
        {
            if (!_init)
            {
                this.DroppedDown = false;
            }
        }


        /// <summary>
        /// Unhooks the form's Move handler. A new delegate for the same method and target compares
        /// equal, so -= removes the one added in OnCreateControl.
        /// </summary>
        protected override void OnHandleDestroyed(EventArgs e)
        {
            base.OnHandleDestroyed(e);

            if (this.FindForm() != null)
            {
                this.FindForm().Move -= new EventHandler(parent_move);
            }
        }

        protected override void Dispose(bool disposing)
        {
            base.Dispose(disposing);
        }

        /// <summary>
        /// True both in the Visual Studio designer and when staticFuncs reports design mode. Item
        /// loading and checked-text building are skipped in that case.
        /// </summary>
        protected bool isDesignMode()
        {
            return (this.DesignMode || staticFuncs.IsDesignMode());
        }

        #region props to hide in the designer
        /// <summary>
        /// Hides DrawMode: the getter always reports OwnerDrawVariable and the setter discards the
        /// value, because measuring depends on that mode.
        /// </summary>
        [Browsable(false)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        protected new DrawMode DrawMode
        {
            get { return DrawMode.OwnerDrawVariable; }
            set { base.DrawMode = DrawMode.OwnerDrawVariable; }
        }

        [Browsable(false)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        [Obsolete("Das sollte richtig")]
        internal int[] ArrWidth
        {
            get { return _arrWidth; }
        }
        #endregion

        /// <summary>
        /// Marks the width cache stale, wraps any non-item value in an XPComfoItem built from its
        /// ToString(), and claims ownership. A negative index is clamped to 0. Unlike Add, it keeps
        /// no ItemData and leaves DataSource as it is.
        /// </summary>
        public void Insert(int index, object value)
        {
            _arrWidth[0] = -1;

            XPComfoItem item;
            if (value is XPComfoItem)
                item = (XPComfoItem)value;
            else item = new XPComfoItem(value.ToString());
            item._ownerComfo = this;

            if (index < 0) { index = 0; }
            this.Items.Insert(index, item);
        }

        /// <summary>
        /// Same as Insert, but also sets the item type. SetFirstItem uses it to put the special
        /// "all" or "empty" entry at the top.
        /// </summary>
        public void Insert(int index, object value, XPComfoItemType type)
        {
            _arrWidth[0] = -1;
            XPComfoItem item;
            if (value is XPComfoItem)
                item = (XPComfoItem)value;
            else item = new XPComfoItem(value.ToString());
            item.ItemType = type;
            item._ownerComfo = this;

            if (index < 0) { index = 0; }
            Items.Insert(index, item);
        }

        /// <summary>
        /// The cast to object picks the single-item Add. The bracketing EndUpdate is this class's
        /// own, so widths and layout are recalculated once for the whole batch.
        /// </summary>
        public void Add(IEnumerable<XPComfoItem> values)
        {
            BeginUpdate();
            foreach (XPComfoItem value in values)
            {
                Add((object)value);
            }
            EndUpdate();
        }

        /// <summary>
        /// Batch add for arbitrary values, each wrapped by the single-item Add and with one width
        /// recalculation at the end.
        /// </summary>
        public void Add(object[] values)
        {
            BeginUpdate();
            foreach (object value in values)
            {
                Add(value);
            }
            EndUpdate();
        }

        /// <summary>
        /// Clears DataSource first, because Windows Forms does not let Items change while a data
        /// source is bound. A plain value is wrapped and kept as ItemData, so callers can get the
        /// original object back. Returns the new item's index.
        /// </summary>
        public new int Add(object value)
        {
            this.DataSource = null;
            _arrWidth[0] = -1;

            XPComfoItem item;
            if (value is XPComfoItem)
                item = (XPComfoItem)value;
            else
            {
                item = new XPComfoItem(value.ToString());
                item.ItemData = value;
            }
            item._ownerComfo = this;
            int ret = Items.Add(item);
            return ret;
        }

        [Browsable(true)]
        [Category("galvolin.ui")]
        [Description("Git den vollständigen Pfad zu der Datei, auf die sich das Item mit dem angegeben ItemIndex bezieht, zurück.")]
        public string GetItemFilePath(int iIndex)
        {
            // Reads the item's text-column cell (_iTextCol is 1-based) and resolves it with
            // GetFilePath. Returns "" for an index out of range, for no text column, or for any
            // exception, such as a row with fewer cells.
            string retValue = "";
            try
            {
                if (iIndex > -1 && iIndex < this.Items.Count &&
                    _iTextCol > 0)
                {
                    XPComfoItem item = (XPComfoItem)this.Items[iIndex];
                    string aktenzeichen = item.Cells[_iTextCol - 1];
                    retValue = GetFilePath(aktenzeichen);
                }
            }
            catch (Exception)
            {
                // do nothing
            }
            return retValue;
        }


        /// <summary>
        /// Tries fileName + Ext and then fileName + Ext2 in the first search directory, then the
        /// same two in the second directory if Search2= was given, and returns the first path that
        /// exists or "". The $Pool and $Dat placeholders are replaced and written back into the
        /// fields, so later calls start from the resolved pattern. The directory is everything up
        /// to and including the last backslash, so "$Dat\sub\pattern" gives RA.DatPath + "\sub\". A
        /// pattern without a backslash gives "", and the file is then looked up relative to the
        /// working directory.
        /// </summary>
        public string GetFilePath(string fileName)
        {
            string retValue = "";
            // Suchpfad1 lösen:
            _sSearch = _sSearch.Replace("$Pool", RA.PoolPath);
            _sSearch = _sSearch.Replace("$Dat", RA.DatPath);
            // evtl. nicht definierter Suffix:
            string pfad = _sSearch.Substring(0, _sSearch.LastIndexOf('\\') + 1);
            string testFilename = Path.Combine(pfad, fileName + _sExt);

            if (File.Exists(testFilename))
            {
                retValue = testFilename;
                return retValue;
            }
            testFilename = Path.Combine(pfad, fileName + _sExt2);
            if (File.Exists(testFilename))
            {
                retValue = testFilename;
                return retValue;
            }
            // Suchpfad2 lösen:
            if (_sSearch2.Length > 0)
            {
                _sSearch2 = _sSearch2.Replace("$Pool", RA.PoolPath);
                _sSearch2 = _sSearch2.Replace("$Dat", RA.DatPath);
                // evtl. nicht definierter Suffix:
                pfad = _sSearch2.Substring(0, _sSearch2.LastIndexOf('\\') + 1);
                testFilename = Path.Combine(pfad, fileName + _sExt);
                if (File.Exists(testFilename))
                {
                    retValue = testFilename;
                    return retValue;
                }
                testFilename = Path.Combine(pfad, fileName + _sExt2);
                if (File.Exists(testFilename))
                {
                    retValue = testFilename;
                    return retValue;
                }
            }
            return retValue;
        }

        /// <summary>
        /// Copies a template's settings into this control. Checkbox, first-entry and
        /// UseOnlyFirstCol settings are ORed, so a setting already on here stays on. A Simple style
        /// on the source is not taken over. Items come from the list file when the id has one, and
        /// otherwise the source's item objects are added and re-owned. _iDefaultIndex is copied
        /// after loading, so it overrides the Default= value that readMaske just read.
        /// </summary>
        internal void CopyFrom(XPComfoBase source)
        {
            if (source == null) return;

            try
            {
                Items.Clear();
            }
            catch { }

            this._maske = source._maske;
            this._sComment = source._sComment;
            this._sEnum = source._sEnum;
            this._sFilename = source._sFilename;
            this._sFormatMaske = source._sFormatMaske;
            // kann nur zusätzlich mittels Datei-Einstell. mit Checkbox versehen werden...
            _withCheckboxes = _withCheckboxes || source._withCheckboxes;
            _withNumSelect = source._withNumSelect;
            _ersterEintragLeer = _ersterEintragLeer || source.ErsterEintragLeer;
            _ersterEintragAlle = _ersterEintragAlle || source.ErsterEintragAlle;
            _bAutomAufklappen = source._bAutomAufklappen;
            _sFilenameComplete = source._sFilenameComplete;
            if (source.DropDownStyle != ComboBoxStyle.Simple)
            {
                DropDownStyle = source.DropDownStyle;
            }
            UseOnlyFirstCol = source.UseOnlyFirstCol || UseOnlyFirstCol;
            this._sName = source._sName;
            this._sColCaptions = source._sColCaptions;
            _visibleCols.Clear();
            foreach (int visCol in source._visibleCols)
            {
                _visibleCols.Add(visCol);
            }
            this._noEdit = source._noEdit;
            this._noMove = source._noMove;
            this._noInsert = source._noInsert;
            this._noDel = source._noDel;
            this._sValidChars = source._sValidChars;
            this._sColAttrib = source._sColAttrib;
            this._sMaxLength = source._sMaxLength;
            this._sSearch = source._sSearch;
            this._sSearch2 = source._sSearch2;
            this._sSearch3 = source._sSearch3;
            this._sExt = source._sExt;
            this._sExt2 = source._sExt2;
            this._sExt3 = source._sExt3;
            this._sSource = source._sSource;
            this._iTextCol = source._iTextCol;
            this._iMaxRows = source._iMaxRows;
            this._iCols = source._iCols;
            for (int iCount = 0; iCount < 20; iCount++)
            {
                this._arrWidth[iCount] = source._arrWidth[iCount];
            }
            this._iColorCol = source._iColorCol;
            // add the items from the reference
            BeginUpdate();
            // Ids other than user-defined and undefined are backed by a list file, so the items
            // are re-read rather than shared.
            if (this._maske != XPMasken.DS_Userdefined_Maske && this._maske != XPMasken.DS__Undefiniert)
            {
                readMaske(this._maske);
            }
            else
            {
                foreach (XPComfoItem item in source.Items)
                {
                    // In design mode the source items are not added here.
                    if (!isDesignMode())
                    {
                        item._ownerComfo = this;
                        Items.Add(item);
                    }
                }
            }
            EndUpdate();
            this._iDefaultIndex = source._iDefaultIndex;            
            _sMaskenDataUserdef = source.getMaskenDaten();            
        }

        #region properties

        /// <summary>
        /// Hides the base Text. In checkbox mode, reading it rebuilds the checked-items summary and
        /// stores it in base.Text when it differs. Calls made through a base-typed reference bypass
        /// this.
        /// </summary>
        public string Text
        {
            get
            {
                try
                {
                    if (_withCheckboxes)
                    {
                        string t = getText();
                        if (base.Text != t)
                        {
                            base.Text = t;                            
                        }
                    }
                }
                catch { }                 
                return base.Text;
            }
            set
            {
                base.Text = value;                
            }
        }


        [Browsable(true)]
        [DefaultValue(ComfoBoxFilterType.None)]
        [Category("galvolin.ui")]
        [Description("Gibt zurück oder legt fest, welcher Filter angewendet wird.")]
        public ComfoBoxFilterType FilterType { get; set; }

        /// <summary>
        /// The text column's width depends on this flag, so the cache is invalidated and the widths
        /// are recalculated right away.
        /// </summary>
        [Browsable(false)]
        [EditorBrowsable(EditorBrowsableState.Never)]
        [DefaultValue(false)]
        public bool ShowAllData
        {
            get { return _showAllData; }
            set
            {
                _showAllData = value;
                recalc_done = false;
                calculateDropDownWidth(true);
            }
        }

        [DefaultValue(false)]
        [Category("galvolin.ui")]
        public bool OnlyListItemsAreValid
        {
            get { return _only_list_items_are_valid; }
            set { _only_list_items_are_valid = value; }
        }

        [DefaultValue(1)]
        [Category("galvolin.ui")]
        public int TextLines
        {
            get { return _text_lines; }
            // PerformLayout leads to OnLayout, which sets the edit height to _item_height *
            // TextLines in multi-line mode.
            set
            {
                _text_lines = value;
                PerformLayout();
            }
        }


        [DefaultValue(false)]
        [Category("galvolin.ui")]
        public bool UseOnlyFirstCol
        {
            get { return _useOnlyFirstCol; }
            set
            {
                _useOnlyFirstCol = value;
            }
        }

        [DefaultValue(false)]
        [Category("galvolin.ui")]
        public bool ErsterEintragLeer
        {
            get { return _ersterEintragLeer; }
            // Ignored while ErsterEintragAlle is set; clear that one first to switch. SetFirstItem
            // then adds or removes the empty entry.
            set
            {
                if (!ErsterEintragAlle)
                {
                    _ersterEintragLeer = value;
                    this.SetFirstItem();
                }
            }
        }

        [DefaultValue(false)]
        [Category("galvolin.ui")]
        public bool ErsterEintragAlle
        {
            get { return _ersterEintragAlle; }
            // Ignored while ErsterEintragLeer is set. SetFirstItem then adds or removes the "all"
            // entry using ErsterEintragAlleText.
            set
            {
                if (!ErsterEintragLeer)
                {
                    _ersterEintragAlle = value;
                    this.SetFirstItem();
                }
            }
        }

        [DefaultValue("Alle")]
        [Category("galvolin.ui")]
        public string ErsterEintragAlleText
        {
            get { return _ersterEintragAlleText; }
            set { _ersterEintragAlleText = value; }
        }

        [Browsable(true)]
        [DefaultValue(false)]
        [Category("galvolin.ui")]
        public bool Ziffernwahl
        {
            get { return _withNumSelect; }
            set { _withNumSelect = value; }
        }

        [DefaultValue(false)]
        [Category("galvolin.ui")]
        public bool MultiSelect
        {
            get { return _withCheckboxes; }
            // Turning checkboxes on forces DropDownList style and selects the first item if there
            // is one. The forced setDefaultSelection then checks the default item, if one is
            // configured.
            set
            {
                _withCheckboxes = value;
                if (_withCheckboxes)
                {
                    DropDownStyle = ComboBoxStyle.DropDownList;
                    if (Items.Count > 0)
                        SelectedIndex = 0;
                }
                setDefaultSelection(true);                
            }
        }

        internal string getMaskenDaten()
        {
            return _sMaskenDataUserdef;
        }

        public string MaskenDaten
        {
            // Write-only. The text is stored and parsed at once by readMaskenDataUserdef, which
            // replaces all current items.
            set
            {
                _sMaskenDataUserdef = value;
                readMaskenDataUserdef();
            }
        }


        [Browsable(false)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        [DefaultValue(ComfoBoxColorShape.Rectangle)]
        [Category("galvolin.ui")]
        public ComfoBoxColorShape ColorShape
        {
            get { return _color_shape; }
            set
            {
                _color_shape = value;
                // Refresh: um nur Items mit Color zu zeichnen
                Refresh();
            }
        }

        [Browsable(false)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        [DefaultValue(false)]
        [Category("galvolin.ui")]
        public bool DoNotScalImages
        {
            get { return _do_not_scale_images; }
            set
            {
                _do_not_scale_images = value;
                // Refresh: um die Items die ein Image haben neu zu zeichnen
                Refresh();
            }
        }

        #endregion

        protected override void OnFontChanged(EventArgs e)
        {
            // A new font changes every measured width, so the widths are recalculated with force.
            // The shadowed ItemHeight value is resynchronised from the base.
            base.OnFontChanged(e);
            calculateDropDownWidth(true);
            _item_height = base.ItemHeight;
        }

        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public new int ItemHeight
        {
            get { return this._item_height; }
            set
            {
                if (value < 5)
                {
                    value = 5;
                }
                this._item_height = value;
            }
        }

        private XPMasken readMaske(XPMasken iMaske)
        {
            _sFilenameComplete = "";
            _sFormatMaske = "";
            if (string.IsNullOrEmpty(_sFilename))
            {
                _sFilename = "";
                return iMaske;
            }

            string filePath = Path.Combine(RA.PoolPath, "mas", _sFilename);
            _sFilenameComplete = filePath;
            if (!File.Exists(filePath))
            {
                filePath = Path.Combine(RA.DatPath, "mas", _sFilename);
            }

            if (File.Exists(filePath))
            {
                string pfad = "";
                string name = "";

                string[] allLines;
                this.Items.Clear();
                // For file-backed lists, AutomatischAufklappen is read through
                // RA.GetProfileBoolean, first from user 0's masken.ini and then from the current
                // user's file, with the first result passed as the fallback.
                if (iMaske != XPMasken.DS_Userdefined_Maske)
                {
                    string sMaskenIni = UIGlobalVars.SplitFile(_sFilename, ref pfad, ref name);
                    // default
                    bool autoAufVoreinstellung = RA.GetProfileBoolean(sMaskenIni, "AutomatischAufklappen", false, RA.DatPath + "\\benutzer\\0\\masken.ini");
                    // user-specific
                    _bAutomAufklappen = RA.GetProfileBoolean(sMaskenIni, "AutomatischAufklappen", autoAufVoreinstellung,
                                     RA.DatPath + "\\benutzer\\" + RA.UserNumber.ToString() + "\\masken.ini");
                }
                else
                {
                    if (getIntFormatValues("AutoAuf=", _sFormatMaske) > 0)
                    {
                        _bAutomAufklappen = true;
                    }
                }

                // The list files are read as Windows-1252 text.
                allLines = File.ReadAllLines(filePath, Encoding.GetEncoding(1252));

                if (allLines.Count() > 0)
                {
                    _sFormatMaske = allLines[0];
                    _withNumSelect = getIntFormatValues("ZWahl=", _sFormatMaske) > 0;
                    _iDefaultIndex = getIndexFormatValues("Default=", _sFormatMaske);
                    BeginUpdate();
                    for (int count = 1; count < allLines.Count(); count++)
                    {
                        if (allLines[count].Length > 0)
                        {
                            XPComfoItem item = new XPComfoItem(this, allLines[count]);
                            Add(item);
                        }
                    }
                    EndUpdate();
                }
                _maske = iMaske;
            }
            return _maske;
        }

        /// <summary>
        /// Re-reads the current list and applies the default selection. _init is raised temporarily
        /// so the unforced setDefaultSelection call takes effect.
        /// </summary>
        internal void reloadMaske()
        {
            this._init = true;
            this.readMaske(this._maske);
            this.setDefaultSelection(false);
            this._init = false;
        }

        [Category("galvolin.ui")]
        [Browsable(false)]
        public bool NoEdit
        {
            get { return _noEdit; }
            set { _noEdit = value; }
        }

        [Category("galvolin.ui")]
        [Browsable(false)]
        public bool NoMove
        {
            get { return _noMove; }
            set { _noMove = value; }
        }

        [Category("galvolin.ui")]
        [Browsable(false)]
        public bool NoInsert
        {
            get { return _noInsert; }
            set { _noInsert = value; }
        }

        [Category("galvolin.ui")]
        [Browsable(false)]
        public bool NoDel
        {
            get { return _noDel; }
            set { _noDel = value; }
        }

        [Category("galvolin.ui")]
        [DefaultValue(false)]
        public bool MultiLine
        {
            get { return this._multiLine; }
            // Only refreshes and re-lays out after creation. Before that, OnCreateControl's layout
            // picks up the value.
            set
            {
                this._multiLine = value;
                if (!this._init)
                {
                    RefreshItems2();
                    PerformLayout();
                }
            }
        }

        internal void readMaskenInfos(string sFormatString)
        {
            //                <C> <Bez/Definition>                                          <D1/Komment>                             <D2 MaskenFormat>  <D3 UserDef> 
            //DS_Sitzung_Maske       RAP/RAL\DS_Sitzung_Maske.txt      /Neu: Berichtstermin HA Schuld. Wird beim einfuegen einer Beratungsunterlage angelegt.	ZWahl=1

            _sComment = getComment(sFormatString);
            // The format part is the third tab-separated field. A string with fewer than two tabs
            // yields "", and the whole string is then parsed as the format.
            string sFormat = getFormat(sFormatString);
            if (sFormat.Length == 0)
            {
                // nicht eingetragene Maske:
                sFormat = sFormatString;
            }

            // Missing numeric keys parse to 0, so MaxRows falls to 0 rather than keeping its -1
            // default. Missing string keys become "".
            _iMaxRows = getIntFormatValues("MaxRows=", sFormat);
            _sMaxLength = getFormatValues("MaxLength=", sFormat);
            _sName = getFormatValues("Name=", sFormat);
            _sSource = getFormatValues("Source=", sFormat);
            _sColCaptions = getFormatValues("ColCaptions=", sFormat);
            _iCols = getIntFormatValues("Cols=", sFormat);
            _iTextCol = getIntFormatValues("TextCol=", sFormat);
            _iColorCol = getIntFormatValues("ColorCol=", sFormat);
            _noEdit = (getIntFormatValues("NotEdit=", sFormat) == 0) ? false : true;
            _noMove = (getIntFormatValues("NotMove=", sFormat) == 0) ? false : true;
            _noInsert = (getIntFormatValues("NotInsert=", sFormat) == 0) ? false : true;
            _noDel = (getIntFormatValues("NotDel=", sFormat) == 0) ? false : true;
            _multiLine = (getIntFormatValues("MultiLine=", sFormat) == 0) ? false : true;
            _sValidChars = getFormatValues("ValidChars=", sFormat);
            _sColAttrib = getFormatValues("ColAttrib=", sFormat);
            if (!string.IsNullOrEmpty(_sColAttrib))
            {
                string[] tokens = _sColAttrib.Split(new char[] { '#' });        
            }

            // View= lists 1-based columns joined by '+'. For example, "1+3" appends 1 and 3, and
            // non-numeric parts are skipped. The numbers are appended to whatever _visibleCols
            // already holds.
            string view_cols = getFormatValues("View=", sFormat);
            if (!string.IsNullOrEmpty(view_cols))
            {
                string[] sdtokens = view_cols.Split('+');
                foreach (string s in sdtokens)
                {
                    int cVis;
                    if (int.TryParse(s, out cVis))
                    {
                        _visibleCols.Add(cVis);
                    }
                }
            }

            // Search paths and extensions only make sense when a text column names the file.
            // Without one they are all emptied, so GetFilePath has nothing left over to resolve.
            if (_iTextCol > 0)
            {
                _sExt = getFormatValues("Ext=", sFormat);
                _sExt2 = getFormatValues("Ext2=", sFormat);
                _sExt3 = getFormatValues("Ext3=", sFormat);
                _sSearch = getFormatValues("Search=", sFormat);
                _sSearch2 = getFormatValues("Search2=", sFormat);
                _sSearch3 = getFormatValues("Search3=", sFormat);
            }
            else
            {
                // Text:
                _sExt = "";
                _sExt2 = "";
                _sExt3 = "";
                _sSearch = "";
                _sSearch2 = "";
                _sSearch3 = "";
            }
        }

        internal int readUserData()
        {
            if (_sMaskenDataUserdef.Length > 0)
            {
                // The split is on Environment.NewLine, so "fmt\r\nA\r\nB\r\n" gives fmt, A, B and
                // "". The trailing empty token is then dropped, and only A and B are added.
                string[] tokens = _sMaskenDataUserdef.Split(new String[] { Environment.NewLine }, StringSplitOptions.None);
                readMaskenInfos(tokens[0]);
                _withNumSelect = getIntFormatValues("ZWahl=", tokens[0]) > 0;
                int iEndCount = 0;
                if (tokens.Count() > 1)
                {
                    // der letzte Eintrag ist evtl. leer
                    if (tokens[tokens.Count() - 1].Length == 0)
                    {
                        iEndCount = 1;
                    }
                }
                BeginUpdate();
                for (int count = 1; count < tokens.Count() - iEndCount; count++)
                {
                    Add(tokens[count]);
                }
                EndUpdate();
            }
            return 0;
        }

        /// <summary>
        /// Returns the text from the first '/' to the end, slash included; "x\ty/z" gives "/z". A
        /// slash at position 0, or no slash at all, gives "".
        /// </summary>
        private static string getComment(string sValue)
        {
            try
            {
                int count = sValue.IndexOf("/");
                if (count > 0)
                {
                    return sValue.Substring(count);
                }
            }
            catch (Exception ex)
            {
                Logger.AppendEx(ex);
            }
            return "";
        }

        /// <summary>
        /// Returns the text between the second and third tab, or from the second tab to the end
        /// when there is no third tab. For example, "a\tb\tc\td" yields "c". Fewer than two tabs
        /// yields "".
        /// </summary>
        private static string getFormat(string sValue)
        {
            //DS_Sitzung_Maske	RAP/RAL\DS_Sitzung_Maske.txt	Neu: Berichtstermin HA Schuld. Wird beim einfuegen einer Beratungsunterlage angelegt.	Code=Maske=2	ZWahl=0
            //----------------0--------------------------------1----------------------------------------------------------------------------------------------2---------
            try
            {
                int count = sValue.IndexOf("\t");
                if (count > -1)
                {
                    count = sValue.IndexOf("\t", count + 1);       // 2. Tab

                    if (count > -1)
                    {
                        int count2 = sValue.IndexOf("\t", count + 1);       // 3. Tab 
                        if (count2 > -1)
                        {
                            return sValue.Substring(count + 1, count2 - count - 1);
                        }
                        else
                        {
                            return sValue.Substring(count + 1);
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                Logger.AppendEx(ex);
            }
            return "";
        }

        /// <summary>
        /// Finds the first plain-substring occurrence of the key and returns the text after it up
        /// to the next ';' or the end of the line. For example, key "TextCol=" in
        /// "Cols=3;TextCol=2" gives "2". A missing key gives "", and since there is no delimiter
        /// check before the key, a key that is the tail of a longer key name matches that one too.
        /// </summary>
        internal static string getFormatValues(string sFormat, string sZeile)
        {
            try
            {
                int count = sZeile.IndexOf(sFormat);
                if (count > -1)
                {
                    if (sZeile.IndexOf(';', count + 1) > -1)
                    {
                        return sZeile.Substring(count + sFormat.Length,
                            sZeile.IndexOf(';', count) - (count + sFormat.Length));
                    }
                    else
                    {
                        return sZeile.Substring(count + sFormat.Length,
                            sZeile.Length - (sFormat.Length + count));
                    }
                }
            }
            catch (Exception ex)
            {
                Logger.AppendEx(ex);
            }
            return "";
        }

        /// <summary>
        /// int.TryParse leaves 0 on failure, so a missing or non-numeric value returns 0.
        /// </summary>
        internal static int getIntFormatValues(string sFormat, string sZeile)
        {
            int retValue;
            int.TryParse(
                getFormatValues(sFormat, sZeile),
                out retValue);
            return retValue;
        }

        /// <summary>
        /// A missing key returns -1. A present but non-numeric value returns 0, because TryParse
        /// overwrites the -1 with 0 on failure.
        /// </summary>
        internal static int getIndexFormatValues(string sFormat, string sZeile)
        {
            string indexString = getFormatValues(sFormat, sZeile);
            int result = -1;
            if (!string.IsNullOrEmpty(indexString))
            {
                int.TryParse(indexString, out result);
            }
            return result;
        }

        internal void readMaskenDataUserdef()
        {
            try
            {
                Items.Clear();
                if (_sMaskenDataUserdef.Length > 0)
                {
                    string[] tokens = _sMaskenDataUserdef.Split(new String[] { Environment.NewLine }, StringSplitOptions.None);
                    readMaskenInfos(tokens[0]);

                    // der letzte Eintrag ist evtl. leer
                    int iEndCount = 0;
                    if (tokens.Count() > 1)
                    {
                        if (tokens[tokens.Count() - 1].Length == 0)
                        {
                            iEndCount = 1;
                        }
                    }

                    BeginUpdate();
                    // mit 1 anfangen, da Zeile 0 FormatString enthält
                    for (int count = 1; count < tokens.Count() - iEndCount; count++)
                    {
                        Add(tokens[count]);
                    }
                    EndUpdate();
                }
            }
            catch (Exception ex)
            {
                Logger.AppendEx(ex);
            }
        }

        /// <summary>
        /// Creates the one-second buffer timer on first use. It stays stopped until OnKeyUp starts
        /// it.
        /// </summary>
        private void init_timer()
        {
            if (inputTimer == null)
            {
                inputTimer = new Timer();
                inputTimer.Tick += new EventHandler(inputTimer_Tick);
                inputTimer.Interval = 1000;
                inputTimer.Enabled = false;
            }
        }
        /// <summary>
        /// Fires one second after the first buffered digit and forgets the buffer, ending the
        /// current number entry.
        /// </summary>
        private void inputTimer_Tick(object sender, System.EventArgs e)
        {          
            inputTimer.Stop();
            inputString = "";
        }

        /// <summary>
        /// Intercepts special keys first: Shift+F3 shows a diagnostic box, F3 toggles the all-data
        /// view and reopens the list, Up and Down step over disabled or filtered items, Space
        /// toggles the current checkbox, and Tab is passed on. Keys not suppressed then reach the
        /// base handler, the filter update and the auto-open logic. Any exception is logged.
        /// </summary>
        protected override void OnKeyDown(KeyEventArgs e)
        {
            try
            {
                switch (e.KeyCode)
                {
                    case Keys.F3:
                        if (e.Shift)
                        {
                            string test = "Maske=" + this._sEnum + this._sFilename + "\nZiffernwahl=" + this._withNumSelect.ToString()
                                + "\nCols=" + this._iCols.ToString() + "\nCount=" + Items.Count.ToString() + " \n" + RA.PoolPath;
                            test += "\nui-Version="+FileVersionInfo.GetVersionInfo(UIGlobalVars.mAssembly.Location).ProductVersion;
                            if (this.Parent != null)
                            {
                                test += "\nParent: " + this.Parent.GetType().FullName;
                                if (this.Parent.Parent != null)
                                {
                                    test += "\nParent2: " + this.Parent.Parent.GetType().FullName;
                                    if (this.Parent.Parent.Parent != null)
                                    {
                                        test += "\nParent3: " + this.Parent.Parent.GetType().FullName;
                                    }
                                }
                            }
                            MessageBox.Show(this, test, ".Net " + this.GetType().FullName, MessageBoxButtons.OK, MessageBoxIcon.Information);
                            base.OnKeyDown(e);
                        }
                        else
                        {
                            // Writes the field directly rather than through ShowAllData, then
                            // closes and reopens the list so the rows are drawn in the other mode.
                            _showAllData = !_showAllData;
                            e.Handled = true;
                            e.SuppressKeyPress = true;
                            if (DroppedDown)
                            {
                                RefreshItems2();
                                this.DroppedDown = false;
                            }
                            DoDropDown();
                            return;
                        }
                        break;
                    // Up and Down are suppressed so the base combo does not also move.
                    // getNextEnabledItem(false) searches toward index 0, and it returns the
                    // current index when nothing suitable is found.
                    case Keys.Up:
                        if (SelectedIndex > 0)
                        {
                            int iindex = getNextEnabledItem(false);
                            if (iindex > -1)
                            {
                                SetSelectedIndex(iindex);
                            }
                        }
                        e.Handled = true;
                        e.SuppressKeyPress = true;
                        break;
                    case Keys.Down:
                        if (SelectedIndex < (Items.Count + 1))
                        {
                            int iindex = getNextEnabledItem(true);
                            if (iindex > -1)
                            {
                                SetSelectedIndex(iindex);
                            }
                        }
                        e.Handled = true;
                        e.SuppressKeyPress = true;
                        break;
                    case Keys.Space:
                        // Space toggles the selected item's checkbox once, through the oneToggle
                        // gate, and is consumed so the edit text is not changed.
                        if (_withCheckboxes)
                        {
                            oneToggle = true;
                            toggleChecked(SelectedIndex);
                            e.Handled = true;
                            e.SuppressKeyPress = true;                            
                            RefreshItems2();
                            return;
                        }
                        break;
                    case Keys.Tab:
                        base.OnKeyDown(e);
                        // In single-line mode Tab is marked handled after the base has seen it.
                        // Multi-line mode lets it continue.
                        if (!_multiLine)
                        {
                            e.Handled = true;
                            e.SuppressKeyPress = true;
                        }
                        break;
                }
                if (!e.SuppressKeyPress)
                {
                    base.OnKeyDown(e);
                    // handling for masks with auto-completion support
                    if (!MultiSelect && !e.Handled
                    && e.KeyCode != Keys.Space && e.KeyCode != Keys.Return && e.KeyCode != Keys.Tab
                    && e.KeyCode != Keys.Right && e.KeyCode != Keys.Left)
                    {
                        if ((!e.Alt && !e.Control) || e.KeyCode == Keys.Delete)
                        {
                            string f = _filter;
                            // In DropDownList style, letter keys append their key name (A..Z) to
                            // the filter and any other key resets it. The list is refreshed only
                            // when a filter type is set and the filter changed.
                            if (DropDownStyle == ComboBoxStyle.DropDownList)
                            {
                                if (e.KeyCode >= Keys.A && e.KeyCode <= Keys.Z)
                                {
                                    _filter = _filter + e.KeyCode.ToString();
                                }
                                else
                                {
                                    _filter = "";
                                }
                                if (FilterType != ComfoBoxFilterType.None)
                                {
                                    if (f != _filter)
                                    {
                                        RefreshItems2();
                                    }
                                }
                            }
                            somekeyPressed = true;
                        }
                    }

                    // handling for Auto-Aufklappen
                    if (!MultiSelect && DropDownStyle == ComboBoxStyle.DropDown)
                    {
                        if ((_bAutomAufklappen || FilterType != ComfoBoxFilterType.None))
                        {
                            if (!DroppedDown && e.KeyCode != Keys.None && e.KeyCode != Keys.Return && e.KeyCode != Keys.Tab)
                            {
                                DoDropDown();
                            }
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                Logger.AppendEx(ex);
            }
        }

        /// <summary>
        /// True when the tested text is empty or every character of Text is 0-9. For example, "12"
        /// gives true and "1a" gives false. The emptiness check uses the digit buffer in
        /// DropDownList style and Text otherwise, and any exception keeps the result true.
        /// </summary>
        private bool justnums()
        {
            bool retout = true;
            try
            {
                string txt;
                if (DropDownStyle == ComboBoxStyle.DropDownList)
                {
                    txt = inputString;
                }
                else
                {
                    txt = Text;
                }
                if (!string.IsNullOrEmpty(txt))
                {
                    string t = this.Text;
                    for (int i = 0; i < t.Length; i++)
                    {
                        char c = t[i];
                        if (c < '0' || c > '9')
                        {
                            retout = false;
                            break;
                        }
                    }
                }
            }
            catch { }
            return retout;
        }


        /// <summary>
        /// When the caret has moved since the last call, the whole text becomes the filter and the
        /// list is refreshed. In numeric mode the refresh is skipped while the text starts with a
        /// digit and the caret is past position 0. The caret is restored afterwards because
        /// refreshing can move it.
        /// </summary>
        private void _CheckCaretPosition()
        {
            try
            {
                if (caretPosition != this.SelectionStart)
                {
                    // caretPosition geändert - neue Berechnung    
                    caretPosition = this.SelectionStart;
                    _filter = base.Text;
                    if (!this._withNumSelect ||
                        (caretPosition > 0 && this.Text[0] > '9')
                        || (caretPosition == 0))
                    {
                        RefreshItems2();
                    }
                    SelectionStart = caretPosition;
                }
            }
            catch (System.Exception)
            {
                // do nothing
            }
        }


        /// <summary>
        /// Empty text clears the filter and shows every item. Otherwise, keys outside
        /// keysNotToFilter without Ctrl either feed number entry or, when the input is not a
        /// number, make the typed text the filter. The filter is applied only when FilterType is
        /// not None.
        /// </summary>
        protected override void OnKeyUp(KeyEventArgs e)
        {
            bool bForce = false; // für Backspace etc.
            base.OnKeyUp(e);

            if (string.IsNullOrEmpty(base.Text))
            {
                try
                {
                    _filter = "";
                    RefreshItems2();
                }
                catch
                { }
            }
            else
            {
                if (!keysNotToFilter.Contains(e.KeyCode) && !e.Control)
                {
                    if (_withNumSelect)
                    {
                        if (DropDownStyle == ComboBoxStyle.DropDownList)
                        {
                            // inputString bilden:
                            string sKey = e.KeyCode.ToString();
                            // The last character of the key name is the digit, so both D3 and
                            // NumPad3 add "3".
                            inputString = inputString + sKey[sKey.Length - 1];

                            init_timer();
                            if (!inputTimer.Enabled)
                            {
                                inputTimer.Start();
                            }

                            if (inputTimer != null && inputTimer.Enabled)
                            {
                                findNum();
                            }
                        }
                        else if (justnums())
                        {
                            findNum();
                        }
                        else
                        {
                            bForce = true;
                        }
                    }
                    else
                    {
                        bForce = true;
                    }
                    if (bForce && FilterType != ComfoBoxFilterType.None)
                    {
                        _filter = base.Text;
                        // Runs the refresh through Invoke with the ri delegate. Invoke waits for
                        // the call to finish before returning.
                        this.Invoke(new ri(RefreshItems2));
                    }
                }
            }
        }

        private delegate void ri();

        /// <summary>
        /// Records focus for drawing and the label timer. In MultiSelect mode with an "all" entry
        /// whose text is shown, the first item is selected. Editable single-line lists with
        /// auto-open then drop down after the usual delay.
        /// </summary>
        protected override void OnGotFocus(EventArgs e)
        {
            base.OnGotFocus(e);
            _have_focus = true;
            if (MultiSelect && _ersterEintragAlle && Text == _ersterEintragAlleText)
            {
                SelectedIndex = 0;
            }
            if (!_multiLine && _bAutomAufklappen && !DroppedDown &&
                DropDownStyle != ComboBoxStyle.DropDownList)
            {
                DoDropDown();
            }
            this.Invalidate();
        }
        private bool _have_focus;

        /// <summary>
        /// Losing focus lets the multi-line overlay label show the text again.
        /// </summary>
        protected override void OnLostFocus(EventArgs e)
        {
            base.OnLostFocus(e);
            _have_focus = false;
            multiline_invalidate();
        }

        protected override void OnValidated(EventArgs e)
        {
            base.OnValidated(e);
            multiline_invalidate();
        }

        /// <summary>
        /// In multi-line mode, a borderless child Label laid over the edit area shows the wrapped
        /// text from getText. It is created once, anchored on all sides and sized to leave room for
        /// the scrollbar. The 150 ms timer then brings it to the front if the control does not have
        /// focus.
        /// </summary>
        private void multiline_invalidate()
        {
            if (this._multiLine)
            {
                // neu?
                if (_multiline_label == null)
                {
                    _multiline_label = new Label()
                    {
                        Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right,
                        AutoSize = false,
                        BackColor = this.BackColor,
                        BorderStyle = BorderStyle.None,
                        Font = this.Font,
                        Location = new System.Drawing.Point(1, 3),
                    };
                    this.Controls.Add(_multiline_label);
                    _multiline_label.Click += new EventHandler(_multiline_label_Click);
                    _multiline_label.Paint += new PaintEventHandler(_multiline_label_Paint);
                }
                // vorhanden
                if (_multiline_label != null)
                {
                    _multiline_label.Text = getText();

                    _multiline_label.Visible = true;
                    _multiline_label.Size = new Size(this.Width - SystemInformation.VerticalScrollBarWidth - 1, this.Height - 4);


                    if (multiline_timer == null)
                    {
                        multiline_timer = new Timer() { Interval = 150 };
                        multiline_timer.Tick += new EventHandler(Multiline_timer_Tick);
                    }
                    multiline_timer.Enabled = true;
                }
            }
        }

        /// <summary>
        /// Each paint of the label re-arms the bring-to-front timer.
        /// </summary>
        void _multiline_label_Paint(object sender, PaintEventArgs e)
        {
            multiline_timer.Enabled = true;
        }


        /// <summary>
        /// Clicking the overlay hides it and focuses the combo, so the user edits the real text
        /// underneath.
        /// </summary>
        void _multiline_label_Click(object sender, EventArgs e)
        {
            _multiline_label.Visible = false;
            this.Focus();
        }

        private Label _multiline_label;

        private Timer multiline_timer;

        /// <summary>
        /// One-shot: stops itself, and only redraws and raises the label while the control has no
        /// focus, so the label never covers text being edited.
        /// </summary>
        void Multiline_timer_Tick(object sender, EventArgs e)
        {
            multiline_timer.Enabled = false;
            if (!_have_focus)
            {
                _multiline_label.Refresh();
                _multiline_label.BringToFront();
            }
        }

        /// <summary>
        /// Opens the list after 200 ms instead of at once. Calls within that window just re-enable
        /// the same timer, and the tick checks DroppedDown again before opening.
        /// </summary>
        protected void DoDropDown()
        {
            if (!DroppedDown)
            {
                if (dropdown_timer == null)
                {
                    dropdown_timer = new Timer() { Interval = 200 };
                    dropdown_timer.Tick += new EventHandler(dropdown_timer_Tick);
                }
                dropdown_timer.Enabled = true;
            }
        }
        private Timer dropdown_timer;

        void dropdown_timer_Tick(object sender, EventArgs e)
        {
            dropdown_timer.Enabled = false;
            if (!DroppedDown)
            {
                this.DroppedDown = true;
            }
        }

        /// <summary>
        /// On leaving, single-line mode writes the summary text into base.Text, and multi-line mode
        /// refreshes the overlay. With OnlyListItemsAreValid set, text that matches no item's
        /// ToString() is cleared and the selection is removed. The match ignores case and
        /// surrounding spaces, so " abc " is accepted for an item "ABC".
        /// </summary>
        protected override void OnLeave(EventArgs e)
        {
            try
            {
                if (_multiLine)
                {
                    multiline_invalidate();
                }
                else
                {
                    base.Text = getText();
                }

                // check if the entered item is in the item list
                if (_only_list_items_are_valid)
                {
                    for (int count = 0; count < Items.Count; count++)
                    {
                        string c = Items[count].ToString();
                        if (String.Compare(Text.Trim(), c, true) == 0)
                        {
                            // we are good
                            return;
                        }
                    }
                    Text = "";
                    if (_multiLine)
                    {                        
                        _multiline_label.Text = "";
                    }
                    SelectedIndex = -1;
                }

            }
            catch (Exception ex)
            {
                Logger.AppendEx(ex);
            }
        }

        /// <summary>
        /// somekeyPressed is reset before the base handler runs. In checkbox mode, a selection
        /// change outside a WndProc refresh and with no toggle pending toggles the selected item,
        /// with oneToggle guarding against a second toggle from the same change.
        /// </summary>
        protected override void OnSelectedIndexChanged(EventArgs e)
        {                        
            try
            {
                somekeyPressed = false;
                base.OnSelectedIndexChanged(e);

                multiline_invalidate();
                
                if (_withCheckboxes && !doRepaint && !somekeyPressed && !oneToggle)
                {
                    oneToggle = true;                    
                    toggleChecked(SelectedIndex);
                   
                }
            }
            catch (Exception err)
            {
                Logger.AppendEx(err);
            }
        }

        /// <summary>
        /// After opening, WM_SETCURSOR is sent to the owning form outside the designer. In checkbox
        /// mode bDropDown is set so that WndProc handles the list's messages while it is open.
        /// </summary>
        protected override void OnDropDown(EventArgs e)
        {
            try
            {
                base.OnDropDown(e);
                if (!isDesignMode())
                {
                    Form f = this.FindForm();
                    if (f != null)
                    {
                        Win32API.SendMessage(f.Handle, MSG.WM_SETCURSOR, 0, 0);
                    }
                }
                if (_withCheckboxes)
                {
                    bDropDown = true;
                }
            }
            catch (Exception ex)
            {
                Logger.AppendEx(ex);
            }
        }

        protected override void OnDropDownClosed(EventArgs e)
        {
            try
            {
                base.OnDropDownClosed(e);
                bDropDown = false;
            }
            catch (Exception ex)
            {
                Logger.AppendEx(ex);
            }
        }

        /// <summary>
        /// Findet das Item in FlexibleComfoListe, dessen Item-Spalte von iCol mit dem String
        /// gefunden bzw. enthält.
        /// </summary>
        /// <param name="iStartIndex">der Index der FlexibleComboListe, ab welchem gesucht wird.<br />
        /// Die Suche schließt diesen Wert ein.</param>
        /// <param name="sSearchString">der zu suchende String.</param>
        /// <param name="iExact">wird nicht ausgewertet.</param>
        /// <param name="iCol">Spaltenindex</param>
        /// <returns>Index wenn der entsprechende Eintrag gefunden wird oder -1</returns>
        public int FindStringCol(int iStartIndex, string sSearchString, int iExact, int iCol)
        {
            // Matches case-insensitively on the start of cell iCol (0-based), from position
            // iStartIndex on. The first prefix match is remembered, but an exact match replaces it
            // and ends the search. With cells "Abc" then "Ab", searching "ab" returns 1. An empty
            // search or any exception returns -1.
            try
            {
                int iCount = 0;

                int iLen = sSearchString.Length;
                int iRetValue = -1;
                string sSearchLower = sSearchString.ToLower();
                if (iLen == 0)
                {
                    return -1;
                }

                foreach (XPComfoItem item in Items)                
                {
                    if (iCount >= iStartIndex)
                    {
                        if (item.Cells != null && item.Cells.Length > iCol &&
                            item.Cells[iCol].Length >= iLen &&
                                sSearchLower == item.Cells[iCol].Substring(0, iLen).ToLower())
                        {
                            if (iRetValue == -1)
                            {
                                iRetValue = iCount;
                            }
                            if (item.Cells[iCol].Length == iLen)
                            {
                                // exakte Übereinstimmung
                                iRetValue = iCount;
                                break;
                            }
                        }
                    }
                    iCount++;
                }
                return iRetValue;
            }
            catch
            {
                return -1;
            }
        }

        /// <summary>
        /// Findet das Item in FlexibleComfoListe, dessen Item-Spalte von iCol mit dem String
        /// gefunden bzw. enthält.
        /// </summary>
        /// <param name="iStartIndex">der Index der FlexibleComboListe, ab welchem gesucht wird.<br />
        /// Die Suche schließt diesen Wert ein.</param>
        /// <param name="sSearchString">der zu suchende String.</param>
        /// <param name="iExact">wird nicht ausgewertet.</param>
        /// <returns>Index wenn der entsprechende Eintrag gefunden wird oder -1</returns>
        public int FindString(int iStartIndex, string sSearchString, int iExact)
        {
            // Prefix matching runs against the whole item text, while the exact-match test that
            // ends the search compares against the first cell only. Otherwise it behaves as
            // FindStringCol: first prefix match, replaced by an exact match, -1 for empty input or
            // an exception.
            try
            {
                int iCount = 0;

                int iLen = sSearchString.Length;
                int iRetValue = -1;
                string sSearchLower = sSearchString.ToLower();

                if (iLen == 0)
                {
                    return -1;
                }

                foreach (XPComfoItem item in Items)
                {
                    if (iCount >= iStartIndex)
                    {
                        if (item.Text.Length >= iLen &&
                            sSearchLower == item.Text.Substring(0, iLen).ToLower())
                        {
                            if (iRetValue == -1)
                            {
                                iRetValue = iCount;
                            }
                            if (sSearchLower == item.Cells[0].ToLower())
                            {
                                // exakte Übereinstimmung
                                iRetValue = iCount;
                                break;
                            }
                        }       
                    }
                    iCount++;
                }
                return iRetValue;
            }
            catch
            {
                return -1;
            }
        }

        /// <summary>
        /// Builds the text shown for the current state. In checkbox mode it is the checked items
        /// joined by ", " with tabs turned into spaces. When the first checked item is the "all"
        /// text, only that is returned. When adding another item would reach width - 20 pixels, "
        /// u.a." is appended instead. Outside checkbox mode it returns the first column or the base
        /// text, and any exception returns the base text.
        /// </summary>
        private string getText()
        {
            try
            {
                if (isDesignMode())
                {
                    return "";
                }
                bool first = true;
                if (_withCheckboxes)
                {
                    List<XPComfoItem> items = GetCheckedItems();
                    if (items.Count > 0)
                    {
                        string text = "";
                        foreach (XPComfoItem item in items)
                        {
                            string txt;
                            txt = item.Text.Replace("\t", " ");
                            if (first)
                            {
                                first = false;
                                if (txt == ErsterEintragAlleText.Replace("\t", " "))
                                {
                                    text = txt;
                                    break;
                                }
                            }
                            if (this.MeasureString((text + txt).ToString() + " u.a.").Width < this.Width - 20)
                            {
                                text = text + txt + ", ";
                            }
                            else
                            {
                                // TrimEnd removes every trailing comma and space, so "A, B, "
                                // becomes "A, B" before the suffix is added.
                                text = text.TrimEnd(", ".ToCharArray());
                                text += "  u.a.";
                                break;
                            }
                        }
                        if (!string.IsNullOrEmpty(text))
                        {
                            text = text.TrimEnd(", ".ToCharArray());
                        }
                        return text;
                    }
                    else
                        return "";
                }
                else
                {
                    // Items hold their columns separated by tabs, so the part before the first tab
                    // is the first column.
                    if (_useOnlyFirstCol && DropDownStyle == ComboBoxStyle.DropDownList)
                    {
                        if (!string.IsNullOrEmpty(base.Text))
                        {
                            return base.Text.Split(new char[] { '\t' })[0] as string;
                        }
                        return "";
                    }
                    else
                        return base.Text;
                }
            }
            catch
            {
                return base.Text;
            }

        }

        /// <summary>
        /// Acts only once the typed number has as many digits as the item count. With 25 items, "7"
        /// waits, while "07" opens the list and selects index 6. A value above zero resets the
        /// buffer and the filter and selects n - 1. For "30" with 25 items, SetSelectedIndex clears
        /// the selection. Returns true only when a selection was made.
        /// </summary>
        private bool findNum()
        {            
            bool retOut = false;
            string txt;
            if (DropDownStyle == ComboBoxStyle.DropDownList)
            {
                txt = inputString;
            }
            else
            {
                txt = Text;
            }

            int n;
            if (int.TryParse(txt, out n))
            {
                if (txt.Length == Items.Count.ToString().Length)
                {
                    DoDropDown();

                    if (n > 0)
                    {
                        if (inputTimer != null)
                            inputTimer.Stop();
                        inputString = "";
                        _filter = "";
                        RefreshItems2();
                        SetSelectedIndex(n - 1);
                        retOut = true;
                    }

                    if (!_withCheckboxes)
                    {
                        this.Invalidate();
                        DoDropDown();
                    }

                }
            }
            return retOut;
        }


        /// <summary>
        /// Any index outside 0..Count-1, or a failure while setting it, clears the selection (-1).
        /// The caret is then moved to the end of the new text.
        /// </summary>
        private void SetSelectedIndex(int value)
        {
            try
            {
                if (value > -1 && value < Items.Count)
                {
                    SelectedIndex = value;    
                }
                else
                {
                    SelectedIndex = -1;      
                }
            }
            catch
            {
                SelectedIndex = -1;  
            }
            if (!string.IsNullOrEmpty(base.Text) && base.Text.Length > 0)
            {
                try
                {
                    this.SelectionStart = base.Text.Length;
                }
                catch
                {
                }
            }
        }

        /// <summary>
        /// Indexes out of range count as visible. Non-item entries are wrapped temporarily so the
        /// same filter rules apply.
        /// </summary>
        private bool isItemVisible(int index)
        {
            if (index < 0 || index >= Items.Count)
            {
                return true;
            }
            if (Items[index] is XPComfoItem)
            {
                return isItemVisible(Items[index] as XPComfoItem);
            }
            else
            {
                return isItemVisible(new XPComfoItem(Items[index] as string));
            }
        }

        /// <summary>
        /// Filtering applies only to editable styles without MultiSelect, and DropDownList or
        /// MultiSelect always show everything. Matching ignores case in the current culture. An
        /// empty filter shows every item, because StartsWith("") is true and IndexOf("") is 0.
        /// </summary>
        private bool isItemVisible(XPComfoItem item)
        {            
            if (item == null || MultiSelect ||
                DropDownStyle == ComboBoxStyle.DropDownList)
            {
                return true;
            }
            switch (this.FilterType)
            {
                case ComfoBoxFilterType.FirstColumn:
                    if (item.Cells[0].StartsWith(_filter, StringComparison.CurrentCultureIgnoreCase))
                    {               
                        return true;
                    }
                    break;
                case ComfoBoxFilterType.FirstColumnSubstring:
                    if (item.Cells[0].IndexOf(_filter, StringComparison.CurrentCultureIgnoreCase) >= 0)
                    {
                        return true;
                    }
                    break;
                case ComfoBoxFilterType.AnyColumn:
                    foreach (string text in item.Cells)
                    {
                        if (text.StartsWith(_filter, StringComparison.CurrentCultureIgnoreCase))
                        {
                            return true;
                        }
                    }
                    break;
                case ComfoBoxFilterType.AnyColumnSubstring:
                    foreach (string text in item.Cells)
                    {
                        if (text.IndexOf(_filter, StringComparison.CurrentCultureIgnoreCase) >= 0)
                        {
                            return true;
                        }
                    }
                    break;
                default:
                    // no filter, everything OK
                    return true;
            }
            // all filter checks used, no item found
            return false;
        }


        /// <summary>
        /// An item is selectable with the keys only if its enabled flag is set and the current
        /// filter shows it.
        /// </summary>
        private bool isItemEnabled(int index)
        {
            object i = Items[index];
            XPComfoItem item;
            if (i is XPComfoItem)
            {
                item = i as XPComfoItem;
            }
            else
            {
                item = new XPComfoItem(i as string);
            }

            if (item != null && item.bItemEnabled && isItemVisible(item))
            {
                return true;
            }
            else
            {
                return false;
            }

        }

        /// <summary>
        /// bUp true searches toward higher indexes, which the Down key uses. If nothing qualifies,
        /// the current index is returned, and -1 only on an exception. With index 2 selected and
        /// items 3 and 4 disabled, a forward search returns 5.
        /// </summary>
        private int getNextEnabledItem(bool bUp)
        {
            try
            {
                if (bUp)
                {
                    for (int i = this.SelectedIndex + 1; i < Items.Count; i++)
                    {
                        if (isItemEnabled(i))
                        {
                            return i;
                        }
                    }
                    return this.SelectedIndex;
                }
                else
                {
                    for (int i = this.SelectedIndex - 1; i >= 0; i--)
                    {
                        if (isItemEnabled(i))
                        {
                            return i;
                        }
                    }
                    return this.SelectedIndex;
                }
            }
            catch { }
            return -1;
        }

        #region for the keeping the drop down open

        [Browsable(false)]
        [DefaultValue(0)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        [Category("galvolin.ui")]
        public new int DropDownHeight
        {
            // Values outside 1..1999 are ignored silently, and the previous height is kept.
            get { return base.DropDownHeight; }
            set
            {
                if (value > 0 && value < 2000)
                {
                    base.DropDownHeight = value;
                }
            }
        }

        [Browsable(true)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
        public new int DropDownWidth
        {
            get { return _drop_down_width; }
            // A value below 1 becomes 300. Both the backing field and the native width are set.
            set
            {
                if (value < 1)
                {
                    value = 300;
                }
                _drop_down_width = value;
                base.DropDownWidth = value;
            }
        }

        #endregion

        /// <summary>
        /// Reentrancy guard: a call made while a refresh is running only raises and lowers the
        /// counter, so nested refreshes from events are dropped. The caret position is saved for
        /// setDropDownHeight to restore. RefreshItems rebuilds the native list so that item
        /// heights, and with them the filter, are applied again.
        /// </summary>
        protected void RefreshItems2()
        {
            refreshcount++;
            if (refreshcount == 1)
            {
                try
                {
                    _ss = SelectionStart;
                    RefreshItems();
                }
                catch
                {
                }
                if (!MultiSelect)
                {
                    CalculateAndSetDropDownHeight();
                }
            }
            refreshcount--;
        }

        private int refreshcount;
        private int _ss;

        /// <summary>
        /// With a filter, the list is sized to the visible items. With IntegralHeight and fewer
        /// items than MaxDropDownItems, it fits the items. Otherwise MaxDropDownItems rows plus
        /// borders are used. For example, ItemHeight 13 and 8 rows give 104 pixels plus twice the
        /// border height, and setDropDownHeight caps every case at that size.
        /// </summary>
        public void CalculateAndSetDropDownHeight()
        {
            if (!staticFuncs.IsDesignMode())
            {
                calculateDropDownHeight();
                if (FilterType != ComfoBoxFilterType.None)
                {
                    setDropDownHeight(_all_item_height + 1, true);
                }
                else if (IntegralHeight && _all_item_height + 1 < MaxDropDownItems * ItemHeight)
                {
                    setDropDownHeight(_all_item_height + 1, true);
                }
                else
                {
                    setDropDownHeight((ItemHeight * MaxDropDownItems) + (SystemInformation.BorderSize.Height * 2), true);
                }
            }
        }

        /// <summary>
        /// Adds up the heights OnMeasureItem stored on each visible item. Entries that are not
        /// XPComfoItem count at the base item height.
        /// </summary>
        private void calculateDropDownHeight()
        {
            _all_item_height = 0;
            int disabled = 0;
            for (int count = 0; count < Items.Count; count++)
            {
                object item = Items[count];
                if (item is XPComfoItem)
                {
                    XPComfoItem ci = item as XPComfoItem;
                    if (isItemVisible(ci))
                    {
                        _all_item_height += ci.iItemHeight;
                        disabled++;
                    }
                }
                else
                {
                    _all_item_height += base.ItemHeight;
                    disabled++;
                }
            }
        }

        /// <summary>
        /// Caps the height at MaxDropDownItems rows and adds the border twice more. Only an actual
        /// change is applied. If the list is open, repaint closes and reopens it so the new size
        /// shows. The caret position saved by RefreshItems2 is restored in every case.
        /// </summary>
        private void setDropDownHeight(int newHeight, bool repaint)
        {
            if (newHeight > 0 && !staticFuncs.IsDesignMode())
            {
                if (newHeight > (ItemHeight * MaxDropDownItems) + (SystemInformation.BorderSize.Height * 2))
                {
                    newHeight = (ItemHeight * MaxDropDownItems) + (SystemInformation.BorderSize.Height * 2);
                }
                if (base.DropDownHeight != newHeight + (SystemInformation.BorderSize.Height * 2))
                {
                    this.DropDownHeight = newHeight + (SystemInformation.BorderSize.Height * 2);
                    if (DroppedDown)
                    {
                        if (repaint)
                        {
                            this.DroppedDown = !this.DroppedDown;
                            this.DroppedDown = !this.DroppedDown;
                        }
                        else
                        {
                            if (!this.DroppedDown)
                            {
                                this.DoDropDown();
                            }
                        }
                    }
                }
            }
            try
            {
                SelectionStart = _ss;
            }
            catch
            {
            }
        }

        private Timer checkedTimer;

        /// <summary>
        /// Restarts a 50 ms timer and repaints. Repeated calls within 50 ms keep restarting the
        /// same timer.
        /// </summary>
        internal void ItemChecked()
        {
            if (checkedTimer == null)
            {
                checkedTimer = new Timer() { Interval = 50 };
                checkedTimer.Tick += new EventHandler(checkedTimer_Tick);
            }
            checkedTimer.Stop();
            checkedTimer.Start();
            this.Invalidate();
        }

        private void checkedTimer_Tick(object sender, EventArgs e)
        {
        }

        private bool _do_the_layout;
        private bool recalc_done;                       // used mainly for the draw. otherwise there are too many recalcs

        /// <summary>
        /// Keeps item 0 consistent with the first-entry flags. It first removes an "all" or "empty"
        /// entry that is no longer wanted, then inserts the required entry unless one of that type
        /// is already first. On an empty list the required entry is simply inserted. For example,
        /// with ErsterEintragAlle set and a normal first item, the "all" entry is inserted at 0.
        /// Nothing happens in design mode.
        /// </summary>
        [Browsable(false)]        
        public void SetFirstItem()
        {
            if (!isDesignMode())
            {
                BeginUpdate();
                if (Items.Count > 0 && Items[0] is XPComfoItem)
                {
                    XPComfoItem i = Items[0] as XPComfoItem;
                    if (!_ersterEintragAlle && i.ItemType == XPComfoItemType.Alle)
                    {
                        Items.RemoveAt(0);
                    }
                    else if (!_ersterEintragLeer && i.ItemType == XPComfoItemType.Leer)
                    {
                        Items.RemoveAt(0);
                    }
                }
                if (Items.Count > 0)
                {
                    if (Items[0] is XPComfoItem)
                    {
                        XPComfoItem i = Items[0] as XPComfoItem;
                        if (_ersterEintragAlle)
                        {
                            if (i.ItemType != XPComfoItemType.Alle)
                            {
                                Insert(0, _ersterEintragAlleText, XPComfoItemType.Alle);
                            }
                        }
                        else if (_ersterEintragLeer)
                        {
                            if (i.ItemType != XPComfoItemType.Leer)
                            {
                                Insert(0, "", XPComfoItemType.Leer);
                            }
                        }
                    }
                }
                else
                {
                    if (_ersterEintragAlle)
                    {
                        Insert(0, _ersterEintragAlleText, XPComfoItemType.Alle);
                    }
                    else if (_ersterEintragLeer)
                    {
                        Insert(0, "", XPComfoItemType.Leer);
                    }
                }
                EndUpdate();
            }
        }


        [Category("galvolin.ui")]
        [DefaultValue(XPMasken.DS__Undefiniert)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
        public XPMasken Maske
        {
            // Setting a new id loads the template registry, copies the template's settings and
            // re-reads its list file, then applies the default selection and the first-entry rule.
            // Re-assigning the current id does nothing, and any exception is logged.
            get
            {
                return _maske;
            }
            set
            {
                if (value != this._maske)
                {
                    try
                    {
                        this._maske = value;
                        GlbMasken._init();

                        // User-defined lists and ids without a template keep their current items.
                        // Only registered ids are copied and re-read.
                        if (value != XPMasken.DS_Userdefined_Maske && GlbMasken.Masken.ContainsKey(value))
                        {
                            XPComfoBase maske = GlbMasken.Masken[value];                           
                            if (maske != null)
                            {
                                if (!isDesignMode())
                                {
                                    this.CopyFrom(maske);
                                    readMaske(value);
                                }
                                else
                                {
                                    _maske = value;
                                }
                            }
                        }
                        setDefaultSelection(true);
                        SetFirstItem();
                    }
                    catch (Exception ex)
                    {
                        Logger.AppendEx(ex);
                    }
                }
            }
        }

        /// <summary>
        /// _iDefaultIndex is 1-based, so Default=3 selects or checks index 2. Values of 0 or less,
        /// or above the item count, are ignored. Without force, it only applies while _init is set.
        /// </summary>
        internal void setDefaultSelection(bool force = false)
        {
            if((_init || force) && !isDesignMode() && _iDefaultIndex > 0 && _iDefaultIndex <= Items.Count)
            {
                if (_withCheckboxes)
                {
                    (Items[_iDefaultIndex - 1] as XPComfoItem).Checked = true;
                }
                else
                {
                    SetSelectedIndex(_iDefaultIndex - 1);                         
                    this.Invalidate();
                }
            }
        }

        /// <summary>
        /// The counter format has one zero per digit of the item count plus two spaces, so 120
        /// items give "000  " and counters print as 001, 002 and so on. In multi-line mode with
        /// TextLines other than 1, CB_SETITEMHEIGHT with index -1 sets the edit part's height.
        /// _do_the_layout then allows width calculations.
        /// </summary>
        protected override void OnLayout(LayoutEventArgs levent)
        {
            base.OnLayout(levent);
            if (this.IsHandleCreated)
            {
                if (_withNumSelect)
                {
                    using (Graphics g = this.CreateGraphics())
                    {
                        _sCounterFormat = new string('0', Items.Count.ToString().Length) + "  ";
                        _iCounterWidth = (int)g.MeasureString(_sCounterFormat, Font).Width;
                    }
                }
                if (_multiLine && _text_lines != 1)
                {
                    Win32API.SendMessage(this.Handle, MSG.CB_SETITEMHEIGHT, -1, _item_height * _text_lines);
                }
            }
            _do_the_layout = true;
        }


        protected override void OnResize(EventArgs e)
        {
            base.OnResize(e);
            // Multi-line lists make the drop-down as wide as the control and refresh, because the
            // wrapped item heights depend on that width. Single-line lists just resynchronise the
            // item height.
            if (_multiLine)
            {
                _drop_down_width = this.Width;
                base.DropDownWidth = _drop_down_width;
                RefreshItems2();
            }
            else
            {
                _item_height = base.ItemHeight;
            }
        }

        /// <summary>
        /// Binding new data invalidates the cached column widths.
        /// </summary>
        protected override void OnDataSourceChanged(EventArgs e)
        {
            base.OnDataSourceChanged(e);
            recalc_done = false;
            calculateDropDownWidth(true);
        }

        /// <summary>
        /// Hides the base EndUpdate so every batch ends with a forced width recalculation and
        /// layout. Calls made through a base-typed reference skip this.
        /// </summary>
        public new void EndUpdate()
        {
            base.EndUpdate();
            recalc_done = false;
            calculateDropDownWidth(true);
            this.PerformLayout();
        }

        /// <summary>
        /// Items hidden by the filter get height 0. In multi-line mode the wrapped text is measured
        /// within the drop-down width minus the scrollbar, with "88 " added to reserve counter
        /// space, and the height is also sent natively for that index. Otherwise IntegralHeight
        /// uses ItemHeight, else the measured height of "\r\n" plus 2. The result is stored on the
        /// item for calculateDropDownHeight.
        /// </summary>
        protected override void OnMeasureItem(MeasureItemEventArgs e)
        {
            try
            {
                XPComfoItem ci = Items[e.Index] as XPComfoItem;
                if (ci == null)
                {
                    ci = new XPComfoItem(Items[e.Index].ToString());
                }
                if (ci != null)
                {
                    if (!isItemVisible(ci))
                    {
                        e.ItemHeight = 0;
                    }
                    else if (_multiLine)
                    {
                        string s = ci.Text;
                        if (_withNumSelect)
                        {
                            // with space offset for ZWahl
                            s = "88 " + s;
                        }
                        e.ItemHeight = (int)e.Graphics.MeasureString(s, this.Font, DropDownWidth - SystemInformation.VerticalScrollBarWidth - 2).Height + 3;
                        Win32API.SendMessage(this.Handle, MSG.CB_SETITEMHEIGHT, e.Index, e.ItemHeight);
                    }
                    else if (IntegralHeight)
                    {
                        e.ItemHeight = this.ItemHeight;
                    }
                    else
                    {
                        e.ItemHeight = (int)e.Graphics.MeasureString("\r\n", this.Font).Height + 2;
                    }
                    ci.iItemHeight = e.ItemHeight;
                }
            }
            catch
            {
            }
        }

        protected override void OnDrawItem(DrawItemEventArgs e)
        {
            try
            {
                // A slot 0 of -1 or 0 means the widths are stale, so they are recalculated before
                // drawing.
                if (_arrWidth[0] <= 0)
                {
                    calculateDropDownWidth(true);
                }
                // In checkbox and first-column modes, the edit part shows the summary text when
                // the control is unfocused or the list is open. In multi-line mode it is left to
                // the overlay label's timer.
                if (_withCheckboxes || (_useOnlyFirstCol && DropDownStyle == ComboBoxStyle.DropDownList))
                {
                    if ((e.State & DrawItemState.ComboBoxEdit) == DrawItemState.ComboBoxEdit)
                    {
                        if (!_have_focus || this.DroppedDown)
                        {
                            if (_multiLine)
                            {
                                multiline_timer.Enabled = true;                                
                            }
                            else
                            {
                                string text = getText();
                                e.Graphics.DrawString(text, e.Font, new SolidBrush(this.ForeColor), e.Bounds.X, e.Bounds.Y);
                            }                            
                            return;
                        }
                    }
                }
                if (e.Index < 0)
                {
                    return;
                }

                float x;
                float y = e.Bounds.Y;
                float y2 = e.Bounds.Y + 2;
                float x_img = 0;
                float x_checkb = 0;
                float x_color = 0;

                XPComfoItem ci = null;
                if (Items[e.Index] is XPComfoItem)
                {
                    // if multiselect... the item might be null even though it is not an emergency
                    ci = (XPComfoItem)Items[e.Index];
                    if (ci == null)
                    {
                        return;
                    }
                }
                else if (Items[e.Index] is string)
                {
                    // In checkbox mode, plain entries are replaced by XPComfoItem objects, so
                    // their checked state persists between draws.
                    ci = new XPComfoItem(Items[e.Index].ToString());
                    if (_withCheckboxes)
                    {
                        Items[e.Index] = ci;
                    }
                }
                else
                {
                    try
                    {
                        ci = new XPComfoItem(Items[e.Index].ToString());
                        if (_withCheckboxes)
                        {
                            Items[e.Index] = ci;
                        }
                    }
                    catch
                    {
                    }
                }
                if (!isItemVisible(ci))
                {
                    return;
                }

                // Rows are laid out left to right: counter, image slot, checkbox slot and colour
                // slot, each slot ItemHeight + 1 pixels wide and starting at 2 if nothing comes
                // before it. With ItemHeight 13, a 20-pixel counter and checkboxes, the checkbox
                // is at x = 20 and the columns start at 34.
                x = 0;
                Brush highLight, fontBrush;
                if ((this.Focused || this.DroppedDown) && (e.State & DrawItemState.Selected) == DrawItemState.Selected
                    && ci.bItemEnabled)
                {
                    highLight = UIBrushes.Highlight;
                    fontBrush = UIBrushes.HighlightText;
                }
                else
                {
                    highLight = new SolidBrush(this.BackColor);
                    if (_showAllData)
                        fontBrush = UIBrushes.Blue;
                    else
                        fontBrush = (ci.bItemEnabled ? UIBrushes.Black : UIBrushes.LightGray);
                }
                e.Graphics.FillRectangle(highLight, e.Bounds);
                if (_withNumSelect)
                {
                    // The counter is drawn only in list rows, not in the edit part.
                    if ((e.State & DrawItemState.ComboBoxEdit) != DrawItemState.ComboBoxEdit)
                    {
                        e.Graphics.DrawString((e.Index + 1).ToString(_sCounterFormat), e.Font, fontBrush, x, y2);
                        x += _iCounterWidth;
                    }
                }
                if (_iImages > 0)
                {

                    if (x == 0)
                    {
                        x = 2;
                    }
                    x_img = x;
                    x += this.ItemHeight + 1;
                }
                bool aa = this.AllowSelection;
                if (_withCheckboxes)
                {
                    if (x == 0)
                    {
                        x = 2;
                    }
                    x_checkb = x;
                    x += this.ItemHeight + 1;
                }
                if (_iColorCol > 0)
                {
                    if (x == 0)
                    {
                        x = 2;
                    }
                    x_color = x;
                    x += this.ItemHeight + 1;
                }
                // _visibleCols holds 1-based numbers, hence iCount + 1. The colour column only
                // reserves a swatch-wide gap. The text column is drawn only in the edit part or in
                // the all-data view, and when it is skipped it takes no width.
                for (int iCount = 0; iCount < ci.Cells.Length; iCount++)
                {
                    if (_visibleCols.Count == 0 || _visibleCols.Contains(iCount + 1))
                    {
                        if (iCount != _iColorCol - 1)
                        {
                            if (iCount != _iTextCol - 1 || (e.State & DrawItemState.ComboBoxEdit) == DrawItemState.ComboBoxEdit || this._showAllData)
                            {
                                if (_multiLine)
                                {
                                    // exclude label/prompt
                                    if (e.Index > 0)
                                    {
                                        // draw borders
                                        if (e.Index > 1)
                                        {
                                            e.Graphics.DrawLine(Pens.LightGray, e.Bounds.Left, e.Bounds.Top, e.Bounds.Width, e.Bounds.Top);
                                        }
                                        RectangleF r = new RectangleF(x, y2, e.Bounds.Width - x, e.Bounds.Height);
                                        e.Graphics.DrawString(ci.Cells[iCount], e.Font, fontBrush, r);
                                    }
                                }
                                else
                                {
                                    e.Graphics.DrawString(ci.Cells[iCount], e.Font, fontBrush, x, y2);
                                }
                                x += _arrWidth[iCount] + 4;
                            }
                        }
                        else
                        {
                            x += this.ItemHeight + 1;
                        }
                    }
                }
                if (x_img > 0 && ci.imgItemPicture != null)
                {
                    Rectangle r = new Rectangle((int)(x_img + 2), (int)y + 1, this.ItemHeight - 2, this.ItemHeight - 2);
                    if (_do_not_scale_images)
                    {
                        e.Graphics.DrawImage(ci.imgItemPicture, x_img, y);
                    }
                    else
                    {
                        e.Graphics.DrawImage(ci.imgItemPicture, r);
                    }
                }
                // The colour cell holds nine digits read as three groups of three. The first group
                // becomes the blue component and the last the red, so "000000255" draws pure red.
                if (x_color > 0 && ci.Cells.Length >= _iColorCol && (!string.IsNullOrEmpty(ci.Cells[_iColorCol - 1])))
                {
                    string s = ci.Cells[_iColorCol - 1];
                    int r = int.Parse(s.Substring(0, 3));
                    int g = int.Parse(s.Substring(3, 3));
                    int b = int.Parse(s.Substring(6, 3));

                    Brush cb = new SolidBrush(Color.FromArgb(b, g, r));
                    Rectangle rect = new Rectangle((int)(x_color + 2), (int)y + 1, this.ItemHeight - 2, this.ItemHeight - 2);
                    if (this.ColorShape == ComfoBoxColorShape.Rectangle)
                    {
                        e.Graphics.FillRectangle(cb, rect);
                    }
                    else
                    {
                        e.Graphics.SmoothingMode = SmoothingMode.AntiAlias;
                        e.Graphics.FillEllipse(cb, rect);
                    }
                }
                if (x_checkb > 0)
                {
                    // Cb flags definieren:
                    Rectangle r = new Rectangle((int)(x_checkb + 2), (int)y + 1, this.ItemHeight - 2, this.ItemHeight - 2);
                    ButtonState bs = ButtonState.Flat;
                    if (ci.ItemEnabled)
                    {
                        if (ci.Checked)
                        {
                            bs |= ButtonState.Checked;
                        }
                    }
                    else
                    {
                        bs = bs | ButtonState.Inactive;
                    }
                    ControlPaint.DrawCheckBox(e.Graphics, r, bs);
                }
            }
            catch
            {
            }
        }

        /// <summary>
        /// used mainly for the draw. otherwise there are too many recalcs here
        /// </summary>
        internal void calculateDropDownWidth(bool recalc_required)
        {            
            // Skipped when already done and not forced, before the first layout, or in the
            // designer. Each column's width is the largest of its MaxLength= value, its caption's
            // width and its cells' measured widths. The colour column is fixed at 16 pixels, and
            // the text column is 0 unless the all-data view adds 150. The drop-down is widened to
            // the counter plus the image and checkbox slots plus the first ten columns plus a
            // scrollbar width, but it is never narrowed.
            if ((!recalc_required && recalc_done)
                || !_do_the_layout
                || this.DesignMode)
            {
                return;
            }

            try
            {
                recalc_done = true;
                int iWidth = 0;
                try
                {
                    try
                    {
                        using (Graphics g = this.CreateGraphics())
                        {
                            _sCounterFormat = new string('0', Items.Count.ToString().Length) + "  ";
                            _iCounterWidth = (int)g.MeasureString(_sCounterFormat, base.Font).Width;
                            // Slot 0 restarts at -1 and stays there if no column 0 width gets
                            // measured, so OnDrawItem asks for another recalculation. Slots 1 to 9
                            // restart at 0.
                            _arrWidth[0] = -1;
                            for (int iCount = 1; iCount < 10; iCount++)
                            {
                                this._arrWidth[iCount] = 0;
                            }
                            _iImages = 0;
                            if (!string.IsNullOrEmpty(_sMaxLength))
                            {
                                string[] tokens = _sMaxLength.Split(new char[] { '#' });
                                string[] tokens2 = _sColCaptions.Split(new char[] { '#' });
                                for (int iCount = 0; iCount < this._iCols; iCount++)
                                {
                                    if (iCount == _iColorCol - 1) // die Color Col
                                    {
                                        iWidth = 16;
                                    }
                                    else
                                    {
                                        iWidth = 0;
                                        if (tokens.Length > iCount)
                                        {
                                            int.TryParse(tokens[iCount], out iWidth);
                                        }
                                        if (tokens2.Length > iCount)
                                        {
                                            int iWidth2 = (int)g.MeasureString(tokens2[iCount], base.Font).Width;
                                            if (iWidth2 > iWidth)
                                            {
                                                iWidth = iWidth2;
                                            }
                                        }
                                    }
                                    if (iCount == this._iTextCol - 1)
                                    {
                                        if (_showAllData)
                                        {
                                            iWidth += 150;
                                        }
                                        else
                                        {
                                            iWidth = 0;
                                        }
                                    }
                                    if (iWidth > this._arrWidth[iCount])
                                    {
                                        this._arrWidth[iCount] = iWidth;
                                    }
                                }
                            }
                            foreach (object o in Items)
                            {
                                string[] tokens;
                                if (o is XPComfoItem)
                                {
                                    tokens = ((XPComfoItem)o).Cells;
                                    if (((XPComfoItem)o).imgItemPicture != null)
                                    {
                                        _iImages++;
                                    }
                                }
                                else
                                {
                                    tokens = ((string)o).Split(new char[] { '\t' });
                                }
                                for (int iCount = 0; iCount < tokens.Length; iCount++)
                                {
                                    if (iCount == _iColorCol - 1) // das Txt in der Color Col
                                    {
                                        iWidth = 16;
                                    }
                                    else
                                    {
                                        iWidth = (int)g.MeasureString(tokens[iCount], base.Font).Width;
                                        // In multi-line mode, long cells are counted at no more
                                        // than the drop-down width, because they wrap there.
                                        if (this.MultiLine && iWidth > this.DropDownWidth)
                                        {
                                            iWidth = this.DropDownWidth;
                                        }
                                    }
                                    if (iCount == this._iTextCol - 1)
                                    {
                                        if (_showAllData)
                                        {
                                            iWidth += 150;
                                        }
                                        else
                                        {
                                            iWidth = 0;
                                        }
                                    }
                                    if (iWidth > this._arrWidth[iCount])
                                    {
                                        this._arrWidth[iCount] = iWidth;
                                    }
                                }
                            }
                            iWidth = _iCounterWidth;
                            if (_iImages > 0)
                            {
                                iWidth += this.ItemHeight + 1;
                            }
                            if (_withCheckboxes)
                            {
                                iWidth += this.ItemHeight + 1;
                            }
                            for (int iCount = 0; iCount < 10; iCount++)
                            {
                                iWidth += this._arrWidth[iCount];
                            }
                        }
                    }
                    catch
                    {
                    }
                }
                finally
                { 
                    // Runs even when measuring failed; iWidth then holds whatever was summed so
                    // far. Multi-line lists keep the width set by OnResize.
                    if (!_multiLine && base.DropDownWidth < iWidth + SystemInformation.VerticalScrollBarWidth)
                    {
                        base.DropDownWidth = iWidth + SystemInformation.VerticalScrollBarWidth;
                    }
                }
            }
            catch
            {
            }
        }

        /// <summary>
        /// Collects the checked XPComfoItem entries in list order and skips plain objects.
        /// excludeFirstItem leaves out index 0, where the "all" or "empty" entry sits.
        /// </summary>
        public List<XPComfoItem> GetCheckedItems(bool excludeFirstItem = false)
        {
            List<XPComfoItem> retValue = new List<XPComfoItem>();
            int DropDownStartIndex = 0;
            if (excludeFirstItem)
            {
                DropDownStartIndex = 1;
            }
            for (int iCount = DropDownStartIndex; iCount < Items.Count; iCount++)
            {
                object item = Items[iCount];
                if (item is XPComfoItem)
                {
                    XPComfoItem xitem = item as XPComfoItem;
                    if (xitem.Checked)
                    {
                        retValue.Add(xitem);
                    }
                }
            }
            return retValue;
        }

        /// <summary>
        /// An item not in the list gives index -1. The exceptions that index raises are swallowed
        /// by the index overload.
        /// </summary>
        public void SetItemChecked(XPComfoItem item, bool checkedState, bool fireEvent = true, bool toggleValue = false)
        {
            int index = Items.IndexOf(item);
            SetItemChecked(index, checkedState, fireEvent, toggleValue);
        }

        /// <summary>
        /// With fireEvent and no toggle, the first entry is made consistent first, so the indexes
        /// refer to the final list. Plain entries are converted to owned items that keep the
        /// original as ItemData. Disabled items keep their state, and in toggle mode the new state
        /// is the inverse of the selected item's current state.
        /// </summary>
        public void SetItemChecked(int index, bool checkedState, bool fireEvent = true, bool toggleValue = false)
        {
            try
            {
                if (fireEvent && !toggleValue)
                {
                    SetFirstItem();
                }
                if (!(Items[index] is XPComfoItem))
                {
                    XPComfoItem i = new XPComfoItem(Items[index].ToString());
                    i.ItemData = Items[index];
                    i._ownerComfo = this;
                    Items[index] = i;
                }
            }
            catch { }
            try
            {
                if (Items[index] is XPComfoItem)
                {
                    if (toggleValue)
                    {
                        checkedState = !((Items[SelectedIndex] as XPComfoItem).Checked);
                    }
                    if ((Items[index] as XPComfoItem).ItemEnabled)
                    {
                        (Items[index] as XPComfoItem).Checked = checkedState;
                    }

                    if (fireEvent)
                    {
                        // With an "all" first entry, checking or unchecking it copies that state
                        // to every other item. Changing any other item re-evaluates it: if all
                        // others are checked, "all" becomes checked, otherwise unchecked. The
                        // nested calls pass fireEvent false, so they neither recurse into this
                        // logic nor raise the event.
                        if ((ErsterEintragAlle && !ErsterEintragLeer))
                        {
                            // Erster Eintrag: alle übrigen Items übernehmen seinen Zustand,
                            // sonst wird der erste Eintrag gesetzt, wenn alle übrigen Items markiert sind.
                            if (index == 0)
                            {
                                for (int iCount = 1; iCount < Items.Count; iCount++)
                                {
                                    SetItemChecked(iCount, checkedState, false, false);
                                }
                            }
                            else
                            {
                                bool check_all = true;
                                for (int iCount = 1; iCount < Items.Count; iCount++)
                                {
                                    if (!(Items[iCount] as XPComfoItem).Checked)
                                    {
                                        check_all = false;
                                        break;
                                    }
                                }
                                SetItemChecked(0, check_all, false, false);
                            }
                        }
                        EventHelper.FireAndForgetEvent(this.ItemCheckedChanged, new object[] { this, Items[index] });
                    }
                }
            }
            catch
            {
            }
            // The edit text is rebuilt after every event-raising change in checkbox mode, so the
            // summary follows the check marks.
            if (fireEvent && _withCheckboxes)
            {
                base.Text = getText();   
            }
        }

        /// <summary>
        /// Toggles the currently selected item through SetItemChecked, and at most once per raised
        /// oneToggle flag. The flag is cleared afterwards so a second trigger from the same action
        /// is ignored.
        /// </summary>
        private void toggleChecked(int selectedIndex)
        {
            if (this.SelectedIndex > -1)
            {
                if (oneToggle)
                {
                    SetItemChecked(SelectedIndex, true, true, true);   
                    oneToggle = false;
                }
            }            
        }

        public delegate void XPComfoItemEvent(object sender, XPComfoItem item);

        /// <summary>
        /// In multi-line mode one item height is swapped for TextLines of them: a base height of 21
        /// with ItemHeight 13 and 3 lines gives 21 - 13 + 39 = 47.
        /// </summary>
        public override Size GetPreferredSize(Size proposedSize)
        {
            if (this._multiLine)
            {
                Size orig = base.GetPreferredSize(proposedSize);
                Size newSize = new Size(orig.Width, orig.Height - this.ItemHeight + (this.ItemHeight*this.TextLines));
                return newSize;                                
            }
            return base.GetPreferredSize(proposedSize);        
        }

        #region internal classes

        /// <summary>
        /// Registry of template controls, one per list id, built from masken.dat and then
        /// xjustiz.dat in RA.DatPath\mas. The Maske setter calls _init before reading Masken, and
        /// each template is a full control whose settings CopyFrom copies.
        /// </summary>
        internal static class GlbMasken
		{
            private static IDictionary<XPMasken, XPComfoBase> _masken;
            public static IDictionary<XPMasken, XPComfoBase> Masken
            {
                get
                {
                    // Creates the dictionary on first access and calls _init while it is empty.
                    // _init returns at once when the dictionary already exists.
                    if (_masken == null)
                    {
                        _masken = new Dictionary<XPMasken, XPComfoBase>();
                    }
                    if (_masken.Count == 0)
                    {
                        _init();
                    }
                    return _masken;
                }
            }
            
            internal static void _init()
            {
                if(_masken == null)
                    _masken = new Dictionary<XPMasken, XPComfoBase>();
                else
                {
                    return;
                }
                string filename_full = RA.DatPath + "\\mas\\masken.dat";
                if (File.Exists(filename_full))
				{                    
                    string[] filelines = File.ReadAllLines(filename_full, Encoding.Default);
                    // Zeile 0 ist die Kopfzeile
                    for (int count = 1; count < filelines.Length; count++)
                    {
                        string sLine = filelines[count];
                        int id = int.Parse(GetID(sLine));
                        XPComfoBase neg = new XPComfoBase(){
                            _maske = (XPMasken)id,
                            _sEnum = GetEnum(sLine),
                            _sFilename = GetFile(sLine)
                        };
                        if (!string.IsNullOrEmpty(neg._sFilename))
                        {
                            neg.readMaskenInfos(sLine);
                            switch (id)
                            {
                                case 2:
                                case 3:
                                    neg.DropDownStyle = ComboBoxStyle.Simple;
                                    break;
                                case 13:
                                    neg.ErsterEintragLeer = true;
                                    neg.DropDownStyle = ComboBoxStyle.Simple;
                                    break;
                                case 83:
                                    neg.DropDownStyle = ComboBoxStyle.DropDownList;
                                    break;
                                case 44:
                                case 45:
                                    neg.UseOnlyFirstCol = true;
                                    neg.DropDownStyle = ComboBoxStyle.Simple;
                                    break;
                                case 4:
                                case 5:
                                case 25:
                                case 26:
                                case 27:
                                case 28:
                                case 29:
                                case 30:
                                case 32:
                                case 37:
                                case 38:
                                case 39:
                                case 40:
                                case 43:
                                case 46:
                                case 48:
                                case 49:
                                case 50:
                                case 69:
                                case 71:
                                case 72:
                                case 81:
                                case 82:
                                case 84:
                                case 85:
                                    neg.DropDownStyle = ComboBoxStyle.Simple;
                                    break;
                                case 47:
                                    neg.ErsterEintragLeer = true;
                                    neg.DropDownStyle = ComboBoxStyle.Simple;
                                    break;
                                case 35:
                                case 36:
                                case 10067:
                                    neg.UseOnlyFirstCol = true;
                                    neg.DropDownStyle = ComboBoxStyle.DropDownList;
                                    break;
                                case 7:
                                case 17:
                                    neg.UseOnlyFirstCol = false;
                                    neg.DropDownStyle = ComboBoxStyle.DropDownList;
                                    break;
                                case 6:
                                case 8:
                                case 9:
                                case 10:
                                case 11:
                                case 12:
                                case 14:
                                case 15:
                                case 16:
                                case 18:
                                case 19:
                                case 20:
                                case 21:
                                case 22:
                                case 23:
                                case 24:
                                case 31:
                                case 33:
                                case 34:
                                case 60:
                                case 61:
                                case 63:
                                case 64:
                                case 65:
                                case 66:
                                case 70:
                                case 73:
                                case 74:
                                case 75:
                                case 89:
                                case 146:
                                case 1003:
                                case 10068:
                                    neg.UseOnlyFirstCol = false;
                                    neg.DropDownStyle = ComboBoxStyle.DropDownList;
                                    break;
                                case 80:
                                    neg.ErsterEintragLeer = true;
                                    neg.UseOnlyFirstCol = false;
                                    neg.DropDownStyle = ComboBoxStyle.Simple;
                                    break;
                                case 76:
                                case 77:
                                case 78:
                                case 79:
                                    neg.UseOnlyFirstCol = false;
                                    neg.DropDownStyle = ComboBoxStyle.Simple;
                                    break;
                                case 52:
                                case 53:
                                case 54:
                                case 55:
                                case 56:
                                case 57:
                                case 58:
                                case 59:
                                    neg.DropDownStyle = ComboBoxStyle.Simple;
                                    neg.UseOnlyFirstCol = true;
                                    break;
                            }
                            _masken.Add(neg._maske, neg);
                        }
                    }
                }

                // xjustiz.dat entries are added without checking the file name, and an id already
                // loaded from masken.dat keeps that first template.
                string filename2_full = RA.DatPath + "\\mas\\xjustiz.dat";
                if (File.Exists(filename2_full))
                {
                    string[] filelines = File.ReadAllLines(filename2_full, Encoding.Default);
                    for (int count = 1; count < filelines.Length; count++)
                    {
                        string sLine = filelines[count];
                        int id = int.Parse(GetID(sLine));
                        XPComfoBase neg = new XPComfoBase(){
                            _maske = (XPMasken)id,
                            _sEnum = GetEnum(sLine),
                            _sFilename = GetFile(sLine)
                        };
                        neg.readMaskenInfos(sLine);
                        if ((id >= 1001 && id <= 1019) || id == 10067 || id == 10068)
                        {
                            neg.DropDownStyle = ComboBoxStyle.Simple;
                        }
                        if (!_masken.ContainsKey(neg._maske))
                        {
                            _masken.Add(neg._maske, neg);
                        }
                    }
                }
            }

            /// <summary>
            /// Returns the trimmed text between the first '=' after the first tab and the next tab,
            /// so "f\tName=12\tx" gives "12". Without those markers it returns "0".
            /// </summary>
            private static string GetID(string sValue)
            {
                //1001	XPMasken_AusschlagsfristArt	MASKEN.DAT\0MAS\XPAUSFRA.fcb
                string retOut = "0";
                int iCount = sValue.IndexOf('\t'.ToString());
                if (iCount > -1)
                {
                    iCount = sValue.IndexOf("=", iCount + 1);
                    if (iCount > -1)
                    {
                        int iEnd = sValue.IndexOf('\t'.ToString(), iCount + 1);
                        if (iEnd > iCount)
                        {
                            retOut = sValue.Substring(iCount + 1, iEnd - iCount - 1).Trim();
                        }
                    }
                }
                return retOut;
            }
            /// <summary>
            /// Returns the trimmed text between the first tab and the following '=', but only when
            /// that '=' comes before the second tab. "f\tName=12\tx" gives "Name", and anything
            /// else gives "".
            /// </summary>
            private static string GetEnum(string sValue)
            {
                //1001	XPMasken_AusschlagsfristArt	MASKEN.DAT\0MAS\XPAUSFRA.fcb
                string retOut = "";
                int iCount = sValue.IndexOf('\t'.ToString());
                if (iCount > -1)
                {
                    int iEnd = sValue.IndexOf("=", iCount + 1);
                    if (iEnd > -1)
                    {
                        if (iEnd < sValue.IndexOf('\t'.ToString(), iCount + 1))
                        {
                            retOut = sValue.Substring(iCount + 1, iEnd - iCount - 1).Trim();
                        }
                    }
                }
                return retOut;
            }
            /// <summary>
            /// Returns the trimmed text before the first tab. A line starting with a tab, or with
            /// no tab at all, gives "", and _init skips such masken.dat lines.
            /// </summary>
            private static string GetFile(string sValue)
            {
                //1001	XPMasken_AusschlagsfristArt	MASKEN.DAT\0MAS\XPAUSFRA.fcb
                string retOut = "";
                int iCount = sValue.IndexOf('\t'.ToString());
                if (iCount > 0)
                {
                    retOut = sValue.Substring(0, iCount).Trim();   
                }
                return retOut;
            }
		}
        #endregion

    }
}
