/*
 * Wraps an owner-drawn combo box (cboIntern) and a "..." edit button in a user control whose
 * entries come from mask definitions loaded through XPComboData. Items is the master list, while
 * cmbMain.Items holds only the entries currently shown; each CboItem's iCboIndex links the two and
 * is -1 while the entry is filtered out. Item events keep both lists in step, and SetMaske
 * replaces Items wholesale with those handlers detached. Drawing places a counter, picture,
 * checkbox, colour swatch and text columns using widths from CalculateWidth. Flags such as
 * bNoDraw, bKeySelected and bSetListIndexIntern pass context from key and property code into the
 * SelectedIndexChanged handler.
 */
#pragma warning disable 162

using System;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using System.ComponentModel;
using galvolin.common.contracts;

namespace galvolin.ui
{
	/// <summary>
	/// XPCombo
	/// </summary>
	[Description("SELVOLIO NET XPComboBox")]
	[ToolboxBitmap(typeof(UIGlobalVars), "galvolin.ui.Resources.XPComboCtl.bmp")]
	[DefaultProperty("Text")]
	[System.ComponentModel.DesignTimeVisible(false)]
	[DefaultEvent("Click")]
	public class XPCombo : UserControl
	{
		#region Delegates

        /// <summary>
        /// Signature of the public SelectedIndexChanged event, raised from
        /// cmbMain_SelectedIndexChanged after the internal selection bookkeeping has run.
        /// </summary>
        [Browsable(true)]
        public delegate void EventSelectedIndexChanged(object sender, EventArgs e);

		/// <summary>
		/// Signature of EditClick; a handler can set bUserEdit on the arguments to stop
		/// btnEdit_Click from opening its own edit dialog.
		/// </summary>
		[Browsable(true)]
		[Category("galvolin.ui")]
		public delegate void EventEditClick(object sender, EditClickEventArgs e);
		#endregion

		#region Konstanten
		/// <summary>
		/// Multi-select display modes; the mode is stored by MultiSelectMode and not read anywhere
		/// in this control.
		/// </summary>
		public enum enumMultiSelectMode
		{
			CheckBoxen			= 0,
			Reihenfolge			= 1
		}
		/// <summary>
		/// Single and Fixed3D are aliases of the 2D and 3D values, so either name selects the same
		/// border handling in Appearance and BorderStyle.
		/// </summary>
		public enum enumComboAppearance
		{
			Appearance_XP		= 0,
			Appearance_2D		= 1,
			Appearance_3D		= 2,
			Single				= Appearance_2D,
			Fixed3D				= Appearance_3D
		}
		/// <summary>
		/// Several names share one value, so Auto, DropdownCombo and cmbStyleCombo are the same
		/// style as Dropdown_Kombinationsfeld, and Liste, DropdownList and xpDropDownList are the
		/// same as Dropdown_Liste.
		/// </summary>
		public enum enumComboStyle
		{
			Dropdown_Kombinationsfeld		= 0,
			Dropdown_Listen_Kombinationsfeld= 1,
			Dropdown_Liste					= 2,
			Dropdown_Menue					= 3,
			Liste							= Dropdown_Liste,
			// Names the DMS (004) sets the style under.
			Auto = Dropdown_Kombinationsfeld,
			DropdownCombo = Dropdown_Kombinationsfeld,
			cmbStyleCombo = Dropdown_Kombinationsfeld,
			DropdownList = Dropdown_Liste,
			xpDropDownList = Dropdown_Liste
		}
		public enum enumBorderStyle
		{
			Kein			= 0,
			Einfach			= 1,
			None			= Kein,
			Single			= Einfach
		}
		/// <summary>
		/// Bit flags that can be combined; code tests them with a bitwise AND, as SetMaske and
		/// KeineSonderFunktionen do for SF_KEIN_BEARBEITUNGSBUTTON. SF_RESET is zero and therefore
		/// means no flag set.
		/// </summary>
		public enum enumSonderFunktionen
		{
			SF_RESET									= 0,	// Reset zurücknehmen
			SF_EVENT_CHANGE								= 1,	// Change-Event statt Click
			SF_NO_AUTOTAB								= 2,	// kein AutoTab
			SF_KEINE_ABFRAGE_SPEICHERN					= 4,	// Abfrage-Daei wird nicht gespeichert
			SF_KEIN_BEARBEITUNGSBUTTON					= 8,	// kein Button-Aufruf von außen
			SF_KEINE_ZIFFERNWAHL						= 16,	// Ziffernwahl wird nicht durchgeführt
			SF_ZIFFERNWAHL_AUCH_WENN_KEINE_ZIFFERNWAHL_SEIN_SOLL = 32,	// Temp. Ziffernwahl aktivieren
			SF_DROP_WITHOUT_FOCUS						= 64	// Auswahlkasten, ohne Combobox zu schließen
		}
		#endregion
		#region Private Vars
		/// <summary>
		/// True while SetMaske rebuilds Items, so the UseOnlyFirstCol setter does not refill
		/// cmbMain in the middle of the rebuild.
		/// </summary>
		internal bool bInterneOp;
		private XPComboData clData = new XPComboData();
		public XPComboItems Items;
		/// <summary>
		/// 400 doubles as the "no limit set" marker: MaxLength reports it as 0.
		/// </summary>
		private int iMaxLen	= 400;
		private enumBorderStyle iBorderStyle = enumBorderStyle.Einfach;
		private bool bIgnoreChar;
		/// <summary>
		/// Set around the Space-key checkbox toggle so that the SelectedIndexChanged raised by
		/// RefreshItems returns early instead of toggling the item a second time.
		/// </summary>
		private bool bNoDraw;
		/// <summary>
		/// Marks a selection made by arrow or page keys, so ChangeItemSelected moves the highlight
		/// without flipping a multi-select checkbox; SelectedIndexChanged clears it again.
		/// </summary>
		private bool bKeySelected;
		private bool bClickBeiSetListindex;
		/// <summary>
		/// Set by the ListIndex setter so that the Click raised by the resulting
		/// SelectedIndexChanged is suppressed unless ClickBeiSetListindex is true.
		/// </summary>
		private bool bSetListIndexIntern;

		// Version 2.0
		private int iSelectedIndex = -1;
		/// <summary>
		/// Toggled by F3; while true, every row is drawn in blue and the iTextCol column is drawn
		/// as well.
		/// </summary>
		private bool bShowAll;
		private bool bAutoComplete;
		private int iDropDownWidth;
		/// <summary>
		/// Pixel width reserved for the digit counter column, measured in CalculateWidth and used
		/// by cmbMain_DrawItem to right-align the number.
		/// </summary>
		private int iCounterWidth;
		private XPCombo.enumComboAppearance iAppearance = XPCombo.enumComboAppearance.Appearance_XP;
		private XPCombo.enumComboStyle iComboStyle = XPCombo.enumComboStyle.Dropdown_Kombinationsfeld;
		private enumMultiSelectMode eMultiSelectMode = enumMultiSelectMode.CheckBoxen;
		private bool bMitZiffernwahl;
		private bool bZInit;
		/// <summary>
		/// Last text handled by cmbMain_TextChanged; a repeated notification with unchanged text
		/// does nothing.
		/// </summary>
		private string oldText = "";
		private enumSonderFunktionen eSonderFkts = enumSonderFunktionen.SF_RESET;
		/// <summary>
		/// Started when the list closes and stopped after 500 ms; until then bDropedDown stays
		/// true, so the click that closed the list does not reopen it.
		/// </summary>
		private System.Windows.Forms.Timer clickTimer = new System.Windows.Forms.Timer();
		/// <summary>
		/// Set on Leave and never cleared here, so after the first Leave cmbMain_MouseClick no
		/// longer opens the list.
		/// </summary>
		private bool bLeaving;
		private bool bDropedDown;
		/// <summary>
		/// Used as a one-shot deferral: cmbMain_Enter sets its Interval to 20 as a marker, and the
		/// tick handler opens the list only when it sees that value.
		/// </summary>
		private System.Windows.Forms.Timer timerHelp = new System.Windows.Forms.Timer();

