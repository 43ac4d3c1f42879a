/*
 * Keeps an ordered list of table cells and maps a column position to the cell covering it, taking
 * column spans into account. A row may carry its own style and border setting, which the RTF
 * writer uses in place of the table's defaults.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using Selvolio.Common.Document.Core;

namespace Selvolio.Common.Document.Rtf
{
    public class Row : IEnumerable<Cell>
    {
        private readonly List<Cell> _allCells;

        private Style _style;

        public Style Style
        {
            get => _style;
            set => _style = value;
        }

        public bool IsHeader { get; set; }
        public BorderLocations? Border { get; set; }

        public Row()
            : this(Enumerable.Empty<Cell>())
        {
            this._allCells = new List<Cell>();
        }

        public Row(IEnumerable<Cell> cells, Style? style = null)
        {
            this._allCells = new List<Cell>(cells);
            this._style = style;
        }

        public Row(IEnumerable<string> allEntries, Style? style = null)
            : this(allEntries.Select(s => new Cell(s)), style)
        {
        }

        public void Clear()
        {
            this._allCells.Clear();
        }

        public void Add(Cell cell)
        {
            if (cell == null)
            {
                throw new ArgumentNullException(nameof(cell));
            }

            this._allCells.Add(cell);
        }

        /// <summary>
        /// Walks the cells, adding each span to a running end column; the first cell whose end
        /// reaches the index covers it. With spans 2 and 1, positions 0 and 1 give the first cell,
        /// 2 gives the second, and 3 or more give null.
        /// </summary>
        public Cell? GetCellFromPosition(int index)
        {
            if (index < 0)
            {
                return null;
            }

            int currentPosition = -1;
            foreach (var cell in this._allCells)
            {
                currentPosition += cell.ColumnSpan;
                if (currentPosition >= index)
                {
                    return cell;
                }
            }

            return null;
        }

        public IEnumerator<Cell> GetEnumerator()
        {
            return _allCells.GetEnumerator();
        }

        IEnumerator IEnumerable.GetEnumerator()
        {
            return _allCells.GetEnumerator();
        }
    }
}
