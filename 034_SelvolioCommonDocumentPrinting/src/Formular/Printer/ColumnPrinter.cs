/*
 * Lays out a vertical stack of child elements inside a padded column, each drawn by its own
 * printer from a PrinterFactory, and can split the stack over several calls when space runs out.
 * Each Proceed call clamps the width, starts at the first child not yet done, and for each child
 * tests the fit, prints it and moves the free area down. It stops when a child does not fit or is
 * left unfinished. The flags _isDone and _printedSomethingAlready carry state between calls and
 * decide which border sides each fragment gets.
 */
using Selvolio.Common.Document.Core;
using Selvolio.Common.Document.Formular;
using Selvolio.Common.Document.Formular.Extensions;
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using Rectangle = Selvolio.Common.Document.Core.Rectangle;

namespace Selvolio.Common.Document.Printing.Formular.Printer
{
    class ColumnPrinter : IFormularPartPrinter
    {
        private readonly Column _column;
        /// <summary>
        /// Width bounds applied to the available width; null means no bound on that side.
        /// </summary>
        private readonly Length? MinWidth;
        private readonly Length? MaxWidth;

        /// <summary>
        /// Each element keeps its printer here even after that printer is done; GetCurrent skips
        /// finished printers by their IsDone flag.
        /// </summary>
        private readonly Dictionary<ColumnElement, IFormularPartPrinter> _childrenMap;
        private readonly IFormularPrintHelper _printHelper;

        /// <summary>
        /// Set once a fragment has been returned with a size; together with _isDone it chooses the
        /// border shape.
        /// </summary>
        private bool _printedSomethingAlready = false;
        private bool _isDone = false;
        private ColumnPrinter(Column column, PrinterFactory printerFactory, IFormularPrintHelper printHelper)
        {
            _column = column ?? throw new ArgumentNullException(nameof(column));
            _printHelper = printHelper ?? throw new ArgumentNullException(nameof(printHelper));
            // One printer per element is created up front, so partial progress inside a child
            // survives between Proceed calls.
            _childrenMap = _column.Elements.ToDictionary(c => c,
                c => printerFactory.GetElementPrinter(c.Element));

        }

        public ColumnPrinter(FixedWidthColumn fixedWidthColumn, PrinterFactory printerFactory, IFormularPrintHelper printHelper) : this((Column)fixedWidthColumn, printerFactory, printHelper)
        {
            // Clamping to the same value from both sides makes the column width independent of the
            // available width.
            MinWidth = fixedWidthColumn.Width;
            MaxWidth = fixedWidthColumn.Width;
        }

        public ColumnPrinter(MaxWidthColumn maxWidthColumn, PrinterFactory printerFactory, IFormularPrintHelper printHelper) : this((Column)maxWidthColumn, printerFactory, printHelper)
        {
            // Only an upper bound, so narrower available areas shrink the column.
            MinWidth = null;
            MaxWidth = maxWidthColumn.MaxWidth;

        }

        public bool IsDone => _isDone;

        public Rectangle Proceed(Graphics graphics, Rectangle availableArea, bool isFirstElement)
        {
            if (_isDone)
            {
                return Rectangle.Empty(availableArea.TopLeft);
            }
            var contentRectangle = GetContentRectangle(availableArea);
            var printResults = new List<Rectangle>();
            var somethingPrinted = false;
            // yet is the still free part of the content area; its top moves down as children are
            // printed.
            var yet = contentRectangle;
            while (true)
            {
                var current = GetCurrent();
                if (current == null)
                {
                    // No child is left to print, so the column is complete even if this call
                    // printed nothing.
                    _isDone = true;
                    break;
                }
                var (elem, printer) = current.Value;
                // The child must fit in the remaining area before it is printed; otherwise the
                // rest waits for the next call.
                if (!CanProceed(graphics, yet, isFirstElement,
                        printer, elem.HorizontalAlignment, out var childRectangle))
                {
                    break;
                }
                // Only the first child printed in a call keeps the caller's first-element flag;
                // once something has produced height, later children get false.
                isFirstElement = isFirstElement && !somethingPrinted;
                var result = printer.Proceed(graphics, childRectangle, isFirstElement);
                printResults.Add(result);
                somethingPrinted = somethingPrinted || result.Height > Length.Zero;
                // The free top advances by how far the child's result reaches below it, never
                // backwards: with the free top at 12 and a child ending at 30, rest is 18 and the
                // new top is 30.
                var rest = result.Bottom - yet.Top;

                yet = yet.GetChangedTop(Length.Max(Length.Zero, rest));
                // An unfinished child has used up this area, and later children must wait for it
                // to finish.
                if (!printer.IsDone)
                {
                    break;
                }
                // Spacing is added only after a finished child, before the next one is tried.
                yet = yet.GetChangedTop(_column.InterElementSpacing);
            }
            // Returning empty when nothing fitted and the column is unfinished tells the caller
            // this area was not used, and no border is drawn.
            if (!somethingPrinted && !_isDone)
            {
                return Rectangle.Empty(availableArea.TopLeft);
            }
            else
            {
                //do the maths
                var requiredHeight = printResults.Any() ? printResults.Select(r => r.Bottom).Max() - availableArea.Top + _column.Padding.Bottom : _column.Padding.Vertical;
                var usedAreaRectangle = new Rectangle(availableArea.TopLeft, contentRectangle.Width + _column.Padding.Horizontal, requiredHeight);
                // This runs after _isDone is updated and before _printedSomethingAlready is set,
                // because both flags pick the border sides for this fragment.
                DrawBorderIfNecessary(graphics, usedAreaRectangle);
                _printedSomethingAlready = true;
                return usedAreaRectangle;
            }
        }

