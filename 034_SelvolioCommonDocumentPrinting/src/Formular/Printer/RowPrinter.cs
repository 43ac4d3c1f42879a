/*
 * Prints a row's elements side by side in a single call. It measures every child, and if the whole
 * row including padding fits the offered area, it prints each child from left to right. Otherwise
 * it prints nothing and returns an empty rectangle. A row is never split and is done after its
 * first successful print.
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
    internal class RowPrinter : IFormularPartPrinter
    {
        private readonly Row _row;
        /// <summary>
        /// One child printer per row element, keyed by the element so measured sizes and alignment
        /// can be matched back to it.
        /// </summary>
        private readonly Dictionary<RowElement, IFormularPartPrinter> _childrenMap;
        private bool _isDone;

        public RowPrinter(Row row, PrinterFactory printerFactory)
        {
            _row = row ?? throw new ArgumentNullException(nameof(row));
            _childrenMap = row.Elements.ToDictionary(c => c, c => printerFactory.GetElementPrinter(c.Element));
        }

        public bool IsDone => _isDone;

        public bool CanProceed(Graphics graphics, Rectangle availableArea, bool isFirstElement)
        {
            return CanProceedInternal(graphics, availableArea, out _);
        }

        private bool CanProceedInternal(Graphics graphics, Rectangle availableArea, out Dictionary<RowElement, Length2D> requiredSizes)
        {
            return availableArea.CanInclude(RequiredSizeInternal(graphics, out requiredSizes));
        }

        public Rectangle Proceed(Graphics graphics, Rectangle availableArea, bool isFirstElement)
        {
            if (IsDone)
            {
                return Rectangle.Empty(availableArea.TopLeft);
            }

            if (!CanProceedInternal(graphics, availableArea, out var requiredSizes))
            {
                return Rectangle.Empty(availableArea.TopLeft);
            }

            var strippedArea = availableArea.RemoveMargins(_row.Padding);
            var maximumHeight = requiredSizes.Any() ? requiredSizes.Values.Select(s => s.Y).Max() : Length.Zero;
            var currentArea = strippedArea.TopLeft;
            var childRectangles = new List<Rectangle>();
            foreach (var columnElement in _row.Elements)
            {
                var thisSize = requiredSizes[columnElement];

                // Shorter children are shifted down within the row height: with a tallest child of
                // 20 and this one of 12, Bottom moves it 8 and Center moves it 4. Top and any
                // other value leave it in place.
                var topLeftWithVerticalCorrection = columnElement.VerticalAlignment switch
                {
                    Alignment.Bottom => currentArea.TranslateY(maximumHeight - thisSize.Y),
                    Alignment.Center => currentArea.TranslateY(0.5 * (maximumHeight - thisSize.Y)),
                    _ => currentArea
                };

                var actualPrintedRectangle = _childrenMap[columnElement].Proceed(graphics, new Rectangle(topLeftWithVerticalCorrection, thisSize), isFirstElement);
                childRectangles.Add(actualPrintedRectangle);

                // The cursor advances by the width actually printed, not the measured width, plus
                // the spacing between elements.
                currentArea = currentArea.TranslateX(actualPrintedRectangle.Width + _row.InterElementSpacing);
            }

            // If the children's outer rectangle is null, an empty rectangle at the start of the
            // inner area is used instead; the padding is then added back around the result.
            var result = childRectangles.GetOuterRectangle() ?? Rectangle.Empty(strippedArea.TopLeft);
            _isDone = true;
            return result.AddMargin(_row.Padding);
        }

        public Length2D RequiredSize(Graphics graphics, Length availableWidth)
        {
            return RequiredSizeInternal(graphics, out _);
        }

        private Length2D RequiredSizeInternal(Graphics graphics, out Dictionary<RowElement, Length2D> requiredSizes)
        {
            // Children are measured against a one-kilometre width, so the offered width does not
            // limit them. For example, widths 30 and 40 with spacing 5 and heights 10 and 18 give
            // 75x18 before padding is added.
            requiredSizes = _row.Elements.ToDictionary(e => e, e => _childrenMap[e].RequiredSize(graphics, Length.Kilometer));

            var neededWidth = requiredSizes.Any()
                ? requiredSizes.Values.Select(s => s.X).Sum() + _row.InterElementSpacing * (requiredSizes.Count - 1)
                : Length.Zero;
            var neededHeight = requiredSizes.Any() ? requiredSizes.Values.Select(s => s.Y).Max() : Length.Zero;

            return new Length2D(neededWidth, neededHeight) + _row.Padding.Size;
        }
    }
}
