/*
 * A checked list box that paints its own one-pixel border in BorderColor after each base paint,
 * using staticFuncs.DrawBorderFixedSingle. The native border starts as FixedSingle. Changing
 * BorderStyle to FixedSingle turns the native border off, and any other style is passed to the
 * base unchanged.
 */
using System.Windows.Forms;
using System.Drawing;
using System.ComponentModel;

namespace galvolin.ui
{
	/// <summary>
	/// Summary description for XPCheckListBox.
	/// </summary>
	[Description( "SELVOLIO NET XPCheckListbox" )]
	[ToolboxBitmap( typeof( UIGlobalVars ), "galvolin.ui.Resources.XPListBoxCtl.bmp" )]
	public class XPCheckListBox : CheckedListBox
	{
		private Color _borderColor = UIGlobalVars.DefaultBorderColor;
		private BorderStyle _borderStyle = BorderStyle.FixedSingle;


		#region Construktor
		public XPCheckListBox()
		{
			// The setter acts only on a change, and its field already holds FixedSingle, so the
			// native border stays as set here until the style is changed.
			base.BorderStyle = BorderStyle.FixedSingle;
		}
		#endregion

		#region protected
		protected override void OnPaint( PaintEventArgs e )
		{
			base.OnPaint( e );
			// Runs after the base paint so the border is drawn over the list.
			staticFuncs.DrawBorderFixedSingle( this, _borderColor );
		}
		#endregion

		#region public
		[Category( "galvolin.ui" )]
		[DefaultValue( typeof( Color), "0x494949" )]
		[Description( "Gibt zurück und legt fest, die Farbe des Rahmens (wenn BorderStyle = 'FixedSingle'." )]
		public Color BorderColor
		{
			get
			{
				return _borderColor;
			}
			set
			{
				// Equal values skip the Refresh.
				if ( _borderColor != value )
				{
					_borderColor = value;
					this.Refresh();
				}
			}
		}

		[Category( "galvolin.ui" )]
		[DefaultValue( BorderStyle.FixedSingle )]
		[Description( "Gibt zurück und legt fest, die Farbe des Rahmens (wenn BorderStyle = 'FixedSingle'." )]
		public BorderStyle BorderStyle
		{
			get
			{
				return _borderStyle;
			}
			set
			{
				if ( _borderStyle != value )
				{
					_borderStyle = value;
					if ( _borderStyle == BorderStyle.FixedSingle )
					{
						base.BorderStyle = System.Windows.Forms.BorderStyle.None;
					}
					else
					{
						base.BorderStyle = value;
					}
					this.Refresh();
				}
			}
		}
		#endregion
	}
}
