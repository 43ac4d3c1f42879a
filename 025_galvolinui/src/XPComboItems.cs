/*
 * Models the item list behind the XPCombo control. XPComboItems is an ArrayList whose Add and
 * Insert wrap any value into a CboItem linked back to the list, and whose changes raise internal
 * events after the base operation. The list is filled from a mask file under the pool or data
 * path, or from a user-defined text block. Either way the first line is a format string whose
 * key=value settings are read first, and each further line becomes one tab-separated item. CboItem
 * splits its text into columns, hides the configured colour column and matches typed input by
 * number or column prefix.
 */
using System;
using System.ComponentModel;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using System.Drawing;
using System.IO;
using System.Text;
using galvolin.common.contracts;

namespace galvolin.ui {
#region	CLASS CBOITEM

	[Category("galvolin.ui"), Description("XPCombo Eintrag")]
	public class CboItem
	{
		private string _text = "";							// bei Umbau wichtig: mit Strings (nicht nur Contents!) "initialisieren"
		/// <summary>
		/// All tab-separated columns of the entry, including the colour column; _text may have that
		/// column removed.
		/// </summary>
		internal string[] Internal_sText;
		internal bool bItemEnabled = true;
		/// <summary>
		/// Back reference to the owning list. Text, ItemPicture, IsInSelection and ToString all
		/// read list settings through it, so it must be set before they are used.
		/// </summary>
		internal XPComboItems Internal_thisArrayList;
		
		/// <summary>
		/// Position given at creation (the list's Count at that moment). IsInSelection matches
		/// typed digits against it.
		/// </summary>
		internal int iIndex;
		internal int iCboIndex; // korrigiert bei Index = -1 auf jetzige Position bzw. immer auf orig. Position;
		internal int iItemSelected;
		internal Image imgItemPicture = null;
		public string sItemSearch = "";
	    public object ItemData      = null;
		
		[Category("galvolin.ui"), DefaultValue(null), Description ("Gibt zurück und legt fest, das Bild eines XPCombo-Eintrags")]
		public Image ItemPicture {
			get { return imgItemPicture; }
			// Maintains the list's iImages count of items with a picture. The count changes only
			// when the picture goes from null to set or back, so replacing one image with another
			// leaves it alone.
			set {	if (value == null && imgItemPicture != null)
						Internal_thisArrayList.iImages--;
					if (value != null && imgItemPicture == null)
						Internal_thisArrayList.iImages++;
					imgItemPicture = value;
				}
		}
		
		[Category("galvolin.ui"), DefaultValue(true), Description ("Gibt zurück und legt fest, ob ein Eintrag 'enabled' ist")]
		public bool ItemEnabled {
			get { return	bItemEnabled;	}
			set {			bItemEnabled = value;
						}
		}
		
		[Category("galvolin.ui"), DefaultValue(0), Description ("Gibt zurück und legt fest, ob ein Eintrag 'selected' ist")]
		public int ItemSelected {
			get { return iItemSelected; }
			set { 	iItemSelected = value;
				}
		}
		
		[Category("galvolin.ui"), DefaultValue(""), Description ("den Text eines Eintrags")]
		public string Text {
			get { return _text;				 }
			// iColorCol is 1-based. Example: with iColorCol 2, "A\tred\tB" gives Internal_sText
			// {A, red, B} and _text "A\tB". With iColorCol 0, or with fewer columns than
			// iColorCol, the text is kept whole.
			set {	Internal_sText = value.Split('\t');
		                if (Internal_thisArrayList.iColorCol > 0 && Internal_sText.Length >= Internal_thisArrayList.iColorCol)
				{
		                        List<string> list = Internal_sText.ToList();
		                        list.RemoveAt(Internal_thisArrayList.iColorCol - 1);
		                        _text = string.Join("\t", list.ToArray());
				}
		                else _text = value;
			}
		}
		
		
		// Erzeugt einen CBO-Eintrag mit Defaultbild (leer)
		public CboItem(string sEntry, int Index, XPComboItems myArrayList)
		{
			// This form keeps the text whole without removing the colour column. It records Index
			// both as the matching position and as the combo position.
			Internal_thisArrayList = myArrayList;
			iIndex = Index;
			iCboIndex = Index;
			_text = sEntry;
			Internal_sText = _text.Split('\t');
		}
		
