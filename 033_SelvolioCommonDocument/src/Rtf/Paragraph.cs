/*
 * Holds a block of text with an optional style; Content never returns null, and ToString previews
 * at most the first 100 characters.
 */
using System;

namespace Selvolio.Common.Document.Rtf
{
    public class Paragraph
    {
        private string _content;

        public Style Style { get; set; }

        public string Content
        {
            get => this._content ?? "";
            set => this._content = value;
        }

        public override string ToString()
        {
            string startContent = !string.IsNullOrEmpty(this._content) ? this._content.Substring(0, Math.Min(100, this._content.Length)) : "";
            return $"Paragraph ({startContent})";
        }
    }
}
