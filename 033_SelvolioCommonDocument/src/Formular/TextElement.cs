/*
 * Base for text elements, holding text, font, color and alignment. Padding is each element's own
 * instance, which can be filled but not replaced.
 */
using System.Drawing;
using Selvolio.Common.Document.Core;
using Color = Selvolio.Common.Document.Core.Color;

namespace Selvolio.Common.Document.Formular 
{
    public abstract class TextElement : IElement
    {
        public TextAlignment TextAlignment { get; set; }
        public Font Font { get; set; }
        public Color Color { get; set; }
        public string Text { get; set; }
        public Margins Padding { get; } = new Margins();
    }
}