		// Erzeugt einen CBO-Eintrag mit Defaultbild (leer)
		public CboItem(XPComboItems myArrayList, string sEntry)
		{
			// Unlike the indexed form, this one strips the colour column and leaves iIndex and
			// iCboIndex at zero.
			Internal_thisArrayList = myArrayList;
			Internal_sText = sEntry.Split('\t');
		                if (myArrayList.iColorCol > 0 && Internal_sText.Length >= myArrayList.iColorCol)
			{
		                List<string> list = Internal_sText.ToList();
		                list.RemoveAt(myArrayList.iColorCol - 1);
		                _text = string.Join("\t", list.ToArray());
			}
		        else _text = sEntry;
		}

		public bool IsInSelection(string sValue)
		{
			// Checks in order: the whole text, with tabs shown as three spaces, equal to sValue;
			// then the item number starting with sValue; then any column starting with sValue. The
			// last two checks ignore case. The number is iIndex + 1, or iIndex itself when the
			// list begins with an empty entry, so with iIndex 11 the input "1" matches through
			// "12". An empty sValue always matches, because a zero-length prefix equals it.
			int lCnt = sValue.Length;
			if (_text.Replace('\t'.ToString(), "   ") == sValue)
				return true;
			if (Internal_thisArrayList.ErsterEintragLeer)
			{
				if (iIndex.ToString().Length >= lCnt && iIndex.ToString().Substring(0, lCnt).ToLower() == sValue.ToLower())
					return true;
			}
			else
			{
				int n = iIndex + 1;
				if (n.ToString().Length >= lCnt && n.ToString().Substring(0, lCnt).ToLower() == sValue.ToLower())
					return true;
			}
		
			// Internal_sText still contains the colour column, so typed text can match it too.
			for (int i = 0; i < Internal_sText.Count(); i++)
			{
				if (Internal_sText[i].Length >= lCnt && Internal_sText[i].Substring(0, lCnt).ToLower() == sValue.ToLower())
					return true;
			}
			return false;
		}
		
		
		// Rückgabe des angezeigten Textes
		public override string ToString()
		{
			string retval;

			// UseOnlyFirstCol shows just the first column. Otherwise the colour column is removed
			// from Internal_sText again, because the indexed constructor stores _text unstripped.
			if (Internal_thisArrayList.UseOnlyFirstCol)
				retval = Internal_sText[0];
		                else if (Internal_thisArrayList.iColorCol > 0 && Internal_sText.Length >= Internal_thisArrayList.iColorCol)
				{
				        List<string> list = Internal_sText.ToList();
				        list.RemoveAt(Internal_thisArrayList.iColorCol - 1);
				        retval = string.Join("\t", list.ToArray());
				}
		        else		retval = _text;
			return retval;
		}
	}

#endregion	CLASS CBOITEM

#region	CLASS COMBOVARS


	static class ComboVars
	{
		public	static ArrayList	pMasken			= new ArrayList();
		public	static int			iMaskenCount	= 0;
	}
#endregion	CLASS COMBOVARS
	

#region CLASS XPCOMBOITEMS
	public class XPComboItems : ArrayList
	{
		#region	Internal_PUBLIC Data

		internal string sMaskenDataUserdef	= "";
		internal string Internal_sComment;
		internal string Internal_sFormat;
		internal string Internal_sFormatMaske;
		internal string Internal_sEnum;
		internal string Internal_sFilenameComplete;
		internal string Internal_sFilename;
		internal string sSearch;				// Sonderbehandlung, dass Sortierung nur auf Spalte 1
		internal string sSearch2;				// Sonderbehandlung, dass Sortierung nur auf Spalte 1
		internal string sExt;
		internal string sExt2;
		internal string sName;
		internal string sColCaptions;
		
		// für AR
		internal int	Internal_lID		= 0;
		