		/// <summary>
		/// Text of the leading "all" entry inserted when ErsterEintragAlle is switched on.
		/// </summary>
		private string sErsterEintragAlleText = "Alle";

		private System.ComponentModel.IContainer components;
		private cboIntern cmbMain;
		private System.Windows.Forms.Button btnEdit;

		#endregion

		#region Public constructors

		/// <summary>
		/// XPCombo - .CTOR
		/// </summary>
		[Obsolete("Bitte die XPComfo benutzen")]
		public XPCombo()
		{
			// Child controls must exist before Items is wired, because the item event handlers
			// write straight into cmbMain.Items.
			InitializeComponent();
			// Items starts as a clone of the current mask, so changes to the combo's list do not
			// alter clData's own mask.
			Items = (XPComboItems) clData.csCurrentMaske.Clone();
			Items.Internal_thisCombo = this;

			// These handlers mirror every change to Items into cmbMain.Items and renumber the
			// entries; SetMaske detaches and reattaches this same set.
			Items.EventAdd			+= Items_EventAdd;
			Items.EventInsert		+= Items_EventInsert;
			Items.EventCBRemove		+= EventCBRemove;
			Items.EventCBRemoveAt	+= EventCBRemoveAt;
			Items.EventClear		+= Items_EventClear;

			cmbMain.MaxLength		= iMaxLen;
			Font					= UIGlobalVars.fontButton;
			clickTimer.Tick			+= cmbMain_ClickTimer;
			// The 500 ms period is the window after closing the list during which a mouse click
			// does not reopen it.
			clickTimer.Interval		= 500;
			timerHelp.Tick			+= cmbMain_timerHelp;
			// The interval of 1 is the idle value; only 20, set by cmbMain_Enter, makes a tick
			// open the list.
			timerHelp.Interval		= 1;
			timerHelp.Enabled		= false;
		}
		#endregion
		#region Public events hinzugefügter Ereignisse
		public event				EventSelectedIndexChanged SelectedIndexChanged;
		[Browsable(true)]
		public new event			EventHandler Click;
		[Browsable(true)]
		public new event			System.Windows.Forms.KeyEventHandler KeyDown;

		/// <summary>
		/// Navigation keys move through enabled entries with getNextEnabledItem and are always
		/// suppressed so the base combo box does not also move. bKeySelected keeps keyboard moves
		/// from toggling checkboxes, and bIgnoreChar makes the following character event be
		/// swallowed. Keys not handled by a case fall through to default, which blocks typing in
		/// multi-select, opens the list and forwards the key to the public KeyDown event.
		/// </summary>
		private void cmbMain_KeyDown(object sender, System.Windows.Forms.KeyEventArgs e)
		{
			int iX;
			Keys key = e.KeyCode;
			switch(key)
			{
				case Keys.Up:
					if (cmbMain.SelectedIndex > 0)
					{
						iX = getNextEnabledItem(cmbMain.SelectedIndex -1,false);
						if (iX > -1)
						{
							bKeySelected = true;
							SetSelectedIndex(iX);
						}
					}
					e.Handled = true;
					e.SuppressKeyPress  = true;
					break;
				case Keys.Down:
					// Down moves to the next entry; if that one is disabled, getNextEnabledItem
					// returns the entry shown after it instead.
					if (cmbMain.SelectedIndex < cmbMain.Items.Count+1)
					{
						iX = getNextEnabledItem(cmbMain.SelectedIndex +1,true);
						if (iX > -1)
						{
							bKeySelected = true;
							SetSelectedIndex(iX);
						}
					}
					e.Handled = true;
					e.SuppressKeyPress  = true;
					break;
				case Keys.Next:
					if (cmbMain.SelectedIndex < cmbMain.Items.Count+1)
					{
						// Page Down aims MaxDropDownItems - 1 entries ahead; with 8 visible rows
						// and index 3 selected the target is 10. If no entry has that index, the
						// selection goes to the last entry.
						iX = getNextEnabledItem(cmbMain.SelectedIndex + cmbMain.MaxDropDownItems - 1,true);
						if (iX > -1)
						{
							bKeySelected = true;
							SetSelectedIndex(iX);
						}
						else
						{
							iX = getNextEnabledItem(cmbMain.Items.Count-1,true);
							if (iX > -1)
							{
								bKeySelected = true;
								SetSelectedIndex(iX);
							}
						}
					}
					e.Handled = true;
					e.SuppressKeyPress  = true;
					break;
				case Keys.Prior:
					if (cmbMain.SelectedIndex > 0)
					{
						// Page Up aims MaxDropDownItems + 1 entries back; with 8 visible rows and
						// index 12 the target is 3. A negative or missing target falls back to
						// entry 0.
						iX = getNextEnabledItem(cmbMain.SelectedIndex - cmbMain.MaxDropDownItems -1,false);
						if (iX > -1)
						{
							bKeySelected = true;
							SetSelectedIndex(iX);
						}
						else
						{
							iX = getNextEnabledItem(0,false);
							if (iX > -1)
							{
								bKeySelected = true;
								SetSelectedIndex(iX);
							}
						}
					}
					e.Handled = true;
					e.SuppressKeyPress  = true;
					break;
				case Keys.Space:
					// The first Space only opens the list. With the list already open in
					// multi-select mode, Space toggles the highlighted entry's checkbox and
					// repaints it with bNoDraw set.
					if (!cmbMain.DroppedDown)
					{
						cmbMain.DroppedDown = true;
						e.Handled = true;
						e.SuppressKeyPress  = true;
						bIgnoreChar = true;
						break;
					}
					else
					{
						if (cmbMain.bMultiSelect)
						{
							if (cmbMain.SelectedIndex > -1)
							{
								int iT = cmbMain.SelectedIndex;
								bNoDraw = true;
								ChangeItemSelected(iT);
								cmbMain.RefreshItems();
								bNoDraw = false;
							}
							bIgnoreChar = true;
							e.Handled = true;
							e.SuppressKeyPress  = true;
							break;
						}
					}
					goto default;
				case Keys.D0:
				case Keys.D1:
				case Keys.D2:
				case Keys.D3:
				case Keys.D4:
				case Keys.D5:
				case Keys.D6:
				case Keys.D7:
				case Keys.D8:
				case Keys.D9:
					// Digits are left to the base control only in multi-select with digit
					// selection on; they are passed to KeyDown and the method returns without
					// suppressing them.
					if (cmbMain.bMultiSelect && bMitZiffernwahl)
					{
						bIgnoreChar = false;
						if (KeyDown != null)
							KeyDown(this, e);
						return;
					}
					goto default;
				case Keys.F3:
					if (e.Shift)
					{
						// Shift+F3 shows a diagnostic summary of the mask (enum name, ID, file
						// name, column count, style, entry count and whether the mask data file
						// exists) and then continues into the default handling.
						string sString = "Maske=" + Items.Internal_sEnum + Items.Internal_lID.ToString("\nID=0  ")
							+ Items.Internal_sFilename + "\nZiffernwahl=" + bMitZiffernwahl.ToString() + Items.iCols.ToString("\nCols=0")
							+ " Style=" + iComboStyle.ToString()
							+ Items.Count.ToString("\nCount=0 ") + (clData.bMaskenDat ? "masken.dat vorhanden" : "masken.dat fehlt")
							+ "\n" + RA.PoolPath;
						MessageBox.Show(this, sString, ".NET ComboBox", MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
						goto default;
					} else {
						// Plain F3 flips bShowAll. Toggling DroppedDown twice closes and reopens
						// an open list (or opens and closes a closed one) so the rows are drawn
						// again in the new mode.
						bShowAll = !bShowAll;
						e.Handled = true;
						e.SuppressKeyPress  = true;
						bIgnoreChar = true;
						cmbMain.DroppedDown = !cmbMain.DroppedDown;
						cmbMain.DroppedDown = !cmbMain.DroppedDown;
					}
					break;
				case Keys.Enter:
					// Enter is suppressed so the base combo box does not act on it, but it still
					// reaches the default branch and the public KeyDown event.
					e.Handled = true;
					e.SuppressKeyPress  = true;
					goto default;
				default:
					if (cmbMain.bMultiSelect)
					{
						bIgnoreChar = true;
						e.Handled = true;
						e.SuppressKeyPress  = true;
					}
					if (!bIgnoreChar && !cmbMain.DroppedDown)
					{
						cmbMain.DroppedDown = true;
					}
					if (KeyDown != null)
						KeyDown(this, e);
					break;
			}
		}
		/// <summary>
		/// Selects value in cmbMain when it is a valid position, and clears the selection for
		/// anything else; -1, Count, or an exception thrown by the setter all end with no
		/// selection.
		/// </summary>
		private void SetSelectedIndex(int value)
		{
			try
			{
				if (value > -1 && value < cmbMain.Items.Count)
				{
					cmbMain.SelectedIndex = value;
				} else {
					cmbMain.SelectedIndex = -1;
				}
			}
			catch
			{
				cmbMain.SelectedIndex = -1;
			}
		}
		/// <summary>
		/// Swallows characters after a key that set bIgnoreChar; otherwise typing opens the list.
		/// </summary>
		private void cmbMain_KeyPress(object sender, System.Windows.Forms.KeyPressEventArgs e)
		{
			if (bIgnoreChar)
			{
				e.Handled = true;
				return;
			}
			if (!cmbMain.DroppedDown)
			{
				cmbMain.DroppedDown = true;
			}
		}
		[Browsable(true)]
		public new event			MouseEventHandler MouseClick;
		/// <summary>
		/// Opens the list on a click when there are entries and the list is neither open nor just
		/// closed (bDropedDown). Saving DroppedDown afterwards lets the next click see whether this
		/// one opened it.
		/// </summary>
		private void cmbMain_MouseClick(object sender, System.Windows.Forms.MouseEventArgs e)
		{
			if (MouseClick != null)
				MouseClick(this, e);

			if (cmbMain.Items.Count > 0 && !bLeaving && !cmbMain.DroppedDown && !bDropedDown)
				cmbMain.DroppedDown = true;

			bDropedDown = cmbMain.DroppedDown;

		}
		/// <summary>
		/// One-shot: stops itself and ends the window after closing during which clicks do not
		/// reopen the list.
		/// </summary>
		private void cmbMain_ClickTimer(object sender, System.EventArgs e)
		{
			clickTimer.Enabled = false;
			bDropedDown = false;
		}

		private void cmbMain_DropDown(object sender, System.EventArgs e)
		{
			bDropedDown = true;
		}
		private void cmbMain_DropDownClosed(object sender, System.EventArgs e)
		{
			clickTimer.Enabled = true;
		}
		[Browsable(true)]
		public new event			EventHandler TextChanged;
		/// <summary>
		/// With AutoComplete on and single-select focus, the list is filtered to the typed text
		/// through CheckInput. When exactly one entry remains, it is selected and the caret is put
		/// back, with the rest of the text highlighted; typing "Ber" with one match keeps positions
		/// 0–2 and selects the remainder.
		/// </summary>
		private void cmbMain_TextChanged(object sender, System.EventArgs e)
		{
			if (oldText != cmbMain.Text)
			{
                if (bAutoComplete && !cmbMain.bMultiSelect && cmbMain.Focused)
                {
                    CheckInput(cmbMain.Text);
                }
				oldText = cmbMain.Text;
				if (bAutoComplete && cmbMain.Items.Count == 1)
				{
					int iInd = cmbMain.SelectionStart;
					cmbMain.SelectedIndex = 0;
					if (cmbMain.Focused && iInd > 0)
					{
						cmbMain.SelectionStart = iInd;
						cmbMain.SelectionLength = cmbMain.Text.Length;
					}
				}
				if (TextChanged != null)
					TextChanged(this, e);
			}
		}
		#endregion

		#region Public events hinzugefügter Event-Behandlungsroutinen, siehe auch enum-Definitionen

		/// <summary>
		/// Keeps the control exactly as tall as the inner combo box, whatever height the container
		/// asks for.
		/// </summary>
		private void XPCombo_Resize(object sender, System.EventArgs e)
		{
			Height = cmbMain.Height;
		}	
		[Browsable(true)]
		[Category("galvolin.ui")]
		public new event			System.EventHandler Loaded;
		[Browsable(true)]
		[Category("galvolin.ui")]
		public new event			System.EventHandler EditCanceled;
		/// <summary>
		/// Opens the same edit path as the "..." button; the arguments passed are ignored because
		/// btnEdit_Click builds its own.
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Never)]
		public void ShowEditDlg()
		{
			btnEdit_Click(this, new EditClickEventArgs());
		}