        private Rectangle GetContentRectangle(Rectangle availableArea)
        {

            var innerWidth = availableArea.Width.MinMax(MinWidth, MaxWidth);
            var innerHeight = availableArea.Height;
            return new Rectangle(availableArea.TopLeft, innerWidth, innerHeight).RemoveMargins(_column.Padding);
        }

        private Rectangle GetChildRectangle(Graphics graphics, IFormularPartPrinter childPrinter,
            Alignment childAlignment, Rectangle availableChildArea)
        {
            // The child gets the width it asks for, is shifted by its alignment, and receives the
            // whole remaining height.
            var reqSize = childPrinter.RequiredSize(graphics, availableChildArea.Width);
            return new Rectangle
                (
                    availableChildArea.TopLeft.TranslateX(
                        GetStartX(availableChildArea.Width, reqSize.X, childAlignment)),
                    reqSize.X, availableChildArea.Height);
        }

        /// <summary>
        /// Returns the x offset of part inside totalLength: Center with 100 and 40 gives 30, Far
        /// gives 60. Near, Unset, Fill and other values give zero.
        /// </summary>
        private Length GetStartX(Length totalLength, Length part, Alignment alignment)
        {
            switch (alignment)
            {
                case Alignment.Unset:
                case Alignment.Near:
                    return Length.Zero;
                case Alignment.Center:
                    return 0.5 * (totalLength - part);
                case Alignment.Far:
                    return totalLength - part;
                case Alignment.Fill:
                default:
                    return Length.Zero;
            }
        }


        /// <summary>
        /// Draws a full rectangle when the column fits in one call, an open top for the last of
        /// several fragments, an open bottom for the first, and only the two sides for a middle
        /// fragment.
        /// </summary>
        private void DrawBorderIfNecessary(Graphics graphics, Rectangle usedAreaRectangle)
        {
            if (_column.HasBorder())
            {
                if (!_printedSomethingAlready && _isDone)
                {
                    _printHelper.DrawRectangle(graphics, usedAreaRectangle,
                        _column.Border.Thickness,
                        _column.Border.Color.Value);
                }
                else if (_printedSomethingAlready && _isDone)
                {
                    _printHelper.DrawPath(graphics,
                        new[] {
                            usedAreaRectangle.TopRight,
                            usedAreaRectangle.BottomRight,
                            usedAreaRectangle.BottomLeft,
                            usedAreaRectangle.TopLeft
                        }, _column.Border.Thickness, _column.Border.Color.Value);
                }
                else if (!_printedSomethingAlready && !_isDone)
                {
                    _printHelper.DrawPath(graphics, new[] {
                                    usedAreaRectangle.BottomLeft,
                                    usedAreaRectangle.TopLeft,
                                    usedAreaRectangle.TopRight,
                                    usedAreaRectangle.BottomRight}, _column.Border.Thickness, _column.Border.Color.Value);
                }
                else
                {
                    _printHelper.DrawPath(graphics, new[]{
                                    usedAreaRectangle.TopLeft,
                                    usedAreaRectangle.BottomLeft}, _column.Border.Thickness, _column.Border.Color.Value);
                    _printHelper.DrawPath(graphics,
                        new[] {
                            usedAreaRectangle.TopRight,
                            usedAreaRectangle.BottomRight
                        }, _column.Border.Thickness, _column.Border.Color.Value);
                }
            }
        }

        private (ColumnElement, IFormularPartPrinter)? GetCurrent()
        {
            // When every printer is done, FirstOrDefault yields a default pair whose Value is
            // null, which is mapped to null.
            var first = _childrenMap.FirstOrDefault(p => !p.Value.IsDone);
            return first.Value == null ? (ValueTuple<ColumnElement, IFormularPartPrinter>?)null : (first.Key, first.Value);
        }

        public Length2D RequiredSize(Graphics graphics, Length availableWidth)
        {
            var internalWidth = availableWidth.MinMax(MinWidth, MaxWidth) - _column.Padding.Horizontal;
            var subRequiredSizes = _childrenMap.Values.Select(p => p.RequiredSize(graphics, internalWidth))
                .ToArray();

            // Heights are summed with spacing only between neighbours: children of 10, 20 and 5
            // with spacing 2 need 39 before padding. No children need zero.
            var requiredHeight = subRequiredSizes.Any()
                ? subRequiredSizes.Select(s => s.Y).Sum() +
                  _column.InterElementSpacing *
                  (subRequiredSizes.Count() - 1)
                : Length.Zero;

            return new Length2D(internalWidth, requiredHeight) + _column.Padding.Size;

        }

        public bool CanProceed(Graphics graphics, Rectangle availableArea, bool isFirstElement)
        {
            var current = GetCurrent();
            // A finished column always reports it can proceed, since Proceed then just returns an
            // empty rectangle.
            if (_isDone)
            {
                return true;
            }
            var contentRect = GetContentRectangle(availableArea);
            if (current.HasValue)
            {
                // Delegates the fit test to the next unfinished child, using the same child
                // rectangle Proceed would print into.
                return CanProceed(graphics, contentRect, isFirstElement, current.Value.Item2, current.Value.Item1.HorizontalAlignment, out _);
            }
            else
            {
                // Reached when every child has finished but Proceed has not yet marked the column
                // done.
                return availableArea.CanInclude(_column.Padding.Size); // still we need to be able to draw any borders
            }
        }

        private bool CanProceed(Graphics graphics, Rectangle availableContentArea, bool isFirstElement, IFormularPartPrinter printer,
        Alignment alignment, out Rectangle childRectangle)
        {
            childRectangle = GetChildRectangle(graphics, printer, alignment,
                availableContentArea);
            return printer.CanProceed(graphics, childRectangle, isFirstElement);
        }


    }


}
