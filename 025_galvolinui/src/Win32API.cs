/*
 * Declares the native structures, message and hit-test constants and the user32, gdi32 and dwmapi
 * entry points that the controls use. The SendMessage and dwmapi imports are private and reached
 * only through public wrappers, which catch a missing library or entry point and return a neutral
 * result instead of throwing. ColorHack reads the taskbar colour from the current user's registry
 * rather than through an API, and returns Color.Empty when the key or value is absent.
 */
using System;
using System.Drawing;
using System.Runtime.InteropServices;
using Microsoft.Win32;

namespace galvolin.ui
{
	/// <summary>
	/// Window messages sent by the controls of this library.
	/// </summary>
	public static class MSG
	{
		public const int WM_SETCURSOR = 0x0020;
		public const int WM_NCLBUTTONDOWN = 0x00A1;
		public const int EM_SETTABSTOPS = 0x00CB;
		public const int CB_SETITEMHEIGHT = 0x0153;
		public const int CB_GETCOMBOBOXINFO = 0x0164;
		/// <summary>
		/// The month-calendar messages start at 0x1000, so this is that base plus 32.
		/// </summary>
		public const int MCM_SETCURRENTVIEW = 0x1000 + 32;
	}

	/// <summary>Window messages handled by XPForm.</summary>
	public static class WM
	{
		public const int NCCALCSIZE = 0x0083;
		public const int NCHITTEST = 0x0084;
		public const int NCPAINT = 0x0085;
		public const int SYSCOMMAND = 0x0112;
		public const int DWMCOLORIZATIONCOLORCHANGED = 0x0320;
	}

	/// <summary>
	/// Hit-test codes of WM_NCHITTEST and WM_NCLBUTTONDOWN.
	/// </summary>
	public enum HT
	{
		NOWHERE = 0,
		CLIENT = 1,
		CAPTION = 2,
		SYSMENU = 3,
		LEFT = 10,
		RIGHT = 11,
		TOP = 12,
		TOPLEFT = 13,
		TOPRIGHT = 14,
		BOTTOM = 15,
		BOTTOMLEFT = 16,
		BOTTOMRIGHT = 17
	}

	/// <summary>lParam of WM_NCCALCSIZE with wParam 1.</summary>
	[StructLayout(LayoutKind.Sequential)]
	public struct NCCALCSIZE_PARAMS
	{
		/// <summary>
		/// With wParam 1 the first rectangle holds the proposed window rectangle on entry, and
		/// whatever is left in it on return becomes the client area.
		/// </summary>
		public RECT rect0;
		public RECT rect1;
		public RECT rect2;
		/// <summary>
		/// Pointer to the WINDOWPOS of the move; it is kept as a raw IntPtr and not marshalled.
		/// </summary>
		public IntPtr lppos;
	}

	/// <summary>
	/// user32/gdi32 calls. Where the system has no user32 (Mono on Linux) a message is not
	/// delivered and 0 is returned, as for a window that does not handle it.
	/// </summary>
	public static class Win32API
	{
		/// <summary>
		/// The same user32 SendMessage entry is imported three times, each with a different lParam
		/// marshalling: a plain int, an out COMBOBOXINFO, or an int array passed as a pointer to
		/// its first element.
		/// </summary>
		[DllImport("user32.dll", EntryPoint = "SendMessage")]
		private static extern IntPtr SendMessageInt(IntPtr hWnd, int msg, int wParam, int lParam);
		[DllImport("user32.dll", EntryPoint = "SendMessage")]
		private static extern IntPtr SendMessageInfo(IntPtr hWnd, int msg, int wParam, out COMBOBOXINFO lParam);
		[DllImport("user32.dll", EntryPoint = "SendMessage")]
		private static extern IntPtr SendMessageArray(IntPtr hWnd, int msg, int wParam, int[] lParam);
		[DllImport("gdi32.dll")]
		public static extern IntPtr CreateRoundRectRgn(int x1, int y1, int x2, int y2, int cx, int cy);

