/*
 * Keeps window positions and sizes in an in-memory list of WindowPositionAndSize entries, one per
 * form and key, instead of in the registry. Add records a form's current bounds and state into a
 * new or existing entry, and Restore finds the entry and applies it to a form with the same
 * working-area clamping and state rules as WindowPositionAndSize.Restore_OLD. Entries are matched
 * by an internal key built from the form's type name and the caller's key, so Add and Restore must
 * be called with the same pair.
 */
using System;
using System.Linq;
using System.Collections.Generic;
using System.Windows.Forms;

namespace SELVOLIO.SA.Core
{
	[Serializable]
	public class WindowPositionAndSizeList
	{
		#region "Variables"
		/// <summary>
		/// Each entry's Key holds the internal key (type name plus caller key), not the caller's
		/// key alone.
		/// </summary>
		private List<WindowPositionAndSize> _items = null;    
		#endregion
		
		#region "Constructors"
		public WindowPositionAndSizeList()
		{
			_items = new List<WindowPositionAndSize>();		
		}		
		#endregion
		
		#region "Properties"
		public List<WindowPositionAndSize> Items
		{
			get { return _items; }
			set { _items = value; }
		}	
		#endregion
		

		//====================================================================================  
		// PUBLIC INTERFACE 
		//====================================================================================
		#region "Restore位置和大小"
		public void Restore(Form form, string key)
		{
			if (form == null || string.IsNullOrEmpty(key))
				return;

			var internalKey = CreateInternalKey(form, key);
			// No match yields null, which turns every field into -1 and leads to the "no settings"
			// branch.
			var data = FindItem(internalKey); 
			
			int w = (data != null) ? data.W : -1;
			int h = (data != null) ? data.H : -1;
			int x = (data != null) ? data.X : -1;
			int y = (data != null) ? data.Y : -1;
			int windowState = (data != null) ? data.WindowState : -1;

			// Same clamping as the single-window class: sizes first, then positions kept at least
			// 32 pixels inside the working area.
			if (w != -1) w = AdjustW(w);
			if (h != -1) h = AdjustH(h);
			if (x != -1) x = AdjustX(x, w);
			if (y != -1) y = AdjustY(y, h);

			// A minimized entry was stored as Normal with -1 bounds, so it reaches the default
			// branch, becomes Normal and keeps the form's current bounds.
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
		#endregion
		
		#region "Save位置和大小"
		public void Add(Form form, string key)
		{
			if (form == null || string.IsNullOrEmpty(key))
				return;

			var internalKey = CreateInternalKey(form, key);
			var data = FindItem(internalKey);
			
			var isMinimized = form.WindowState == FormWindowState.Minimized;

			//-- don't save minimized form
			if (data == null) {
				// New entries start at -1 everywhere and are filled in below, so an existing entry
				// is updated in place rather than duplicated.
				data = new WindowPositionAndSize(internalKey, -1, -1, -1, -1, -1);
				_items.Add(data);
			}

			// Minimized windows store -1 bounds, which Restore skips when setting Left, Top, Width
			// and Height.
			data.X = isMinimized ? -1 : form.Left;
			data.Y = isMinimized ? -1 : form.Top;
			data.W = isMinimized ? -1 : form.Width;
			data.H = isMinimized ? -1 : form.Height;
			data.WindowState =(int)(isMinimized ? FormWindowState.Normal : form.WindowState);
		}
		#endregion
		
		#region "Helpers"
		private string CreateInternalKey(Form form, string key)
		{
			var temp = form.ToString();
			int ix = temp.IndexOf(", ");
			var formName = (ix != -1) ? temp.Substring(0, ix) : temp;
			
			//-- DxWin_txtIspitnarokText-2728145
			var internalKey = string.Format("{0}-{1}", formName, key);
			return internalKey;
		}
		
		
		private WindowPositionAndSize FindItem(string internalKey)
		{
			// The match ignores case, so keys differing only in letter case share one entry; the
			// first match wins.
			return _items.FirstOrDefault(n => n.Key.Equals(internalKey, StringComparison.OrdinalIgnoreCase));
		}


		private static int AdjustX(int x, int width)
		{
			var screen = SystemInformation.WorkingArea;

			// With working area X = 0 and width 1920, x = 5000 becomes 1888 and x = -300 becomes
			// 0.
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
		#endregion
	}
}
