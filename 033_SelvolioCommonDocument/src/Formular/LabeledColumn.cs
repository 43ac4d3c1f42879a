/*
 * Column element with a side label. The label's width, spacing, text and style sit next to a
 * FixedWidthColumn that holds the content. That column is created once with the given width, so
 * changing LabelWidth or LabelSpacing later does not resize it.
 */
using Selvolio.Common.Document.Core;
using System.Drawing;
using Color = Selvolio.Common.Document.Core.Color;

namespace Selvolio.Common.Document.Formular
{
    public class LabeledColumn : IElement
    {
        public Length LabelWidth { get; set; }
        public string LabelText { get; set; }
        public Color LabelBackground { get; set; }
        public Color LabelColor { get; set; }
        public Font LabelFont { get; set; }
        public Length LabelSpacing { get; set; }
        public FixedWidthColumn Content { get; }

        public LabeledColumn(Length labelWidth, Length labelSpacing, Length columnWidth)
        {
            LabelWidth = labelWidth;
            LabelSpacing = labelSpacing;
            Content = new FixedWidthColumn(columnWidth);
        }
    }
}
