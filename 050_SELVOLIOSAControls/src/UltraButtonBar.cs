/*
 * Builds a button bar control, docked to the bottom by default, that holds Infragistics buttons
 * wrapped in UltraButtonBarControl items. CreateItem_Button makes a wrapped button but does not
 * add it; adding it to Items assigns its Position, hosts its control on the bar and triggers
 * RedrawItems. RedrawItems stacks Left items from the left edge and Right or Default items from
 * the right edge, then gives the one Spring item the width left between them. A per-button draw
 * filter reads the item's Align when painting to choose which border to draw, and sets the back
 * colour from the mouse state. Button clicks go through OnItemClicked to the bar's ItemClicked
 * event, with the clicked item as the first argument.
 */
using System;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.Drawing;
using System.Windows.Forms;
using System.Linq;
using System.Collections;
using System.Collections.Generic;

using Infragistics.Win;
using Infragistics.Win.Misc;

using SELVOLIO.SA.Core.Collections;

namespace SELVOLIO.SA.Controls
{
	#region Classes

	#region UltraButtonBar

	/// <summary>
	/// Makes ItemClicked the event the designer opens when the bar is double-clicked.
	/// </summary>
	[DefaultEvent("ItemClicked")]
	public class UltraButtonBar : UserControl
	{
		#region Ereignisse

		public event EventHandler ItemClicked;
		/// <summary>
		/// Passes the clicked UltraButtonBarControl, not the underlying button, as the first
		/// argument, followed by an empty EventArgs.
		/// </summary>
		protected void FireItemClicked(UltraButtonBarControl item)
		{
			Core.EventHelper.FireEvent(ItemClicked, new object[] { item, new EventArgs() });
		}
		
		#endregion

		#region Konstanten

		/// <summary>
		/// Thickness of the separator line painted along the top edge; RedrawItems also uses it to
		/// place items below that line.
		/// </summary>
		private int LINEWIDTH_TOP = 3;

		#endregion

		#region Felder

		private UltraButtonBarControlCollection _itemCollection = null;

		private System.ComponentModel.IContainer components = null;

		#endregion

		#region Konstruktoren

		public UltraButtonBar()
		{
			InitializeComponent();

			SetStyle(ControlStyles.ResizeRedraw, true);
			SetStyle(ControlStyles.SupportsTransparentBackColor, true);

			BackColor = Color.Transparent;
			Dock = DockStyle.Bottom;

			_itemCollection = new UltraButtonBarControlCollection(this);
		}

		#endregion

		#region Properties

		#region BackColor

		/// <summary>
		/// The default matches the value set in the constructor, so the designer does not serialize
		/// a transparent back colour.
		/// </summary>
		[DefaultValue(typeof(Color), "Transparent")]
		[RefreshProperties(RefreshProperties.Repaint)]
		new public Color BackColor
		{
			get { return base.BackColor; }
			set { base.BackColor = value; }
		}

		#endregion

		#region Dock

		/// <summary>
		/// Matches the Bottom dock set in the constructor, so the designer does not serialize it.
		/// </summary>
		[DefaultValue(DockStyle.Bottom)]
		[RefreshProperties(RefreshProperties.Repaint)]
		public virtual new DockStyle Dock
		{
			get { return base.Dock; }
			set { base.Dock = value; }
		}

		#endregion

		#region Items

		/// <summary>
		/// Content serialization makes the designer write out the items themselves, and the custom
		/// editor restricts new entries to UltraButtonBarControl.
		/// </summary>
		[Category("Behavior")]
		[Description("The items collection")]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
		[Editor(typeof(UltraButtonBarControlCollectionEditor), typeof(System.Drawing.Design.UITypeEditor))]
		public UltraButtonBarControlCollection Items
		{
			get { return _itemCollection; }
		}

		#endregion

		#endregion

		#region Methoden

		/// <summary>
		/// Returns null for every type except Button, which becomes a 'User Button' item with ID
		/// User and SubID 0. The item is not added to Items.
		/// </summary>
		public UltraButtonBarControl CreateDefaultItem(UltraButtonBarControlType type)
		{
			UltraButtonBarControl res = null;
			switch (type)
			{
				default:
					break;
				case UltraButtonBarControlType.Button:
					res = CreateItem_Button(UltraButtonBarID.User, 0, "User Button", null);
					break;
			}
			return res;
		}

