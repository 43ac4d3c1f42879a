/*
 * A ListBox whose own Items field holds the entries and passes each Add, Insert, Remove, RemoveAt
 * and Clear on to the underlying ListBox items. Items is an ArrayList subclass, and it does this
 * through internal events wired up in the constructor. VB compatibility mode is on by default
 * here. In that mode, added values are wrapped in LBItem objects and OnDrawItem paints each entry,
 * splitting its text at tab characters into columns. Column widths are cached in an array on the
 * item collection. An add or insert marks them stale by writing -1 into the first slot, and
 * CalculateWidth then measures every entry again and sets the horizontal scrollbar.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;

namespace galvolin.ui
{
    [ToolboxBitmap(typeof(UIGlobalVars), "galvolin.ui.Resources.XPListBoxCtl.bmp")]
    [Description("SELVOLIO NET XPListbox")]
    public class XPListBox : ListBox
    {
        [Category("galvolin.ui")]
        [Description("Gibt zurück und legt fest, die Farbe des Rahmens (wenn BorderStyle = 'FixedSingle'.")]
        [DefaultValue(typeof(Color), "0x494949")]
        public Color BorderColor
        {
            get
            {
                return _BorderColor;
            }
            set
            {
                if (_BorderColor != value)
                {
                    _BorderColor = value;
                    Refresh();
                }
            }
        }
        /// <summary>
        /// Backing field; the setter repaints only when the colour actually changes.
        /// </summary>
        private Color _BorderColor = UIGlobalVars.DefaultBorderColor;

        /// <summary>
        /// Public field that stands in for ListBox.Items. Entries must be added through it, because
        /// only its overrides raise the events that copy them into base.Items.
        /// </summary>
        public XPListBoxItems Items;

		// compatibility to vb.net
		private bool bVB_Compatibilitaet = true;

        public XPListBox()
            : base()
        {
            // The collection is created first so the five handlers below can subscribe to it. The
            // compatibility flag is then copied to it, so its Add and Insert know whether to wrap
            // values in LBItem.
            Items = new XPListBoxItems();
            // Goes through the DrawMode override, which ignores the assigned value and picks the
            // mode from the compatibility flag.
            this.DrawMode = DrawMode.OwnerDrawVariable;
            Items.EventLBAdd += new XPListBoxItems.UserEventLBAdd(EventLBAdd);
			Items.EventLBInsert += new XPListBoxItems.UserEventLBInsert(Items_EventLBInsert);
			Items.EventLBClear += new XPListBoxItems.UserEventLBClear(Items_EventLBClear);
			Items.EventLBRemove += new XPListBoxItems.UserEventLBRemove(EventLBRemove);
            Items.EventLBRemoveAt += new XPListBoxItems.UserEventLBRemoveAt(EventLBRemoveAt);

			// compatibility to vb.net
			Items.bVB_Compatibilitaet = bVB_Compatibilitaet;
			if (bVB_Compatibilitaet)
			{
				base.DrawMode = DrawMode.OwnerDrawVariable;
			}
			else
			{
				base.DrawMode = DrawMode.Normal;
			}
		}

		[Browsable(true)]
		[Category("galvolin.ui")]
		[DefaultValue(true)]
		public bool b_VB_Compatibilitaet
		{
			get
			{
				return this.bVB_Compatibilitaet;
			}
			set
			{
				// Once the list has entries the mode can no longer change, so entries already
				// stored keep the form, wrapped or not, they were added in.
				if ((Items.Count > 0))
				{
					return;
				}
				this.bVB_Compatibilitaet = value;

				if ((this.Items != null))
				{
					this.Items.bVB_Compatibilitaet = this.bVB_Compatibilitaet;
				}
				if (this.bVB_Compatibilitaet)
				{
					// Writes base.DrawMode directly, bypassing the override, which would pick
					// OwnerDrawVariable instead.
					base.DrawMode = DrawMode.OwnerDrawFixed;
				}
				else
				{
					base.DrawMode = DrawMode.Normal;
				}
			}
		}

        //Eintrag löschen
        private void EventLBRemoveAt(object sender, int iIndex)
        {
            // Raised by XPListBoxItems.RemoveAt after the entry has left the collection. The same
            // index is removed from the visible list so both stay aligned.
            base.Items.RemoveAt(iIndex);
        }

        //Eintrag löschen
        private void EventLBRemove(object sender, object value)
        {
            // Raised by XPListBoxItems.Remove before the collection drops the value, so the
            // ListBox removes its first matching object first.
            base.Items.Remove(value);
        }

        //Eintrag anfügen
        private void EventLBAdd(object sender, object value)
        {
            base.Items.Add(value);
            // Marks the cached column widths as stale so CalculateWidth measures all entries
            // again, the new one included.
            Items.Internal_arrWidth[0] = -1;
            CalculateWidth();
        }

        //Eintrag an bestimmter Stelle einfügen
        private void Items_EventLBInsert(object sender, int index, object value)
        {
            // Inserts at the same index the collection used, keeping both lists in the same order.
            base.Items.Insert(index, value);
            Items.Internal_arrWidth[0] = -1;
            CalculateWidth();
        }

        //alle Einträge löschen
        private void Items_EventLBClear(object sender)
        {
            // The cached column widths are left as they are.
            base.Items.Clear();
        }

        protected override void OnMeasureItem(MeasureItemEventArgs e)
        {
            if (this.bVB_Compatibilitaet)
            {
                // In compatibility mode every row gets the same height: the measured height of a
                // line-break string in the current font.
                e.ItemHeight = (int)e.Graphics.MeasureString("\r\n", this.Font).Height;
                return;
            }
            base.OnMeasureItem(e);
        }

        //Darstellung der jeweiligen Einträge
        protected override void OnDrawItem(DrawItemEventArgs e)
        {
            base.OnDrawItem(e);
			// compatibility to vb.net
			if (!(this.bVB_Compatibilitaet))
			{
				return;
			}
			// check if list is empty
            int iIndex = e.Index;
            // An index of -1 means there is no item to draw. Indexes past the collection are
            // skipped too, since the collection and base.Items are updated one after the other.
            if (iIndex < 0)
            {
                return;
            }
            if (iIndex >= this.Items.Count)
            {
                return;
            }
            float fTextX, fTextY;
            int iColumn;
            string sColumn;
            Brush Brush;
            Brush BrushBackground;
            object Item = this.Items[iIndex];
            fTextY = e.Bounds.Y;
            fTextX = 0;
            // Selected rows use the highlight brushes; other rows use brushes built from the
            // control's ForeColor and BackColor.
            if ((e.State & DrawItemState.Selected) == DrawItemState.Selected)
            {
                Brush = UIBrushes.HighlightText;
                BrushBackground = UIBrushes.Highlight;
            }
            else
            {
                Brush = new SolidBrush(ForeColor);
                BrushBackground = new SolidBrush(BackColor);
            }
            // The whole row is filled before the columns are drawn on top of it.
            e.Graphics.FillRectangle(BrushBackground, e.Bounds);
            string[] arrColumns = Item.ToString().Split('\t');
            for (iColumn = 0; iColumn < arrColumns.Count(); iColumn++)
            {
                sColumn = arrColumns[iColumn];
                e.Graphics.DrawString(sColumn, e.Font, Brush, fTextX, fTextY);
                // Each column starts 4 pixels after the widest text seen in the previous column.
                // With widths 50 and 30, column 0 is drawn at x 0 and column 1 at x 54.
                fTextX += Items.Internal_arrWidth[iColumn] + 4;
            }
        }

        /// <summary>
        /// Hidden from the designer and the property browser. The setter ignores the value it is
        /// given and chooses OwnerDrawVariable in compatibility mode and Normal otherwise.
        /// </summary>
        [Browsable(false)]
        [EditorBrowsable(EditorBrowsableState.Never)]
        [Category("galvolin.ui")]
        [DefaultValue(DrawMode.OwnerDrawFixed)]
        public override DrawMode DrawMode
        {
            get
            {
                return base.DrawMode;
            }
            set
            {
                if (this.bVB_Compatibilitaet)
                {
                    base.DrawMode = DrawMode.OwnerDrawVariable;
                }
                else
                {
                    base.DrawMode = DrawMode.Normal;
                }
            }
        }

        /// <summary>
        /// Total width of all columns from the last CalculateWidth run.
        /// </summary>
        private int iCounterWidth;
        private void CalculateWidth()
        {
            // Runs only when UIGlobalVars.iIsInit is set and an add or insert has written -1 into
            // the first slot; otherwise the cached widths remain.
            if ((UIGlobalVars.iIsInit) && Items.Internal_arrWidth[0] == -1)
            {
                int iColumn = 0;
                // Resets the first ten column widths, which also clears the -1 marker.
                for (; (iColumn < 10); iColumn++)
                {
                    Items.Internal_arrWidth[iColumn] = 0;
                }
                foreach (object Item in Items)
                {
                    string[] arrColumns = Item.ToString().Split('\t');
                    iColumn = 0;
                    for (; (iColumn < arrColumns.Count()); iColumn++)
                    {
                        // Keeps the widest text per column over all entries, measured with
                        // staticFuncs.TextWidth against this control.
                        int iWidth = (int)staticFuncs.TextWidth(this, arrColumns[iColumn]);
                        if (iWidth > Items.Internal_arrWidth[iColumn])
                        {
                            Items.Internal_arrWidth[iColumn] = iWidth;
                        }
                    }
                }
                int CounterWidth = 0;
                iColumn = 0;
                for (; (iColumn < 10); iColumn++)
                {
                    // Columns with zero width are skipped. Each used column after the first adds
                    // the 4-pixel gap that OnDrawItem leaves, so widths 50 and 30 give 50 + 30 + 4
                    // = 84.
                    if (Items.Internal_arrWidth[iColumn] > 0)
                    {
                        CounterWidth = CounterWidth + Items.Internal_arrWidth[iColumn];
                        if (iColumn > 0)
                        {
                            CounterWidth = CounterWidth + 4;
                        }
                    }
                }
                iCounterWidth = CounterWidth;
                // The scrollbar appears only when the columns are wider than the client area, and
                // HorizontalExtent tells the list box how far it may scroll.
                if (iCounterWidth > this.ClientRectangle.Width)
                {
                    this.HorizontalExtent = iCounterWidth;
                    this.HorizontalScrollbar = true;
                }
                else
                {
                    this.HorizontalScrollbar = false;
                }
            }
        }
    }

    /// <summary>
    /// ArrayList that reports each change to its owning XPListBox through the internal events
    /// below.
    /// </summary>
    public class XPListBoxItems : System.Collections.ArrayList
    {
        public XPListBoxItems()
            : base()
        {
        }

        internal delegate void UserEventLBAdd(object sender, object value);
        internal event UserEventLBAdd EventLBAdd;

        internal delegate void UserEventLBInsert(object sender, int index, object value);
        internal event UserEventLBInsert EventLBInsert;

        internal delegate void UserEventLBClear(object sender);
        internal event UserEventLBClear EventLBClear;

        internal delegate void UserEventLBRemove(object sender, object value);
        internal event UserEventLBRemove EventLBRemove;

        internal delegate void UserEventLBRemoveAt(object sender, int iIndex);
        internal event UserEventLBRemoveAt EventLBRemoveAt;

        [Description("Eintrag löschen")]
        public override void Remove(object obj)
        {
            // The event fires before the entry is removed here, so the ListBox drops it first.
            if (EventLBRemove != null)
            {
                EventLBRemove(this, obj);
            }
            base.Remove(obj);
        }

        [Description("Eintrag löschen")]
        public override void RemoveAt(int index)
        {
            // Unlike Remove, the entry leaves this collection before the event fires.
            base.RemoveAt(index);
            if (EventLBRemoveAt != null)
            {
                EventLBRemoveAt(this, index);
            }
        }

        [Description("Eintrag anfügen")]
        public override int Add(object value)
        {
            int i;
			// compatibility to vb.net
			if (this.bVB_Compatibilitaet)
			{
				// In compatibility mode a value that is not an LBItem is wrapped in a new LBItem
				// built from its ToString text, while an existing LBItem is stored as it is. In
				// both cases the item gets a reference to this collection, and the LBItem, not the
				// raw value, is what the event passes on.
				LBItem LBItem;
				if (value is LBItem)
				{
					LBItem = (LBItem)value;
				}
				else
				{
					LBItem = new LBItem(value.ToString());
				}
				LBItem.Internal_thisArrayList = this;
                Internal_arrWidth[0] = -1;
				i = base.Add(LBItem);
				if ((EventLBAdd != null))
				{
					EventLBAdd(this, LBItem);
				}
				return i;
			}
			i = base.Add(value);
			if ((EventLBAdd != null))
			{
				EventLBAdd(this, value);
			}
			return i;
        }

        [Description("Eintrag einfügen")]
        public override void Insert(int index, object value)
        {
			// compatibility to vb.net
			if (bVB_Compatibilitaet)
			{
				LBItem LBItem;
				if (value is LBItem)
				{
					LBItem = (LBItem)value;
				}
				else
				{
					LBItem = new LBItem(value.ToString());
				}
				LBItem.Internal_thisArrayList = this;
                Internal_arrWidth[0] = -1;
				// Insert mirrors Add: the LBItem is stored and forwarded, and the width cache is
				// marked stale first.
				base.Insert(index, LBItem);
				if ((EventLBInsert != null))
				{
					EventLBInsert(this, index, LBItem);
                    return;
				}
			}
			else
			{
				base.Insert(index, value);
				if ((EventLBInsert != null))
				{
					EventLBInsert(this, index, value);
				}
			}
        }

        [Description("Einträge löschen und dann Ereignis 'EventLBClear' feuern")]
        public override void Clear()
        {
            // Clears this collection first, then the ListBox through the event.
            base.Clear();
            if (EventLBClear != null)
            {
                EventLBClear(this);
            }
        }

		// compatibility to vb.net
		internal bool bVB_Compatibilitaet = false;

        /// <summary>
        /// Column width cache shared with XPListBox. CalculateWidth resets only its first ten
        /// entries, and slot 0 also serves as the stale marker when it holds -1.
        /// </summary>
        internal int[] Internal_arrWidth = new int[20];
    }
}
