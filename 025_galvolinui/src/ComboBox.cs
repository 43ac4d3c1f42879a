/*
 * Declares shared value types with no executable logic: toolbar button ids, drawing-style enums, a
 * COM import of the document host UI handler with its flag, struct and enum companions, native
 * struct layouts, a filter-kind enum, and collapse and expand delegate signatures. The interop
 * declarations depend on method and field order matching the native definitions, so reordering any
 * of them changes what native code reads or calls.
 */
using System;
using System.Diagnostics.CodeAnalysis;
using System.Drawing;
using System.Windows.Forms;
using System.Windows.Forms.Design;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using System.Drawing.Design;


namespace galvolin.ui
{
	/// <summary>
	/// Count stays after the standard button ids so its value equals their number, here 8.
	/// </summary>
	public enum BtnIds
	{	idInfo, idHilfe, idSuchen, idKurzfilm, idClip, idBenutzer, idAbbruch, idOK, Count, den_Neue_Seite,
		// Tools 010's forms hide on the mobile box that their toolbars do not hold here: they stand for the clip button,
		// which the toolbar adds hidden and nothing shows, so hiding them changes nothing.
		btnExtern = idClip, Drucken = idClip, btnAusdruck = idClip, IdRueckg = idClip, btnAendern = idClip, Neu = idClip }
	public enum BoxStyle { Round, Rect }
	/// <summary>
	/// Hinterlegt and Bounce add no new values: they equal Rectangle (0) and FilledCircle (1), so
	/// comparisons treat them alike, and ToString on such a value may return either name.
	/// </summary>
	public enum ComfoBoxColorShape { Rectangle, FilledCircle, Hinterlegt = Rectangle, Bounce = FilledCircle }