		public UltraButtonBarControl CreateItem_Button(UltraButtonBarID id, string text)
		{
			return CreateItem_Button(id, 0, text, null);
		}

		public UltraButtonBarControl CreateItem_Button(UltraButtonBarID id, int subID, string text)
		{
			return CreateItem_Button(id, subID, text, null);
		}

		public UltraButtonBarControl CreateItem_Button(UltraButtonBarID id, int subID, Image image)
		{
			return CreateItem_Button(id, subID, "", image);
		}

		/// <summary>
		/// The returned item is not yet in Items. The caller must add it so the button is hosted
		/// and laid out. The button keeps its 100-pixel width, because RedrawItems only stretches
		/// its height, unless it is the Spring item.
		/// </summary>
		public UltraButtonBarControl CreateItem_Button(UltraButtonBarID id, int subID, string text, Image image)
		{
			UltraButtonBarButton btn = new UltraButtonBarButton();

			UltraButtonBarControl buttonBarControl = new UltraButtonBarControl(id, subID, this, btn);

			if (image != null)
			{
				// A 32x32 image is centred. When there is no image, the text is the only content.
				btn.ImageSize = new Size(32, 32);
				btn.Appearance.Image = image;
				btn.Appearance.ImageHAlign = Infragistics.Win.HAlign.Center;
				btn.Appearance.ImageVAlign = Infragistics.Win.VAlign.Middle;
			}

			btn.ButtonStyle = Infragistics.Win.UIElementButtonStyle.FlatBorderless;
			// The filter holds the wrapper rather than the button, so border sides follow the
			// item's current Align at paint time.
			btn.DrawFilter = new UltraButtonBarButtonDrawFilter(buttonBarControl);
			btn.Margin = new Padding(0);
			btn.Size = new Size(100, 48);
			btn.Text = text;
			btn.UseOsThemes = Infragistics.Win.DefaultableBoolean.False;

			btn.Click += (sender, e) =>
				{
					OnItemClicked(buttonBarControl);
				};

			return buttonBarControl;
		}

		/// <summary>
		/// Reached through the collection's Add, after the item has its ID, SubID and Position.
		/// </summary>
		public virtual void OnItemAdded(UltraButtonBarControl item)
		{
			Controls.Add(item.Control);
			RedrawItems();
		}

		public virtual void OnItemClicked(UltraButtonBarControl item)
		{
			FireItemClicked(item);
		}

		protected override void OnLoad(EventArgs e)
		{
			base.OnLoad(e);
			RedrawItems();
		}

		/// <summary>
		/// Draws a grey line the full width of the client area at its top edge, over the normal
		/// background.
		/// </summary>
		protected override void OnPaintBackground(PaintEventArgs e)
		{
			base.OnPaintBackground(e);

			Pen p = new Pen(Color.FromArgb(255, 172, 172, 172));
			p.Width = LINEWIDTH_TOP;
			Rectangle clientRect = ClientRectangle;
			e.Graphics.DrawLine(p, clientRect.Left, clientRect.Top, clientRect.Width, clientRect.Top);
		}

		protected override void OnResize(EventArgs e)
		{
			base.OnResize(e);
			RedrawItems();
		}

