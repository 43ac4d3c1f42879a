/*
 * Saves and restores a WinForms window's position, size and state as one XML string per window,
 * stored as a value under a fixed subkey of HKEY_CURRENT_USER. Save and Save_OLD read the form,
 * build an instance of this class, serialize it with XmlSerializer and write it; Restore and
 * Restore_OLD read the value back, deserialize it and apply it to the form. Both directions name
 * the registry value with CreateInternalKey, so the same form and key must be passed to each. A
 * value of -1 in any field means "not stored", and a minimized window is saved without bounds.
 */
using System;
using System.Windows.Forms;
using System.Drawing;
using Microsoft.Win32;
using System.Xml.Serialization;
using System.IO;
using System.Text;

namespace SELVOLIO.SA.Core
{
	[Serializable]
	public class WindowPositionAndSize
	{
		/// <summary>
		/// Every stored window is a separate value under this one subkey, named by
		/// CreateInternalKey.
		/// </summary>
		protected const string PAS_SUBKEY = @"Software\SELVOLIO\Common\PositionAndSize\";
		
		#region "Variables"
		/// <summary>
		/// -1 is the "not stored" marker that the restore code checks before using a field.
		/// </summary>
		private string _key = "";
		private int _x = -1;
		private int _y = -1;
		private int _w = -1;
		private int _h = -1;
		private int _windowState = -1;    
		#endregion
		
		#region "Constructors"
		/// <summary>
		/// XmlSerializer needs a public parameterless constructor and public read/write properties
		/// to rebuild an instance from the stored XML.
		/// </summary>
		public WindowPositionAndSize()
		{			
		}
		
		public WindowPositionAndSize(string key, int x, int y, int w, int h, int windowState)
		{
			_key = key;
			_x = x;
			_y = y;
			_w = w;
			_h = h;
			_windowState = windowState;
		}
		#endregion
		
		#region "Properties"
		public string Key
		{
			get { return _key; }
			set { _key = value; }
		}
		
		public int X
		{
			get { return _x; }
			set { _x = value; }
		}
		
		public int Y
		{
			get { return _y; }
			set { _y = value; }
		}
		
		public int W
		{
			get { return _w; }
			set { _w = value; }
		}
		
		public int H
		{
			get { return _h; }
			set { _h = value; }
		}
		
		public int WindowState
		{
			get { return _windowState; }
			set { _windowState = value; }
		}
		#endregion
		
		//====================================================================================  
		// PUBLIC INTERFACE 
		//====================================================================================
		#region "CanRestore"
		public static bool SavedValuesPresent(Form form, string key)
		{
			string serializedValue = "";
			string internalKey = "";
			
			// True only when the value named by form and key exists and is non-empty; the XML is
			// not parsed here, so a value that would fail to deserialize still counts as present.
			if (!string.IsNullOrEmpty(key))
			{
				var regKey = Registry.CurrentUser.OpenSubKey(PAS_SUBKEY);
				
				if (regKey != null)
				{
					internalKey = CreateInternalKey(form, key);					
					serializedValue = Convert.ToString(regKey.GetValue(internalKey, ""));
				}
			}
			
			return !string.IsNullOrEmpty(serializedValue);
		}
		#endregion
		
