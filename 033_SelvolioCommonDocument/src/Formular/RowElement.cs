/*
 * Pairs an element with its vertical alignment inside a Row. The element is required and cannot be
 * changed, while the alignment defaults to Near and can be changed later.
 */
using System;
using Selvolio.Common.Document.Core;

namespace Selvolio.Common.Document.Formular
{
    public class RowElement
    {
        public Alignment VerticalAlignment { get; set; }
        public IElement Element { get; }

        public RowElement(IElement element)
            : this(element, Alignment.Near)
        {

        }

        public RowElement(IElement element, Alignment verticalAlignment)
        {
            VerticalAlignment = verticalAlignment;
            Element = element ?? throw new ArgumentNullException(nameof(element));
        }
    }
}
