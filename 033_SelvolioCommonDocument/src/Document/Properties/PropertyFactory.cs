using System;
using Selvolio.Common.Document.Core;

namespace Selvolio.Common.Document.Document.Properties {
	/// <summary>
	/// The property factory is responsible to service properties
	/// which are based on the property base class.
	/// </summary>
	internal static class PropertyFactory {
		/// <summary>
		/// Gets a font name property.
		/// </summary>
		/// <param name="owner">The parent document part.</param>
		public static IWriteableProperty<string> GetFontNameProperty(IDocumentPartBase owner) {
			// Each call creates a new property bound to the given owner, so two parts never share
			// one instance. The accessor reads the same property from the source part, which lets
			// the setting inherit its value. The default here is null, so code reading a font name
			// must handle a missing value.
			return new PropertyBase<string>(owner, _getFontName, null, null, ValueSource.Source,
				null);
		}

		/// <summary>
		/// Gets a font size property.
		/// </summary>
		/// <param name="owner">The parent document part.</param>
		public static IWriteableProperty<float> GetFontSizeProperty(IDocumentPartBase owner) {
			// Font size is the only setting created with a relative combiner: the source value is
			// added to this part's own value, so a size can be an offset rather than an absolute
			// figure. A source size of 12 with an own value of 2 gives 14, and an own value of -2
			// gives 10. An own value of 0 leaves the source size unchanged, which matches the
			// default passed here. The sum is not clamped, so a large negative offset can produce
			// zero or a negative size.
			return new PropertyBase<float>(owner, _getFontSize, _getRelativeFontSize, null,
				ValueSource.Source, 0);
		}

		/// <summary>
		/// Gets a font style property.
		/// </summary>
		/// <param name="owner">The parent document part.</param>
		public static IWriteableProperty<FontStyle> GetFontStyleProperty(
			IDocumentPartBase owner) {
			// The default is FontStyle.Regular rather than the zero value of the type.
			return new PropertyBase<FontStyle>(owner, _getFontStyle, null, null,
				ValueSource.Source, FontStyle.Regular);
		}

		/// <summary>
		/// Gets an underline style property.
		/// </summary>
		/// <param name="owner">The parent document part.</param>
		public static IWriteableProperty<LineStyle> GetUnderlineStyleProperty(
			IDocumentPartBase owner) {
			// Underline and strikeout default to LineStyle.Single, not to the enum's zero value.
			// Each uses its own accessor, so the two settings inherit independently even though
			// they share a type.
			return new PropertyBase<LineStyle>(owner, _getUnderlineStyle, null, null,
				ValueSource.Source, LineStyle.Single);
		}

		/// <summary>
		/// Gets a strikeout style property.
		/// </summary>
		/// <param name="owner">The parent document part.</param>
		public static IWriteableProperty<LineStyle> GetStrikeoutStyleProperty(
			IDocumentPartBase owner) {
			return new PropertyBase<LineStyle>(owner, _getStrikeoutStyle, null, null,
				ValueSource.Source, LineStyle.Single);
		}

		/// <summary>
		/// Gets a text alignment property.
		/// </summary>
		/// <param name="owner">The parent document part.</param>
		public static IWriteableProperty<TextAlignment> GetTextAlignmentProperty(
			IDocumentPartBase owner) {
			// The default is TextAlignment.Default, which leaves the choice of alignment to
			// whatever reads this value.
			return new PropertyBase<TextAlignment>(owner, _getTextAlignment, null, null,
				ValueSource.Source, TextAlignment.Default);
		}

		/// <summary>
		/// Gets a foreground color property.
		/// </summary>
		/// <param name="owner">The parent document part.</param>
		public static IWriteableProperty<Color> GetForegroundProperty(IDocumentPartBase owner) {
			// The default is default(Color), the zero value of the Color type.
			return new PropertyBase<Color>(owner, _getForeground, null, null, ValueSource.Source,
				default(Color));
		}

