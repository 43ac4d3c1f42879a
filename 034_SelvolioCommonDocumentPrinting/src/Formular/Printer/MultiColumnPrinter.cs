/*
 * Prints several fixed-width columns side by side, each through its own child printer from the
 * factory, placed by shifting the shared area's left edge by that column's distance from the
 * multi-column's left edge. Until something has printed, every column must be able to start; after
 * that, one unfinished column making progress is enough. The part is done once every child is
 * done, and each call returns a rectangle from the area's top-left down to the lowest bottom of
 * what the columns printed.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using Selvolio.Common.Document.Core;
using Selvolio.Common.Document.Formular;
using Rectangle = Selvolio.Common.Document.Core.Rectangle;

namespace Selvolio.Common.Document.Printing.Formular.Printer
{
    internal class MultiColumnPrinter : IFormularPartPrinter
    {
        private readonly MultiColumn _multiColumn;
        private readonly Dictionary<FixedWidthColumn, IFormularPartPrinter> _childPrinter;
        /// <summary>
        /// Set on the first call in which any column printed; it switches CanProceed from requiring
        /// all columns to requiring any unfinished one.
        /// </summary>
        private bool _printedSomething;

        public MultiColumnPrinter(MultiColumn multiColumn, PrinterFactory printerFactory)
        {
            _multiColumn = multiColumn ?? throw new ArgumentNullException(nameof(multiColumn));
            _childPrinter = _multiColumn.Columns.ToDictionary(c => c, c => printerFactory.GetElementPrinter(c));
        }

        #region IFormularPartPrinter members

        public bool IsDone => _childPrinter.Values.All(p => p.IsDone);

        public bool CanProceed(Graphics graphics, Rectangle availableArea, bool isFirstElement)
        {
            if (!_printedSomething)
            {
                return _childPrinter.All(kvp => kvp.Value.CanProceed(graphics, GetAvailableAreForInternalColumn(availableArea, kvp.Key), isFirstElement));
            }

            return _childPrinter.Where(kvp => !kvp.Value.IsDone).Any(kvp => kvp.Value.CanProceed(graphics, GetAvailableAreForInternalColumn(availableArea, kvp.Key), isFirstElement));
        }

        public Rectangle Proceed(Graphics graphics, Rectangle availableArea, bool isFirstElement)
        {
            if (IsDone)
            {
                return Rectangle.Empty(availableArea.TopLeft);
            }

            var rectangles = _childPrinter.Where(kvp => !kvp.Value.IsDone).Select(kvp => kvp.Value.Proceed(graphics, GetAvailableAreForInternalColumn(availableArea, kvp.Key), isFirstElement)).ToArray();

            // If no column printed anything, an empty rectangle is returned and the stricter
            // all-columns rule stays in force.
            if (rectangles.All(r => r.IsEmpty))
            {
                return Rectangle.Empty(availableArea.TopLeft);
            }

            _printedSomething = true;
            var onlyNotEmpty = rectangles.GetOuterRectangle();

            return Rectangle.CreateFrom(availableArea.TopLeft, onlyNotEmpty.BottomLeft);
        }

        public Length2D RequiredSize(Graphics graphics, Length availableWidth)
        {
            // Each column is measured at its own fixed width, not the offered width; widths are
            // summed and the tallest height wins, so 50x20 and 30x35 give 80x35.
            var sizes = _childPrinter.Select(kvp => kvp.Value.RequiredSize(graphics, kvp.Key.Width)).ToArray();

            var sumWidth = sizes.Select(s => s.X).Sum();
            var height = sizes.Select(s => s.Y).Max();

            return new Length2D(sumWidth, height);
        }

        #endregion

        private Rectangle GetAvailableAreForInternalColumn(Rectangle availableArea, FixedWidthColumn internalColumn)
        {
            return availableArea.GetChangedLeft(_multiColumn.DistanceToLeftEdge(internalColumn));
        }
    }
}