		/// <summary>
		/// Only the two load failures are caught; any other exception from the call still
		/// propagates. IntPtr.Zero matches what an unhandled message returns.
		/// </summary>
		public static IntPtr SendMessage(IntPtr hWnd, int msg, int wParam, int lParam)
		{
			try { return SendMessageInt(hWnd, msg, wParam, lParam); }
			catch (DllNotFoundException) { return IntPtr.Zero; }
			catch (EntryPointNotFoundException) { return IntPtr.Zero; }
		}

		/// <summary>
		/// Passes a hit-test code as wParam, for example HT.CAPTION goes out as 2.
		/// </summary>
		public static IntPtr SendMessage(IntPtr hWnd, int msg, HT wParam, int lParam)
		{
			return SendMessage(hWnd, msg, (int)wParam, lParam);
		}

		public static IntPtr SendMessage(IntPtr hWnd, int msg, int wParam, out COMBOBOXINFO lParam)
		{
			// An out parameter must be assigned on every path, so a failed load hands back an
			// empty COMBOBOXINFO.
			try { return SendMessageInfo(hWnd, msg, wParam, out lParam); }
			catch (DllNotFoundException) { lParam = new COMBOBOXINFO(); return IntPtr.Zero; }
			catch (EntryPointNotFoundException) { lParam = new COMBOBOXINFO(); return IntPtr.Zero; }
		}

		public static IntPtr SendMessage(IntPtr hWnd, int msg, int wParam, int[] lParam)
		{
			// The array is pinned for the call and the window reads it through its address, as
			// EM_SETTABSTOPS does with wParam as the number of entries.
			try { return SendMessageArray(hWnd, msg, wParam, lParam); }
			catch (DllNotFoundException) { return IntPtr.Zero; }
			catch (EntryPointNotFoundException) { return IntPtr.Zero; }
		}
	}

	/// <summary>
	/// Desktop Window Manager calls. Without dwmapi (older Windows, Mono) composition counts as off
	/// and no message is handled by DWM.
	/// </summary>
	public static class Dwm
	{
		[StructLayout(LayoutKind.Sequential)]
		public struct MARGINS
		{
			public int cxLeftWidth;
			public int cxRightWidth;
			public int cyTopHeight;
			public int cyBottomHeight;
		}

		[DllImport("dwmapi.dll", EntryPoint = "DwmExtendFrameIntoClientArea")]
		private static extern int ExtendFrame(IntPtr hWnd, ref MARGINS pMarInset);
		[DllImport("dwmapi.dll", EntryPoint = "DwmIsCompositionEnabled")]
		private static extern int IsCompositionEnabled(ref int pfEnabled);
		[DllImport("dwmapi.dll", EntryPoint = "DwmDefWindowProc")]
		private static extern int DefWindowProc(IntPtr hwnd, int msg, IntPtr wParam, IntPtr lParam, out IntPtr result);

		public static int DwmExtendFrameIntoClientArea(IntPtr hWnd, ref MARGINS pMarInset)
		{
			// -1 is a failing HRESULT, so a caller that tests for 0 (S_OK) treats a missing dwmapi
			// as a failed call.
			try { return ExtendFrame(hWnd, ref pMarInset); }
			catch (DllNotFoundException) { return -1; }
			catch (EntryPointNotFoundException) { return -1; }
		}

		public static int DwmIsCompositionEnabled(ref int pfEnabled)
		{
			// pfEnabled is cleared so that a caller reading only the flag sees composition as off.
			try { return IsCompositionEnabled(ref pfEnabled); }
			catch (DllNotFoundException) { pfEnabled = 0; return -1; }
			catch (EntryPointNotFoundException) { pfEnabled = 0; return -1; }
		}

		public static int DwmDefWindowProc(IntPtr hwnd, int msg, IntPtr wParam, IntPtr lParam, out IntPtr result)
		{
			// A return of 0 means DWM did not handle the message, so the caller goes on with its
			// own processing.
			try { return DefWindowProc(hwnd, msg, wParam, lParam, out result); }
			catch (DllNotFoundException) { result = IntPtr.Zero; return 0; }
			catch (EntryPointNotFoundException) { result = IntPtr.Zero; return 0; }
		}
	}

