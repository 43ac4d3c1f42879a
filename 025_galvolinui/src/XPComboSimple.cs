/*
 * A combo box that, once its handle exists, reads the native list child through CB_GETCOMBOBOXINFO
 * and subclasses it so prefix searches become exact-match searches. Every window message goes to
 * the base and then, while doRepaint is true, to staticFuncs.DrawBorderFixedSingle, whose result
 * replaces m.Result; exceptions are logged. It can also scale its font to its height and move the
 * caret to the start when it does not have focus. MaxDropDownItems is stored doubled in the base.
 */
using System;
using System.Windows.Forms;
using System.Drawing;
using System.ComponentModel;
using System.Runtime.InteropServices;

namespace galvolin.ui
{
	/// <summary>
	/// Summary description for XPComboSimple.
	/// </summary>
	/// 
	[DesignerCategory( "galvolin.ui" )]
	[ToolboxBitmap( typeof( UIGlobalVars ), "galvolin.ui.Resources.XPComboSimpleCtl.bmp" )]
	[Description( "SELVOLIO NET SimpleComboBox" )]
	public class XPComboSimple : System.Windows.Forms.ComboBox
	{
		#region Felder + Initialize
		bool bNichtAutomatischSelektieren;
		private COMBOBOXINFO info;
		NW nwList;

		protected const BorderStyle DefaultBorderStyle = BorderStyle.FixedSingle;

		private bool _autosize_font;
		private bool i_am_here;
		private Color m_borderColor = UIGlobalVars.DefaultBorderColor;
		private BorderStyle m_borderStyle = BorderStyle.FixedSingle;
		/// <summary>
		/// -2 marks a value not yet read; the first get fills it from the base.
		/// </summary>
		private int _max_dropdown_items = -2;
		/// <summary>
		/// Protected so derived classes can switch off the border drawing in WndProc.
		/// </summary>
		protected bool doRepaint = true;

		public XPComboSimple()
		{
			base.MaxDropDownItems = 16;
		}

		protected override void OnCreateControl()
		{
			base.OnCreateControl();
			// cbSize must be set before sending CB_GETCOMBOBOXINFO, or the call fails.
			info.cbSize = Marshal.SizeOf( info );
			Win32API.SendMessage( this.Handle, MSG.CB_GETCOMBOBOXINFO, 0, out info );
			AutoSelectOff();
		}

		internal void AutoSelectOff()
		{
			nwList = new NW( info.hwndList );
			// Releases the subclassed list handle when the combo's handle is destroyed.
			this.HandleDestroyed += ( sender, args ) => nwList.ReleaseHandle();
		}

		private class NW : NativeWindow
		{
			private const int LB_FINDSTRING = 399;
			private const int LB_FINDSTRINGEXACT = 418;
			public NW( IntPtr handle )
			{
				AssignHandle( handle );
			}
			protected override void WndProc( ref Message m )
			{
				// LB_FINDSTRING is a prefix search; rewriting it to LB_FINDSTRINGEXACT means only
				// whole-string matches are found.
				if ( m.Msg == LB_FINDSTRING ) m.Msg = LB_FINDSTRINGEXACT;
				base.WndProc( ref m );
			}
		}
		#endregion

		#region Overrides

		protected override void WndProc( ref Message m )
		{
			try
			{
				base.WndProc( ref m );
				if ( doRepaint )
				{
					m.Result = staticFuncs.DrawBorderFixedSingle( m, this, this.BorderStyle, this.m_borderColor );
				}
			}
			catch ( Exception ex )
			{
				Logger.AppendEx( "WndProc", ex );
			}
		}

		[DefaultValue( false )]
		public bool AutoSizeFont
		{
			get
			{
				return _autosize_font;
			}
			set
			{
				_autosize_font = value;
				// AutoSize is turned off while the font follows the height, so the height can
				// drive the font.
				this.AutoSize = !value;
			}
		}



