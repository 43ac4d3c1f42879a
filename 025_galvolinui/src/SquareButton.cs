/*
 * A small square button that paints a glyph scaled from its Height: a chevron, three dots, a
 * filled arrow with a stem, or a calendar. It shows an AliceBlue background while the mouse is
 * over it or after TextHasFocus(true). color_background saves the last non-highlight BackColor and
 * restores it when neither condition holds. Every resize forces Width to equal Height, and when
 * the button is docked right every move pins it to the parent's right edge.
 */
using System.Windows.Forms;
using System;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.ComponentModel;

namespace galvolin.ui
{
	public class SquareButton : Control
	{
		private Pen _pen_border;
		private Pen _pen;
		/// <summary>
		/// Recreated in OnForeColorChanged so the arrow fill follows ForeColor.
		/// </summary>
		private Brush _brush;
		/// <summary>
		/// Reused by the three-point glyphs on each paint.
		/// </summary>
		private PointF[] _points;

		private SquareButtonType _type;
		private Color _back_color_default;
		private bool _text_has_focus;
		private bool _mouse_is_over;

		private Color _border_color;
		private BorderStyle _border_style;

		#region Construktor
		public SquareButton()
		{
			SetStyle( ControlStyles.FixedHeight, true );
			SetStyle( ControlStyles.FixedWidth, true );
			SetStyle( ControlStyles.Selectable, false );
			SetStyle( ControlStyles.OptimizedDoubleBuffer, true );
			_points = new PointF[3];

			// Starts from the initial ForeColor.
			_brush = new SolidBrush( ForeColor );
			InitializeComponent();
		}
		#endregion

		#region private
		/// <summary>
		/// Both hover flags are false here, so color_background assigns _back_color_default before
		/// any colour has been saved into it.
		/// </summary>
		private void InitializeComponent()
		{
			SuspendLayout();
			_border_color = UIGlobalVars.DefaultBorderColor;
			_border_style = BorderStyle.None;
			CausesValidation = false;
			Cursor = Cursors.Arrow;
			Name = "InternalSqareButton";
			color_background();
			ResumeLayout( false );
		}

		[Browsable( false )]
		[DefaultValue (typeof (BorderStyle), "None")]
		public BorderStyle BorderStyle
		{
			get
			{
				return _border_style;
			}
			set
			{
				_border_style = value;
			}
		}

		[DefaultValue( typeof(Color), "0x494949")]
		public Color BorderColor
		{
			get
			{
				return _border_color;
			}
			set
			{
				_border_color = value;
				_pen_border = new Pen( _border_color, 1 );
			}
		}

		/// <summary>
		/// This is a method, not a property, so the owner must call it whenever focus moves in or
		/// out.
		/// </summary>
		[Browsable( false )]
		[DefaultValue( false )]
		public void TextHasFocus( bool value )
		{
			_text_has_focus = value;
			color_background();
		}

		[DefaultValue( typeof( SquareButtonType ), "DropDown" )]
		public SquareButtonType Type
		{
			get
			{
				return _type;
			}
			set
			{
				_type = value;
				// Invalidate(false) repaints only this control, not its children.
				this.Invalidate( false );
			}
		}

		protected override void OnMouseEnter( EventArgs e )
		{
			base.OnMouseEnter( e );
			_mouse_is_over = true;
			color_background();
		}
		protected override void OnMouseLeave( EventArgs e )
		{
			base.OnMouseLeave( e );
			_mouse_is_over = false;
			color_background();
		}

		private void color_background()
		{
			// The current BackColor is saved only when it is not already AliceBlue, so repeated
			// highlight calls keep the real colour.
			if ( _mouse_is_over || _text_has_focus )
			{
				if ( this.BackColor != Color.AliceBlue )
				{
					_back_color_default = this.BackColor;
				}
				this.BackColor = Color.AliceBlue;
			}
			else
			{
				this.BackColor = _back_color_default;
			}
		}

		protected override void OnForeColorChanged( EventArgs e )
		{
			_brush = new SolidBrush( ForeColor );
			base.OnForeColorChanged( e );
		}

