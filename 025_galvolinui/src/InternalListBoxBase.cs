/*
 * A list box that hides items not matching a text filter and shrinks its own height to fit the
 * items that still match. Filtered-out items are measured at zero height in OnMeasureItem, and
 * every measured height is added to _all_item_height. Setting Filter runs RefreshItems, which
 * resets that total and counts the visible items. When nothing matches it clears the filter, when
 * exactly one matches it selects that item, and otherwise it sizes the control between those
 * heights and DropDownHeight. getNextEnabledItem uses the same visibility test to step the
 * selection past hidden or disabled items, one at a time or a page at a time.
 */
using System.Windows.Forms;
using System;
using ra.data.mask;
using System.Collections;

namespace galvolin.ui
{
	/// <summary>
	/// Summary description for InternalListBoxBase.
	/// </summary>
	internal class InternalListBoxBase : ListBox
	{

		#region Felder
		/// <summary>
		/// Stays -1 until DropDownHeight is assigned; setDropDownHeight ignores any height of 1 or
		/// less, so the unset value never resizes the control.
		/// </summary>
		private int _dropdown_height = -1;
		internal int _all_item_height;
		private string _filter;
		internal ComfoBoxFilterType FilterType;
		#endregion

		#region Construktor
		internal InternalListBoxBase()
		{
			// Not selectable, so the list never takes keyboard focus.
			SetStyle( ControlStyles.Selectable, false );
		}
		#endregion


		protected override void OnMeasureItem( MeasureItemEventArgs e )
		{
			try
			{
				object o = Items[e.Index];
				if ( !( o is XPComfoItem ) )
				{
					// Plain objects are wrapped in a temporary item built from ToString so the
					// filter can test them; the wrapper is not stored back into Items.
					o = new XPComfoItem( o.ToString() );
				}
				XPComfoItem item = o as XPComfoItem;
				if ( item != null )
				{
					if ( isItemVisible( item ) )
					{
						// The height of a measured line break is used as the minimum line height
						// for the current font.
						int best = ( int )e.Graphics.MeasureString( "\r\n", this.Font ).Height;
						if ( e.ItemHeight < best )
						{
							e.ItemHeight = best;
						}
						// Keeps the row and ItemHeight in step: a smaller row is raised to
						// ItemHeight, a larger one raises ItemHeight, e.g. ItemHeight 13 and
						// measured 15 gives 15 for both.
						if ( e.ItemHeight < ItemHeight )
						{
							e.ItemHeight = ItemHeight;
						}
						else if ( e.ItemHeight > ItemHeight )
						{
							ItemHeight = e.ItemHeight;
						}
					}
					else
					{
						// A zero height is what hides a filtered-out item.
						e.ItemHeight = 0;
					}
				}
			}
			catch { }
			// Any exception above is swallowed, and the row's height is still added to the total.
			_all_item_height += e.ItemHeight;
		}

		internal string Filter
		{
			get
			{
				return _filter;
			}
			set
			{
				_filter = value;
				// Re-running RefreshItems makes a new filter take effect at once.
				RefreshItems();
			}
		}

		/// <summary>
		/// Returns true for a null item, an empty filter or a FilterType with no case here. All
		/// tests ignore case, e.g. filter "ab": FirstColumn accepts "Abc" but not "xab", and
		/// FirstColumnSubstring accepts both.
		/// </summary>
		internal bool isItemVisible( XPComfoItem item )
		{
			if ( item != null && !string.IsNullOrEmpty( _filter ) )
			{
				switch ( FilterType )
				{
					case ComfoBoxFilterType.FirstColumn:
						if ( item.Cells[0].StartsWith( _filter, true, null ) )
							return true;
						break;
					case ComfoBoxFilterType.FirstColumnSubstring:
						if ( item.Cells[0].ToUpper().Contains( _filter.ToUpper() ) )
							return true;
						break;
					case ComfoBoxFilterType.AnyColumn:
						foreach ( string test in item.Cells )
						{
							if ( test.StartsWith( _filter, true, null ) )
								return true;
						}
						break;
					case ComfoBoxFilterType.AnyColumnSubstring:
						foreach ( string test in item.Cells )
						{
							if ( test.ToUpper().Contains( _filter.ToUpper() ) )
								return true;
						}
						break;
					default:
						return true;
				}
			}
			else
			{
				return true;
			}
			return false;
		}