		/// <summary>
		/// Count of items that carry a picture, kept up to date by CboItem.ItemPicture.
		/// </summary>
		internal int	iImages 			= 0;
		internal int	iCols			= 0;	// wieviele Cols sind in der Liste
		internal int	iTextCol 		= 0;	// ab welcher Col kommt der Text
		internal int	iColorCol		= 0;	// welche Farbspalte soll zusätzlich eingelesen werden
		
		internal string sMaxLength;

		internal bool   Internal_bMitZiffernwahl		= false;
		internal bool	Internal_bAutomAufklappen		= false;
		internal bool	Internal_bErsterEintragLeer		= false;
		internal bool	Internal_bErsterEintragAlle		= false;

		private string	msID;
		#endregion

	    public bool UseOnlyFirstCol = false;

		#region Events
		internal delegate void UserEventAdd(object sender, object value);
		internal delegate void UserEventCBRemove(object sender, object value);
		internal delegate void UserEventCBRemoveAt(object sender, int iIndex);
		internal delegate void UserEventClear(object sender);
		internal delegate void UserEventInsert(object sender, int index, object value);

		internal event UserEventCBRemoveAt	EventCBRemoveAt;
		internal event UserEventCBRemove	EventCBRemove;
		internal event UserEventInsert		EventInsert;
		internal event UserEventClear		EventClear;
		internal event UserEventAdd			EventAdd;
		#endregion	Events

		public XPComboItems()
		{
		}

		#region Propertys
		internal XPCombo Internal_thisCombo;

		internal XPCombo.enumComboStyle	Internal_iStyle;
		
		internal string Internal_sID {
			get { return	msID;			}
			set {			msID = value;
							// Setting the ID also parses it into Internal_lID. Text that is not a
							// number leaves the previous Internal_lID unchanged.
							try { Internal_lID = Int32.Parse (msID);}
							catch {}	}
		}

		internal bool	ErsterEintragLeer
		{
			get { return Internal_bErsterEintragLeer;	}
			set { Internal_bErsterEintragLeer = value;	}
		}
		
		internal bool	ErsterEintragAlle
		{
			get { return Internal_bErsterEintragAlle;	}
			set { Internal_bErsterEintragAlle = value;	}
		}
		#endregion	Propertys

		#region ArrayList-Überschreibungen

		public override void Remove(object obj)
		{
			base.Remove(obj);
			if (EventCBRemove != null)
				EventCBRemove(this, obj);
		}

		public override void RemoveAt(int index)
		{
			base.RemoveAt(index);
			if (EventCBRemoveAt != null)
				EventCBRemoveAt(this, index);
		}

		public override void Insert(int index, object value)
		{
			// Each Insert or Add sets the first width entry to -1. A value that is not a CboItem
			// is wrapped with the current Count as its index, which for Insert is the end position
			// rather than the insert position.
			Internal_arrWidth[0] = -1;
			CboItem item;
			if (value is CboItem) {
				item = (CboItem) value;
				item.Internal_thisArrayList = this;
			} else
				item = new CboItem(value.ToString(), Count, this);
			base.Insert(index, item);
			if (EventInsert != null)
				EventInsert(this, index, item);
		}

		public override void Clear()
		{
			base.Clear();
			if (EventClear != null)
				EventClear(this);
		}

		public override int Add(object value)
		{
			Internal_arrWidth[0] = -1;
			CboItem item;
			if (value is CboItem) {
				item = (CboItem) value;
				item.Internal_thisArrayList = this;
			} else
				item = new CboItem(value.ToString(), Count, this);
			// The returned position equals the index given to a wrapped item, since both are the
			// Count before adding.
			int pos = base.Add(item);
			if (EventAdd != null)
				EventAdd(this, item);
			return pos;
		}

