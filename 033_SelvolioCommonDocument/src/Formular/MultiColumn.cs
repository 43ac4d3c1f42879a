/*
 * Places fixed-width columns side by side. The columns are copied into an array once, so later
 * changes to the source sequence do not affect this group. Width is the sum of the column widths.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Selvolio.Common.Document.Core;

namespace Selvolio.Common.Document.Formular
{
    public class MultiColumn : IElement
    {
        private readonly FixedWidthColumn[] _columns;
        public FixedWidthColumn this[int index] => _columns[index];
        public IEnumerable<FixedWidthColumn> Columns => _columns.AsEnumerable();
        public Length Width => Columns.Select(c => c.Width).Sum();

        public MultiColumn(IEnumerable<FixedWidthColumn> columns)
        {
            _columns = columns.ToArray();
        }

        public Length DistanceToLeftEdge(FixedWidthColumn column)
        {
            if (column == null)
            {
                throw new ArgumentNullException(nameof(column));
            }
            if (!Columns.Contains(column))
            {
                throw new ArgumentException("column not part of this", nameof(column));
            }
            // Sums the widths of the columns before the first one equal to the argument. For
            // example, with widths 20, 30 and 50 mm, the distance to the third column is 50 mm.
            return _columns.TakeWhile(c => !column.Equals(c)).Select(c => c.Width).Sum();
        }
    }
}