		/// <summary>
		/// bUp walks toward higher indexes. Returns -1 when nothing qualifies or when any exception
		/// is thrown.
		/// </summary>
		internal int getNextEnabledItem( bool bUp, bool bPage )
		{
			try
			{
				int page = 0;
				if ( bPage )
				{
					// Skips a page of enabled items less one, e.g. 160 / 16 - 1 = 9 skipped, so
					// the tenth enabled item is returned.
					page = DropDownHeight / ItemHeight - 1;
					if ( page < 0 )
					{
						page = 0;
					}
				}
				if ( bUp )
				{
					for ( int i = SelectedIndex + 1; i < Items.Count; i++ )
					{
						if ( isItemEnabled( i ) )
						{
							if ( page == 0 )
							{
								return i;
							}
							page--;
						}
					}
				}
				else
				{
					for ( int i = SelectedIndex - 1; i >= 0; i-- )
					{
						if ( isItemEnabled( i ) )
						{
							if ( page == 0 )
							{
								return i;
							}
							page--;
						}
					}
				}
				return -1;
			}
			catch
			{
				return -1;
			}
		}

		/// <summary>
		/// An item counts only if it is enabled and also passes the current filter.
		/// </summary>
		private bool isItemEnabled( int index )
		{
			XPComfoItem item;
			object o = Items[index];
			if ( o is XPComfoItem )
			{
				item = o as XPComfoItem;
			}
			else
			{
				item = new XPComfoItem( o.ToString() );
			}
			if ( item != null && item.bItemEnabled && isItemVisible( item ) )
				return true;
			else
				return false;
		}

		/// <summary>
		/// Exposes the protected base members to the rest of the assembly.
		/// </summary>
		internal new void RefreshItem( int index )
		{
			base.RefreshItem( index );
		}

		internal void SetItemsCore( IList value )
		{
			base.SetItemsCore( value );
		}


		protected override void RefreshItems()
		{
			_all_item_height = 1;
			base.RefreshItems();
			// Without an active filter, only the full DropDownHeight is restored.
			if ( FilterType != ComfoBoxFilterType.None && !string.IsNullOrEmpty( Filter ) )
			{
				int visible_items = 0;
				int last_visible = -1;
				for ( int i = 0; i < Items.Count; i++ )
				{
					object o = Items[i];
					if ( o is XPComfoItem )
					{
						if ( isItemVisible( o as XPComfoItem ) )
						{
							// Visible XPComfoItem entries add one ItemHeight each; plain entries
							// count as visible but add no height.
							_all_item_height += this.ItemHeight;
							visible_items++;
							last_visible = i;
						}
					}
					else
					{
						visible_items++;
						last_visible = i;
					}
				}
				if ( visible_items == 0 )
				{
					// Assigning the empty filter re-enters RefreshItems, which restores the full
					// list and height before this call continues.
					Filter = "";
					base.RefreshItems();
				}
				if ( visible_items == 1 )
				{
					SelectedIndex = last_visible;
				}
				// The control shrinks only when the matches are shorter than DropDownHeight;
				// otherwise it goes back to the full height.
				if ( visible_items > 0 && _all_item_height < DropDownHeight )
				{
					setDropDownHeight( _all_item_height + 1 );
				}
				else
				{
					setDropDownHeight( DropDownHeight );
				}
			}
			else
			{
				setDropDownHeight( DropDownHeight );
			}
		}


		public void ScrollPage( bool up )
		{

		}


		public void OnKeyDown( KeyEventArgs e )
		{
			base.OnKeyDown( e );
		}



		#region public

		/// <summary>
		/// Setting this also sets Height, and filtered refreshes shrink back from this value.
		/// </summary>
		public int DropDownHeight
		{
			get
			{
				return _dropdown_height;
			}
			set
			{
				_dropdown_height = value;
				this.Height = value;
			}
		}

		private void setDropDownHeight( int newHeight )
		{
			// Skips heights of 1 or less and resizes only on a real change, avoiding a needless
			// Refresh.
			if ( newHeight > 1 && this.Height != newHeight )
			{
				this.Height = newHeight;
				this.Refresh();
			}
		}

		#endregion
	}
}
