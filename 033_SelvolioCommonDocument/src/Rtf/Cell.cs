/*
 * Holds one table cell for RTF output: its text, its horizontal alignment and how many columns it
 * covers. Content never reads as null, because a null field comes back as an empty string; in that
 * case ToString falls back to the type name.
 */
using System;


namespace Selvolio.Common.Document.Rtf
{
    public class Cell
    {
        private string _content;
        private Style.TextAlignment _alignment;
        private int _columnSpan;
        public string Content
        {
            get => this._content ?? String.Empty;
            set => this._content = value;
        }

        public Style.TextAlignment Alignment { get => _alignment; set => _alignment = value; }
        public int ColumnSpan
        {
            get => _columnSpan; set
            {
                // A span of 0 or below throws ArgumentException and leaves the previous span in
                // place.
                if (value < 1)
                    throw new ArgumentException("Columnspan must be positive");

                _columnSpan = value;
            }
        }

        public Cell() : this(String.Empty, 1, Style.TextAlignment.None) { }
        /// <summary>
        /// Starts from the parameterless defaults (span 1, alignment None) and then sets Content
        /// through the property, so a null argument is stored and later read back as an empty
        /// string.
        /// </summary>
        public Cell(string content) : this()
        {
            this.Content = content;
        }

        public Cell(string content, int columnSpan = 1, Style.TextAlignment alignment = Style.TextAlignment.None)
        {
            this._content = content;
            this._columnSpan = columnSpan;
            this._alignment = alignment;
        }

        public override string ToString()
        {
            if (_content != null)
            {
                return _content;
            }

            return base.ToString();
        }
    }
}
