/*
 * Holds the settings for drawing custom check box or radio button glyphs, and renders one bitmap
 * per check state and visual state on demand. GetImage picks the appearance set for the check
 * state and resolves back, fore and border colors by falling back through visual states. Colors
 * that are still missing are derived from BaseColor. It then draws the bitmap and caches it in one
 * of three arrays indexed by visual state. The setters call OnPropChange, the appearance objects
 * receive it as their change handler, and DisposeImages releases the cached bitmaps so that later
 * calls redraw them.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using System.Drawing.Drawing2D;
using Infragistics.Win;

namespace SELVOLIO.SA.Core.UI {
	[Description("Exposes properties which facilitate the generation of glyph images for a CheckBox or RadioButton.")]
	[DefaultProperty("About")]
	public partial class GlyphSettings {

		private const string ABOUT = "Demonstrates how to use the new CheckBoxImageGlyphInfo and RadioButtonImageGlyphInfo classes to render custom images for the various states exhibited by a CheckBox or RadioButton.";

		private static readonly Size defaultSize = new Size(13, 13);

		GlyphType _glyphType = GlyphType.CheckBox;
		/// <summary>
		/// Empty means unset; the Size and BaseColor getters substitute defaults for empty values.
		/// </summary>
		Size _size = Size.Empty;
		Color _baseColor = Color.Empty;
		GlyphAppearances _checkedAppearances = null;
		GlyphAppearances _uncheckedAppearances = null;
		/// <summary>
		/// Created lazily, one slot per VisualState member, filled by GetImage and cleared by
		/// DisposeImages.
		/// </summary>
		Image[] _checkedImages = null;
		Image[] _uncheckedImages = null;
		Image[] _indeterminateImages = null;

		public GlyphSettings(GlyphType glyphType) {
			_glyphType = glyphType;
		}

		#region Base Property Overrides

		[Description(ABOUT)]
		[Category("Misc")]
		public string About { get { return string.Empty; } }

		[Description("Gets/sets the color on which the background, foreground, and border colors are derived when no specific setting exists. Use a dark color for best results.")]
		[Category("Appearance")]
		public Color BaseColor {
			get {
				// An unset color falls back to RoyalBlue for check boxes and SeaGreen for radio
				// buttons.
				return _baseColor.IsEmpty ? _glyphType == GlyphType.CheckBox ? Color.RoyalBlue : Color.SeaGreen : _baseColor;
			}
			set {
				// Only a real change raises OnPropChange; assigning Color.Empty restores the
				// type-based default.
				if (value != _baseColor) {
					_baseColor = value;
					OnPropChange(this, EventArgs.Empty);
				}
			}
		}

		[Description("Gets/sets the size at which the glyph will be displayed. Use odd-numbered dimensions for best results, so the value marker is centered properly.")]
		[Category("Metrics")]
		public Size Size {
			get {
				return !_size.IsEmpty ? _size : defaultSize;
			}
			set {
				// Assigning Size.Empty makes the getter return the 13 by 13 default again.
				if (value != _size) {
					_size = value;
					OnPropChange(this, EventArgs.Empty);
				}
			}
		}
		#endregion //Base Property Overrides

		#region CheckedAppearances

		[Description("Returns a GlyphAppearances object specific to the 'Checked' state.")]
		[Category("Appearance")]
		public GlyphAppearances CheckedAppearances {
			get {
				// Created on first access with OnPropChange as its change handler, so later reads
				// return the same instance.
				if (_checkedAppearances == null)
					_checkedAppearances = new GlyphAppearances(CheckState.Checked, new EventHandler(OnPropChange));
				return _checkedAppearances;
			}
		}

		#endregion //CheckedAppearances

		#region UncheckedAppearances

		[Description("Returns a GlyphAppearances object specific to the 'Unchecked' state.")]
		[Category("Appearance")]
		public GlyphAppearances UncheckedAppearances {
			get {
				if (_uncheckedAppearances == null)
					_uncheckedAppearances = new GlyphAppearances(CheckState.Unchecked, new EventHandler(OnPropChange));
				return _uncheckedAppearances;
			}
		}

		#endregion //UncheckedAppearances

		#region GetAppearances

		protected virtual GlyphAppearances GetAppearances(CheckState checkState) {
			// Indeterminate has no appearance set of its own and shares the Unchecked one.
			return checkState == CheckState.Checked ? CheckedAppearances : UncheckedAppearances;
		}

		#endregion //GetAppearances

		#region GetImage

		protected Image GetImage(CheckState checkState, VisualState visualState) {
			// Maintain an array of images for each visual state so they're generated
			// only one time. This leaves the control to manage the disposal of them
			// when it needs new ones, or it holds onto them alive to be resused for 
			// the life of the control.
			int index = (int)visualState;
			Image[] images = null;
			// The array length is the member count of VisualState, so index stays in range only
			// while its values run contiguously from zero.
			int length = Enum.GetValues(typeof(VisualState)).Length;
			switch (checkState) {
				case CheckState.Checked:
					if (_checkedImages == null)
						_checkedImages = new Image[length];
					images = _checkedImages;
					break;
				case CheckState.Unchecked:
					if (_uncheckedImages == null)
						_uncheckedImages = new Image[length];
					images = _uncheckedImages;
					break;
				case CheckState.Indeterminate:
					if (_indeterminateImages == null)
						_indeterminateImages = new Image[length];
					images = _indeterminateImages;
					break;
			}
			// A cached bitmap is returned as is, so changes to appearances or BaseColor show only
			// after DisposeImages clears the slots.
			if (images[index] == null) {
				GlyphAppearances glyphAppearances = GetAppearances(checkState);
				GlyphAppearance glyphAppearance = glyphAppearances.GetAppearance(visualState);
				Color baseColor = BaseColor;
				Color backColor = GetBackColor(glyphAppearances, visualState);
				Color foreColor = GetForeColor(glyphAppearances, visualState);
				Color borderColor = GetBorderColor(glyphAppearances, visualState);
				// Colors still empty after the fallback chain are derived: fore from BaseColor
				// (alpha 128 for Indeterminate), then back at alpha 16 and border at alpha 192
				// over that fore color; with the RoyalBlue default, a box gets a faint blue fill
				// and a mostly opaque blue border.
				if (foreColor.IsEmpty)
					foreColor = checkState == CheckState.Indeterminate ? Color.FromArgb(128, baseColor) : baseColor;
				if (backColor.IsEmpty) {
					backColor = Color.FromArgb(16, foreColor);
				}
				if (borderColor.IsEmpty) {
					borderColor = Color.FromArgb(192, foreColor);
				}
				Size size = Size;
				Bitmap image = new Bitmap(size.Width, size.Height);
				Rectangle outerRect = new Rectangle(Point.Empty, size);
				// Shrinking by one pixel keeps the right and bottom outline inside the bitmap,
				// since GDI+ draws a rectangle outline one pixel wider and taller than its size.
				outerRect.Width -= 1;
				outerRect.Height -= 1;
				// Check boxes draw squares; radio buttons draw circles.
				bool drawAsRamp = _glyphType == GlyphType.CheckBox;
				using (Graphics graphics = Graphics.FromImage(image)) {
					graphics.SmoothingMode = SmoothingMode.AntiAlias;
					using (SolidBrush brush = new SolidBrush(backColor)) {
						if (drawAsRamp)
							graphics.FillRectangle(brush, outerRect);
						else
							graphics.FillEllipse(brush, outerRect);
					}
					using (Pen pen = new Pen(borderColor)) {
						if (drawAsRamp)
							graphics.DrawRectangle(pen, outerRect);
						else
							graphics.DrawEllipse(pen, outerRect);
					}
					// Unchecked glyphs show only the background and border; radio buttons fill the
					// same smaller inner circle for both Checked and Indeterminate.
					if (checkState != CheckState.Unchecked) {
						using (SolidBrush brush = new SolidBrush(foreColor)) {
							Rectangle innerRect = outerRect;
							// Insets the marker by 2 pixels per side for squares and 3 for
							// circles; with the 13 by 13 default, the 12 by 12 outer rectangle
							// becomes 8 by 8 at (2,2) or 6 by 6 at (3,3).
							int delta = drawAsRamp ? -2 : -3;
							innerRect.Inflate(delta, delta);
							if (drawAsRamp) {
								if (checkState == CheckState.Indeterminate)
									graphics.FillRectangle(brush, innerRect);
								else if (checkState == CheckState.Checked) {
									// Draws the tick as two 2-pixel strokes, from mid-left down to
									// bottom centre and then up to the top right; for the 8 by 8
									// inner rectangle at (2,2) the points are (2,6), (6,10) and
									// (10,2).
									using (Pen pen = new Pen(brush, 2)) {
										Point pt1 = new Point(innerRect.X, innerRect.Y + innerRect.Height / 2);
										Point pt2 = new Point(innerRect.X + innerRect.Width / 2, innerRect.Bottom);
										graphics.DrawLine(pen, pt1, pt2);
										pt1 = pt2;
										pt2 = new Point(innerRect.Right, innerRect.Y);
										graphics.DrawLine(pen, pt1, pt2);
									}
								}
							}
							else
								graphics.FillEllipse(brush, innerRect);
						}
					}
				}
				images[index] = image;
			}
			return images[index];
		}

		#endregion //GetImage

		#region ToString
		/// <summary>
		/// Returns string.Empty, so it doesn't muck up the display of the appearances in
		/// the Collection Editor.
		/// </summary>
		public override string ToString() {
			return string.Empty;
		}
		#endregion //ToString

		#region DisposeImages
		protected void DisposeImages() {
			// Visits every slot of all three caches, disposing each bitmap and nulling its slot so
			// the next GetImage call redraws it; caches never created are skipped.
			int length = Enum.GetValues(typeof(VisualState)).Length;
			for (int i = 0; i < length; i++) {
				if (_checkedImages != null && _checkedImages[i] != null) {
					_checkedImages[i].Dispose();
					_checkedImages[i] = null;
				}
				if (_uncheckedImages != null && _uncheckedImages[i] != null) {
					_uncheckedImages[i].Dispose();
					_uncheckedImages[i] = null;
				}
				if (_indeterminateImages != null && _indeterminateImages[i] != null) {
					_indeterminateImages[i].Dispose();
					_indeterminateImages[i] = null;
				}
			}
		}
		#endregion //DisposeImages

		#region Tests for No Color

		/// <summary>
		/// Recurses to the fallback state until a back color is found or Normal is reached, then
		/// returns Color.Empty; for example PressedAndOver tries itself, then Pressed, then Normal.
		/// </summary>
		private static Color GetBackColor(GlyphAppearances glyphInfo, VisualState visualState) {
			GlyphAppearance appearance = glyphInfo.GetAppearance(visualState);
			Color color = appearance.BackColor;
			if (color.IsEmpty) {
				VisualState fallback = GetFallbackState(visualState);
				if (fallback != visualState) {
					appearance = glyphInfo.GetAppearance(fallback);
					return GetBackColor(glyphInfo, fallback);
				}
			}
			else
				return color;
			return Color.Empty;
		}
		/// <summary>
		/// Same fallback walk as GetBackColor, applied to the fore color.
		/// </summary>
		private static Color GetForeColor(GlyphAppearances glyphInfo, VisualState visualState) {
			GlyphAppearance appearance = glyphInfo.GetAppearance(visualState);
			Color color = appearance.ForeColor;
			if (color.IsEmpty) {
				VisualState fallback = GetFallbackState(visualState);
				if (fallback != visualState) {
					appearance = glyphInfo.GetAppearance(fallback);
					return GetForeColor(glyphInfo, fallback);
				}
			}
			else
				return color;
			return Color.Empty;
		}
		/// <summary>
		/// Same fallback walk as GetBackColor, applied to the border color.
		/// </summary>
		private static Color GetBorderColor(GlyphAppearances glyphAppearances, VisualState visualState) {
			GlyphAppearance appearance = glyphAppearances.GetAppearance(visualState);
			Color color = appearance.BorderColor;
			if (color.IsEmpty) {
				VisualState fallback = GetFallbackState(visualState);
				if (fallback != visualState) {
					appearance = glyphAppearances.GetAppearance(fallback);
					return GetBorderColor(glyphAppearances, fallback);
				}
			}
			else
				return color;
			return Color.Empty;
		}
		/// <summary>
		/// PressedAndOver falls back to Pressed; every other state, Normal included, maps to
		/// Normal, which ends the color recursion.
		/// </summary>
		private static VisualState GetFallbackState(VisualState visualState) {
			switch (visualState) {
				case VisualState.PressedAndOver:
					return VisualState.Pressed;
				default:
					return VisualState.Normal;
			}
		}
		#endregion //Tests for No Color

		#region OnPropChange
		/// <summary>
		/// Empty hook called by the BaseColor and Size setters; being virtual, a derived class can
		/// override it to react to changes.
		/// </summary>
		protected virtual void OnPropChange(object sender, EventArgs e) {
		}
		#endregion //OnPropChange

		#region ToGlyphInfo
		/// <summary>
		/// Returns null here; being virtual, a derived class can supply the glyph info object.
		/// </summary>
		public virtual GlyphInfoBase ToGlyphInfo() {
			return null;
		}
		#endregion //ToGlyphInfo
	}

} // namespace SELVOLIO.SA.Core.UI