	/// <summary>
	/// As an IUnknown-based COM import, these methods are called by vtable slot in declaration
	/// order, so inserting, removing or reordering a member shifts every later slot.
	/// </summary>
	[ComImport]
	[Guid("bd3f23c0-d43e-11cf-893b-00aa00bdce1a")]
	[InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
	public interface IDocHostUIHandler
	{
		/// <summary>
		/// PreserveSig keeps the native return value instead of turning a failure result into an
		/// exception, so this uint is the raw result code handed back, as with TranslateAccelerator
		/// below.
		/// </summary>
		[MethodImpl(MethodImplOptions.PreserveSig)]
		uint ShowContextMenu(uint dwID, ref tagPOINT ppt, [MarshalAs(UnmanagedType.IUnknown)] object pcmdtReserved, [MarshalAs(UnmanagedType.IDispatch)] object pdispReserved);
		[MethodImpl(MethodImplOptions.PreserveSig)]
		void GetHostInfo(ref DOCHOSTUIINFO pInfo);
		[MethodImpl(MethodImplOptions.PreserveSig)]
		void ShowUI(uint dwID, IntPtr pActiveObject, IntPtr pCommandTarget, IntPtr pFrame, IntPtr pDoc);
		[MethodImpl(MethodImplOptions.PreserveSig)]
		void HideUI();
		[MethodImpl(MethodImplOptions.PreserveSig)]
		void UpdateUI();
		[MethodImpl(MethodImplOptions.PreserveSig)]
		void EnableModeless(int fEnable);
		[MethodImpl(MethodImplOptions.PreserveSig)]
		void OnDocWindowActivate(int fActivate);
		[MethodImpl(MethodImplOptions.PreserveSig)]
		void OnFrameWindowActivate(int fActivate);
		[MethodImpl(MethodImplOptions.PreserveSig)]
		void ResizeBorder(ref tagRECT prcBorder, IntPtr pUIWindow, int fRameWindow);
		[MethodImpl(MethodImplOptions.PreserveSig)]
		uint TranslateAccelerator(ref tagMSG lpMsg, ref Guid pguidCmdGroup, uint nCmdID);
		[MethodImpl(MethodImplOptions.PreserveSig)]
		void GetOptionKeyPath(ref string pchKey, uint dw);
		[MethodImpl(MethodImplOptions.PreserveSig)]
		void GetDropTarget(IntPtr pDropTarget, ref IntPtr ppDropTarget);
		[MethodImpl(MethodImplOptions.PreserveSig)]
		void GetExternal([MarshalAs(UnmanagedType.IDispatch)] out object ppDispatch);
		[MethodImpl(MethodImplOptions.PreserveSig)]
		void TranslateUrl(uint dwTranslate, [MarshalAs(UnmanagedType.BStr)] string pchURLIn, [MarshalAs(UnmanagedType.BStr)] ref string ppchURLOut);
		[MethodImpl(MethodImplOptions.PreserveSig)]
		void FilterDataObject(System.Runtime.InteropServices.ComTypes.IDataObject pDO, ref System.Runtime.InteropServices.ComTypes.IDataObject ppDORet);
	}

	/// <summary>
	/// Each member is a distinct bit, so members combine with bitwise OR into the uint
	/// DOCHOSTUIINFO.dwFlags; for example DIALOG | NO3DBORDER gives 0x0005.
	/// </summary>
	[Flags]
	public enum DOCHOSTUIFLAG
	{
		DOCHOSTUIFLAG_DIALOG = 0x0001,
		DOCHOSTUIFLAG_DISABLE_HELP_MENU = 0x0002,
		DOCHOSTUIFLAG_NO3DBORDER = 0x0004,
		DOCHOSTUIFLAG_SCROLL_NO = 0x0008,
		DOCHOSTUIFLAG_DISABLE_SCRIPT_INACTIVE = 0x0010,
		DOCHOSTUIFLAG_OPENNEWWIN = 0x0020,
		DOCHOSTUIFLAG_DISABLE_OFFSCREEN = 0x0040,
		DOCHOSTUIFLAG_FLAT_SCROLLBAR = 0x0080,
		DOCHOSTUIFLAG_DIV_BLOCKDEFAULT = 0x0100,
		DOCHOSTUIFLAG_ACTIVATE_CLIENTHIT_ONLY = 0x0200,
		DOCHOSTUIFLAG_OVERRIDEBEHAVIORFACTORY = 0x0400,
		DOCHOSTUIFLAG_CODEPAGELINKEDFONTS = 0x0800,
		DOCHOSTUIFLAG_URL_ENCODING_DISABLE_UTF8 = 0x1000,
		DOCHOSTUIFLAG_URL_ENCODING_ENABLE_UTF8 = 0x2000,
		DOCHOSTUIFLAG_ENABLE_FORMS_AUTOCOMPLETE = 0x4000,
		DOCHOSTUIFLAG_ENABLE_INPLACE_NAVIGATION = 0x10000,
		DOCHOSTUIFLAG_IME_ENABLE_RECONVERSION = 0x20000,
		DOCHOSTUIFLAG_THEME = 0x40000,
		DOCHOSTUIFLAG_NOTHEME = 0x80000,
		DOCHOSTUIFLAG_NOPICS = 0x100000,
		DOCHOSTUIFLAG_NO3DOUTERBORDER = 0x200000,
		DOCHOSTUIFLAG_DISABLE_EDIT_NS_FIXUP = 0x400000,
		DOCHOSTUIFLAG_LOCAL_MACHINE_ACCESS_CHECK = 0x800000,
		DOCHOSTUIFLAG_DISABLE_UNTRUSTEDPROTOCOL = 0x1000000,
		DOCHOSTUIFLAG_HOST_NAVIGATES = 0x2000000,
		DOCHOSTUIFLAG_ENABLE_REDIRECT_NOTIFICATION = 0x4000000,
		DOCHOSTUIFLAG_USE_WINDOWLESS_SELECTCONTROL = 0x8000000,
		DOCHOSTUIFLAG_USE_WINDOWED_SELECTCONTROL = 0x10000000,
		DOCHOSTUIFLAG_ENABLE_ACTIVEX_INACTIVATE_MODE = 0x20000000,
		DOCHOSTUIFLAG_DPI_AWARE = 0x40000000
	}

	public enum DOCHOSTUIDBLCLK
	{
		DOCHOSTUIDBLCLK_DEFAULT = 0x0,
		DOCHOSTUIDBLCLK_SHOWPROPERTIES = 0x1,
		DOCHOSTUIDBLCLK_SHOWCODE = 0x2
	}

	/// <summary>
	/// Field order matches the native structure; cbSize holds its byte size, and the two strings
	/// cross as BSTRs.
	/// </summary>
	public struct DOCHOSTUIINFO
	{
		public uint cbSize;
		public uint dwFlags;
		public uint dwDoubleClick;
		[MarshalAs(UnmanagedType.BStr)]
		public string pchHostCss;
		[MarshalAs(UnmanagedType.BStr)]
		public string pchHostNS;
	}

	public enum DOCHOSTUITYPE
	{
		DOCHOSTUITYPE_BROWSE = 0x0,
		DOCHOSTUITYPE_AUTHOR = 0x1
	}

	/// <summary>
	/// Field order must match the native layout, since the struct is marshalled field by field.
	/// </summary>
	public struct MINMAXINFO
	{
		public WPOINT ptReserved;
		public WPOINT ptMaxSize;
		public WPOINT ptMaxPosition;
		public WPOINT ptMinTrackSize;
		public WPOINT ptMaxTrackSize;
	}

	/// <summary>
	/// The alias names reuse the first five values, so a filter set as StartWith, StartsWith or
	/// UmStart is FirstColumn (1), SurpriseMeBaby is AnyColumnSubstring (4), and the other two are
	/// None (0).
	/// </summary>
	public enum ComfoBoxFilterType
	{
		None,
		FirstColumn,
		AnyColumn,
		FirstColumnSubstring,
		AnyColumnSubstring,
		// Names the DMS (004) sets the filter under.
		KeinFilterDropdown = None,
		Ecke_unten_Rechts = None,
		StartWith = FirstColumn,
		StartsWith = FirstColumn,
		UmStart = FirstColumn,
		SurpriseMeBaby = AnyColumnSubstring
	}

	/// <summary>
	/// Field order matches the native combo box info structure; cbSize holds its byte size, and the
	/// three handles are the combo, edit and list windows.
	/// </summary>
	public struct COMBOBOXINFO
	{
		public int cbSize;
		public RECT rcItem;
		public RECT rcButton;
		public int buttonState;
		public IntPtr hwndCombo;
		public IntPtr hwndEdit;
		public IntPtr hwndList;
	}

	/// <summary>
	/// Each delegate uses the .NET event signature of a sender plus its own argument type.
	/// </summary>
	public delegate void CollapsedEventHandler(object sender, CollapsedEventArgs e);
	public delegate void CollapsingEventHandler(object sender, CollapsingEventArgs e);
	public delegate void ExpandedEventHandler(object sender, ExpandedEventArgs e);
	public delegate void ExpandingEventHandler(object sender, ExpandingEventArgs e);
}
