/*
 * Holds two small combo-box helpers. RAclsMaskData forwards mask selection, list reads and string
 * searches to an XPComboData instance. cboIntern is a ComboBox that draws a single-line border in
 * BorderColor and, in multi-select mode, refreshes its items in answer to one window message while
 * the list is open. OnDropDown sets the drop-down flag, OnDropDownClosed clears it, and DefWndProc
 * reads it in between.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using System.ComponentModel;
using galvolin.common;

namespace galvolin.ui {
#region	CLASS RAclsMaskData

	public class RAclsMaskData
	{
		private XPComboData m_XPCombo = new XPComboData();
		private int 		iMaske    = 0;
		
		public bool UseOnlyFirstCol {
			// The getter calls with (0, 0) and treats any nonzero result as true. The setter
			// passes 1 or 0 as the first argument and 1 as the second.
			get { return m_XPCombo.CboUseOnlyFirstCol(0, 0) != 0;			}
			set { if(value)	m_XPCombo.CboUseOnlyFirstCol (1, 1);
				  else      m_XPCombo.CboUseOnlyFirstCol (0, 1);			}
		}
		public galvolin.common.contracts.XPMasken Maske {
			get { return (galvolin.common.contracts.XPMasken) m_XPCombo.CboGetMaske ();				}
			// The value goes to XPComboData and is also kept in iMaske; the getter reads it back
			// from XPComboData.
			set	{ m_XPCombo.CboSetMaske (value);	iMaske = (int) value;		}
		}
		public string List (int iIndex) {
			return m_XPCombo.CboGetList (iIndex);
		}
		public int ListCount() {
			return m_XPCombo.CboGetCount ();
		}
		public int FindString (int lStartIndex, string sSearchString) {
			return m_XPCombo.CboFindString (lStartIndex, sSearchString, 0);
		}
		public int FindStringCol (int lStartIndex, string sSearchString, int lCol)
		{
			// Both searches pass 0 as the third argument, and this one limits the search to column
			// lCol.
			return m_XPCombo.CboFindStringCol (lStartIndex, sSearchString, 0, lCol);
		}
	}

#endregion	CLASS RAclsMaskData




	internal class cboIntern: ComboBox
	{
		private IContainer components;

		public cboIntern()
		{
			//This call is required by the Windows.Forms Designer.
			InitializeComponent();
		}

		private void InitializeComponent()
		{
			components = new Container();
		}
#region Dispose

		protected override void Dispose(bool disposing)
		{
			if (disposing) {
				if (components != null) {
					components.Dispose();
				}
			}
			base.Dispose(disposing);
		}
#endregion


#region	ZEich
		
		/// <summary>
		/// Re-exposes the protected ComboBox.RefreshItems as public.
		/// </summary>
		public new void RefreshItems()
		{
			base.RefreshItems();
		}
		
		protected override void DefWndProc(ref Message m)
		{
			// While the list is open in multi-select mode, message 0x111 redraws the items and is
			// answered with a zero result. Every other message takes the default path.
			if (bDropDown && m.Msg == 0x111) {
				RefreshItems();
				m.Result = IntPtr.Zero;
			}
			else base.DefWndProc(ref m);
		}
		
		protected override void OnPaint(PaintEventArgs e)
		{
			base.OnPaint(e);
			
			staticFuncs.DrawBorderFixedSingle(this, BorderColor);
		}
		
		protected override void OnDropDown(EventArgs e)
		{
			base.OnDropDown(e);
			// The flag is raised only when bMultiSelect is set at the moment the list opens.
			if (bMultiSelect)
				bDropDown = true;
		}
		
		protected override void OnDropDownClosed(EventArgs e)
		{
			base.OnDropDownClosed(e);
			bDropDown = false;
		}
#endregion
		
#region	private Data
			
		public BorderStyle		BorderStyle	= BorderStyle.FixedSingle;
		public Color			BorderColor	= UIGlobalVars.DefaultBorderColor;
		public bool				bMultiSelect;
		private bool			bDropDown;
		
		
#endregion	private Data

	}
}