		public event				EventEditClick EditClick;
		/// <summary>
		/// Raises EditClick first; only if no handler set bUserEdit does it open frmComboEdit, and
		/// only when a mask ID greater than zero is loaded. For ID 51 the dialog edits Items
		/// itself, otherwise a clone of the mask. OK reloads the mask through SetMaske (or, for 51,
		/// raises Loaded); any other result raises EditCanceled.
		/// </summary>
		private void btnEdit_Click(object sender, System.EventArgs e)
		{
			EditClickEventArgs cs = new EditClickEventArgs();
			if (EditClick != null)
			{
				EditClick(this, cs);
			}
			if (cs.bUserEdit == false)
			{
				frmComboEdit frmCBEdit = new frmComboEdit();
				if (clData.csCurrentMaske.Internal_lID > 0)
				{
					XPComboItems temp;
					if (clData.csCurrentMaske.Internal_lID != 51)
					{
						temp		= (XPComboItems) clData.csCurrentMaske.Clone();
					} else {
						temp		= Items;
					}
					// A negative first column width means widths have not been measured yet, so
					// they are computed before the dialog uses them.
					if (temp.Internal_arrWidth[0] < 0)
					{
						CalculateWidth(temp);
					}
					frmCBEdit.cboItems	= temp;
					if (frmCBEdit.ShowDialog(this.Parent) == System.Windows.Forms.DialogResult.OK)
					{
						if (clData.csCurrentMaske.Internal_lID != 51)
						{
							SetMaske(clData.csCurrentMaske.Internal_lID);
						} else {
							if (Loaded != null)
							{
								EventArgs es			= new EventArgs();
								Loaded(this, es);
							}
						}
					} else {
						if (EditCanceled != null)
						{
							EventArgs es			= new EventArgs();
							EditCanceled(this, es);
						}
					}
				}
			}
		}

		#endregion

		/// <summary>
		/// Resets the timer to its idle state before acting; only a tick started by cmbMain_Enter
		/// (interval 20) opens the list, and going through the timer moves the opening to a later
		/// message-loop pass after Enter has finished.
		/// </summary>
		private void cmbMain_timerHelp(object sender, System.EventArgs e)
		{
			int value = timerHelp.Interval;
			timerHelp.Interval = 1;
			timerHelp.Enabled = false;
			if (value == 20)
			{
				if (!ListBoxIsOpen)
				{
					ListBoxIsOpen = true;
				}
			}
		}

		#region Items Events
		/// <summary>
		/// Removes the entry from the displayed list, then renumbers every entry in Items as 0, 1,
		/// 2, ... for both iIndex and iCboIndex so the two lists match again.
		/// </summary>
		private void EventCBRemoveAt(object sender, int iIndex)
		{
			cmbMain.Items.RemoveAt(iIndex);
			int iii = 0;
			foreach (CboItem it in Items)
			{
				it.iIndex			= iii;
				it.iCboIndex		= iii;
				iii++;
			}
		}
		/// <summary>
		/// Removes by value rather than by position, then renumbers in the same way as
		/// EventCBRemoveAt.
		/// </summary>
		private void EventCBRemove(object sender, object value)
		{
			cmbMain.Items.Remove(value);
			int iii = 0;
			foreach (CboItem it in Items)
			{
				it.iIndex			= iii;
				it.iCboIndex		= iii;
				iii++;
			}
		}
		/// <summary>
		/// Appending needs no renumbering, but a new entry can widen a column, so widths are
		/// measured again.
		/// </summary>
		private void Items_EventAdd(object sender, object value)
		{
			CboItem item = (CboItem) value;
			cmbMain.Items.Add(item);
			CalculateWidth(Items);
		}
		/// <summary>
		/// After an insert every later entry shifts by one, so all indexes are rewritten before
		/// widths are recalculated.
		/// </summary>
		private void Items_EventInsert(object sender, int index, object value)
		{
			CboItem item = (CboItem) value;
			cmbMain.Items.Insert(index, item);
			int iii = 0;
			foreach (CboItem it in Items)
			{
				it.iIndex			= iii;
				it.iCboIndex		= iii;
				iii++;
			}
			CalculateWidth(Items);
		}
		private void Items_EventClear(object sender)
		{
			cmbMain.Items.Clear();
		}
		#endregion