		protected override void OnResize( EventArgs e )
		{
			base.OnResize( e );
			// Setting Font raises another resize, and i_am_here blocks that nested call, e.g.
			// Height 30 gives a 18-pixel font.
			if ( _autosize_font && !i_am_here )
			{
				i_am_here = true;
				this.Font = staticFuncs.NewFont( this.Font.Name, this.Height - 12, this.Font.Style, GraphicsUnit.Pixel );
				i_am_here = false;
			}
			if ( this.IsHandleCreated && !String.IsNullOrEmpty( Text ) && !this.Focused )
			{
				// BeginInvoke runs Select(0, 0) after the current message, so the text is shown
				// from its start with nothing selected.
				this.BeginInvoke( ( Action ) ( () =>
				{
					Select( 0, 0 );
				} ) );
			}

		}

		protected override void OnHandleCreated( EventArgs e )
		{
			base.OnHandleCreated( e );
			if ( this.IsHandleCreated && !String.IsNullOrEmpty( Text ) && !this.Focused )
			{
				this.BeginInvoke( ( Action ) ( () =>
				{
					Select( 0, 0 );
				} ) );
			}
		}

		[Category( "galvolin.ui" )]
		[DefaultValue( typeof( Color ), "0x494949" )]
		[Description( "Gibt zurück und legt fest, die Farbe des Rahmens (wenn BorderStyle = 'FixedSingle'." )]
		public Color BorderColor
		{
			get
			{
				return m_borderColor;
			}
			set
			{
				if ( m_borderColor != value )
				{
					m_borderColor = value;
					this.Refresh();
				}
			}
		}

		[Category( "galvolin.ui" )]
		[DefaultValue( BorderStyle.FixedSingle )]
		[Description( "Gibt zurück und legt fest, die Farbe des Rahmens (wenn BorderStyle = 'FixedSingle'." )]
		public new BorderStyle BorderStyle
		{
			get
			{
				return m_borderStyle;
			}
			set
			{
				if ( m_borderStyle != value )
				{
					m_borderStyle = value;
					this.Refresh();
				}
			}
		}

		protected override void OnDropDownClosed( EventArgs e )
		{
			base.OnDropDownClosed( e );
		}

		public new int MaxDropDownItems
		{
			get
			{
				// The first read returns half of the base value (16 becomes 8). A set stores the
				// value and gives the base twice that, capped at 100: 10 gives 20, and 60 gives
				// 100.
				if ( _max_dropdown_items == -2 )
				{
					_max_dropdown_items = base.MaxDropDownItems / 2;
				}
				return _max_dropdown_items;
			}
			set
			{
				_max_dropdown_items = value;
				if ( _max_dropdown_items < 50 )
				{
					base.MaxDropDownItems = ( int )_max_dropdown_items * 2;
				}
				else
				{
					base.MaxDropDownItems = 100;
				}
			}
		}


		[Category( "galvolin.ui" )]
		[DefaultValue( false )]
		[Description( "Schaltet bei Enterfocus die autom. Selection ab" )]
		public bool NichtAutomatischSelektieren
		{
			get
			{
				return bNichtAutomatischSelektieren;
			}
			set
			{
				bNichtAutomatischSelektieren = value;
			}
		}

		protected override void OnEnter( EventArgs e )
		{
			Boolean selecten = false;
			// Applies only on keyboard entry with no mouse button held; the caret then goes before
			// the last character.
			if ( bNichtAutomatischSelektieren && MouseButtons == 0 )
			{
				selecten = true;
			}
			base.OnEnter( e );
			if ( selecten )
			{
				if ( this.Text.Length > 0 )
				{
					Select( this.Text.Length - 1, 0 );
				}
			}
		}

		public override string Text
		{
			get
			{
				return base.Text;
			}
			set
			{
				// Assigning unchanged text is skipped, so the base setter does not run for it.
				if ( this.Text != value )
				{
					base.Text = value;
				}
			}
		}

		#endregion
	}
}