		#region "Restore位置和大小"
		public static void Restore_OLD(Form form, string key)
		{
			if (form == null)
				return;

			// Load returns null when there is no subkey or no value, and then every field falls
			// back to -1.
			var data = Load(CreateInternalKey(form, key));

			int x = (data != null) ? data.X : -1;
			int y = (data != null) ? data.Y : -1;
			int w = (data != null) ? data.W : -1;
			int h = (data != null) ? data.H : -1;
			int windowState = (data != null) ? data.WindowState : -1;

			// Sizes are clamped first to the working area; for example a saved width of 2500 on a
			// 1920-wide working area becomes 1920.
			if (w != -1) w = AdjustW(w);
			if (h != -1) h = AdjustH(h);
			if (x != -1) x = AdjustX(x, w);
			if (y != -1) y = AdjustY(y, h);

			// FormWindowState is Normal = 0, Minimized = 1 and Maximized = 2, so the stored bounds
			// are applied only for Normal (the default branch); a Maximized state ignores them and
			// a Minimized one restores as Normal.
			switch (windowState)
			{
				case (int)FormWindowState.Minimized:
					form.WindowState = FormWindowState.Normal;
					break;

				case (int)FormWindowState.Maximized:
					form.WindowState = FormWindowState.Maximized;
					break;

				case -1:
					//no Settings found
					form.WindowState = FormWindowState.Normal;
					break;

				default:
					form.WindowState = FormWindowState.Normal;

					if (x != -1) form.Left = x;
					if (y != -1) form.Top = y;
					if (w != -1) form.Width = w;
					if (h != -1) form.Height = h;

					break;
			}
		}


		public static void Restore(Form form, string key)
		{
			if (form == null)
				return;

			// With no saved value, every field is -1, so the WindowState check below skips
			// everything and the form keeps its own start position.
			var data = Load(CreateInternalKey(form, key)) ?? new WindowPositionAndSize(key, -1, -1, -1, -1, -1);
			var rect = new Rectangle(data.X, data.Y, data.W, data.H);
			
			// Bounds are applied only when a state was stored and the rectangle overlaps at least
			// one screen's working area, so a window saved on a monitor that is now gone stays
			// where the form would put it.
			if (data.WindowState != -1 
			    && rect != Rectangle.Empty
			    && WindowPositionAndSize.IsVisibleOnAnyScreen(rect)) {
				// StartPosition must be Manual, or WinForms repositions the form when it is shown
				// and DesktopBounds is lost.
				form.StartPosition = FormStartPosition.Manual;
				form.DesktopBounds = rect;
				form.WindowState = (FormWindowState)data.WindowState;
			}
		}
		#endregion
		
		#region "Save位置和大小"
		public static void Save_OLD(Form form, string key)
		{
			if (form == null)
				return;

			WindowPositionAndSize data = null;

			//don't save minimized form
			if (form.WindowState == FormWindowState.Minimized)
			{
				data = new WindowPositionAndSize(key, -1, -1, -1, -1, (int)FormWindowState.Normal);
			}
			else
			{
				data = new WindowPositionAndSize(key, form.Left, form.Top, form.Width, form.Height, (int)form.WindowState);
			}

			WindowPositionAndSize.Save(data, CreateInternalKey(form, key));
		}


		public static void Save(Form form, string key)
		{
			if (form == null)
				return;

			WindowPositionAndSize data = null;
			// DesktopBounds is in desktop (working area) coordinates, matching what Restore
			// assigns back.
			var rect = form.DesktopBounds;

			//don't save minimized form
			if (form.WindowState == FormWindowState.Minimized) {
				data = new WindowPositionAndSize(key, -1, -1, -1, -1, (int)FormWindowState.Normal);
			}
			else {
				data = new WindowPositionAndSize(key, rect.X, rect.Y, rect.Width, rect.Height, (int)form.WindowState);
			}

			WindowPositionAndSize.Save(data, CreateInternalKey(form, key));
		}
		#endregion

		#region "Helpers"
		private static int AdjustX(int x, int width)
		{
			var screen = SystemInformation.WorkingArea;

			// Keeps at least 32 pixels of the window inside the working area; for example with X =
			// 0 and width 1920, x = 5000 gives 1888 and x = -300 gives 0.
			x = Math.Max(screen.X, Math.Min(x, screen.X + screen.Width - 32));
			return x < 0 ? 0 : x;
		}


		private static int AdjustY(int y, int height)
		{
			var screen = SystemInformation.WorkingArea;

			y = Math.Max(screen.Y, Math.Min(y, screen.Y + screen.Height - 32));
			return y < 0 ? 0 : y;
		}


