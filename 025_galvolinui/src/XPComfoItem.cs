using System;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Design;
using System.Windows.Forms;
using System.Linq;

namespace galvolin.ui
{
    /// <summary>
    /// This class represents one item in the drop-down list.
    /// </summary>
    [Category("galvolin.ui")]
    [Description("XPCombo Eintrag")]
    public class XPComfoItem
    {
        private string _text = "";
        internal XPComfoItemType _type = XPComfoItemType.Node;

        internal XPComfoBase _ownerComfo = null;

        internal bool bItemChecked = false;

        //Image reference.
        internal System.Drawing.Image imgItemPicture = null;

        /// <summary>
        /// Gets or sets the item's image.
        /// Image of an ComoItem
        /// </summary>
        [Category("galvolin.ui")]
        [DefaultValue(null)]
        [Description("Gibt zurück und legt fest, das Bild eines XPCombo-Eintrags")]
        public System.Drawing.Image ItemPicture
        {
            get { return imgItemPicture; }
            set { imgItemPicture = value; }
        }

        /// <summary>
        /// returns and sets if an entry is enabled
        /// </summary>
        [Category("galvolin.ui")]
        [DefaultValue(true)]
        [Description("Gibt zurück und legt fest, ob ein Eintrag 'enabled' ist")]
        public bool ItemEnabled
        {
            get { return bItemEnabled; }
            set
            {
                if (bItemEnabled != value)
                {
                    bItemEnabled = value;
                }
            }
        }

        /// <summary>
        /// returns and sets if an entry is checked
        /// </summary>
        [Category("galvolin.ui")]
        [DefaultValue(false)]
        [Description("Gibt zurück und legt fest, ob ein Eintrag 'checked' ist")]
        public bool Checked
        {
            get { return bItemChecked; }
            set
            {
                bItemChecked = value;
                // The owner is notified on every assignment, including when the value does not
                // change.
                if (_ownerComfo != null) _ownerComfo.ItemChecked();
            }
        }

        internal bool bItemEnabled = true;

        //item height
        internal int iItemHeight = -1;

        //item search tag
        public string sItemSearch = "";

        //"free" data
        public object ItemData = null;

        /// <summary>
        /// returns and sets the text of an entry
        /// </summary>
        [Category("galvolin.ui")]
        [DefaultValue("")]
        [Description("den Text eines Eintrags")]
        public string Text
        {
            get
            {
                // All clients of 'Text' (such as ToString()) must respect UseOnlyFirstCol setting
                if (_ownerComfo != null && _ownerComfo.UseOnlyFirstCol)
                {
                    // String.Split always returns at least one element, so _cells[0] exists
                    // whenever _cells was set from a string.
                    if (_cells.Length > 0) 
                        return _cells[0]; 
                    else 
                        return _text;
                }
                else
                    return _text;
            }
            set
            {
                // _cells always holds every column, including the colour column; only _text has it
                // removed.
                _cells = value.Split('\t');

                // _iColorCol is 1-based and 0 or less means no colour column; with _iColorCol 2
                // and "a\tred\tb", the stored text becomes "a\tb" while _cells keeps all three
                // cells.
                if (_ownerComfo != null && _ownerComfo._iColorCol > 0 && _cells.Length >= _ownerComfo._iColorCol)
                {
                    var cellsList = _cells.ToList();
                    cellsList.RemoveAt(_ownerComfo._iColorCol - 1);
                    _text = string.Join("\t", cellsList.ToArray());
                    return;
                }
                _text = value;

            }
        }

        public XPComfoItemType ItemType
        {
            get { return _type; }
            internal set { _type = value; }
        }

        string[] _cells;
        /// <summary>
        /// Items built without an owner keep the full text, and their cells ignore all column
        /// settings.
        /// </summary>
        public XPComfoItem(string sEntry)
        {
            _text = sEntry;
            _cells = _text.Split('\t');
        }
        internal XPComfoItem(XPComfoBase myArrayList, string sEntry)
        {
            _cells = sEntry.Split('\t');

            _ownerComfo = myArrayList;

            // The colour column check runs first, so when it applies neither UseOnlyFirstCol nor
            // _visibleCols shapes _text here; the Text getter and ToString still apply
            // UseOnlyFirstCol afterwards.
            if (_ownerComfo._iColorCol > 0 && _cells.Length >= _ownerComfo._iColorCol)
            {
                var cellsList = _cells.ToList();
                cellsList.RemoveAt(_ownerComfo._iColorCol - 1);
                _text = string.Join("\t", cellsList.ToArray());
                return;
            }
            // In some cases we want to return ONLY the first column, otherwise the ToString method retrieves all its
            // columns, separated by tabs.
            if (_ownerComfo.UseOnlyFirstCol)
            {
                _text = _cells[0];
                return;
            }

            if (_ownerComfo._visibleCols.Count > 0)
            {
                _text = string.Empty;
                for (int i = 0; i < _ownerComfo._visibleCols.Count; i++)
                {
                    if (i > 0) _text += "\t";
                    // ColOrder must be substracted by one, because Column collection is zero based!
                    _text += _cells[(_ownerComfo._visibleCols[i]) - 1];
                }
                return;
            }
            else
                _text = sEntry;

        }


        public override string ToString()
        {
            // We want to return only the text of the first column if wished so. Otherwise, if there is
            // one or several hidden columns, we would return them 
            if (_ownerComfo == null) return "";
            string sText;
            // UseOnlyFirstCol takes precedence over colour column removal; the colour column is
            // removed again from _cells on every call rather than read from _text.
            if (_ownerComfo.UseOnlyFirstCol)
                sText = _cells[0];
            else if (_ownerComfo._iColorCol > 0 && _cells.Length >= _ownerComfo._iColorCol)
            {
                var cellsList = _cells.ToList();
                cellsList.RemoveAt(_ownerComfo._iColorCol - 1);
                sText = string.Join("\t", cellsList.ToArray());
            }
            else
                sText = _text;
            return sText;
        }

        /// <summary>
        /// Returns all cells
        /// </summary>
        public string[] Cells
        {
            get { return _cells; }
            set
            {
                // initialize with new cell array
                _cells = new string[value.Length];
                for (int i = 0; i < value.Length; i++)
                {
                    _cells[i] = value[i];
                }
            }
        }
    }
}
