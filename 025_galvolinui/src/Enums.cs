using System;

namespace galvolin.ui
{
	/// <summary>Icon shown by XPInfo.ShowDialog.</summary>
	public enum XPInfoDialogIconEnum
	{
		None,
		Asterisk,
		Error,
		Exclamation,
		Hand,
		Information,
		Question,
		Stop,
		Warning,
		LightOff,
		LightOn
	}

	/// <summary>Border style of XPFrame.</summary>
	public enum XPFameStyle
	{
		NoTitleLine = 10,
		Abgerundet = 0,
		Rechteckig,
		Klassik,
		Transparent,
		Taskpane,
		TaskpanePanel,
		XPFameFlat,
		XPFameSilverMedium,
		XP,
		ColorByCaption,
		Standard = Abgerundet,
		SubFrame = Rechteckig,
		Flat = XPFameFlat,
		// Names the DMS (004) sets the style under.
		Normal = Rechteckig,
		Background = Transparent,
		XPAbschlussPanel = TaskpanePanel,
		XppLainPanel = XPFameFlat,
		XpFrame = XP
	}

	public enum XPCaptionAlignment
	{
		links,
		rechts,
		zentriert
	}

	public enum XPDateEditState
	{
		DateOk,
		DateInvalid,
		DateIsNull,
		DateLessMin,
		DateGreaterMax
	}

	public enum XPDateEditPattern
	{
		ShortDate,
		MonthAndYear
	}

	/// <summary>Node is an ordinary entry; Alle and Leer are the added first entries.</summary>
	public enum XPComfoItemType
	{
		Node,
		Alle,
		Leer
	}

	public enum SquareButtonType
	{
		DropDown,
		ArrowDown,
		ThreeDots,
		Calendar,
		Ellipse
	}

	public class CollapsedEventArgs : EventArgs { }
	public class CollapsingEventArgs : EventArgs { }
	public class ExpandedEventArgs : EventArgs { }
	public class ExpandingEventArgs : EventArgs { }

	/// <summary>
	/// An entry of XPListBoxItems in VB compatibility mode: its text and the list it belongs to.
	/// </summary>
	public class LBItem
	{
		internal XPListBoxItems Internal_thisArrayList;
		public string Text;
		public object ItemData;

		public LBItem(string sEntry)
		{
			Text = sEntry;
		}

		public override string ToString()
		{
			return Text;
		}
	}
}

namespace galvolin.ui
{
	/// <summary>
	/// DAT parameters read by this library, and their flags. (In the runtime, a VB class, a nested
	/// RADAT type cannot stand beside its RADat property.) The number of the menu help parameter
	/// is named by no caller: 0 reads as "", so dialogs keep their position.
	/// </summary>
	internal static class RADAT
	{
		public const int MENÜHILFE = 0;
		/// <summary>Message dialogs are placed in the upper third of the screen.</summary>
		public const string MENUEHILFE_POSDIALOG = "P";
	}
}
