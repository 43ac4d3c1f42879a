using System;

namespace galvolin.ui
{
	/// <summary>
	/// Daten für die Übergabe an eine Combobox
	/// </summary>
	internal class CboTypeDatenTransfer
	{
		internal IntPtr hWnd;
		internal string sText;
		internal string sFileName2;
		internal string sString2;
		internal int iStyle;
		internal int iPool;
		internal int iMaske;

		internal CboTypeDatenTransfer()
		{
			Reset();
		}

		internal void Reset()
		{
			hWnd = IntPtr.Zero;
			sText = "";
			sFileName2 = "";
			sString2 = "";
			iStyle = 0;
			iPool = 0;
			iMaske = 0;
		}
	}

	/// <summary>
	/// EventArgs für einen Klick in das Eingabefeld
	/// </summary>
	public class EditClickEventArgs : EventArgs
	{
		/// <summary>
		/// Set by whoever raises the event; nothing here assigns it.
		/// </summary>
		public bool bUserEdit;

		public EditClickEventArgs()
		{
		}
	}
}