		/// <summary>
		/// Worked example for a 400x40 bar: items get height 38 at y = 2. With one Left item (100),
		/// two Right items (100 each) and a Spring item, the Right items sit at x = 300 and x =
		/// 200, the Left item at x = 0, and the Spring item gets width 200 - 100 = 100 at x = 100.
		/// </summary>
		protected void RedrawItems()
		{
			UltraButtonBarControl springItem = null;
			int left = ClientRectangle.Left;
			int right = ClientRectangle.Width;
			int tmpLocHz = 0;

			int height = ClientRectangle.Height - (LINEWIDTH_TOP - 1);
			int top = LINEWIDTH_TOP - 1;

			if (_itemCollection != null)
			{
				try
				{
					// Layout is suspended while items move, and the finally block always resumes
					// it, even if positioning throws.
					SuspendLayout();

					// Items nach Position sortieren
					_itemCollection.Sort(new UltraButtonBarControlComparer_ByPosition(true));

					// springende Items ermitteln
					springItem = _itemCollection.GetSpringAlignedItem();

					// links- und rechtsstehende Items ausrichten
					foreach (UltraButtonBarControl item in _itemCollection)
					{
						// Hidden items take no space, and the Spring item is skipped here so it
						// can take the leftover width afterwards.
						if (item.Visible && (item != springItem))
						{
							switch (item.Align)
							{
								case UltraButtonBarAlignment.Default:
								case UltraButtonBarAlignment.Right:
									// Default is laid out exactly like Right.
									right -= item.Control.Width;
									tmpLocHz = right;
									break;
								case UltraButtonBarAlignment.Left:
									tmpLocHz = left;
									left += item.Control.Width;
									break;
							}

							// Only the height is forced. Each item keeps its own width.
							item.Control.Size = new Size(item.Control.Width, height);
							item.Control.Location = new Point(tmpLocHz, top);
						}
					}

					// restlichen Platz den springenden Items zur Verfuegung stellen
					if ((springItem != null) && springItem.Visible && (springItem.Align == UltraButtonBarAlignment.Spring))
					{
						// If the fixed items are wider than the bar, right - left becomes
						// negative.
						springItem.Control.Size = new Size(right - left, height);
						springItem.Control.Location = new Point(left, top);
					}
				}
				catch
				{ }
				finally
				{
					ResumeLayout(true);
				}
			}
		}

		/// <summary>
		/// Also reached when an item's Visible changes, so showing or hiding an item re-runs the
		/// layout.
		/// </summary>
		public override void Refresh()
		{
			base.Refresh();
			RedrawItems();
		}

		#endregion

		protected override void Dispose(bool disposing)
		{
			if (disposing && (components != null))
			{
				components.Dispose();
			}
			base.Dispose(disposing);
		}
		
		private void InitializeComponent()
		{
			this.SuspendLayout();
			// 
			// UltraButtonBar
			//
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit;
			this.Name = "UltraButtonBar";
			this.Size = new System.Drawing.Size(400, 40);
			this.ResumeLayout(false);
		}
	}

	#endregion

	#region UltraButtonBarControlCollection

	/// <summary>
	/// Only the Add overloads assign Position, resolve ID clashes and notify the parent bar.
	/// Insert, the indexer setters, Remove, RemoveAt and Clear change the list alone and do not
	/// touch the bar's Controls.
	/// </summary>
	public class UltraButtonBarControlCollection : IList<UltraButtonBarControl>, IList
	{
		#region Felder

		private SortedBindingList<UltraButtonBarControl> _items = null;
		private UltraButtonBar _parent = null;

		#endregion

		#region Konstruktoren

		public UltraButtonBarControlCollection(UltraButtonBar parent)
		{
			_parent = parent;
			_items = new SortedBindingList<UltraButtonBarControl>();
		}

		#endregion

		#region Properties

		/// <summary>
		/// The setter does nothing when no item has this ID and SubID.
		/// </summary>
		public UltraButtonBarControl this[UltraButtonBarID id, int subID]
		{
			get
			{
				return GetItem(id, subID);
			}
			set
			{
				int index = IndexOf(id, subID);
				if (index != -1)
					((IList<UltraButtonBarControl>)_items)[index] = value;
			}
		}

		public UltraButtonBarControl this[int index]
		{
			get
			{
				return ((IList<UltraButtonBarControl>)_items)[index];
			}
			set
			{
				((IList<UltraButtonBarControl>)_items)[index] = value;
			}
		}

		object IList.this[int index]
		{
			get
			{
				return ((IList)_items)[index];
			}
			set
			{
				((IList)_items)[index] = value;
			}
		}

		public int Count
		{
			get { return ((ICollection<UltraButtonBarControl>)_items).Count; }
		}

		public bool IsFixedSize
		{
			get { return ((IList)_items).IsFixedSize; }
		}

		public bool IsReadOnly
		{
			get { return ((ICollection<UltraButtonBarControl>)_items).IsReadOnly; }
		}

