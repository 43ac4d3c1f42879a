/*
 * Lists the installed printers from UIGlobalVars.GetPrinterList and keeps the selection in step
 * with an optional RAPrinter in both directions. A user selection writes the printer name into the
 * RAPrinter, and the RAPrinter's PNameChanged event moves the selection. Without an RAPrinter,
 * m_PName alone holds the name. The starting flag keeps setRAPrinter from loading anything until
 * OnCreateControl.
 */
using System;
using System.Design;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using System.ComponentModel.Design;

using System.Drawing.Printing;

using galvolin.ui;

namespace galvolin.ui
{
	/// <summary>
	/// Summary description for the control RAPrinterCombo.
	/// </summary>
	[DesignerCategory("galvolin.ui"), Description("SELVOLIO NET PrinterComboBox"), ToolboxBitmap(typeof(UIGlobalVars), "galvolin.ui.Resources.RAPrinterComboCtl.bmp")]
	public class RAPrinterCombo : XPComboSimple
	{
		#region constructors

		public RAPrinterCombo()
		{
			//
			// Required for Windows.Forms Class Composition Designer support.
			//
			InitializeComponent();
			//
			// Default value for PName
			//
			this.Text = "";


			// Add delegates for events
			this.SelectedIndexChanged -= new System.EventHandler (this.selectedIndexChanged);
			// The preceding removal keeps the handler from being attached twice.
			this.SelectedIndexChanged += new System.EventHandler (this.selectedIndexChanged);
		}
		#endregion
		#region Windows.Forms Class Composition Designer generated code
		/// <summary> 
		/// Required method for Designer support - do not modify 
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
		}
		#endregion
		protected override void OnCreateControl()
		{
			base.OnCreateControl ();
			// Cleared before setRAPrinter so the list is loaded now; earlier calls, such as from
			// the RAPrinter setter in designer code, only reset SelectedIndex.
			this.starting = false;
			setRAPrinter();
		}

		#region Properties
		private RAPrinter m_raPrinter;
		[Category("galvolin.ui"), Description("Legt fest und gibt zurück, den zugeordneten RAPrinter"), DefaultValue("")]
		public RAPrinter RAPrinter
		{
			get
			{
				return(m_raPrinter);
			}
			set
			{
				m_raPrinter = value;
				// Before creation, starting is still true, so this call only sets SelectedIndex to
				// -1.
				setRAPrinter();
			}
		}

		private string m_PName = "";
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), Category("galvolin.ui"), Description("Legt fest und gibt zurück, den zugeordneten Drucker-Namen"), DefaultValue("")]
		public string PName
		{
			get
			{
				// When an RAPrinter is attached, its name takes precedence over the locally stored
				// one.
				if (m_raPrinter != null)
					return(m_raPrinter.PName);
				return (m_PName);
			}
			set
			{
				m_PName = value;
				if (m_raPrinter != null)
					m_raPrinter.PName = m_PName;
				else
					this.selectPrinterByName (m_PName);
			}
		}

		private void selectPrinterByName (string printerName)
		{
			if(base.Items != null && base.Items.Count > 0)
				foreach(string item in base.Items)
				{
					// Compares case-insensitively against m_PName; after a match, m_PName takes
					// the list's spelling, so "hp laser" becomes "HP Laser".
					if(m_PName.ToLower() == item.ToLower())
					{
						this.SelectedIndex = base.Items.IndexOf(item);
						m_PName = this.Text;
						break;
					}
				}
			else
				this.SelectedIndex = base.Items.IndexOf (m_PName);
		}
		private void setRAPrinter()
		{
			if (this.DesignMode == false && this.starting == false)
			{
				if (m_raPrinter != null)
				{
					m_raPrinter.PNameChanged -= new System.EventHandler(this.raPrinterPNameChanged);
					// The handler is detached first so that writing m_raPrinter.PName below does
					// not call back into raPrinterPNameChanged during the reload; it is attached
					// again at the end.
					if (string.IsNullOrEmpty(m_PName))
						m_PName = m_raPrinter.PName;
				}
				base.DataSource = UIGlobalVars.GetPrinterList().ToArray();
				if(m_raPrinter != null)
				{
					// An empty local name adopts the printer's name; otherwise the local name is
					// pushed to the printer.
					if(string.IsNullOrEmpty(m_PName))
						m_PName = m_raPrinter.PName;
					else
						m_raPrinter.PName = m_PName;
				}
				if(this.Text != m_PName)
					selectPrinterByName(m_PName);

				if (m_raPrinter != null)
					m_raPrinter.PNameChanged += new System.EventHandler(this.raPrinterPNameChanged);
			}
			else
				this.SelectedIndex = -1;
		}

		private void raPrinterPNameChanged(object sender, System.EventArgs e)
		{
			// The equality check ends the round trip: selectedIndexChanged writes PName, and the
			// resulting event then finds both names equal.
			if(m_PName != m_raPrinter.PName)
			{
				m_PName = m_raPrinter.PName;
				selectPrinterByName(m_PName);
			}
		}
		
		private void selectedIndexChanged(object sender, System.EventArgs e)
		{
			// A cleared selection (-1) never overwrites the printer's name.
			if (this.SelectedIndex >= 0 && m_raPrinter != null)
				if (this.Text != m_raPrinter.PName)
					m_raPrinter.PName = this.Text;
		}

		/// <summary>
		/// These private members shadow the inherited DataSource and Items inside this class, which
		/// is why the code uses base.DataSource and base.Items.
		/// </summary>
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), DefaultValue((string)null)]
		private int DataSource { get { return (0); } } // hide it!

		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), DefaultValue((string)null)]
		private int Items { get { return (0); } } // hide it!
		#endregion Properties

		// flag to break the building of the control when building
		bool starting = true;
	}
}
