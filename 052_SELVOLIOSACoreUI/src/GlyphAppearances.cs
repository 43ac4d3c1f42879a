using System;
using System.Drawing;
using System.Windows.Forms;
using Infragistics.Win;

namespace SELVOLIO.SA.Core.UI {
	/// <summary>
	/// The kind of glyph GlyphSettings paints: a box with a tick or a circle with a dot.
	/// </summary>
	public enum GlyphType {
		CheckBox,
		RadioButton,
	}

	/// <summary>
	/// Colours of one glyph state; an empty colour is derived by GlyphSettings. Every change is
	/// reported to the owner's handler.
	/// </summary>
	public class GlyphAppearance {
		private readonly EventHandler _changed;
		private Color _backColor = Color.Empty;
		private Color _foreColor = Color.Empty;
		private Color _borderColor = Color.Empty;

		public GlyphAppearance(EventHandler changed) {
			_changed = changed;
		}

		public Color BackColor { get { return _backColor; } set { _backColor = value; OnChanged(); } }
		public Color ForeColor { get { return _foreColor; } set { _foreColor = value; OnChanged(); } }
		public Color BorderColor { get { return _borderColor; } set { _borderColor = value; OnChanged(); } }

		private void OnChanged() {
			if (_changed != null)
				_changed(this, EventArgs.Empty);
		}

		public override string ToString() {
			return string.Empty;
		}
	}

	/// <summary>
	/// The appearances of one check state, one per VisualState.
	/// </summary>
	public class GlyphAppearances {
		private readonly GlyphAppearance[] _appearances;

		public GlyphAppearances(CheckState checkState, EventHandler changed) {
			CheckState = checkState;
			_appearances = new GlyphAppearance[Enum.GetValues(typeof(VisualState)).Length];
			for (int i = 0; i < _appearances.Length; i++)
				_appearances[i] = new GlyphAppearance(changed);
		}

		public CheckState CheckState { get; private set; }

		public GlyphAppearance NormalAppearance { get { return GetAppearance(VisualState.Normal); } }
		public GlyphAppearance DisabledAppearance { get { return GetAppearance(VisualState.Disabled); } }
		public GlyphAppearance PressedAppearance { get { return GetAppearance(VisualState.Pressed); } }
		public GlyphAppearance MouseOverAppearance { get { return GetAppearance(VisualState.MouseOver); } }
		public GlyphAppearance PressedAndOverAppearance { get { return GetAppearance(VisualState.PressedAndOver); } }

		public GlyphAppearance GetAppearance(VisualState visualState) {
			return _appearances[(int)visualState];
		}

		public override string ToString() {
			return string.Empty;
		}
	}

	/// <summary>
	/// Glyph settings of a check box: Checked, Unchecked and Indeterminate images, handed to the
	/// editor as one CheckBoxImageGlyphInfo.
	/// </summary>
	public class CheckBoxGlyphSettings : GlyphSettings {
		private GlyphAppearances _indeterminateAppearances = null;

		public CheckBoxGlyphSettings() : base(GlyphType.CheckBox) {
		}

		public GlyphAppearances IndeterminateAppearances {
			get {
				if (_indeterminateAppearances == null)
					_indeterminateAppearances = new GlyphAppearances(CheckState.Indeterminate, new EventHandler(OnPropChange));
				return _indeterminateAppearances;
			}
		}

		protected override GlyphAppearances GetAppearances(CheckState checkState) {
			return checkState == CheckState.Indeterminate ? IndeterminateAppearances : base.GetAppearances(checkState);
		}

		/// <summary>A changed colour or size makes the cached images be painted anew.</summary>
		protected override void OnPropChange(object sender, EventArgs e) {
			DisposeImages();
		}

		public override GlyphInfoBase ToGlyphInfo() {
			return new CheckBoxImageGlyphInfo(CombineImages(CheckState.Unchecked, CheckState.Checked, CheckState.Indeterminate), "CheckBoxGlyphSettings");
		}
	}

	/// <summary>
	/// Glyph settings of an option button: Unchecked and Checked images, handed to the editor as
	/// one RadioButtonImageGlyphInfo.
	/// </summary>
	public class RadioButtonGlyphSettings : GlyphSettings {
		public RadioButtonGlyphSettings() : base(GlyphType.RadioButton) {
		}

		/// <summary>A changed colour or size makes the cached images be painted anew.</summary>
		protected override void OnPropChange(object sender, EventArgs e) {
			DisposeImages();
		}

		public override GlyphInfoBase ToGlyphInfo() {
			return new RadioButtonImageGlyphInfo(CombineImages(CheckState.Unchecked, CheckState.Checked), "RadioButtonGlyphSettings");
		}
	}

	public partial class GlyphSettings {
		/// <summary>
		/// One row per check state; columns Disabled, Normal, MouseOver, Pressed, PressedAndOver,
		/// as the image glyph infos read a combined image.
		/// </summary>
		protected Bitmap CombineImages(params CheckState[] rows) {
			VisualState[] columns = { VisualState.Disabled, VisualState.Normal, VisualState.MouseOver, VisualState.Pressed, VisualState.PressedAndOver };
			Size size = Size;
			Bitmap combined = new Bitmap(size.Width * columns.Length, size.Height * rows.Length);
			using (Graphics graphics = Graphics.FromImage(combined)) {
				for (int row = 0; row < rows.Length; row++)
					for (int col = 0; col < columns.Length; col++)
						graphics.DrawImageUnscaled(GetImage(rows[row], columns[col]), col * size.Width, row * size.Height);
			}
			return combined;
		}
	}
}