		public bool IsSynchronized
		{
			get { return ((ICollection)_items).IsSynchronized; }
		}

		public UltraButtonBar Parent
		{
			get { return _parent; }
			set { _parent = value; }
		}

		public object SyncRoot
		{
			get { return ((ICollection)_items).SyncRoot; }
		}

		#endregion

		#region Methoden

		/// <summary>
		/// A clash on ID and SubID is resolved rather than rejected. For example, if User/0 and
		/// User/1 exist, adding another User/0 stores it as User/2.
		/// </summary>
		public void Add(UltraButtonBarControl item)
		{
			if (item == null)
				throw new ArgumentNullException("item");

			int newSubID = (Exists(item.ID, item.SubID)) ? GetNextSubID(item.ID) : item.SubID;

			Add(item, item.ID, newSubID);
		}

		/// <summary>
		/// The returned Position equals the item's index at the moment it was appended.
		/// </summary>
		public int Add(object value)
		{
			if (value == null)
			{
				throw new ArgumentNullException("value");
			}
			else if (!(value is UltraButtonBarControl))
			{
				throw new InvalidCastException("Cannot add type (must be UltraButtonBarControl)");
			}

			UltraButtonBarControl buttonBarControl = value as UltraButtonBarControl;
			this.Add(buttonBarControl);
			return buttonBarControl.Position;
		}

		/// <summary>
		/// Enforces that ID and SubID are unique and that there is at most one Spring item. It then
		/// sets Position to the current count before appending, so positions follow insertion
		/// order.
		/// </summary>
		private int Add(UltraButtonBarControl item, UltraButtonBarID id, int subID)
		{
			if (item == null)
				throw new ArgumentNullException("Invalid item");
			if (Exists(id, subID))
				throw new ArgumentException("ID already exists");
			if ((item.Align == UltraButtonBarAlignment.Spring) && (GetSpringAlignedItem() != null))
				throw new Exception("Only one item with 'Align'='Spring' allowed");

			// Counting goes through the Collection base view of the sorted list.
			int newPos = ((System.Collections.ObjectModel.Collection<UltraButtonBarControl>)_items).Count;
			item.ID = id;
			item.SubID = subID;
			item.Position = newPos;

			((System.Collections.ObjectModel.Collection<UltraButtonBarControl>)_items).Add(item);

			// The parent hosts the control and redraws only after the item is in the list, so
			// RedrawItems sees it.
			OnItemAdded(item);
			return newPos;
		}

		public void Clear()
		{
			((ICollection<UltraButtonBarControl>)_items).Clear();
		}

		public bool Contains(UltraButtonBarControl item)
		{
			return ((ICollection<UltraButtonBarControl>)_items).Contains(item);
		}

		public bool Contains(object value)
		{
			return ((IList)_items).Contains(value);
		}

		public void CopyTo(UltraButtonBarControl[] array, int arrayIndex)
		{
			((ICollection<UltraButtonBarControl>)_items).CopyTo(array, arrayIndex);
		}

		public void CopyTo(Array array, int index)
		{
			((ICollection)_items).CopyTo(array, index);
		}

		public bool Exists(UltraButtonBarID id, int subID)
		{
			return (GetItem(id, subID) != null);
		}

		public IEnumerator<UltraButtonBarControl> GetEnumerator()
		{
			return ((IEnumerable<UltraButtonBarControl>)_items).GetEnumerator();
		}

		IEnumerator IEnumerable.GetEnumerator()
		{
			return ((IEnumerable<UltraButtonBarControl>)_items).GetEnumerator();
		}

		/// <summary>
		/// Returns the first match in the current list order, whatever its SubID.
		/// </summary>
		public UltraButtonBarControl GetItem(UltraButtonBarID id)
		{
			return ((IEnumerable<UltraButtonBarControl>)_items).FirstOrDefault(n => n.ID == id);
		}

		public UltraButtonBarControl GetItem(UltraButtonBarID id, int subID)
		{
			return ((IEnumerable<UltraButtonBarControl>)_items).FirstOrDefault(n => (n.ID == id) && (n.SubID == subID));
		}

