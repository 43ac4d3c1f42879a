/*
 * Shows a touch number pad as a drop-down below a bound control and closes it when that control
 * loses focus or a mouse button is released over any other window. Setting Control wires click and
 * focus handlers only while UIGlobalVars.parameter_137_p is true. The first click on the focused
 * control only arms the pad, and each later click shows it. The first showing adds an application
 * message filter whose mouse-up event closes the popup.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

namespace galvolin.ui
{
	[Obsolete("Parameter 137 p wird nicht mehr verwendet - darum wird auch das TouchPad nicht mehr benutzt - kann ausgebaut werden! 22.02.2017 am", false)]
	public class NumPadTouchPopUp
		: ToolStripDropDown
	{
		/// <summary>
		/// Watches all application messages and reports button releases over windows other than the
		/// bound control and the popup.
		/// </summary>
		public class MouseUpDownFilter
			: IMessageFilter
		{
			private const int WM_LBUTTONUP = 0x0202;
			private const int WM_RBUTTONUP = 0x0205;

			public event MouseEventHandler MouseUp;

			private Control _control;
			private NumPadTouchPopUp _popup;

			public MouseUpDownFilter(Control control, NumPadTouchPopUp popup)
			{
				this._control = control;
				this._popup = popup;
			}

			public bool PreFilterMessage(ref Message m)
			{
				try
				{
					if (m.HWnd != _control.Handle && m.HWnd != _popup.Handle)
					{
						if (m.Msg == WM_LBUTTONUP || m.Msg == WM_RBUTTONUP)
						{
							// The client position is packed into LParam, with x in the low 16 bits
							// and y in the high 16 bits.
							int lp = (int)m.LParam;
							int x = lp & 0xffff;
							int y = (lp >> 16) & 0xffff;
							// The button is always reported as Right, whichever button was
							// released, so the popup's handler closes on both.
							MouseEventArgs e = new MouseEventArgs(MouseButtons.Right, 1, x, y, 0);
							if (MouseUp != null)
							{
								MouseUp(this._control, e);
							}
						}
					}
				}
				catch
				{
				}
				// Returning false lets every message reach its window as usual, and exceptions
				// inside the check are swallowed.
				return false;
			}
		}

		private Control _control;
		private NumPadTouch _num_pad_touch;
		private Form _parentForm;
		private bool focus_is_in;

		public NumPadTouchPopUp()
		{
			this.SetStyle(ControlStyles.Selectable, false);
			this.SuspendLayout();

			// 
			// num_pad_touch
			// 
			_num_pad_touch = new NumPadTouch()
			{
				Width = 400,
				Height = 400
			};
			this.Padding = new Padding(0);
			this.Margin = new Padding(0);
			this.AutoSize = true;
			base.DropShadowEnabled = true;

			this.Items.Add(_num_pad_touch);
			this.TabStop = false;
			// With AutoClose off, closing is left to the focus handler and the message filter.
			this.AutoClose = false;

			this.ResumeLayout(false);
			this.PerformLayout();
		}

		private void _auto_close_timer_Tick(object sender, EventArgs e)
		{
		}

		public Control Control
		{
			get
			{
				return _num_pad_touch.Control;
			}
			set
			{
				_control = value;
				if (UIGlobalVars.parameter_137_p)
				{
					_num_pad_touch.Control = _control;
					if ((_control != null))
					{
						// Removing each handler before adding it keeps repeated assignments from
						// stacking duplicate handlers.
						_control.MouseClick -= _control_MouseClick;
						_control.MouseClick += _control_MouseClick;
						_control.LostFocus -= _control_LostFocus;
						_control.LostFocus += _control_LostFocus;
					}
				}
			}
		}

		private void _application_MouseUp(object sender, MouseEventArgs e)
		{
			if (e.Button == MouseButtons.Right)
			{
				Close();
			}
		}

		public bool FourColumns
		{
			get { return _num_pad_touch.FourColumns; }
			set { _num_pad_touch.FourColumns = value; }
		}

		public string VB0_Text
		{
			get { return _num_pad_touch.VB0_Text; }
			set { _num_pad_touch.VB0_Text = value; }
		}

		public string VB1_Text
		{
			get { return _num_pad_touch.VB1_Text; }
			set { _num_pad_touch.VB1_Text = value; }
		}

		public string VR0_Text
		{
			get { return _num_pad_touch.VR0_Text; }
			set { _num_pad_touch.VR0_Text = value; }
		}

		public string VR1_Text
		{
			get { return _num_pad_touch.VR1_Text; }
			set { _num_pad_touch.VR1_Text = value; }
		}

		void _control_TouchDown(object sender)
		{
			if (_control != null)
			{
				Show(_control, new Point(_control.Width, _control.Height), ToolStripDropDownDirection.BelowRight);
			}
		}

		void _control_MouseClick(object sender, MouseEventArgs args)
		{
			if (_control != null)
			{
				// focus_is_in is set by a click while the control already has focus and cleared on
				// LostFocus, so a second click is needed to show the pad.
				if (this.focus_is_in)
				{
					_num_pad_touch.init_grid();
					Show(_control, new Point(_control.Width, _control.Height), ToolStripDropDownDirection.BelowRight);
					// The filter is added only once per popup, because _parentForm stays set
					// afterwards.
					if (_parentForm == null)
					{
						_parentForm = _control.FindForm();
						if (_parentForm != null)
						{
							MouseUpDownFilter messageFilter = new MouseUpDownFilter(_control, this);
							messageFilter.MouseUp += new MouseEventHandler(_application_MouseUp);
							Application.AddMessageFilter(messageFilter);
						}
					}
				}
				else
				{
					if (_control.Focused)
					{
						this.focus_is_in = true;
					}
				}
			}
		}

		void _control_LostFocus(object sender, EventArgs e)
		{
			this.focus_is_in = false;
			Close();
		}
	}
}