		protected override void OnPaint( PaintEventArgs e )
		{
			base.OnPaint( e );
			// The stroke scales with size, e.g. Height 26 gives width 2. Antialiasing is enabled
			// only above width 4, which means a Height over 52.
			float pen_width = ( float )( Height / 13.0 );
			if ( pen_width > 4 )
			{
				e.Graphics.SmoothingMode = SmoothingMode.AntiAlias;
			}
			// These are a half, a quarter and an eighth of Height, e.g. 12, 6 and 3 for Height 24.
			float width_height_5 = ( float )Height / 2;
			float width_height_10 = width_height_5 / 2;
			float width_height_20 = width_height_10 / 2;
			// A width of at least 1 keeps small buttons drawable, and each paint creates a new pen
			// half a pixel wider.
			if ( pen_width < 1 ) pen_width = 1;
			_pen = new Pen( ForeColor, pen_width + (float)0.5 );

			switch ( _type )
			{
				case SquareButtonType.DropDown:
					_pen.StartCap = LineCap.Triangle;
					_pen.EndCap = LineCap.Triangle;
					// Draws a V, e.g. for Height 24 (width about 1.85) the points are (4.85,
					// 10.15), (11.5, 16.31) and (18.15, 10.15).
					_points[0] = new PointF( 3 + pen_width, width_height_5 - pen_width );
					_points[1] = new PointF( width_height_5 - (float)0.5, Height - 5 - pen_width - pen_width + 1 );
					_points[2] = new PointF( Height - 4 - pen_width, width_height_5 - pen_width );
					e.Graphics.DrawLines( _pen, _points );
					break;
				case SquareButtonType.ThreeDots:
					_pen.StartCap = LineCap.Round;
					_pen.EndCap = LineCap.Round;
					// Draws three round-capped dashes a quarter of the height apart, centred near
					// the bottom.
					float spot = pen_width / 4;
					float yPosi = Height - width_height_10 - pen_width;
					float xPos1 = ( float )Height / 2 - spot;
					float xPos2 = xPos1 - spot;
					float xPos3 = xPos1 + spot;
					e.Graphics.DrawLine( _pen, xPos2 - width_height_10, yPosi, xPos3 - width_height_10, yPosi ); // links
					e.Graphics.DrawLine( _pen, xPos2, yPosi, xPos3, yPosi ); // mitte
					e.Graphics.DrawLine( _pen, xPos2 + width_height_10, yPosi, xPos3 + width_height_10, yPosi ); // rechts
					break;
				case SquareButtonType.ArrowDown:
					// When Pressed, the background is filled and the triangle apex sits an eighth
					// of the height from the top. Otherwise the apex points down. The vertical
					// stem is drawn in both cases.
					if ( this.Pressed )
					{
						e.Graphics.FillRectangle( UIBrushes.AliceBlue, this.ClientRectangle );
						_points[0] = new PointF( width_height_10, width_height_5 - pen_width ); // left
						_points[1] = new PointF( width_height_5 - (float)0.5, width_height_20 ); // bottom
						_points[2] = new PointF( Width - 1 - width_height_10, width_height_5 - pen_width ); // right
					}
					else
					{
						_points[0] = new PointF( width_height_10, width_height_5 + pen_width - 1 ); // left
						_points[1] = new PointF( width_height_5 - (float)0.5, Height - width_height_20 - 1 ); // bottom
						_points[2] = new PointF( Width - 1 - width_height_10, width_height_5 + pen_width - 1 ); // right
					}
					e.Graphics.FillPolygon( _brush, _points );
					e.Graphics.DrawLine( _pen, width_height_5 - (float)0.5, width_height_20 + 2, width_height_5 - (float)0.5, Height - width_height_20 - 3 );
					break;
				case SquareButtonType.Calendar:
					// Every calendar measurement is derived from one eighth of Height.
					float height_1_25 = width_height_20;
					float width_3_4 = width_height_10;
					float width_5_12 = width_3_4 - height_1_25 / 2;
					float pen_width_1_25 = height_1_25;
					float rechts_x = Height - pen_width_1_25 - 1;
					float rechts_w = Height - pen_width_1_25 - pen_width_1_25 - 1;
					float lin_boden = pen_width_1_25 + width_5_12;
					float lin_strich = pen_width_1_25 + width_5_12 + width_5_12 - 1;
					using ( Brush br1 = new SolidBrush( Color.FromArgb( 119, 119, 119 ) ) ) // grey 1
					{
						e.Graphics.FillRectangle( br1, pen_width_1_25, pen_width_1_25, rechts_w, width_5_12 ); // message bar text
					}
					using ( Pen pn1 = new Pen( Color.FromArgb( 183, 183, 183 ), pen_width / 2 ) ) // grey 2
					{
						e.Graphics.DrawRectangle( pn1, height_1_25, lin_strich, rechts_w, width_5_12 ); // arrows rect
						e.Graphics.DrawLine( pn1, lin_boden, lin_boden, lin_boden, rechts_x ); // left line vertical
						e.Graphics.DrawLine( pn1, lin_strich, lin_boden, lin_strich, rechts_x ); // right line vertical
						e.Graphics.DrawLine( pn1, lin_strich + width_5_12, pen_width_1_25 + width_5_12, lin_strich + width_5_12, rechts_x ); // right line vertical
					}
					using ( Pen pn2 = new Pen( Color.White, pen_width ) ) // white
					{
						e.Graphics.DrawRectangle( pn2, lin_strich, lin_strich, width_5_12, width_5_12 ); // white arrows
					}
					using ( Pen pn3 = new Pen( Color.FromArgb( 255, 123, 25 ), pen_width / 2 ) ) // orange
					{
						e.Graphics.DrawRectangle( pn3, lin_strich, lin_strich, width_5_12, width_5_12 ); // orange arrow r
					}
					using ( Pen pn4 = new Pen( Color.FromArgb( 119, 119, 119 ), pen_width - (float)0.5 ) ) // grey 3
					{
						e.Graphics.DrawRectangle( pn4, pen_width_1_25, pen_width_1_25, rechts_w, rechts_w ); // rect
					}
					break;
			}
			// The border is drawn on every paint with _border_color.
			ControlPaint.DrawBorder( e.Graphics, this.ClientRectangle, _border_color, ButtonBorderStyle.Solid );
		}
		protected override void OnResize( EventArgs e )
		{
			base.OnResize( e );
			// Keeps the button square; the assignment raises another resize, which then finds the
			// sides equal.
			if ( this.Width != this.Height )
			{
				this.Width = this.Height;
			}
		}
		protected override void OnMove( EventArgs e )
		{
			try
			{
				// A right-docked button is kept flush with the parent's right edge, and any
				// exception here is ignored.
				if ( Parent != null )
				{
					if ( Dock == DockStyle.Right )
					{
						if ( this.Left != Parent.Width - Width )
						{
							Left = Parent.Width - Width;
						}
					}
				}
			}
			catch { }
			base.OnMove( e );
		}

		/// <summary>
		/// Only the ArrowDown glyph reads this. Setting it does not invalidate, so the caller must
		/// trigger a repaint.
		/// </summary>
		[DefaultValue( false )]
		public bool Pressed
		{
			get;
			set;
		}
		#endregion
	}
}