		#region Control Events
		/// <summary>
		/// Owner-draws one row. The row's CboItem is found by iCboIndex, because a filtered list
		/// shows only a subset of Items. From left to right the row holds a right-aligned counter,
		/// then picture, checkbox and colour slots each ItemHeight + 1 wide, then the text columns
		/// spaced by their measured widths plus 4. A slot that would start at 0 starts at 2
		/// instead.
		/// </summary>
		private void cmbMain_DrawItem(object sender, System.Windows.Forms.DrawItemEventArgs e)
		{
			int iIndex		= e.Index;
			float iStart	= 0;

			float iStart2	= 0;
			float iStart3	= 0;
			float iInd		= e.Bounds.Y;
			float iColor	= 0;
			CboItem item	= null;
			// Rows with no matching CboItem are left undrawn.
			if (Items[iIndex] is CboItem)
			{
				foreach (CboItem it in Items)
				{
					if (it.iCboIndex == iIndex)
					{
						item = it;
						break;
					}
				}
				if (item == null)
				{
					return;
				}
			} else {
				return;
			}
			iStart		= 0;
			System.Drawing.Brush bkBrush, barBrush;
			// Disabled entries never get the highlight colours and are drawn light grey; bShowAll
			// overrides the text colour with blue for every row that is not highlighted.
			if ((e.State & DrawItemState.Selected) == DrawItemState.Selected && item.bItemEnabled == true)
			{
				bkBrush		= UIBrushes.Highlight;
				barBrush	= UIBrushes.HighlightText;
			} else {
				bkBrush		= UIBrushes.White;
				if (bShowAll == true)
				{
					barBrush = UIBrushes.Blue;
				} else if (item.bItemEnabled == true) {
					barBrush = UIBrushes.Black;
				} else {
					barBrush = UIBrushes.LightGray;
				}
			}
			e.Graphics.FillRectangle(bkBrush, e.Bounds);

			if (bMitZiffernwahl == true)
			{
				iStart		+= iCounterWidth;
				string stringCounter;
				// The counter is 1-based for real entries; when the first entry is the empty
				// placeholder it is 0 and the first real entry is 1.
				if (Items.ErsterEintragLeer == false) {
					stringCounter = Convert.ToString(item.iIndex+1);
				} else {
					stringCounter = Convert.ToString(item.iIndex);
				}
				iStart					-= e.Graphics.MeasureString(stringCounter, e.Font).Width;
				e.Graphics.DrawString(stringCounter, e.Font, barBrush, iStart, iInd);
				iStart		= iCounterWidth;
			}
			if (Items.iImages > 0)
			{
				if (iStart == 0)
				{
					iStart = 2;
				}
				iStart2		= iStart;
				iStart		+= cmbMain.ItemHeight + 1;
			}

			if (cmbMain.bMultiSelect == true)
			{
				if (iStart == 0)
				{
					iStart = 2;
				}
				iStart3		= iStart;
				iStart		+= cmbMain.ItemHeight + 1;
			}
			if (Items.iColorCol > 0)
			{
				if (iStart == 0)
				{
					iStart = 2;
				}
				iColor		= iStart;
				iStart		+= cmbMain.ItemHeight + 1;
			}
			// The colour column is drawn as a swatch, not as text, and the iTextCol column
			// (1-based) is hidden unless bShowAll is on.
			for (int i=0; i<item.Internal_sText.Length; i++)
			{
				if (i != Items.iColorCol -1)
				{
					if (i+1 != Items.iTextCol || bShowAll == true)
					{
						string cut				= item.Internal_sText[i];
						e.Graphics.DrawString(cut, e.Font, barBrush, iStart, iInd);
						iStart					+= Items.Internal_arrWidth[i] + 4;
					}
				}
			}
			if (iStart2 > 0 && item.imgItemPicture != null)
			{
				Rectangle rct = new Rectangle((int)iStart2 + 2, (int)iInd + 1, cmbMain.ItemHeight - 2, cmbMain.ItemHeight - 2);
				e.Graphics.DrawImage(item.imgItemPicture, rct);
			}

			// The checkbox is a square frame; a checked entry gets two diagonal lines forming an
			// X.
			if (cmbMain.bMultiSelect == true)
			{
				Pen barPen = new Pen(Color.Black, 1);
				Rectangle Rct = new Rectangle((int)iStart3 + 1, (int)iInd + 1, cmbMain.ItemHeight - 3, cmbMain.ItemHeight - 3);
				e.Graphics.DrawRectangle(barPen, Rct);
				if (item.iItemSelected != 0)
				{
					Point startpoint = new Point((int)iStart3 + 1, (int)iInd + 1);
					Point endpoint = new Point(cmbMain.ItemHeight + (int)iStart3 - 2, (int)iInd + cmbMain.ItemHeight - 2);
					e.Graphics.DrawLine(barPen, startpoint, endpoint);
					startpoint.X = cmbMain.ItemHeight + (int)iStart3 - 2;
					endpoint.X = (int)iStart3 + 1;
					e.Graphics.DrawLine(barPen, startpoint, endpoint);
				}
			}

			// The colour cell holds nine digits as three-digit R, G and B values; "255000128"
			// gives R 255, G 0, B 128. An empty cell draws no swatch.
			if (iColor > 0 && item.Internal_sText.Length >= Items.iColorCol && !string.IsNullOrEmpty(item.Internal_sText[Items.iColorCol-1]))
			{
				string colorCut			= item.Internal_sText[Items.iColorCol-1];
				int iR					= int.Parse(colorCut.Substring(0,3));
				int iG					= int.Parse(colorCut.Substring(3,3));
				int iB					= int.Parse(colorCut.Substring(6,3));
				Brush _bk				= new SolidBrush(Color.FromArgb(iR, iG, iB));
				Rectangle Rct2			= new Rectangle((int)iColor + 2, (int)iInd + 1, cmbMain.ItemHeight - 2, cmbMain.ItemHeight - 2);
				e.Graphics.FillRectangle(_bk, Rct2);
			}
		}
		/// <summary>
		/// Berechnung der Breite des Dropdown-Fensters
		/// </summary>
		/// <param name="Items">zu verwendete XPComboItems</param>
		public void CalculateWidth(XPComboItems Items)
		{
			// Does nothing until UIGlobalVars.iIsInit is set. Resets the ten column widths, then
			// records for each column the widest text over all entries, with the colour column
			// fixed at 16. The drop-down width is the sum of counter, picture slot, checkbox slot
			// and all ten columns, plus 22.
			if (UIGlobalVars.iIsInit)
			{
				using (Graphics grfx	= this.CreateGraphics())
				{
					int		iIndex;
					int		iNewWidth, iCurrWidth;
					string	stringCounter;

					// The counter width is measured for one, two or three digits plus a space,
					// depending on whether the list has up to 9, up to 99, or more entries.
					stringCounter	= "0 ";
					if (Items.Count > 9)
					{
						stringCounter = "00 ";
					}
					if (Items.Count > 99)
					{
						stringCounter = "000 ";
					}
					iCounterWidth	= (int) grfx.MeasureString(stringCounter, base.Font).Width;

					for (iIndex=0; iIndex < 10; iIndex++)
					{
						Items.Internal_arrWidth[iIndex] = 0;
					}

					// alle einträge und alle spalten ansehen, ob das Stringfeld entsprechend breit ist.
					// Wenn ja, neue Breite ermitteln

					foreach(CboItem item in Items)
					{
						for (iIndex=0; iIndex < item.Internal_sText.Count(); iIndex++)
						{
							if (iIndex == item.Internal_thisArrayList.iColorCol -1)
							{
								iNewWidth = 16;
							} else {
								iNewWidth = (int) grfx.MeasureString(item.Internal_sText[iIndex], base.Font).Width;
							}
							if (iNewWidth > Items.Internal_arrWidth[iIndex])
							{
								Items.Internal_arrWidth[iIndex] = iNewWidth;
							}
						}
					}

					// aktuelle (neue) Breite ermitteln, indem "Zähler" (Ziffernwahl), Images und alle sichtbaren Spalten-Breiten addiert werden
					iCurrWidth	= iCounterWidth;

					if (Items.iImages > 0)
					{
						iCurrWidth	+= cmbMain.ItemHeight + 1;
					}
					if (cmbMain.bMultiSelect)
					{
						iCurrWidth	+= cmbMain.ItemHeight + 1;
					}

					for (iIndex=0; iIndex < 10; iIndex++)
					{
						iCurrWidth += Items.Internal_arrWidth[iIndex];
					}

					// Dropdown-Breite
					iDropDownWidth = iCurrWidth;
					cmbMain.DropDownWidth = iDropDownWidth + 22;
				}
			}
		}
		/// <summary>
		/// Zusätzlicher Eintrag
		/// </summary>
		/// <param name="Item">neuer Eintrag</param>
		/// <returns></returns>
		public int AddItem(string Item)
		{
			// Returns the new entry's position, which is the last index after Items.Add has fired
			// Items_EventAdd.
			Items.Add(Item);
			return Items.Count-1;
		}
		/// <summary>
		/// Zusätzlicher Eintrag an der angegeben Position
		/// </summary>
		/// <param name="Item">neuer Eintrag</param>
		/// <param name="iIndex">Position ab 0</param>
		/// <returns></returns>
		public int AddItemEx(string Item, int iIndex)
		{
			// Returns the requested position unchanged; Items_EventInsert puts the entry into the
			// displayed list and renumbers.
			Items.Insert(iIndex, Item);
			return iIndex;
		}
		/// <summary>
		/// Getter für den Maskendateinamen
		/// </summary>
		/// <param name="iIndex">Index der Maske</param>
		/// <returns>der Dateiname</returns>
		public string GetMaskeFileName(int iIndex)
		{
			return clData.GetMaskeFileName(iIndex,Items);
		}
		/// <summary>
		/// Maske auwählen
		/// </summary>
		/// <param name="iValue">Index der Maske (Enum dazu aus Common.Maske)</param>
		public void SetMaske(XPMasken iValue)
		{
			SetMaske((int) iValue);
		}
		/// <summary>
		/// Maske auwählen
		/// </summary>
		/// <param name="iValue">Index der Maske (Enum dazu aus Common.Maske)</param>
		public void SetMaske(int iValue)
		{
			// Loads the mask through clData and rebuilds Items from it. A mask ID of zero or less
			// hides the edit button and gives cmbMain the full width.
			clData.CboSetMaske(iValue);
			if (clData.csCurrentMaske.Internal_lID > 0)
			{
				int		oldmethod = 0;
				// Handlers are detached so that clearing and refilling Items does not also write
				// into cmbMain, which is filled directly below.
				Items.EventAdd			-= Items_EventAdd;
				Items.EventInsert		-= Items_EventInsert;
				Items.EventCBRemove		-= EventCBRemove;
				Items.EventCBRemoveAt	-= EventCBRemoveAt;
				Items.EventClear		-= Items_EventClear;
				Items.Clear();
				// A leading empty entry from the previous list is remembered and carried over to
				// the new mask unless ZInit has been set.
				if (Items.ErsterEintragLeer)
				{
					oldmethod = 1;
				}
				cmbMain.Items.Clear();
				cmbMain.Text = "";
				// bInterneOp stops the UseOnlyFirstCol setter on the next lines from refilling
				// cmbMain before the new Items are in place.
				bInterneOp	= true;
				Items = (XPComboItems) clData.csCurrentMaske.Clone();
				UseOnlyFirstCol = Items.UseOnlyFirstCol;
				Style			= (enumComboStyle) Items.Internal_iStyle;
				Items.Internal_thisCombo = this;
				if (!bZInit && oldmethod == 1)
				{
					Items.ErsterEintragLeer = true;
				}
				if (Items.ErsterEintragLeer)
				{
					// The blank entry is inserted at position 0, so every entry is renumbered to
					// keep iIndex and iCboIndex equal to the position.
					Items.Insert(0, new CboItem("", 0, Items));
					int iii = 0;
					foreach (CboItem it in Items)
					{
						it.iIndex			= iii;
						it.iCboIndex		= iii;
						iii++;
					}
				}
				int i;
				for (i=0; i<Items.Count; i++)
				{
					cmbMain.Items.Add(Items[i]);
				}
				// The mask's format string can name a default entry with "Default="; only values
				// greater than zero are selected, so "Default=0" leaves no selection.
				i = XPComboData.GetIntFormatValues("Default=",Items.Internal_sFormatMaske);
				if (Items.ErsterEintragLeer)
				{
					if (i > 0)
					{
						SetSelectedIndex(i);
					}
				} else {
					if (i > 0)
					{
						SetSelectedIndex(i);
					}
				}
				Items.EventAdd			+= Items_EventAdd;
				Items.EventInsert		+= Items_EventInsert;
				Items.EventCBRemove		+= EventCBRemove;
				Items.EventCBRemoveAt	+= EventCBRemoveAt;
				Items.EventClear		+= Items_EventClear;
				// kein Bearbeiten zulässig ?
				if ((eSonderFkts & enumSonderFunktionen.SF_KEIN_BEARBEITUNGSBUTTON) != enumSonderFunktionen.SF_KEIN_BEARBEITUNGSBUTTON)
				{
					btnEdit.Visible = true;
					cmbMain.Width = Width - btnEdit.Width;
				}
				// Breite aller Spalten berechnen
				if (clData.csCurrentMaske.Internal_lID > 0)
				{
					// Digit selection stays off for multi-select and follows the mask's own
					// setting for single-select.
					if (!cmbMain.bMultiSelect)
					{
						bMitZiffernwahl		= true;
						if (clData.csCurrentMaske.Internal_bMitZiffernwahl == false)
						{
							bMitZiffernwahl = false;
						}
					} else {
						bMitZiffernwahl		= false;
					}
				}

				CalculateWidth(Items);
				bInterneOp					= false;
				if (Loaded != null)
				{
					EventArgs e				= new EventArgs();
					Loaded(this, e);
				}
			} else {
				btnEdit.Visible = false;
				cmbMain.Width = Width;
			}
		}
		/// <summary>
		/// Suchfunktion - suche den String ab einer bestimmten Position
		/// </summary>
		/// <param name="iStartIndex">Startposition der Suche</param>
		/// <param name="sSearchString">der zu suchende String</param>
		/// <returns>Index des Treffers</returns>
		public int FindString(int iStartIndex, string sSearchString)
		{
			// Searches the master Items, not only the filtered display list, through clData; the
			// value 0 passed here is a fixed argument to that call.
			return clData.FindString(iStartIndex, sSearchString,0, Items);
		}
		/// <summary>
		/// Suchfunktion - suche den String ab einer bestimmten Position in der angegebenen Spalte
		/// </summary>
		/// <param name="iStartIndex">Spalte</param>
		/// <param name="sSearchString">der zu suchende String</param>
		/// <returns>Index des Treffers</returns>
		public int FindStringCol(int iStartIndex, string sSearchString, int iCol)
		{
			return clData.FindStringCol(iStartIndex, sSearchString, 0, iCol, Items);
		}
		/// <summary>
		/// Ausgabe des Textes eines bestimmten Eintrages
		/// </summary>
		/// <param name="iListindex">Index der Eintragung</param>
		/// <returns>Text der Eintragung</returns>
		public string List(int iListindex)
		{
			// Out-of-range positions at or above Count give an empty string instead of throwing.
			if (iListindex >= Items.Count)
			{
				return "";
			}
			CboItem item= (CboItem) Items[iListindex];
			return item.Text;
		}
		/// <summary>
		/// Änderung des Textes eines bestimmten Eintrages
		/// </summary>
		/// <param name="iListindex">Index der Eintragung</param>
		/// <param name="sValue">neuer Text der Eintragung</param>
		public void List(int iListindex, string sValue)
		{
			if (iListindex >= Items.Count)
			{
				return;
			}
			CboItem item= (CboItem) Items[iListindex];
			item.Text	= sValue;

			// The displayed copy is removed and inserted again at the same position so the combo
			// box shows the new text; an entry hidden by filtering is only changed in Items.
			if (item.iCboIndex > -1)
			{
				cmbMain.Items.RemoveAt(item.iCboIndex);
				cmbMain.Items.Insert(item.iCboIndex, item);
			}


		}
		/// <summary>
		/// Welche Einträge sind bei der Multiselect-Eintragung ausgewählt
		/// </summary>
		/// <returns>Auflistung der gewählten Einträge</returns>
		public XPComboItems GetCheckedItems()
		{
			// Collects the entries whose ItemSelected is 1, walking only the displayed list, so
			// checked entries hidden by the current filter are not returned.
			XPComboItems returnValue = new XPComboItems();

			returnValue.Clear();

			for (int i = 0; i < cmbMain.Items.Count; i++)
			{
				if (((CboItem)cmbMain.Items[i]).ItemSelected == 1)
					returnValue.Add((CboItem)cmbMain.Items[i]);
			}
			return returnValue;
		}
		/// <summary>
		/// Welche Einträge sind bei der Multiselect-Eintragung ausgewählt
		/// </summary>
		/// <returns>Auflistung der gewählten Einträge</returns>
		public XPComboItems GetSelectedItems()
		{
			return GetCheckedItems();
		}