	/// <summary>
	/// Taskbar colour from the DWM settings of the current user (HKCU\Software\Microsoft\Windows\DWM).
	/// </summary>
	public static class ColorHack
	{
		private const string DwmKey = @"Software\Microsoft\Windows\DWM";

		/// <summary>
		/// Registry value stored as alpha in the top byte, then blue, green and red. For example
		/// 0xFF3366CC gives alpha 0xFF, red 0xCC, green 0x66 and blue 0x33.
		/// </summary>
		private static Color FromAbgr(object value)
		{
			if (value == null) return Color.Empty;
			int v = Convert.ToInt32(value);
			return Color.FromArgb((v >> 24) & 0xFF, v & 0xFF, (v >> 8) & 0xFF, (v >> 16) & 0xFF);
		}

		/// <summary>Windows 10 and later: the accent colour, stored as ABGR.</summary>
		public static Color GetTaskBarColor()
		{
			// OpenSubKey returns null when the key does not exist, and the using block closes the
			// key on both paths.
			using (RegistryKey key = Registry.CurrentUser.OpenSubKey(DwmKey))
			{
				if (key == null) return Color.Empty;
				return FromAbgr(key.GetValue("AccentColor"));
			}
		}

		/// <summary>Windows 7 and 8: the colorization colour, stored as ARGB.</summary>
		public static Color GetTaskBarColorWindows8()
		{
			using (RegistryKey key = Registry.CurrentUser.OpenSubKey(DwmKey))
			{
				object value = key == null ? null : key.GetValue("ColorizationColor");
				// This value is already in ARGB order, so it goes straight to Color.FromArgb with
				// no byte swapping.
				return value == null ? Color.Empty : Color.FromArgb(Convert.ToInt32(value));
			}
		}
	}

	/// <summary>
	/// Sequential layout of four ints in the order of the native RECT, so it can be marshalled by
	/// value or by reference.
	/// </summary>
	[StructLayout(LayoutKind.Sequential)]
	public struct RECT
	{
		public int Left;
		public int Top;
		public int Right;
		public int Bottom;
	}

	[StructLayout(LayoutKind.Sequential)]
	public struct WPOINT
	{
		public int x;
		public int y;
	}

	/// <summary>
	/// Same layout as RECT with lower-case field names, for declarations that use the native names.
	/// </summary>
	[StructLayout(LayoutKind.Sequential)]
	public struct tagRECT
	{
		public int left;
		public int top;
		public int right;
		public int bottom;
	}

	[StructLayout(LayoutKind.Sequential)]
	public struct tagPOINT
	{
		public int x;
		public int y;
	}

	/// <summary>
	/// Mirrors the native MSG structure field by field; the order and the widths must stay as they
	/// are for marshalling.
	/// </summary>
	[StructLayout(LayoutKind.Sequential)]
	public struct tagMSG
	{
		public IntPtr hwnd;
		public uint message;
		public IntPtr wParam;
		public IntPtr lParam;
		public uint time;
		public tagPOINT pt;
	}

	/// <summary>
	/// COM interop calls these methods by their position in the declaration, so only leading
	/// methods may be declared and their order must not change.
	/// </summary>
	[ComImport, Guid("00000112-0000-0000-C000-000000000046"), InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
	public interface IOleObject
	{
		void SetClientSite(IOleClientSite pClientSite);
	}

	/// <summary>
	/// The six methods are declared in vtable order; an implementation must keep that order.
	/// </summary>
	[ComImport, Guid("00000118-0000-0000-C000-000000000046"), InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
	public interface IOleClientSite
	{
		void SaveObject();
		void GetMoniker(uint dwAssign, uint dwWhichMoniker, ref object ppmk);
		void GetContainer(ref object ppContainer);
		void ShowObject();
		void OnShowWindow(bool fShow);
		void RequestNewObjectLayout();
	}
}
