/*
 * Flexible-height text element that adds a background color.
 */
using Selvolio.Common.Document.Core;

namespace Selvolio.Common.Document.Formular
{
    public class TextBox : FlexibleHeightTextElemet
    {
        public Color Background { get; set; }
    }
}