		public int ListCount()
		{
			return Items.Count;
		}

		#endregion Control Events
		#region Control Properties
		//------------------------------------------------VERSION 2----------------------------------------

		[DefaultValue(XPCombo.enumComboStyle.Dropdown_Kombinationsfeld)]
		[Category("galvolin.ui")]
		[Browsable(true)]
		public enumComboStyle Style
		{
			get { return iComboStyle; }
			set { iComboStyle = value;}
		}
		[Browsable(false)]
		[DefaultValue(null)]
		[EditorBrowsable(EditorBrowsableState.Never)]
		public bool Ziffernwahl
		{
			get { return bMitZiffernwahl; }
			// Digit selection cannot be switched on while multi-select is active; the setter
			// stores false instead.
			set
			{
				if (!cmbMain.bMultiSelect)
				{
					bMitZiffernwahl = value;
				}
				else
				{
					bMitZiffernwahl = false;
				}
			}
		}
		[Browsable(false)]
		[DefaultValue(null)]
		[EditorBrowsable(EditorBrowsableState.Never)]
		public new Font Font
		{
			get { return null; }
			set { base.Font = value; }
		}
		[DefaultValue(false)]
		[Category("galvolin.ui")]
		[Browsable(true)]
		public bool AutoComplete
		{
			get { return bAutoComplete;}
			set { bAutoComplete = value;}
		}
		[DefaultValue(false)]
		[Category("galvolin.ui")]
		[Browsable(true)]
		public bool MultiSelect
		{
			// Switching multi-select on also turns digit selection off, in the same way as the
			// Ziffernwahl setter.
			get { return cmbMain.bMultiSelect;}
			set
			{
				cmbMain.bMultiSelect = value;
				if (cmbMain.bMultiSelect)
				{
					bMitZiffernwahl = false;
				}
			}
		}
		[DefaultValue(false)]
		[Category("galvolin.ui")]
		[Browsable(true)]
		public bool ZInit
		{
			get { return true;}
			set { bZInit = value;}
		}
		[DefaultValue(enumMultiSelectMode.CheckBoxen)]
		[Category("galvolin.ui")]
		[Browsable(true)]
		public enumMultiSelectMode MultiSelectMode
		{
			get { return eMultiSelectMode; }
			set { eMultiSelectMode = value; }
		}
		[DefaultValue(false)]
		[Category("galvolin.ui")]
		[Browsable(false)]
		public bool ListBoxIsOpen
		{
			get { return cmbMain.DroppedDown;}
			set
			{
				// Setting the state directly cancels any pending deferred opening from timerHelp.
				timerHelp.Enabled = false;
				cmbMain.DroppedDown = value;
			}
		}
		[DefaultValue(false)]
		[Category("galvolin.ui")]
		[Browsable(true)]
		public bool UseOnlyFirstCol
		{
			get { return Items.UseOnlyFirstCol;}
			set
			{
				// Outside a SetMaske rebuild, the displayed list is refilled from Items and every
				// entry is numbered again in order.
				Items.UseOnlyFirstCol = value;
				if (Items.Count >= 0)
				{
					if (bInterneOp == false)
					{
						cmbMain.Items.Clear();
						int i = 0;
						foreach (CboItem item in Items)
						{
							cmbMain.Items.Add(item);
							item.iCboIndex = i;
							i++;
						}
					}
				}
			}
		}
		[DefaultValue(0)]
		[Category("galvolin.ui")]
		[Browsable(true)]
		public int MaxLength
		{
			// 400 is stored whenever the value given is zero, negative or 400, and is read back as
			// 0; setting 50 stores and returns 50.
			get { if (iMaxLen == 400) {return 0;}else {return iMaxLen;}}
			set
			{
				if (value > 0 && value != 400)
				{
					iMaxLen	= value;
				}
				else
				{
					iMaxLen = 400;
				}
				cmbMain.MaxLength	= iMaxLen;
			}
		}
		[DefaultValue("")]
		[Browsable(false)]
		public String MaskenDaten
		{
			set
			{
				// User-defined mask data is kept only for mask ID 51, where it is also read into
				// Items; for any other mask it is cleared.
				Items.sMaskenDataUserdef = "";
				if (Items.Internal_lID == 51)
				{
					Items.sMaskenDataUserdef = value;
					Items.Internal_ReadUserData();
				}
			}
			get
			{
				return Items.sMaskenDataUserdef;
			}
		}
		[DefaultValue(enumSonderFunktionen.SF_RESET)]
		[Category("galvolin.ui")]
		[Browsable(true)]
		public enumSonderFunktionen KeineSonderFunktionen
		{
			get { return eSonderFkts;}
			set
			{
				// Setting SF_KEIN_BEARBEITUNGSBUTTON hides the edit button at once; clearing it
				// again does not show the button, which only SetMaske does.
				eSonderFkts	= value;
				// kein Bearbeiten zulässig ?
				if ((eSonderFkts & enumSonderFunktionen.SF_KEIN_BEARBEITUNGSBUTTON) == enumSonderFunktionen.SF_KEIN_BEARBEITUNGSBUTTON)
				{
					btnEdit.Visible = false;
					cmbMain.Width = Width;
				}
			}
		}

