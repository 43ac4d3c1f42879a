/*
 * Describes text formatting as a chain of styles: each property returns its own value once set,
 * otherwise asks the style it is based on, and a style without a parent falls back to a shared
 * built-in default of Arial, 10 points, black, left aligned, and not bold, italic or underlined.
 * StyleProperty records whether a value was ever assigned, which is what decides between own and
 * inherited values. GetFont turns the resolved values into a System.Drawing font.
 */
using System;
using Selvolio.Common.Document.Core;

namespace Selvolio.Common.Document.Rtf
{
    public class Style
    {
        private const string _defaultFontname = "Arial";
        private const double _defaultFontSize = 10.0f;
        private const bool _defaultBold = false;
        private const bool _defaultItalic = false;
        private const bool _defaultUnderline = false;
        private static readonly Color _defaultForegroundColor = Color.Black;
        private const TextAlignment _defaultTextAlignment = TextAlignment.Left;

        /// <summary>
        /// Created on first use and shared by every style that has no parent.
        /// </summary>
        private static Style? _defaultStyle;

        private Style? _basedOn;

        private StyleProperty<string> _fontName;
        private StyleProperty<int> _internalFontSizeInHalf;
        private StyleProperty<bool> _bold;
        private StyleProperty<bool> _italic;
        private StyleProperty<bool> _underline;
        private StyleProperty<Color> _foregroundColor;
        private StyleProperty<TextAlignment> _alignment;

        /// <summary>
        /// The default sets every property itself, so its getters never follow BasedOn, which for
        /// it would return the same instance.
        /// </summary>
        private static Style DefaultStyle { get { if (_defaultStyle == null) { _defaultStyle = GetDefaultStyle(); } return _defaultStyle; } }

        public string Name { get; set; }
        public Style BasedOn { get => _basedOn ?? DefaultStyle; private set => _basedOn = value; }

        public string FontName { get => _fontName.IsSet ? _fontName.Value : this.BasedOn.FontName; set => _fontName.Value = value; }
        public double FontSize
        {
            // The size is kept in half points and halved on read, so only multiples of 0.5 come
            // back.
            get => _internalFontSizeInHalf.IsSet ? 1.0 * _internalFontSizeInHalf.Value / 2.0 : this.BasedOn.FontSize;
            set
            {
                if (value <= 0)
                {
                    throw new ArgumentException("FopntSize must be positive");
                }

                // Setting 10.3 stores round(20.6) = 21 and reads back 10.5; Math.Round rounds
                // halves to even, so 10.25 stores 20 and reads back 10.0.
                var sizeInHalf = Math.Round(value * 2);
                _internalFontSizeInHalf.Value = (int) sizeInHalf;
            }
        }
        public bool Bold { get => _bold.IsSet ? _bold.Value : this.BasedOn.Bold; set => _bold.Value = value; }
        public bool Italic { get => _italic.IsSet ? _italic.Value : this.BasedOn.Italic; set => _italic.Value = value; }
        public bool Underline { get => _underline.IsSet ? _underline.Value : this.BasedOn.Underline; set => _underline.Value = value; }
        public Color ForegroundColor { get => _foregroundColor.IsSet ? _foregroundColor.Value : this.BasedOn.ForegroundColor; set => _foregroundColor.Value = value; }
        public TextAlignment Alignment { get => _alignment.IsSet ? _alignment.Value : this.BasedOn.Alignment; set => _alignment.Value = value; }

        public Style()
        {
            Init("", null);
        }

        public Style(string name) 
        {
            Init(name, null);
        }

        public Style(string name, Style? parent)
        {
            Init(name, parent);
        }

        private void Init(string name, Style? parent)
        {
            this.Name = name;
            this._basedOn = parent;

            _fontName = new StyleProperty<string>();
            _internalFontSizeInHalf = new StyleProperty<int>();
            _bold = new StyleProperty<bool>();
            _italic = new StyleProperty<bool>();
            _underline = new StyleProperty<bool>();
            _foregroundColor = new StyleProperty<Color>();
            _alignment = new StyleProperty<TextAlignment>();
        }

        public override string ToString()
        {
            return (!string.IsNullOrWhiteSpace(Name) ? Name + ", " : "") + FontName + ", " + FontSize.ToString();
        }

        private static Style GetDefaultStyle()
        {
            return new Style
            {
                FontName = _defaultFontname,
                FontSize = _defaultFontSize,
                Bold = false,
                Italic = false,
                Underline = false,
                ForegroundColor = _defaultForegroundColor,
                Alignment = TextAlignment.Left
            };
        }

        public System.Drawing.Font GetFont()
        {
            var fontStyle = System.Drawing.FontStyle.Regular;
            
            if(Bold)
            {
                fontStyle |= System.Drawing.FontStyle.Bold;
            }

            if(Italic)
            { 
                fontStyle |= System.Drawing.FontStyle.Italic;
            }

            if(Underline)
            {
                fontStyle |= System.Drawing.FontStyle.Underline;
            }

            return new System.Drawing.Font(FontName, (float) FontSize, fontStyle);
        }

        /// <summary>
        /// None means no explicit alignment, for which the RTF writer emits no alignment word;
        /// Center shares its value with Centered.
        /// </summary>
        public enum TextAlignment
        {
            None,
            Left,
            Right,
            Centered,
            Center = Centered,
            Justified
        }

        private class StyleProperty<T>
        {
            private T _propertyValue = default;

            public bool IsSet { get; set; }
            /// <summary>
            /// Assigning any value, even the type's default, marks the property as set, and nothing
            /// clears IsSet again, so a property once set no longer inherits from BasedOn.
            /// </summary>
            public T Value { get => _propertyValue;
                set
                {
                    _propertyValue = value;
                    IsSet = true;
                }
            }

            public StyleProperty()
            {
                IsSet = false;
            }
        }
    }
}
