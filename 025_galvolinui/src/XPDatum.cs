/*
 * A DateTimePicker that uses the short date format and a fixed range from 1 January 1950 to 31
 * December 9998. It paints a single border in a settable color and can open its calendar on focus
 * or on Space. The border color and style setters repaint only when the value actually changes.
 * Validation is split in two: OnValidating stores the current Value, and OnValidated raises the
 * class's own Validating event. If no handler cancels and the stored date lies inside
 * MinDate..MaxDate, OnValidated writes that date back to Value.
 */
using System;
using System.Windows.Forms;
using System.Drawing;
using System.ComponentModel;

namespace galvolin.ui
{ 
    /// <summary>
    /// Description of XPDatumCtl.
    /// </summary>
    [DesignerCategory("galvolin.ui")]
    [ToolboxBitmapAttribute(typeof(UIGlobalVars), "galvolin.ui.Resources.XPDatumCtl.bmp")]
    [DescriptionAttribute("SELVOLIO NET DateTimePicker")]
    public class XPDatum : DateTimePicker
    {
    	private Color m_borderColor = UIGlobalVars.DefaultBorderColor;
		private BorderStyle m_borderstyle = BorderStyle.FixedSingle;
    	private bool m_bDropDownOnGotFocus;
		private bool m_bDropDownOnSpaceDown;
		/// <summary>
		/// Holds the Value captured by OnValidating when validation was not cancelled; OnValidated
		/// reads it back.
		/// </summary>
		private DateTime tmpValue;
    	
    	public XPDatum() {
    		initializeComponent();
    		initCtrl();
    	}
    	
		private void initializeComponent() {
		}    	
    	
    	private void initCtrl() {
    		Format = DateTimePickerFormat.Short;
			MinDate = new DateTime(1950, 1, 1);
			MaxDate = new DateTime(9998, 12, 31);
    		
        	m_bDropDownOnGotFocus = false;
			m_bDropDownOnSpaceDown = false;
    	}

        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            // The border is drawn after the base paint so the base drawing does not cover it.
            staticFuncs.DrawBorderFixedSingle(this, m_borderColor);
        }
        
		protected override void OnKeyDown(KeyEventArgs e) {
			if (m_bDropDownOnSpaceDown && e.KeyCode == Keys.Space) {
				// F4 opens the drop-down calendar. Handled and SuppressKeyPress keep the Space
				// from reaching the control as an ordinary key press.
				SendKeys.Send("{F4}");
				e.Handled = true;
				e.SuppressKeyPress = true;
			}

			base.OnKeyDown(e);
		}
		
		#region Public Properties
		[Category("galvolin.ui")]
		[DefaultValue(typeof(Color), "0x494949")]
		[DescriptionAttribute("Gibt zurück und legt fest, die Farbe des Rahmens (wenn BorderStyle = 'FixedSingle'.")]
		public Color BorderColor {
			get { return m_borderColor; }
			set
			{
				if (m_borderColor != value) {
					m_borderColor = value;
					Refresh();
				}
			}
		}

		[Category("galvolin.ui")]
		[DescriptionAttribute("Gibt zurück und legt fest, die Farbe des Rahmens (wenn BorderStyle = 'FixedSingle'.")]
		public BorderStyle BorderStyle
		{
			get { return m_borderstyle; }
			set
			{
				if (m_borderstyle != value)
				{
					m_borderstyle = value;
					Refresh();
				}
			}
		}		
		
		protected override void OnGotFocus(EventArgs e) {
			if (m_bDropDownOnGotFocus) {
				SendKeys.Send("{F4}");
			}
		}
		
		[Category("galvolin.ui")]
		[DefaultValue(false)]
		[DescriptionAttribute("Gibt zurück und legt fest, ob der Kalender beim Erhalt des Fokus automatisch aufklappt.")]
		public bool DropDownOnGotFocus {
			get { return m_bDropDownOnGotFocus; }
			set { m_bDropDownOnGotFocus = value; }
		}

		[Category("galvolin.ui")]
		[DefaultValue(false)]
		[DescriptionAttribute("Gibt zurück und legt fest, ob der Kalender beim Drücken der Leertaste aufklappt.")]
		public bool DropDownOnSpaceDown {
			get { return m_bDropDownOnSpaceDown; }
			set { m_bDropDownOnSpaceDown = value; }
		}
		#endregion Public Properties
		
		#region validation-events
		[Category("galvolin.ui"), Browsable(true)]
        public new event CancelEventHandler Validating;

        protected override void OnValidating(CancelEventArgs e)
        {
            base.OnValidating(e);
            if (e.Cancel == false)
            {
                tmpValue = Value;
            }
        }

        protected override void OnValidated(EventArgs e)
        {
            // Starts uncancelled, so with no handlers attached the range check below still runs.
            CancelEventArgs val = new CancelEventArgs(false);

            if (Validating != null)
                Validating(this, val);
            if (val.Cancel == false)
            {
                // A stored date outside MinDate..MaxDate is not assigned, because setting
                // DateTimePicker.Value out of range throws ArgumentOutOfRangeException.
                if ((tmpValue >= MinDate) && (tmpValue <= MaxDate))
                {
                    Value = tmpValue;
                    return;
                }
            }
            else
            {
                base.OnValidated(e);
            }
        }
        #endregion

    }
}