		[DefaultValue("")]
		[Category("galvolin.ui")]
		[Description("Gibt zurück und legt fest, den Text, der in dem Eingabefeld der XPCombo steht")]
		[Browsable(true)]
		public override string Text
		{
			get { return cmbMain.Text; }
			set { cmbMain.Text = value; }
		}
		//------------------------------------------------VERSION 1----------------------------------------
		//-------------------------------------------------------------------------------------------------
		[DefaultValue(false)]
		[Category("galvolin.ui")]
		[Description("Click-Event wird nicht ausgeführt, wenn Listindex durch das Programm gesetzt wird.")]
		[Browsable(true)]
		public bool	ClickBeiSetListindex
		{
			get { return bClickBeiSetListindex;}
			set { bClickBeiSetListindex = value;}
		}

		[DefaultValue(enumBorderStyle.Einfach)]
		[Category("galvolin.ui")]
		[Browsable(true)]
		public enumBorderStyle BorderStyle
		{
			get { return iBorderStyle;}
			// The 3D appearance always uses Fixed3D, whatever border style is stored; otherwise
			// Kein maps to None and Einfach to FixedSingle. Appearance applies the same mapping.
			set
			{
				BorderStyle iBstyle;
				iBorderStyle = value;
				switch (iAppearance)
				{
					case enumComboAppearance.Appearance_3D:
						iBstyle = System.Windows.Forms.BorderStyle.Fixed3D;
						cmbMain.BorderStyle = iBstyle;
						break;
					default:
						switch (iBorderStyle)
						{
							case enumBorderStyle.Kein:
								iBstyle = System.Windows.Forms.BorderStyle.None;
								break;
							case enumBorderStyle.Einfach:
								iBstyle = System.Windows.Forms.BorderStyle.FixedSingle;
								break;
							default:
								iBstyle = cmbMain.BorderStyle;
								break;
						}
						cmbMain.BorderStyle = iBstyle;
						break;
				}
				Refresh();
			}
		}
		[DefaultValue(typeof (Color), "0x494949")]
		[Category("galvolin.ui")]
		[Description("Gibt zurück und legt fest, die Farbe des Rahmens (wenn BorderStyle = 'FixedSingle'.")]
		public Color BorderColor
		{
			get { return cmbMain.BorderColor;}
			set { cmbMain.BorderColor = value;}
		}
		[DefaultValue(enumComboAppearance.Appearance_XP)]
		[Category("galvolin.ui")]
		[Browsable(true)]
		public enumComboAppearance Appearance
		{
			get { return iAppearance;}
			set
			{
				iAppearance = value;
				BorderStyle iBstyle;
				switch (iAppearance)
				{
					case enumComboAppearance.Appearance_3D:
						iBstyle = System.Windows.Forms.BorderStyle.Fixed3D;
						cmbMain.BorderStyle = iBstyle;
						break;
					default:
						switch (iBorderStyle)
						{
							case enumBorderStyle.Kein:
								iBstyle = System.Windows.Forms.BorderStyle.None;
								break;
							case enumBorderStyle.Einfach:
								iBstyle = System.Windows.Forms.BorderStyle.FixedSingle;
								break;
							default:
								iBstyle = cmbMain.BorderStyle;
								break;
						}
						cmbMain.BorderStyle = iBstyle;
						break;
				}
				Refresh();
			}
		}
		// liest oder setzt den ausgewählten Index
		[EditorBrowsable(EditorBrowsableState.Never)]
		[Browsable(false)]
		[DefaultValue(-1)]
		[Description("")]
		public int ListIndex
		{
			// Returns a position in Items, not in the displayed list: it counts entries until the
			// one whose iCboIndex equals the selected row. If the filtered list shows Items
			// entries 2 and 5 and its second row is selected, the result is 5.
			get
			{
				int icurindex	= cmbMain.SelectedIndex;
				int i			= 0;
				if (icurindex < 0)
				{
					return -1;
				}
				else
				{
					foreach (CboItem item in Items)
					{
						if (item.iCboIndex == icurindex)
						{
							return i;
						}
						i++;
					}
				}
				return -1;
			}
			set
			{
				// Takes effect only after ZInit has been set. If filtering has hidden entries,
				// they are first put back and renumbered so that value refers to the full list;
				// the Click raised by the change is then suppressed through bSetListIndexIntern.
				if (bZInit)
				{
					int iListindex			= value;
					if (cmbMain.Items.Count != Items.Count)
					{
						int iii = 0;
						foreach (CboItem it in Items)
						{
							if (it.iCboIndex < 0)
							{
								cmbMain.Items.Insert(iii, it);
							}
							it.iCboIndex		= iii;
							iii++;
						}
					}
					if (cmbMain.SelectedIndex != iListindex)
					{
						bSetListIndexIntern		= true;
						SetSelectedIndex(iListindex);
					}
				}
			}
		}
		[Category("galvolin.ui")]
		[Description("Der 1. Eintrag der Liste ist leer")]
		[DefaultValue(false)]
		public bool ErsterEintragLeer
		{
			get { return Items.ErsterEintragLeer; }
			set
			{
				// Turning this on inserts a blank entry at position 0 through Items, whose insert
				// event also updates the displayed list.
				Items.ErsterEintragLeer = value;
				if (Items.ErsterEintragLeer)
				{
					Items.Insert(0, new CboItem("", 0, Items));
				}
			}
		}