		public override object Clone()
		{
			XPComboItems clone = new XPComboItems();
			// The clone's Add receives the same CboItem objects, so both lists share them. The
			// clone's EventAdd has no subscribers yet.
			foreach (object entry in this)
				clone.Add(entry);
			clone.Internal_lID					= Internal_lID;
			clone.Internal_sComment				= Internal_sComment;
			clone.Internal_sEnum				= Internal_sEnum;
			clone.Internal_sFilename			= Internal_sFilename;
			clone.Internal_sFormat				= Internal_sFormat;
			clone.Internal_sFormatMaske			= Internal_sFormatMaske;
			clone.Internal_thisCombo			= Internal_thisCombo;
			clone.Internal_bMitZiffernwahl		= Internal_bMitZiffernwahl;
			clone.Internal_bErsterEintragLeer	= Internal_bErsterEintragLeer;
			clone.Internal_sFilenameComplete	= Internal_sFilenameComplete;
			clone.Internal_bAutomAufklappen		= Internal_bAutomAufklappen;
			clone.Internal_iStyle				= Internal_iStyle;
			clone.UseOnlyFirstCol				= UseOnlyFirstCol;
			clone.sName							= sName;
			clone.sColCaptions					= sColCaptions;
			clone.sExt							= sExt;
			clone.sExt2							= sExt2;
			clone.sMaxLength					= sMaxLength;
			clone.sSearch						= sSearch;
			clone.sSearch2						= sSearch2;
			clone.iTextCol						= iTextCol;
			clone.iMaxRows						= iMaxRows;
			clone.iCols							= iCols;
			clone.iColorCol						= iColorCol;
			return clone;
		}

		/// <summary>
		/// Empties the list without raising EventClear, unlike Clear.
		/// </summary>
		public void ClearEntrys()
		{
			base.Clear();
		}

		#endregion	ArrayList-Überschreibungen
		

		internal void Internal_ReadMaskenInfos (string sFormatString)
		{
			// Comment and format come from XPComboData. If no format part is found, the whole
			// string is taken as the format.
			this.Internal_sComment		 = XPComboData.GetComment (sFormatString);
			this.Internal_sFormat		 = XPComboData.GetFormat (sFormatString);
			if (Internal_sFormat.Length == 0)
				this.Internal_sFormat = sFormatString;

			this.iMaxRows				 = XPComboData.GetIntFormatValues ("MaxRows=", this.Internal_sFormat);
			this.sMaxLength              = XPComboData.GetFormatValues ("MaxLength=", this.Internal_sFormat);
			this.sName                   = XPComboData.GetFormatValues ("Name=", this.Internal_sFormat);
			this.sColCaptions            = XPComboData.GetFormatValues ("ColCaptions=", this.Internal_sFormat);
			this.iCols					 = XPComboData.GetIntFormatValues ("Cols=", this.Internal_sFormat);
			this.iTextCol				 = XPComboData.GetIntFormatValues ("TextCol=", this.Internal_sFormat);
			this.iColorCol				 = XPComboData.GetIntFormatValues ("ColorCol=", this.Internal_sFormat);
			// Ext, Ext2, Search and Search2 are read only when TextCol is above zero and are
			// blanked otherwise.
			if (iTextCol > 0) {
				this.sExt                = XPComboData.GetFormatValues ("Ext=", this.Internal_sFormat);
				this.sExt2               = XPComboData.GetFormatValues ("Ext2=", this.Internal_sFormat);
				this.sSearch             = XPComboData.GetFormatValues ("Search=", this.Internal_sFormat);
				this.sSearch2            = XPComboData.GetFormatValues ("Search2=", this.Internal_sFormat);
			} else {
				this.sExt                = "";
				this.sExt2               = "";
				this.sSearch             = "";
				this.sSearch2            = "";
			}
		}

		internal int Internal_ReadUserData()
		{
			int retVal = 0;
			if (sMaskenDataUserdef.Length > 0) {
				// The first line is the format header; ZWahl=-1 turns digit choice off and any
				// other value leaves it on. A trailing empty line from a final newline is skipped:
				// "H\r\nA\r\nB\r\n" splits into H, A, B and an empty string, so only A and B are
				// added. Items are appended to what the list already holds, and the method returns
				// 0.
				string[] textItems = sMaskenDataUserdef.Split(new string[] {Environment.NewLine},StringSplitOptions.None);
				Internal_ReadMaskenInfos (textItems[0]);
				Internal_bMitZiffernwahl = true;
				if (XPComboData.GetIntFormatValues ("ZWahl=", textItems[0]) == -1)
					Internal_bMitZiffernwahl = false;
				int start   = 0;
				if (textItems.Count() > 1 && textItems[textItems.Count() - 1].Length == 0) {
					start = 1;
		                }
				for (int i = 1; i < (textItems.Count() - start); i++)
					Add (textItems[i]);
			}
			return retVal;
		}
		
