/*
 * Pairs one element with its horizontal alignment in a column. The element is fixed at
 * construction, and the alignment can change later.
 */
namespace Selvolio.Common.Document.Formular
{
    public class ColumnElement
    {
        public Core.Alignment HorizontalAlignment { get; set; }

        public IElement Element { get; }

        public ColumnElement(IElement element, Core.Alignment horizontalAlignment)
        {
            this.HorizontalAlignment = horizontalAlignment;
            // Rejects null, so every ColumnElement has an element. The one-argument constructor
            // uses Near.
            this.Element = element ?? throw new System.ArgumentNullException(nameof(element));
        }

        public ColumnElement(IElement element)
            : this(element, Core.Alignment.Near)
        {
        }
    }
}