		[Category("galvolin.ui")]
		[Description("Der 1. Eintrag der Liste ist [] Alle ..")]
		[DefaultValue(false)]
		public bool ErsterEintragAlle
		{
			// Reports true only when multi-select is on, even if Items has the "all" flag set.
			get { return (MultiSelect == true && Items.ErsterEintragAlle) ? true : false; }
			set
			{
				// Turning the flag off removes entry 0, and turning it on inserts an entry with
				// ErsterEintragAlleText there; setting the current value again changes nothing.
				if (Items.ErsterEintragAlle == true && value == false)
				{
					Items.RemoveAt(0);
				}
				if (Items.ErsterEintragAlle != value)
				{
					Items.ErsterEintragAlle = value;
					if (Items.ErsterEintragAlle)
					{
						Items.Insert(0, new CboItem(this.ErsterEintragAlleText, 0, Items));
					}
				}
			}
		}


		[Category("galvolin.ui")]
		[Browsable(true)]
		[Description("Wenn Multiselect und ErsterEintragAlle, dann ist dies der Text des ersten Eintrags")]
		[DefaultValue("Alle")]
		public string ErsterEintragAlleText
		{
			get { return this.sErsterEintragAlleText; }
			set
			{
				// When the "all" entry exists, it is replaced so that the new text is shown.
				this.sErsterEintragAlleText = value;
				if (Items.ErsterEintragAlle == true)
				{
					Items.RemoveAt(0);
					Items.Insert(0, new CboItem(this.sErsterEintragAlleText, 0, Items));
				}
			}
		}


		[Browsable(false)]
		[EditorBrowsable(EditorBrowsableState.Never)]
		[Description("Gibt zurück und legt fest, den Index des ausgewählten Elementes.")]
		public new int SelectedIndex
		{
			// Same value as ListIndex; setting it does nothing until ZInit has been set.
			get { return ListIndex; }
			set { if (bZInit) ListIndex = value; }
		}
		[DefaultValue(XPMasken.Unknown)]
		[Category("galvolin.ui")]
		[Description("Falls der Enum nicht verfügbar ist, kann auch die Funktion SetMaske genommen werden")]
		public XPMasken Maske
		{
			get
			{
				// Reads the current mask ID and casts it to XPMasken.
				if (clData == null) {return XPMasken.Unknown;}
				else {return (XPMasken) clData.csCurrentMaske.Internal_lID;}
			}
			set { SetMaske(value); }
		}
		#endregion
		#region Private Objekte
		/// <summary>
		/// Applies a selection to the check state of the entries. In multi-select with an "all"
		/// entry, index 0 checks every entry if it was unchecked, or unchecks every entry and
		/// clears the text if it was checked. Otherwise the entry with that iCboIndex is toggled,
		/// unless the move came from the keyboard. Unchecking any other entry also unchecks the
		/// "all" entry.
		/// </summary>
		private void ChangeItemSelected(int iIndex)
		{
			if (cmbMain.bMultiSelect == true && this.ErsterEintragAlle == true)
			{
				if (iIndex == 0)
				{
					bool isEmpty = ((CboItem)Items[iIndex]).iItemSelected == 0;

					foreach (CboItem it in Items)
					{
						if (isEmpty == true)
						{
							it.iItemSelected = 1;
						}
						else {
							it.iItemSelected = 0;
						}
					}
					if (isEmpty == false)
					{
						Text = "";
					}
					return;
				}
			}
			foreach (CboItem item in Items)
			{
				if (item.iCboIndex == iIndex)
				{
					// A disabled entry keeps its check state; its index is selected again and
					// bKeySelected is cleared before returning.
					if (item.bItemEnabled == false)
					{
						SetSelectedIndex(item.iCboIndex);
						bKeySelected = false;
						return;
					}
					if (cmbMain.bMultiSelect == true && bKeySelected == false)
					{
						if (item.iItemSelected == 0)
						{
							item.iItemSelected = 1;
						} else {
							item.iItemSelected = 0;

							if (iIndex > 0 && this.ErsterEintragAlle == true)
							{
								((CboItem)Items[0]).iItemSelected = 0;
							}
						}
					}
				}
			}
		}
		// gibt den nächsten nicht deaktivierten Eintrag zurück ;
		private int getNextEnabledItem(int iIndexSoll, bool bUp)
		{
			// Walks Items in order looking for the entry whose iCboIndex equals iIndexSoll. An
			// enabled target is returned as is. For a disabled target, forward search returns the
			// next displayed entry after it; backward search returns the last displayed entry
			// before it, or the next one after it if none came before. A target index that no
			// entry has gives -1.
			bool bNextAllowed  = false;
			if (bUp == true)
			{
				foreach (CboItem item in Items)
				{
					if (item.iCboIndex == iIndexSoll)
					{
						if (item.bItemEnabled == false)
						{
							bNextAllowed  = true;
						} else {
							return item.iCboIndex;
						}
						continue;
					}
					if (bNextAllowed && item.iCboIndex > -1)
					{
						return item.iCboIndex;
					}
				}
			} else {
				int lastindex		= -1;
				foreach (CboItem item in Items)
				{
					if (item.iCboIndex == iIndexSoll)
					{
						if (item.bItemEnabled == false)
						{
							if (lastindex > -1)
							{
								return lastindex;
							} else {
								bNextAllowed  = true;
							}
						} else {
							return item.iCboIndex;
						}
						continue;
					}
					if (item.iCboIndex > -1)
					{
						lastindex = item.iCboIndex;
					}
					if (bNextAllowed && item.iCboIndex > -1)
					{
						return item.iCboIndex;
					}
				}
			}
			return -1;
		}
		#endregion
		#region PrivateControl Events

