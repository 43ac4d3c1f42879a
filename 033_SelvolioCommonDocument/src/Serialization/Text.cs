/*
 * Serializable run of text: its content plus the formatting properties inherited from
 * DocumentPartBase.
 */
using System.Runtime.Serialization;

using Doc = Selvolio.Common.Document.Document;

namespace Selvolio.Common.Document.Serialization
{
    [DataContract()]
    internal class Text : DocumentPartBase
    {
        [DataMember(Name = "content", EmitDefaultValue = false)]
        public string Content { get; set; }

        public Text()
        {
        }

        public Text(string content)
        {
            Content = content;
        }

        public Text(Doc.IText text) : base(text)
        {
            Content = text.Content;
        }

        /// <summary>
        /// Writes back the font style, underline, strikeout, foreground and background through
        /// ApplyProperty, then the content. No other inherited property is applied here.
        /// </summary>
        public void ApplyTo(Doc.IText text)
        {
            ApplyProperty(this.FontStyle, text.FontStyle);
            ApplyProperty(this.UnderlineStyle, text.UnderlineStyle);
            ApplyProperty(this.StrikeoutStyle, text.StrikeoutStyle);
            ApplyProperty(this.Foreground, text.Foreground);
            ApplyProperty(this.Background, text.Background);
            text.Content = this.Content;
        }
    }
}