		internal int Internal_ReadMaske (galvolin.common.contracts.XPMasken iMaske)
		{
			// Casts the mask enum to int and returns the ID once loading is done.
			Internal_ReadMaske ((int) iMaske);
			return Internal_lID;
		}
		
		#region Datenschicht für AR
		
		internal int iMaxRows = -1;		// kann über XPComboData.MaxRows geändert werden
		internal int[]	Internal_arrWidth = new int[20]; // für Spalten in 1/100 cm (AR hatte min. 20 überlegt)
		internal CboTypeDatenTransfer clsXPComboC = new CboTypeDatenTransfer();

		internal int Internal_ReadMaske (int iMaske)
		{
			Internal_sFormatMaske    = "";
			Internal_sFilenameComplete	= "";
			// An empty file name returns the ID without touching the items.
			if (string.IsNullOrEmpty(Internal_sFilename))
				Internal_sFilename = "";
			if (Internal_sFilename.Length == 0)
				return Internal_lID;

			// Looks the file up under the pool path first, then under the data path. If neither
			// exists, Internal_sFilenameComplete still records the data-path candidate.
			string sFilenameComplete = RA.PoolPath + "\\mas\\" + Internal_sFilename ;

			if (!File.Exists (sFilenameComplete))
				sFilenameComplete = RA.DatPath + "\\mas\\" + Internal_sFilename ;

			if (File.Exists (sFilenameComplete)) {
				string[] myContent;
				string sDummy="", sSuff="";

				// 21.4.08: weil bei RA.Internas-Masken Param nicht gesetzt/übergeben wird
				Clear();
				
				// For every ID but 51, the auto-drop flag comes from masken.ini: user 0's setting
				// is the default, and the current user's file can override it. For ID 51 it is
				// read from AutoAuf= in Internal_sFormatMaske.
				if (Internal_lID != 51) {
					string myFile = UIGlobalVars.SplitFile (Internal_sFilename, ref sDummy, ref sSuff);
					// setzt immer einen Default-Wert (von Admin!)
					bool bDefault = RA.GetProfileBoolean (myFile, "AutomatischAufklappen", false, RA.DatPath + "\\benutzer\\0\\masken.ini");
					// über den Benutzer liegt eine Schicht darüber
					this.Internal_bAutomAufklappen = RA.GetProfileBoolean (myFile, "AutomatischAufklappen", bDefault, RA.DatPath + "\\benutzer\\" + RA.UserNumber.ToString() + "\\masken.ini");
				} else
					if (XPComboData.GetIntFormatValues ("AutoAuf=", this.Internal_sFormatMaske) > 0)
					this.Internal_bAutomAufklappen = true;
				Internal_sFilenameComplete = sFilenameComplete;
				myContent = File.ReadAllLines(sFilenameComplete, Encoding.GetEncoding(1252));
					
				this.Internal_sFormatMaske = myContent[0];
				this.Internal_bMitZiffernwahl = true;
				// Digit choice stays on unless the mask header sets ZWahl= to -1.
				if (XPComboData.GetIntFormatValues ("ZWahl=", this.Internal_sFormatMaske) == -1)
					this.Internal_bMitZiffernwahl = false;
				for (int i = 1; i < myContent.Count(); i++)
					this.Add (myContent[i]);
			} else 
				Internal_sFilenameComplete = sFilenameComplete;
			return Internal_lID;
		}

#endregion	Datenschicht für AR
		
	}		// Class XPComboItems

#endregion	CLASS XPCOMBOITEMS

}