		private void cmbMain_SelectedIndexChanged(object sender, EventArgs e)
		{
			// Returns early during the Space-key refresh so that the toggle made there is not
			// undone by this handler.
			if (bNoDraw == true)
			{
				return;
			}
			// In multi-select, reselecting the same row still toggles it; in single-select,
			// ChangeItemSelected runs only when the index really changed.
			if (cmbMain.bMultiSelect == true || iSelectedIndex != cmbMain.SelectedIndex)
			{
				ChangeItemSelected(cmbMain.SelectedIndex);
				iSelectedIndex = cmbMain.SelectedIndex;
			}
			bKeySelected = false;
			if (SelectedIndexChanged != null)
				SelectedIndexChanged(this, e);
			// Click is skipped for a selection made through ListIndex unless ClickBeiSetListindex
			// is true; the internal flag is reset only when Click has handlers.
			if (Click != null)
			{
				if (bClickBeiSetListindex == false)
				{
					if (bSetListIndexIntern == false)
					{
						Click (this, e);
					}
				} else {
					Click (this, e);
				}
				bSetListIndexIntern = false;
			}
		}

		/// <summary>
		/// Closing the list and running CheckInput with an empty filter sets up the displayed list
		/// again when focus leaves.
		/// </summary>
		private void cmbMain_Leave(object sender, System.EventArgs e)
		{
			bLeaving				= true;
			cmbMain.DroppedDown		= false;
			CheckInput("");
		}
		/// <summary>
		/// Rebuilds the displayed list as the entries that match sText, keeping their Items order
		/// and numbering them from 0; entries that do not match leave the list and get iCboIndex
		/// -1. If nothing matches, every entry is shown again and the text is set to sText. With an
		/// empty filter and an empty list, the typed text is added as a new entry first.
		/// </summary>
		private void CheckInput(string sText)
		{
			int iii = 0;
			if (sText == "" && cmbMain.Items.Count == 0)
			{
				Items.Add(cmbMain.Text);
			}
			foreach (CboItem it in Items)
			{
				if (it.IsInSelection(sText))
				{
					if (it.iCboIndex == -1)
					{
						cmbMain.Items.Insert(iii, it);
					}
					it.iCboIndex = iii;
					iii++;
				} else {
					if (it.iCboIndex > -1)
					{
						cmbMain.Items.Remove(it);
						it.iCboIndex = -1;
					}
				}
			}
			if (iii == 0)
			{
				iii = 0;
				foreach(CboItem it in Items)
				{
					cmbMain.Items.Add(it);
					it.iCboIndex = iii;
					iii++;
				}
				if (cmbMain.Text != sText)
				{
					cmbMain.Text = sText;
				}
			}
			// einstellen der Listenhöhe
			cmbMain.DropDownHeight = (cmbMain.ItemHeight * Math.Min(cmbMain.MaxDropDownItems, cmbMain.Items.Count)) + 4;
		}
		protected override void Dispose(bool disposing)
		{
			if (disposing && components != null)
			{
				components.Dispose();
			}
			base.Dispose(disposing);
		}

		#endregion
		private void cmbMain_Enter(object sender, EventArgs e)
		{
			// Masks that ask for automatic opening get their list opened through timerHelp; a
			// timer that is already running is not restarted.
			if (clData.csCurrentMaske.Internal_bAutomAufklappen == true)
			{
				if (timerHelp.Enabled == false)
				{
					timerHelp.Interval = 20;
					timerHelp.Enabled = true;
				}
			}
		}

		/// <summary>
		/// Also closes the list when the whole control loses focus, not only the inner combo box.
		/// </summary>
		private void XPCombo_Leave(object sender, EventArgs e)
		{
			cmbMain.DroppedDown = false;
		}

		#region Component Designer generated code
		/// <summary>
		/// Creates the hidden "..." button anchored to the right edge and the owner-drawn,
		/// fixed-height combo box at the left. It also wires the inner combo box's mouse, drawing,
		/// selection, focus, key and text events and the control's own Leave and Resize handlers.
		/// </summary>
		private void InitializeComponent()
		{
			this.btnEdit = new System.Windows.Forms.Button();
			this.cmbMain = new cboIntern();
			this.SuspendLayout();
			// 
			// btnEdit
			// 
			this.btnEdit.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
			| System.Windows.Forms.AnchorStyles.Right)));
			this.btnEdit.Font = new System.Drawing.Font("Microsoft Sans Serif", 10F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel, ((byte)(0)));
			this.btnEdit.Location = new System.Drawing.Point(128, 0);
			this.btnEdit.Name = "btnEdit";
			this.btnEdit.Size = new System.Drawing.Size(24, 22);
			this.btnEdit.TabIndex = 1;
			this.btnEdit.TabStop = false;
			this.btnEdit.Text = "...";
			this.btnEdit.UseVisualStyleBackColor = true;
			this.btnEdit.Visible = false;
			this.btnEdit.Click += new System.EventHandler(this.btnEdit_Click);
			// 
			// cmbMain
			// 
			this.cmbMain.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
			| System.Windows.Forms.AnchorStyles.Right)));
			this.cmbMain.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed;
			this.cmbMain.FormattingEnabled = true;
			this.cmbMain.Location = new System.Drawing.Point(0, 0);
			this.cmbMain.Name = "cmbMain";
			this.cmbMain.Size = new System.Drawing.Size(151, 21);
			this.cmbMain.TabIndex = 0;
			this.cmbMain.MouseClick += new System.Windows.Forms.MouseEventHandler(this.cmbMain_MouseClick);
			this.cmbMain.DrawItem += new System.Windows.Forms.DrawItemEventHandler(this.cmbMain_DrawItem);
			this.cmbMain.SelectedIndexChanged += new System.EventHandler(this.cmbMain_SelectedIndexChanged);
			this.cmbMain.Leave += new System.EventHandler(this.cmbMain_Leave);
			this.cmbMain.Enter += new System.EventHandler(this.cmbMain_Enter);
			this.cmbMain.KeyDown += new System.Windows.Forms.KeyEventHandler(this.cmbMain_KeyDown);
			this.cmbMain.TextChanged += new System.EventHandler(this.cmbMain_TextChanged);
			// 
			// XPCombo
			// 
			this.Controls.Add(this.btnEdit);
			this.Controls.Add(this.cmbMain);
			this.Name = "XPCombo";
			this.Size = new System.Drawing.Size(151, 23);
			this.Leave += new System.EventHandler(this.XPCombo_Leave);
			this.Resize += new System.EventHandler(this.XPCombo_Resize);
			this.ResumeLayout(false);
		}
		#endregion
	}
}