		/// <summary>
		/// Gets a background color property.
		/// </summary>
		/// <param name="owner">The parent document part.</param>
		public static IWriteableProperty<Color> GetBackgroundProperty(IDocumentPartBase owner) {
			// Background uses its own accessor, so it inherits apart from the foreground even
			// though both share a type and default.
			return new PropertyBase<Color>(owner, _getBackground, null, null, ValueSource.Source,
				default(Color));
		}

		/// <summary>
		/// Gets a default tabulator property.
		/// </summary>
		/// <param name="owner">The parent document part.</param>
		public static IWriteableProperty<Length> GetDefaultTabulatorProperty(
			IDocumentPartBase owner) {
			// The default is default(Length), the zero value of the Length type.
			return new PropertyBase<Length>(owner, _getDefaultTabulator, null, null,
				ValueSource.Source, default(Length));
		}

		/// <summary>
		/// Gets a line spacing property.
		/// </summary>
		/// <param name="owner">The parent document part.</param>
		public static IWriteableProperty<double> GetLineSpacingProperty(IDocumentPartBase owner) {
			// The default line spacing is 0, and only font size combines with its source value.
			// Line spacing therefore uses an absolute own value and is never added to the source's
			// spacing.
			return new PropertyBase<double>(owner, _getLineSpacing, null, null, ValueSource.Source,
				0);
		}

		/// <summary>
		/// Gets the method to be used in order to retrieve a font name property.
		/// </summary>
		private static readonly Func<IDocumentPartBase, IProperty<string>> _getFontName =
			source => source.FontName;

		/// <summary>
		/// Gets the method to be used in order to retrieve a font size property.
		/// </summary>
		private static readonly Func<IDocumentPartBase, IProperty<float>> _getFontSize =
			source => source.FontSize;

		/// <summary>
		/// Gets the method to be used in order to retrieve a font style property.
		/// </summary>
		private static readonly Func<IDocumentPartBase, IProperty<FontStyle>> _getFontStyle =
			source => source.FontStyle;

		/// <summary>
		/// Gets the method to be used in order to retrieve an underline style property.
		/// </summary>
		private static readonly Func<IDocumentPartBase, IProperty<LineStyle>> _getUnderlineStyle =
			source => source.UnderlineStyle;

		/// <summary>
		/// Gets the method to be used in order to retrieve a strikeout style property.
		/// </summary>
		private static readonly Func<IDocumentPartBase, IProperty<LineStyle>> _getStrikeoutStyle =
			source => source.StrikeoutStyle;

		/// <summary>
		/// Gets the method to be used in order to retrieve a text alignment property.
		/// </summary>
		private static readonly Func<IDocumentPartBase, IProperty<TextAlignment>>
			_getTextAlignment = source => source.TextAlignment;

		/// <summary>
		/// Gets the method to be used in order to retrieve a foreground color property.
		/// </summary>
		private static readonly Func<IDocumentPartBase, IProperty<Color>> _getForeground =
			source => source.Foreground;

		/// <summary>
		/// Gets the method to be used in order to retrieve a background color property.
		/// </summary>
		private static readonly Func<IDocumentPartBase, IProperty<Color>> _getBackground =
			source => source.Background;

		/// <summary>
		/// Gets the method to be used in order to retrieve a default tabulator property.
		/// </summary>
		private static readonly Func<IDocumentPartBase, IProperty<Length>> _getDefaultTabulator =
			source => source.DefaultTabulator;

		/// <summary>
		/// Gets the method to be used in order to retrieve a line spacing property.
		/// </summary>
		private static readonly Func<IDocumentPartBase, IProperty<double>> _getLineSpacing =
			source => source.LineSpacing;

		/// <summary>
		/// Calculates a relative font size.
		/// </summary>
		private static readonly Func<float, float, float> _getRelativeFontSize =
			(sourceValue, ownValue) => sourceValue + ownValue;
	}
}
