using System;
using System.Collections.Generic;
using System.Windows.Forms;
using galvolin.common.contracts;
using galvolin.ui;

namespace ra.data.mask
{
	public enum ComfoBoxDropDownStyle
	{
		DropDown,
		DropDownList,
		Simple
	}

	/// <summary>An entry of a mask list: tab-separated cells; its text is the whole entry.</summary>
	public class XPComfoItem : galvolin.ui.XPComfoItem
	{
		public XPComfoItem(string sEntry) : base(sEntry)
		{
		}

		public override string ToString()
		{
			return Text;
		}
	}

	/// <summary>
	/// One pick list (mask): its settings from mas\masken.dat and its entries from its file under
	/// mas\ (or the user-defined data), read by the same reader as XPComfo.
	/// </summary>
	public class Mask
	{
		public delegate void MaskEvent();
		public event MaskEvent ItemChecked;
		public event MaskEvent SetDefaultSelection;

		public XPMasken Maske;
		public string Comment;
		public string Enum;
		public string Filename;
		public string FilenameComplete = "";
		public string FormatMaske = "";
		public bool WithNumSelect;
		public bool ErsterEintragLeer;
		public bool AutomAufklappen;
		public ComfoBoxDropDownStyle DropDownStyle = ComfoBoxDropDownStyle.DropDown;
		public bool UseOnlyFirstCol;
		public string Name;
		public string ColCaptions;
		public List<int> VisibleCols = new List<int>();
		public bool NoEdit;
		public bool NoMove;
		public bool NoInsert;
		public bool NoDel;
		public string ValidChars = "";
		public string ColAttrib = "";
		public string MaxLength;
		public string Search = "";
		public string Search2 = "";
		public string Search3 = "";
		public string Ext = "";
		public string Ext2 = "";
		public string Ext3 = "";
		public string Source;
		public int TextCol;
		public int MaxRows = -1;
		public int Cols;
		public int[] ArrWidth = new int[20];
		public int ColorCol;
		public List<galvolin.ui.XPComfoItem> Items = new List<galvolin.ui.XPComfoItem>();
		public int DefaultIndex = -1;
		public string MaskenDataUserdef = "";

		/// <summary>The integer value of a key ("Default=") in a format line; 0 when missing.</summary>
		public static int GetIntFormatValues(string sFormat, string sZeile)
		{
			return XPComfoBase.getIntFormatValues(sFormat, sZeile);
		}

		/// <summary>Reads the mask again from its files.</summary>
		public void ReloadMaske()
		{
			XPComfoBase reader = new XPComfoBase();
			reader.Maske = Maske;
			CopyFrom(reader);
			if (SetDefaultSelection != null) SetDefaultSelection();
		}

		/// <summary>Reads the settings and entries of the user-defined data (MaskenDataUserdef).</summary>
		public void ReadUserData()
		{
			XPComfoBase reader = new XPComfoBase();
			reader._sMaskenDataUserdef = MaskenDataUserdef ?? "";
			reader.readMaskenDataUserdef();
			CopyFrom(reader);
			if (SetDefaultSelection != null) SetDefaultSelection();
		}

		/// <summary>The full path of an entry's file, found in the mask's search folders.</summary>
		public string GetFilePath(string fileName)
		{
			XPComfoBase reader = new XPComfoBase();
			reader._sSearch = Search ?? "";
			reader._sSearch2 = Search2 ?? "";
			reader._sSearch3 = Search3 ?? "";
			reader._sExt = Ext ?? "";
			reader._sExt2 = Ext2 ?? "";
			reader._sExt3 = Ext3 ?? "";
			return reader.GetFilePath(fileName);
		}

		/// <summary>Tells the controls showing this mask that an entry was checked.</summary>
		public void OnItemChecked()
		{
			if (ItemChecked != null) ItemChecked();
		}

		private void CopyFrom(XPComfoBase source)
		{
			Maske = source._maske;
			Comment = source._sComment;
			Enum = source._sEnum;
			Filename = source._sFilename;
			FilenameComplete = source._sFilenameComplete;
			FormatMaske = source._sFormatMaske;
			WithNumSelect = source._withNumSelect;
			ErsterEintragLeer = source._ersterEintragLeer;
			AutomAufklappen = source._bAutomAufklappen;
			switch (source.DropDownStyle)
			{
				case ComboBoxStyle.DropDown: DropDownStyle = ComfoBoxDropDownStyle.DropDown; break;
				case ComboBoxStyle.DropDownList: DropDownStyle = ComfoBoxDropDownStyle.DropDownList; break;
				default: DropDownStyle = ComfoBoxDropDownStyle.Simple; break;
			}
			UseOnlyFirstCol = source.UseOnlyFirstCol;
			Name = source._sName;
			ColCaptions = source._sColCaptions;
			VisibleCols = new List<int>(source._visibleCols);
			NoEdit = source._noEdit;
			NoMove = source._noMove;
			NoInsert = source._noInsert;
			NoDel = source._noDel;
			ValidChars = source._sValidChars;
			ColAttrib = source._sColAttrib;
			MaxLength = source._sMaxLength;
			Search = source._sSearch;
			Search2 = source._sSearch2;
			Search3 = source._sSearch3;
			Ext = source._sExt;
			Ext2 = source._sExt2;
			Ext3 = source._sExt3;
			Source = source._sSource;
			TextCol = source._iTextCol;
			MaxRows = source._iMaxRows;
			Cols = source._iCols;
			ArrWidth = source._arrWidth;
			ColorCol = source._iColorCol;
			DefaultIndex = source._iDefaultIndex;
			Items.Clear();
			foreach (object o in source.Items)
			{
				galvolin.ui.XPComfoItem item = o as galvolin.ui.XPComfoItem;
				Items.Add(new XPComfoItem(item != null ? string.Join("\t", item.Cells) : Convert.ToString(o)));
			}
		}
	}

	/// <summary>The masks read so far, one object a mask, and the notice that one was changed.</summary>
	public static class MaskList
	{
		public delegate void MaskRefreshedEvent(XPMasken maske);
		public static event MaskRefreshedEvent MaskRefreshed;

		private static readonly Dictionary<XPMasken, Mask> _masks = new Dictionary<XPMasken, Mask>();

		public static Mask GetMaske(XPMasken maske)
		{
			Mask mask;
			if (!_masks.TryGetValue(maske, out mask))
			{
				mask = new Mask() { Maske = maske };
				mask.ReloadMaske();
				_masks[maske] = mask;
			}
			return mask;
		}

		/// <summary>A mask was saved: the controls showing it read it again.</summary>
		public static void OnMaskRefreshed(XPMasken maske)
		{
			if (MaskRefreshed != null) MaskRefreshed(maske);
		}
	}
}