		/// <summary>
		/// Add ensures there is at most one Spring item, so the first match is the only one.
		/// </summary>
		public UltraButtonBarControl GetSpringAlignedItem()
		{
			return ((IEnumerable<UltraButtonBarControl>)_items).FirstOrDefault(n => n.Align == UltraButtonBarAlignment.Spring);
		}

		public int IndexOf(UltraButtonBarID id, int subID)
		{
			return ((System.Collections.ObjectModel.Collection<UltraButtonBarControl>)_items).IndexOf(GetItem(id, subID));
		}

		public int IndexOf(UltraButtonBarControl item)
		{
			return ((IList<UltraButtonBarControl>)_items).IndexOf(item);
		}

		public int IndexOf(object value)
		{
			return ((IList)_items).IndexOf(value);
		}

		public void Insert(int index, UltraButtonBarControl item)
		{
			((IList<UltraButtonBarControl>)_items).Insert(index, item);
		}

		public void Insert(int index, object value)
		{
			((IList)_items).Insert(index, value);
		}

		/// <summary>
		/// Does nothing when no parent bar is set.
		/// </summary>
		public virtual void OnItemAdded(UltraButtonBarControl item)
		{
			if (_parent != null)
			{
				_parent.OnItemAdded(item);
			}
		}

		public bool Remove(UltraButtonBarControl item)
		{
			return ((ICollection<UltraButtonBarControl>)_items).Remove(item);
		}

		public void Remove(object value)
		{
			((IList)_items).Remove(value);
		}

		public void RemoveAt(int index)
		{
			((IList<UltraButtonBarControl>)_items).RemoveAt(index);
		}

		public void Sort(IComparer<UltraButtonBarControl> comparer)
		{
			_items.Sort(comparer);
		}

		/// <summary>
		/// Starts at -1 and pre-increments, so it returns the lowest SubID from 0 upward that is
		/// not yet used for this ID.
		/// </summary>
		private int GetNextSubID(UltraButtonBarID id)
		{
			int subID = -1;
			while (Exists(id, ++subID))
			{
				continue;
			}
			return subID;
		}

		#endregion
	}

	#endregion

	#region UltraButtonBarControlCollectionEditor

	/// <summary>
	/// Design-time editor for Items that only creates UltraButtonBarControl entries and allows one
	/// selection at a time.
	/// </summary>
	public class UltraButtonBarControlCollectionEditor : CollectionEditor
	{
		#region Konstruktoren

		public UltraButtonBarControlCollectionEditor(Type type)
			: base(type)
		{ }

		#endregion

		#region Methoden

		protected override object CreateInstance(Type itemType)
		{
			return base.CreateInstance(itemType);
		}

		protected override bool CanSelectMultipleInstances()
		{
			return false;
		}

		protected override Type CreateCollectionItemType()
		{
			return typeof(UltraButtonBarControl);
		}

		protected override Type[] CreateNewItemTypes()
		{
			return new Type[] { typeof(UltraButtonBarControl) };
		}

		/// <summary>
		/// Every entry is listed as 'Item', whatever its ID or text.
		/// </summary>
		protected override string GetDisplayText(object value)
		{
			UltraButtonBarControl item = value as UltraButtonBarControl;
			return "Item";
		}

		#endregion
	}

	#endregion

	#region UltraButtonBarControl

	public enum UltraButtonBarControlType
	{
		None = 0,
		Button = 1
	}

	/// <summary>
	/// Wraps a hosted control together with its ID, SubID, Position, alignment and visibility for
	/// the bar. The wrapper keeps its own visibility flag in step with the control in both
	/// directions.
	/// </summary>
	public class UltraButtonBarControl
	{
		#region Felder

		protected UltraButtonBarControlType _type = UltraButtonBarControlType.Button;
		protected UltraButtonBarID _id = UltraButtonBarID.None;
		protected Control _control = null;
		protected UltraButtonBar _parentButtonBar = null;
		protected UltraButtonBarAlignment _align = UltraButtonBarAlignment.Default;
		protected int _position = 0;
		protected int _subID = 0;
		protected object _tag = null;
		protected bool _visible = false;

