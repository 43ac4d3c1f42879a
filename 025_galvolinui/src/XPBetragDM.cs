using System;
using System.Drawing;
using System.Windows.Forms;
using System.ComponentModel;

namespace galvolin.ui
{
	/// <summary>
	/// Summary description for XPBetragDM.
	/// </summary>
	public class XPBetragDM : XPBetrag
	{
		private double valueDM;
		private bool valueWillBeDM;
		private Font dmFont;
		public XPBetragDM()
		{
			base.Einheit = "€";
			this.KeyPress +=new KeyPressEventHandler(keyPress);
			this.Validating +=new CancelEventHandler(validating);
			// Tiny font so the marker fits in the top-left corner of the field.
			dmFont = new Font("arial narrow", 5);
		}
		#region override Form Events
		#region Window Proc
		protected override void WndProc(ref Message m)
		{
			base.WndProc (ref m);
			// The "DM" marker is painted straight on the window after each key release, and is
			// lost on the next repaint.
			if (m.Msg == 0x0101) // WM_KEYUP
			{
				if (valueWillBeDM)
				{
					Graphics g = Graphics.FromHwnd (this.Handle);
					g.DrawString("DM", dmFont, UIBrushes.WindowText, new PointF(1, 1));
				}
				m.Result = IntPtr.Zero;
			}
		}
		#endregion WindowProc
		#endregion override Form Events

		#region properties
		/// <summary>
		/// Gibt die Einheit des Wertes zurück.
		/// Im XPBetragDM ist die Einheit das € - vor dem Zugriff auf den Value switchen auf DM verhindert.
		/// </summary>
		[Category("galvolin.ui"), Description("Gibt zurück, die Einheit für die Anzeige - beim XPBetragDM immer '€'"), DefaultValue("€")]
		public new string Einheit
		{
			get
			{
				return(base.Einheit);
			}
		}
		/// <summary>
		/// Gibt den Wert der Eingabe zurück, falls in DM eingegeben wurde. Ist der zurückgegebene Wert 0.0 wurde in Einheit eingegeben.
		/// </summary>
		[Category("galvolin.ui"), Description("Gibt den DM-Betrag zurück, falls der Wert in DM eingegeben wurde - 0.0 sonst"), DefaultValue((double)0)]
		public double ValueDM
		{
			get
			{
				return (valueDM);
			}
		}

		#endregion properties

	
		protected void keyPress(object sender, KeyPressEventArgs  e) 
		{
			// 'd' or 'D' toggles DM entry instead of being typed; pressing it twice returns to
			// euros.
			if (e.KeyChar == 'd' || e.KeyChar == 'D')
			{
				valueWillBeDM = !valueWillBeDM;
				this.Refresh();
				e.Handled = true;
			}

		}

		protected void validating(object sender, CancelEventArgs  e) 
		{
			if (valueWillBeDM)
			{
				// The DM amount is kept in ValueDM and the field is rewritten in euros at the
				// fixed rate, e.g. 100 DM becomes 51.129...; a euro entry resets ValueDM to 0.
				valueDM = this.Value;
				valueWillBeDM = false;
				this.Text = (valueDM / 1.95583).ToString();
			}
			else valueDM = 0;

		}

		
	}
}
