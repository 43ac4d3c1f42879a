/*
 * Builds an ordered vertical list of elements, with spacing between them, padding and a border.
 * Each element is wrapped in a ColumnElement that records its horizontal alignment. Elements stay
 * in the order they were added. The one-argument Add and AddRange use Near alignment.
 */
using Selvolio.Common.Document.Core;
using System;
using System.Collections.Generic;
using System.Linq;

namespace Selvolio.Common.Document.Formular
{
    public abstract class Column : IElement, IBorder
    {
        private readonly List<ColumnElement> _elements = new List<ColumnElement>();

        public IEnumerable<ColumnElement> Elements
        {
            // The projection hands out a lazy view instead of the list, so callers cannot change
            // it, yet it still shows later additions.
            get { return _elements.Select(x => x); }
        }

        public Length InterElementSpacing { get; set; }



        public void Add(IElement element)
        {
            Add(element, Core.Alignment.Near);
        }

        public void Add(IElement element, Core.Alignment horizontalAlignment)
        {
            this.Add(new ColumnElement(element, horizontalAlignment));
        }

        public void Add(ColumnElement columnElement)
        {
            if (columnElement == null)
                throw new ArgumentNullException(nameof(columnElement));

            _elements.Add(columnElement);
        }



        public void AddRange(IEnumerable<IElement> element)
        {
            // A null collection fails in Select, and a null item fails in the ColumnElement
            // constructor while AddRange enumerates.
            _elements.AddRange(element.Select(e => new ColumnElement(e)));
        }

        public Margins Padding { get; } = new Margins();
        public ContainerBorder Border { get; } = new ContainerBorder();
    }

}