		#endregion

		#region Konstruktoren

		/// <summary>
		/// No ID, no parent and no control. Visible starts true, and Position is -1 until the item
		/// is added.
		/// </summary>
		public UltraButtonBarControl() :
			this(UltraButtonBarID.None, 0, null, null)
		{ }

		public UltraButtonBarControl(UltraButtonBarID id, UltraButtonBar parentButtonBar, Control control) :
			this(id, 0, parentButtonBar, control)
		{ }

		public UltraButtonBarControl(UltraButtonBarID id, int subID, UltraButtonBar parentButtonBar, Control control)
		{
			_id = id;
			_subID = subID;
			_parentButtonBar = parentButtonBar;
			_position = -1;
			// Without a control the item counts as visible. With a control it copies the control's
			// current state.
			_visible = (control != null) ? control.Visible : true;
			_control = control;
			if (_control != null)
				_control.VisibleChanged += new EventHandler(control_VisibleChanged);
		}

		#endregion

		#region Properties

		public UltraButtonBarID ID
		{
			get { return _id; }
			set { _id = value; }
		}

		public Control Control
		{
			get { return _control; }
			// A newly assigned control takes on the wrapper's visibility and is subscribed so
			// later changes flow back.
			set
			{
				if (_control != value)
				{
					_control = value;
					if (_control != null)
					{
						_control.Visible = _visible;
						_control.VisibleChanged += new EventHandler(control_VisibleChanged);
					}
				}
			}
		}

		public UltraButtonBar ParentButtonBar
		{
			get { return _parentButtonBar; }
			set { _parentButtonBar = value; }
		}

		public UltraButtonBarAlignment Align
		{
			get { return _align; }
			set { _align = value; }
		}

		public bool Enabled
		{
			// Reports false while no control is attached, and setting it then has no effect.
			get { return (_control != null) ? _control.Enabled : false; }
			set
			{
				if ((_control != null) && (_control.Enabled != value))
				{
					_control.Enabled = value;
				}
			}
		}

		public int Position
		{
			get { return (_position); }
			set { _position = value; }
		}

		public int SubID
		{
			get { return (_subID); }
			set { _subID = value; }
		}

		public object Tag
		{
			get { return _tag; }
			set { _tag = value; }
		}

		public UltraButtonBarControlType Type
		{
			get { return _type; }
			set { _type = value; }
		}

		public bool Visible
		{
			get { return _visible; }
			// Pushes the new state to the control and asks the bar to lay out again. A value equal
			// to the current one does nothing.
			set
			{
				if (_visible != value)
				{
					_visible = value;
					if (_control != null)
					{
						_control.Visible = _visible;
					}
					if (_parentButtonBar != null)
						_parentButtonBar.Refresh();
				}
			}
		}


		#endregion

		#region Methoden

		/// <summary>
		/// Keeps _visible in step when the control is shown or hidden directly, then asks the bar
		/// to lay out again.
		/// </summary>
		private void control_VisibleChanged(object sender, EventArgs e)
		{
			if (sender is Control)
			{
				_visible = (sender as Control).Visible;
				if (_parentButtonBar != null)
					_parentButtonBar.Refresh();
			}
		}

		#endregion
	}

	#endregion

	#region UltraButtonBarControlComparer_ByPosition

	/// <summary>
	/// Orders items by Position. Null items sort before all others, and the result is negated when
	/// descending is requested.
	/// </summary>
	public class UltraButtonBarControlComparer_ByPosition : IComparer<UltraButtonBarControl>
	{
		#region Felder

		private bool _sortDescending = false;

		#endregion

		#region Konstruktoren

		public UltraButtonBarControlComparer_ByPosition(bool sortDescending)
		{
			_sortDescending = sortDescending;
		}

		#endregion

		#region Methoden

		int IComparer<UltraButtonBarControl>.Compare(UltraButtonBarControl x, UltraButtonBarControl y)
		{
			if (x == null)
			{
				return (y == null) ? 0 : -1;
			}
			else if (y == null)
			{
				return 1;
			}
			else
			{
				int res = 0;
				try
				{
					res = x.Position.CompareTo(y.Position);
				}
				catch
				{ }

				// Example: positions 1 and 3 give -1 when ascending and 1 when descending.
				return _sortDescending ? (res * -1) : res;
			}
		}

