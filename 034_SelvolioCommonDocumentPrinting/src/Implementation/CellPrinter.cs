/*
 * Prints one table cell by wrapping the printer of its content in the cell's padding and the
 * content's margins. Each measurement asks the content printer and adds the padding and margin
 * sizes, while Initialize subtracts them before passing the size on and then checks that the
 * content fits. Proceed draws the optional background over the whole cell, aligns the content
 * inside the inner area and draws it. Subclasses decide only whether the background is drawn.
 */
using System;
using System.Drawing;
using Selvolio.Common.Document.Core;
using Selvolio.Common.Document.Document;
using Selvolio.Common.Document.Printing.Core;
using Rectangle = Selvolio.Common.Document.Core.Rectangle;

namespace Selvolio.Common.Document.Printing.Implementation
{
    /// <summary>
    /// Abstract base of cell printing, can be specialized for headers and content.
    /// </summary>
    abstract class CellPrinter : IDocumentPartPrinter
    {
        readonly PrintState _printState;
        readonly ICell _cell;
        /// <summary>
        /// Created once in the constructor from the cell's content through the factory, and
        /// disposed together with this printer.
        /// </summary>
        readonly IDocumentPartPrinter _contentPrinter;

        internal abstract bool ShouldCellDrawBackground();

        protected CellPrinter(PrintState printState, ICell cell)
        {
            _printState = printState;
            _cell = cell;
            _contentPrinter = PrintIteratorFactory.GetDocumentPartPrinter(_printState, _cell.Content);
        }

        public IDocumentPart DocumentPart => _cell;

        public bool IsDone => _contentPrinter.IsDone;

        public Length GetMaximalWidth(Graphics graphics, Length availableWidth)
        {
            if (graphics == null)
            {
                throw new ArgumentNullException(nameof(graphics));
            }
            // Slightly negative widths down to -Length.Nano are accepted to absorb rounding;
            // anything smaller is rejected.
            if (availableWidth < -Length.Nano)
            {
                throw new ArgumentException(nameof(availableWidth));
            }

            // Example: 60 mm available, with 2 mm padding and 1 mm content margin per side, leaves
            // 54 mm for the content, and the same 6 mm is added back to its answer.
            Length widthOfCell = availableWidth - _cell.Padding.Horizontal - _cell.Content.Margins.Horizontal;
            Length widthOfContent = _contentPrinter.GetMaximalWidth(graphics, widthOfCell);

            return widthOfContent + _cell.Padding.Horizontal + _cell.Content.Margins.Horizontal;
        }

        public virtual Length GetMinimalWidth(Graphics graphics)
        {
            if (graphics == null)
            {
                throw new ArgumentNullException(nameof(graphics));
            }

            return _contentPrinter.GetMinimalWidth(graphics) + _cell.Padding.Horizontal + _cell.Content.Margins.Horizontal;
        }

        public Length2D GetTotalSize(Graphics graphics)
        {
            if (graphics == null)
            {
                throw new ArgumentNullException(nameof(graphics));
            }

            return _contentPrinter.GetTotalSize(graphics) + _cell.Padding.Size + _cell.Content.Margins.Size;
        }

        public bool Initialize(Graphics graphics, Length2D maximalAvailableSize, float fontSizeCorrection)
        {
            if (graphics == null)
            {
                throw new ArgumentNullException(nameof(graphics));
            }
            if (maximalAvailableSize.X < Length.Zero || maximalAvailableSize.Y < Length.Zero)
            {
                throw new ArgumentException(nameof(maximalAvailableSize));
            }

            // The width stored here is checked again in Proceed, which requires the same width
            // within Length.Nano.
            InitializationSize = maximalAvailableSize;
            FontSizeCorrection = fontSizeCorrection;

            // reduce the area according to the padding of the cell
            Length2D availablePaddingArea = maximalAvailableSize - _cell.Padding.Size - _cell.Content.Margins.Size;

            // The fit check uses the content's total size after initialization: the width may
            // exceed the inner area by Length.Nano, the height may not exceed it at all. A failed
            // content initialization returns false without measuring.
            if (_contentPrinter.Initialize(graphics, availablePaddingArea, fontSizeCorrection))
            {
                var contentNeededSpace = _contentPrinter.GetTotalSize(graphics);
                return contentNeededSpace.X <= availablePaddingArea.X + Length.Nano
                       && contentNeededSpace.Y <= availablePaddingArea.Y;
            }

            return false;
        }

        public float FontSizeCorrection { get; private set; }

        public Length2D InitializationSize { get; private set; }

        /// <summary>
        /// Draws the Cell onto the specified graphics.
        /// </summary>
        /// <param name="graphics">Graphics instance to draw the cell onto.</param>
        /// <param name="availableArea">Available area for the printing operations including margins.</param>
        /// <param name="isFirstElement"></param>
        /// <returns>Area printed onto.</returns>
        public Rectangle Proceed(Graphics graphics, Rectangle availableArea, bool isFirstElement)
        {
            if (graphics == null)
            {
                throw new ArgumentNullException(nameof(graphics));
            }
            if (availableArea == null)
            {
                throw new ArgumentNullException(nameof(availableArea));
            }
            // Proceed must get the width that was passed to Initialize, since the content layout
            // was computed for that width; any difference over Length.Nano throws.
            if ((availableArea.Width - InitializationSize.X).Abs > Length.Nano)
            {
                throw new InvalidOperationException("availableArea differs in widths from InitializationSize");
            }

            // reduce the area according to the padding of the cell
            Rectangle paddingArea = availableArea.RemoveMargins(_cell.Padding).RemoveMargins(_cell.Content.Margins);
            // The content is placed at its measured total size, not stretched to fill the cell.
            Length2D neededSpace = _contentPrinter.GetTotalSize(graphics);

            // The background covers availableArea, including padding and margins, not just the
            // content.
            if (ShouldCellDrawBackground())
            {
                // draw background over whole area
                _printState.Printer.DrawBackground(graphics, _cell.Background.ActualValue, availableArea);
            }

            // align according to the alignment flags of the cell
            var targetAlignmentX = _printState.AsHorizontalAlignment(_cell.HorizontalContentAlignment);
            var targetAlignmentY = _printState.AsVerticalAlignment(_cell.VerticalContentAlignment);
            // Example: a 50 by 20 mm inner area with 30 by 8 mm content centred both ways places
            // the content 10 mm from the left and 6 mm from the top.
            Rectangle targetArea = paddingArea.GetAlignedArea(neededSpace, targetAlignmentX, targetAlignmentY);

            _contentPrinter.Proceed(graphics, targetArea, isFirstElement);
            // The content is reset right after drawing, so each Proceed call draws the whole
            // content again from its start.
            _contentPrinter.Reset();

            // The whole available area is reported as used, whatever the height of the content.
            return availableArea;
        }

        public void Reset()
        {
            _contentPrinter.Reset();
        }


        public void Dispose()
        {
            _contentPrinter.Dispose();
        }
    }
}
