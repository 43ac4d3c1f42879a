/*
 * Line element whose Size is its length by its thickness. Size is recomputed on each read, so
 * later changes to Length or Thickness show up.
 */
using Selvolio.Common.Document.Core;

namespace Selvolio.Common.Document.Formular
{
    public class HorizontalLine : IElement
    {
        public Length Length { get; set; }
        public Length2D Size => new Length2D(Length, Thickness);
        public Length Thickness { get; set; }
        public Color Color { get; set; }

        public HorizontalLine(Length length, Length thickness, Color color)
        {
            Length = length;
            Thickness = thickness;
            Color = color;
        }
    }
}