		#endregion
	}

	#endregion

	#region UltraButtonBarButton

	public class UltraButtonBarButton : UltraButton
	{
		#region Konstruktoren

		public UltraButtonBarButton()
		{
			// Allows the transparent back colour set on the bar to show through the buttons.
			SetStyle(ControlStyles.SupportsTransparentBackColor, true);
		}

		#endregion
	}

	#endregion

	#region UltraButtonBarButtonDrawFilter [intern]

	/// <summary>
	/// Paints each bar button flat with a single separating border and a back colour that follows
	/// the mouse state.
	/// </summary>
	internal class UltraButtonBarButtonDrawFilter : IUIElementDrawFilter
	{
		#region Felder

		private UltraButtonBarControl _buttonBarControl = null;

		#endregion

		#region Konstruktoren

		public UltraButtonBarButtonDrawFilter(UltraButtonBarControl buttonBarControl)
		{
			if (buttonBarControl == null)
				throw new ArgumentNullException("buttonBarControl");
			_buttonBarControl = buttonBarControl;
		}

		#endregion

		#region Methoden

		public bool DrawElement(DrawPhase drawPhase, ref UIElementDrawParams drawParams)
		{
			UltraButtonUIElement uiElement = drawParams.Element as UltraButtonUIElement;
			if (uiElement == null)
				return false;

			switch (drawPhase)
			{
				// Right and Default buttons get only a left border and Left buttons only a right
				// border. A Spring button matches neither case, so none of its borders are drawn.
				case DrawPhase.BeforeDrawBorders:
					switch (_buttonBarControl.Align)
					{
						case UltraButtonBarAlignment.Default:
						case UltraButtonBarAlignment.Right:
							drawParams.DrawButtonBorders(uiElement.ButtonStyle, uiElement.ButtonState, Border3DSide.Left);
							break;
						case UltraButtonBarAlignment.Left:
							drawParams.DrawButtonBorders(uiElement.ButtonStyle, uiElement.ButtonState, Border3DSide.Right);
							break;
					}
					return true;	// already drew the buttons borders so we dont want the button to also draw them

				// Only the colour is changed here. Returning false lets the button paint its
				// background with it: ControlDark while pressed, ControlLight while hovered, white
				// otherwise.
				case DrawPhase.BeforeDrawBackColor:
					if (uiElement.IsMouseOver && uiElement.IsMouseDown)
					{
						drawParams.AppearanceData.BackColor = Color.FromKnownColor(KnownColor.ControlDark);
					}
					else if (uiElement.IsMouseOver)
					{
						drawParams.AppearanceData.BackColor = Color.FromKnownColor(KnownColor.ControlLight);
					}
					else
					{
						drawParams.AppearanceData.BackColor = Color.FromKnownColor(KnownColor.White);
					}
					break;
			}
			return false;
		}

		/// <summary>
		/// Hooks only the background and border phases, and only for button elements. Every other
		/// element is drawn normally.
		/// </summary>
		public DrawPhase GetPhasesToFilter(ref UIElementDrawParams drawParams)
		{
			return (drawParams.Element is UltraButtonUIElement) ?
				(DrawPhase.BeforeDrawBackColor | DrawPhase.BeforeDrawBorders) : DrawPhase.None;
		}

		#endregion
	}

	#endregion

	#endregion

	#region Enumerationen

	public enum UltraButtonBarID
	{
		None = 0,
		OK = 1,
		Cancel = 2,
		Abort = 3,
		Retry = 4,
		Ignore = 5,
		Yes = 6,
		No = 7,

		/// <summary>
		/// CreateDefaultItem uses this ID for its generic button.
		/// </summary>
		User = 99
	}

	public enum UltraButtonBarAlignment
	{
		Default = 0,
		Left = 1,
		Right = 2,
		/// <summary>
		/// RedrawItems stretches the item with this value to fill the space between the Left and
		/// Right items, and the collection allows only one such item.
		/// </summary>
		Spring = 99
	}

	#endregion
}
