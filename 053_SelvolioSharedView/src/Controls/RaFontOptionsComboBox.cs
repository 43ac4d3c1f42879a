/*
 * A combo box whose default items are each pairing of normal or bold weight with normal or italic
 * style, each wrapped in a FontOptions value. The static constructor installs that sequence as the
 * default ItemsSource for this type. FontOptions compares by weight and style, so items built
 * separately still count as equal. FontOptionsToDisplayTextConverter is a plain dependency
 * property with no change callback.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows;
using System.Windows.Data;
using Infragistics.Controls.Editors;

namespace Selvolio.Shared.View.Controls {
    public class RaFontOptionsComboBox : RaComboBox {
        private static readonly FontStyle[] availableFontStyles = new[] { FontStyles.Normal, FontStyles.Italic };
        private static readonly FontWeight[] availableFontWeights = new[] { FontWeights.Normal, FontWeights.Bold };

        public static readonly DependencyProperty FontOptionsToDisplayTextConverterProperty =
            DependencyProperty.Register("FontOptionsToDisplayTextConverter", typeof(IValueConverter), typeof(RaFontOptionsComboBox), new PropertyMetadata(null));

        static RaFontOptionsComboBox() {
            DefaultStyleKeyProperty.OverrideMetadata(typeof(RaFontOptionsComboBox), new FrameworkPropertyMetadata(typeof(RaFontOptionsComboBox)));
            // Overriding the metadata makes the list a type-wide default rather than a
            // per-instance assignment, and an ItemsSource set locally still replaces it.
            ComboEditorBase<ComboEditorItem, ComboEditorItemControl>.ItemsSourceProperty.OverrideMetadata(typeof(RaFontOptionsComboBox),
                new FrameworkPropertyMetadata(BuildItemsList()));
        }

        public IValueConverter FontOptionsToDisplayTextConverter {
            get { return (IValueConverter)GetValue(FontOptionsToDisplayTextConverterProperty); }
            set { SetValue(FontOptionsToDisplayTextConverterProperty, value); }
        }

        /// <summary>
        /// Weight is the outer loop, so items come out as Normal/Normal, Normal/Italic,
        /// Bold/Normal, Bold/Italic. The query is deferred, so each enumeration creates new
        /// FontOptions objects.
        /// </summary>
        private static IEnumerable<FontOptions> BuildItemsList() {
            return availableFontWeights
                .SelectMany(weight => availableFontStyles.Select(style => new FontOptions {
                    FontWeight = weight,
                    FontStyle = style,
                }));
        }
    }

    public class FontOptions : IEquatable<FontOptions> {
        public FontStyle FontStyle { get; set; }
        public FontWeight FontWeight { get; set; }

        public bool Equals(FontOptions other) {
            if (other == null) return false;
            if (ReferenceEquals(this, other)) return true;
            return FontStyle.Equals(other.FontStyle) && FontWeight.Equals(other.FontWeight);
        }

        public override bool Equals(object obj) {
            if (!(obj is FontOptions)) {
                return false;
            }
            return Equals((FontOptions)obj);
        }

        /// <summary>
        /// Combines both property hashes so that options equal under Equals also hash alike.
        /// </summary>
        public override int GetHashCode() {
            return (FontStyle.GetHashCode() * 397) ^ FontWeight.GetHashCode();
        }
    }
}