		private static int AdjustW(int w)
		{
			var screenW = SystemInformation.WorkingArea.Width;
			return (w > screenW) ? screenW : w;
		}

		private static int AdjustH(int h)
		{
			var screenH = SystemInformation.WorkingArea.Height;
			return (h > screenH) ? screenH : h;
		}
		
		
		/// <summary>
		/// Create internal string value to use in Registry.
		/// </summary>
		/// <param name="form">Form</param>
		/// <param name="key">Custom Form key</param>
		/// <returns></returns>
		private static string CreateInternalKey(Form form, string key)
		{
			// Form.ToString returns the type name followed by ", Text: " and the caption, so
			// cutting at the first ", " leaves the type name; for example "MyApp.MainForm" with
			// key "grid" gives "MyApp.MainForm-grid".
			var temp = form.ToString();
			int ix = temp.IndexOf(", ");
			var formName = (ix != -1) ? temp.Substring(0, ix) : temp;
			
			//-- DxWin_txtIspitnarokText-2728145
			var _key = string.Format("{0}-{1}", formName, key);			
			return _key;
		}
		

		/// <summary>
		/// Is any part of given rect on any screen
		/// </summary>
		/// <param name="rect"></param>
		/// <returns></returns>
		private static bool IsVisibleOnAnyScreen(Rectangle rect)
		{
			// Only one overlapping pixel with any working area is enough to return true.
			foreach (Screen screen in Screen.AllScreens) {
				if (screen.WorkingArea.IntersectsWith(rect)) {
					return true;
				}
			}

			return false;
		}
		#endregion
		
		#region "Persistence"
		private static WindowPositionAndSize Load(string key)
		{
			WindowPositionAndSize result = null;

			if (!string.IsNullOrEmpty(key))
			{
				var regKey = Registry.CurrentUser.OpenSubKey(PAS_SUBKEY);

				if (regKey != null)
				{
					// An empty or missing value deserializes to null; malformed XML makes
					// XmlSerializer throw InvalidOperationException, which is not caught here.
					result = WindowPositionAndSize.DeserializeFromString(Convert.ToString(regKey.GetValue(key, "")));
				}
			}
			
			return result;
		}
		
		
		private static bool Save(WindowPositionAndSize data, string key)
		{
			bool result = false;

			if (!string.IsNullOrEmpty(key))
			{
				// CreateSubKey opens the subkey or creates it if missing, unlike OpenSubKey, which
				// the read paths use.
				var regKey = Registry.CurrentUser.CreateSubKey(PAS_SUBKEY);

				if (regKey != null)
				{
					// Overwrites any previous value under the same name, so each form and key pair
					// holds one entry.
					regKey.SetValue(key, WindowPositionAndSize.SerializeToString(data));
				}
			}

			return result;
		}
		
		
		private static WindowPositionAndSize DeserializeFromString(string sourceString)
		{
			WindowPositionAndSize result = null;

			if (!string.IsNullOrEmpty(sourceString))
			{
				// The string is turned back into UTF-8 bytes, the same encoding SerializeToString
				// uses to decode them.
				using (var ms = new MemoryStream(Encoding.UTF8.GetBytes(sourceString)))
				{
					if (ms.Length > 0)
					{
						result = new XmlSerializer(typeof(WindowPositionAndSize)).Deserialize(ms) as WindowPositionAndSize;
					}
				}
			}

			return result;
		}


		private static string SerializeToString(WindowPositionAndSize data)
		{
			string result = "";

			using (var ms = new MemoryStream())
			{
				new XmlSerializer(typeof(WindowPositionAndSize)).Serialize(ms, data);
				// The bytes include the XML declaration written by the serializer and are decoded
				// as UTF-8 into the string stored in the registry.
				result = Encoding.UTF8.GetString(ms.ToArray());
			}

			return result;
		}			
		#endregion
	}
}
