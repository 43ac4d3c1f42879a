/*
 * Horizontal gap element whose Size is its width with zero height, recomputed on each read.
 */
using Selvolio.Common.Document.Core;

namespace Selvolio.Common.Document.Formular
{
    public class HorizontalSpace : IElement, IWidth
    {
        public Length Width { get; set; }

        public HorizontalSpace(Length width)
        {
            Width = width;
        }

        public Length2D Size => new Length2D(Width, Length.Zero);
    }
}
