/*
 * Lists the paper trays that UIGlobalVars.GetTrayList returns for a printer name and keeps the
 * selected tray in step with RAPrinter.PTray. The tray list is reloaded when the attached
 * RAPrinter raises PNameChanged, or when the selection of a linked RAPrinterCombo changes. Changes
 * to PTrayChanged on the RAPrinter move the selection, and a user selection writes PTray back.
 * Until OnCreateControl clears starting, the sync handlers do nothing.
 */
using System;
using System.Design;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using System.ComponentModel.Design;


using galvolin.ui;

namespace galvolin.ui
{
	/// <summary>
	/// Summary description for RATrayCombo.
	/// </summary>
	[DesignerCategory("galvolin.ui"), Description("SELVOLIO NET TrayComboBox"), ToolboxBitmap(typeof(UIGlobalVars), "galvolin.ui.Resources.RATrayComboCtl.bmp")]
	public class RATrayCombo : XPComboSimple
	{
		#region constructors
		public RATrayCombo() 
		{
			InitializeComponent();
		}
		#endregion
		private void InitializeComponent()
		{
			this.Text = "";
			// Add delegates for events
			this.SelectedIndexChanged += new System.EventHandler (this.selectedIndexChanged);
		}

		protected override void OnCreateControl()
		{
			base.OnCreateControl ();
			// Cleared before setRAPrinter so that the event hookup can happen.
			starting = false;
			if (this.DesignMode == false)
				setRAPrinter();
		}

		#region Properties
		private RAPrinter m_raPrinter;
		[Category("galvolin.ui"), Description("Gibt zurück und legt fest, welcher RAPrinter zugeordnet ist")]
		public RAPrinter RAPrinter
		{
			set
			{
				m_raPrinter = value;
				// Clearing first ensures the previous printer's trays disappear even when the new
				// value is null or the control is in design mode.
				base.DataSource = null;
				if(this.DesignMode == false && m_raPrinter != null)
				{
					// Binds the trays at once; setRAPrinter then reloads them and attaches the
					// event handlers, but only after creation.
					base.DataSource = UIGlobalVars.GetTrayList (m_raPrinter.PName);
					setRAPrinter();
				}
			}
			get { return m_raPrinter; }
		}

		private RAPrinterCombo	m_raPrinterCombo;
		[Category("galvolin.ui"), Description("Gibt zurück und legt fest, welche RAPrinterCombo zugeordnet ist")]
		public RAPrinterCombo RAPrinterCombo
		{
			set
			{
				if (value != null)
				{
					m_raPrinterCombo = value;
					// Removing before adding keeps a combo that is assigned again from firing the
					// handler twice.
					m_raPrinterCombo.SelectedIndexChanged -= new EventHandler (this.raPrinterComboSelectedIndexChanged);
					m_raPrinterCombo.SelectedIndexChanged += new EventHandler (this.raPrinterComboSelectedIndexChanged);
				}
				else
					if (m_raPrinterCombo != null)
				{
					m_raPrinterCombo.SelectedIndexChanged -= new EventHandler (this.raPrinterComboSelectedIndexChanged);
					m_raPrinterCombo = null;
				}
			}
			get { return m_raPrinterCombo; }
		}

		private string m_PTray = "";
		[Category("galvolin.ui"), Description("Legt fest und gibt zurück, den zugeordneten Drucker-Namen"), DefaultValue("")]
		public string PTray
		{
			get
			{
				// An attached RAPrinter's tray wins; null or empty comes back as an empty string,
				// anything else is trimmed.
				if (m_raPrinter != null)
				{
					if (string.IsNullOrEmpty(m_raPrinter.PTray))
						return (string.Empty);
					else
						return(m_raPrinter.PTray.Trim());
				}
				return (m_PTray.Trim());
			}
			set
			{
				try
				{
					m_PTray = value.Trim ();
					for (int i = 0; i < base.Items.Count; i++)
					{
						string s = base.Items[i].ToString ();
						// The match ignores case and surrounding spaces and stops at the first
						// hit; without a match, the tray is still stored and pushed to the
						// printer. A null value throws on Trim and the catch leaves everything
						// unchanged.
						if (s.ToUpper().Trim () == value.ToUpper().Trim ())
						{
							this.SelectedIndex = i;
							break;
						}
					}
					if (m_raPrinter != null)
						m_raPrinter.PTray = m_PTray.Trim ();
				}
				catch
				{
				}

			}
		}



		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), DefaultValue((string)null)]
		private int DataSource { get { return (0); } } // hide it!
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), DefaultValue((string)null)]
		private int Items { get { return (0); } } // hide it!
		#endregion Properties

		/// <summary>
		/// Set until OnCreateControl; while true, setRAPrinter and the sync handlers make no
		/// changes.
		/// </summary>
		bool starting = true;

		#region auxfunktions

		private void setRAPrinter()
		{
			if (this.DesignMode == false && m_raPrinter != null && this.starting == false)
			{
				// handles werden zur Sicherheit wieder aufgehoben, falls dies vorher vergessen wurde
				m_raPrinter.PNameChanged -= new System.EventHandler(this.raPrinterPNameChanged);
				m_raPrinter.PTrayChanged -= new System.EventHandler(this.raPrinterPTrayChanged);
				// With an empty printer name, the current tray list is kept.
				if(!String.IsNullOrEmpty(m_raPrinter.PName))
						base.DataSource = UIGlobalVars.GetTrayList(m_raPrinter.PName).ToArray() ;
				m_raPrinter.PTrayChanged += new System.EventHandler(this.raPrinterPTrayChanged);
				m_raPrinter.PNameChanged += new System.EventHandler(this.raPrinterPNameChanged);
			}
			else
				this.SelectedIndex = -1;
		}

		private void raPrinterPTrayChanged(object sender, System.EventArgs e)
		{
			// An empty tray is ignored; otherwise IndexOf needs an exact match, and a tray not in
			// the list yields -1, which clears the selection.
			if(m_raPrinter != null && this.starting == false)
				if(!String.IsNullOrEmpty(m_raPrinter.PTray) && m_PTray != m_raPrinter.PTray)
				{
					m_PTray = m_raPrinter.PTray;
					this.SelectedIndex = base.Items.IndexOf(m_PTray);
				}
		}
		private void raPrinterPNameChanged(object sender, System.EventArgs e)
		{
			// A new printer name means a different tray list, so the whole setup is redone.
			this.setRAPrinter();
		}
		private void raPrinterComboSelectedIndexChanged(object sender, System.EventArgs e)
		{
			if (this.DesignMode == false && this.starting == false)
				base.DataSource = UIGlobalVars.GetTrayList(this.RAPrinterCombo.Text).ToArray();
		}

		private void selectedIndexChanged(object sender, System.EventArgs e)
		{
			if(m_raPrinter != null)
				if (this.DesignMode == false && this.starting == false)
					if (this.SelectedIndex >= 0 && this.Text != m_raPrinter.PTray)
						m_raPrinter.PTray = this.Text;
		}
		#endregion auxfunktions
	}
}
