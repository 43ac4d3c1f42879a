/*
 * Extends DateTimePicker with a single-line border, optional opening of the calendar on focus or
 * Space, and a shadow Value that may lie outside MinDate..MaxDate. Value, Format, CustomFormat and
 * Checked hide the base members. An in-range value goes to the base picker, and Checked=true
 * reapplies the stored format. An out-of-range value sets Checked=false, which switches the base
 * to a one-space custom format so the field looks empty. OnValueChanged keeps the shadow in step
 * with user edits, and validation saves the value and writes it back after raising the class's own
 * Validating event.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using System.ComponentModel;
using System.ComponentModel.Design;
using galvolin.common.contracts;

namespace galvolin.ui
{
	[ToolboxBitmap (typeof (UIGlobalVars), "galvolin.ui.Resources.XPDatumCtl.bmp")]
	[Description ("SELVOLIO NET DateTimePicker")]
	[DesignerCategory("galvolin.ui")]
	public class XPDatumN: DateTimePicker
	{
		public XPDatumN()
		{
			initializeComponent();
		    initCtrl();
		}

		private void initCtrl()
		{
			// This sets only the stored _format; the base picker takes it the next time Checked is
			// set to true.
			this.Format=DateTimePickerFormat.Short;
			// MinDate and MaxDate bound which values the Value setter passes on to the base
			// picker.
			this.MinDate=new DateTime(1950, 1, 1);
			this.MaxDate=new DateTime(9998, 12, 31);
		    m_bDropDownOnGotFocus = false;
		    m_bDropDownOnSpaceDown = false;
		}
		private void initializeComponent() {

		}
		
		#region ZEIch-Steuerung

		private Color m_borderColor = UIGlobalVars.DefaultBorderColor;
		private BorderStyle m_borderstyle = BorderStyle.FixedSingle;
		private bool m_bDropDownOnGotFocus;
		private bool m_bDropDownOnSpaceDown;

		protected override void OnPaint(PaintEventArgs e) {
			base.OnPaint(e);

			staticFuncs.DrawBorderFixedSingle(this, m_borderColor);
		}

		protected override void OnKeyDown(KeyEventArgs e) {
			// With DropDownOnSpaceDown set, Space is replaced by an F4 keystroke, which opens the
			// calendar, and the Space itself is suppressed.
			if (m_bDropDownOnSpaceDown && e.KeyCode == Keys.Space) {
				SendKeys.Send ("{F4}");
				e.Handled = true;
				e.SuppressKeyPress = true;
			}
			base.OnKeyDown(e);
		}

		[Category("galvolin.ui"), Description ("Gibt zurück und legt fest, die Farbe des Rahmens (wenn BorderStyle = 'FixedSingle'.")]
		public BorderStyle BorderStyle {
			get { 	return m_borderstyle; }
			// Refreshes only on a real change; OnPaint then draws the border in BorderColor.
			set {   if (m_borderstyle != value) {
						m_borderstyle = value;
						Refresh();
					}
			}
		}

		[Category("galvolin.ui"), Description ("Gibt zurück und legt fest, die Farbe des Rahmens (wenn BorderStyle = 'FixedSingle'.")]
		[DefaultValue(typeof (Color), "0x494949")]
		public Color BorderColor {
			get { 	return m_borderColor; }
			set {   if (m_borderColor != value) {
						m_borderColor = value;
						Refresh();
					}
			}
		}

		protected override void OnGotFocus(EventArgs e) {
			// Opens the calendar by sending F4 when DropDownOnGotFocus is set.
			if (m_bDropDownOnGotFocus)
				SendKeys.Send("{F4}");
		}

		[Category("galvolin.ui"), Description ("Gibt zurück und legt fest, ob der Kalender beim Erhalt des Fokus automatisch aufklappt.")]
		[DefaultValue (false)]
		public bool DropDownOnGotFocus {
			get { 	return m_bDropDownOnGotFocus;	}
			set {   m_bDropDownOnGotFocus = value;	}
		}

		[Category("galvolin.ui"), Description ("Gibt zurück und legt fest, ob der Kalender beim Drücken der Leertaste aufklappt.")]
		[DefaultValue (false)]
		public bool DropDownOnSpaceDown {
			get { 	return m_bDropDownOnSpaceDown;	}
			set {   m_bDropDownOnSpaceDown = value;	}
		}
		#endregion

		//overridden events
		[Category("galvolin.ui")]
		[Browsable(true)]
		public new event System.ComponentModel.CancelEventHandler Validating;
		protected override void OnValidating(System.ComponentModel.CancelEventArgs e)
		{			
			base.OnValidating(e);
			// Remembers the value only if no handler of the base Validating event cancelled.
			if(!e.Cancel)
				tmpValue=this.Value;	
		}
		
		
		protected override void OnValidated(EventArgs e)
		{
			// Raises this class's own Validating event, not the base one, with a fresh
			// non-cancelled argument. If no handler cancels, the value saved during validation is
			// written back when in range. base.OnValidated, and with it the Validated event, runs
			// only on the cancelled path.
			CancelEventArgs ce=new CancelEventArgs(false);
			
			if (Validating != null)
				Validating(this, ce);
			   
			if(!ce.Cancel)
			{
				if(tmpValue >= this.MinDate && tmpValue <= this.MaxDate )	
					this.Value=tmpValue;
			} else
				base.OnValidated(e);
		}

		//props
		[DefaultValue("")]
		public new string CustomFormat {
			get { 
				return this._customFormat; 
			}
			set{ 
				_customFormat=value;
			}
		}
		
		private string _customFormat;

		[DefaultValue(DateTimePickerFormat.Short)]
		public new DateTimePickerFormat Format{ 
			get { 
				return this._format;
			}
			set { 
				// Stores the format and raises FormatChanged, but the base picker keeps its format
				// until Checked is set to true.
				_format=value;
				this.OnFormatChanged(EventArgs.Empty);   
			}
		}
		
		private DateTimePickerFormat _format=DateTimePickerFormat.Short;	

		[DefaultValue(true)]
		public new bool Checked {
			get {				
				return base.Checked;			
			}
			set {
				base.Checked=value;				
				// Checked doubles as a blank switch: false shows a one-space custom format, and
				// true restores the stored Format and CustomFormat.
				if(value){
					base.Format=_format;					
					base.CustomFormat = _customFormat;
				}	else{
					base.Format=DateTimePickerFormat.Custom;
					base.CustomFormat=" ";							
				}
			}
		}
		
		public new DateTime Value {
			get {					
				return _value;
			}
			set {
				// The raw value is kept even when out of range, so the getter returns it while the
				// picker looks empty. Example: DateTime.MinValue lies below MinDate, so only
				// Checked=false is applied.
				_value=value;

				if(_value >= this.MinDate && _value <= this.MaxDate )
				{
					base.Value=_value;
					this.Checked=true;
				} 
				else
					this.Checked=false;					
			}
		}
	
		private DateTime _value;
		private DateTime tmpValue;
	
		protected override void OnValueChanged(System.EventArgs eventargs)
		{			
			base.OnValueChanged (eventargs);

			// Compares before copying so that only a real change, such as a user edit, sets
			// Checked to true. When the Value setter pushed the date, _value already matches and
			// nothing more happens.
			bool bValueChanged = _value != base.Value;

			_value=base.Value;
			
			if (bValueChanged)
				this.Checked=true;
		}
	}

}
