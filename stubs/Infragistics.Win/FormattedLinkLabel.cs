// Stand-in for Infragistics.Win.FormattedLinkLabel (Infragistics WinForms, not served here): own code, written from the callers.
using System;
using System.Drawing;
using System.Text.RegularExpressions;
using System.Windows.Forms;

namespace Infragistics.Win.FormattedLinkLabel
{
    /// <summary>Formatted (HTML-like) text; its plain text drops the tags.</summary>
    public class ParsedFormattedTextValue
    {
        public enum ValueType { FormattedText, PlainText }

        public ParsedFormattedTextValue(string formattedText) { FormattedText = formattedText ?? ""; }

        public string FormattedText { get; }

        public static ParsedFormattedTextValue Parse(object value, ValueType valueType, out Exception error)
        {
            // error stays null for any input, even ill-formed markup, whereas Infragistics' parser
            // reports such text through it.
            error = null;
            string text = value as string ?? (value as ParsedFormattedTextValue)?.FormattedText ?? value?.ToString() ?? "";
            return new ParsedFormattedTextValue(valueType == ValueType.PlainText ? System.Net.WebUtility.HtmlEncode(text) : text);
        }

        public string GetText(bool plainText)
        {
            if (!plainText) return FormattedText;
            string text = Regex.Replace(FormattedText, "<br ?/?>", Environment.NewLine, RegexOptions.IgnoreCase);
            return System.Net.WebUtility.HtmlDecode(Regex.Replace(text, "<[^>]*>", ""));
        }

        public Size CalcSize(Control control, ref AppearanceData appearance, int maxWidth)
        {
            // The appearance argument is not used: the size comes from the control's font and the
            // tag-free text only.
            Font font = control?.Font ?? Control.DefaultFont;
            Size size = TextRenderer.MeasureText(GetText(true), font);
            return maxWidth > 0 && size.Width > maxWidth ? new Size(maxWidth, size.Height) : size;
        }

        public override string ToString() => FormattedText;
    }

    public class FormattedTextUIElement : UIElement
    {
        public FormattedTextUIElement(UIElement parent) : base(parent) { }
        public ParsedFormattedTextValue Value { get; set; }
    }
}

namespace Infragistics.Win
{
    using Infragistics.Win.FormattedLinkLabel;

    public class ImageAndFormattedTextUIElement : ImageAndTextUIElement
    {
        public ImageAndFormattedTextUIElement(UIElement parent) : base(parent)
        {
            TextElement = new FormattedTextUIElement(this);
            ImageElement = new ImageUIElement(this, null);
        }
        public ParsedFormattedTextValue Value
        {
            get => TextElement.Value;
            set => TextElement.Value = value;
        }
        public FormattedTextUIElement TextElement { get; }
        public ImageUIElement ImageElement { get; }
    }

    public class ImageAndFormattedTextUIElementEx : ImageAndFormattedTextUIElement
    {
        public ImageAndFormattedTextUIElementEx(UIElement parent) : base(parent) { }
    }
}
