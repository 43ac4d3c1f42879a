/*
 * Horizontal sequence of elements, each wrapped in a RowElement with its own vertical alignment,
 * plus row padding and spacing between elements. Add overloads default to Near alignment and
 * reject null.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Selvolio.Common.Document.Core;

namespace Selvolio.Common.Document.Formular
{
    public class Row : IElement
    {
        private readonly List<RowElement> _elements = new List<RowElement>();
        public Margins Padding { get; } = new Margins();

        public IEnumerable<RowElement> Elements
        {
            // The Select projection keeps callers from casting Elements back to the list and
            // changing it.
            get { return _elements.Select(x => x); }
        }

        public Length InterElementSpacing { get; set; }

        public void Add(IElement element)
        {
            Add(element, Alignment.Near);
        }
        public void Add(IElement element, Alignment verticalAlignment)
        {
            Add(new RowElement(element, verticalAlignment));
        }
        public void Add(RowElement rowElement)
        {
            if (rowElement == null)
            {
                throw new ArgumentNullException(nameof(rowElement));
            }
            _elements.Add(rowElement);
        }
        public void AddRange(IEnumerable<IElement> element, Alignment verticalAlignment)
        {
            // A null item throws from the RowElement constructor during enumeration, so items
            // before it may already have been added.
            _elements.AddRange(element.Select(e => new RowElement(e, verticalAlignment)));
        }
    }
}
