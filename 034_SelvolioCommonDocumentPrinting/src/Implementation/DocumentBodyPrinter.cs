/*
 * Lays out the parts of a document body one below another, each with its own printer obtained from
 * the factory. Widths take the maximum over the parts plus their margins and the body's padding,
 * and Initialize passes every part the body's inner size minus that part's margins. Proceed draws
 * the body background and prints the parts top-down in the remaining space, adding margins between
 * them. It stops at the first part that did not finish, so a later call continues with that part.
 * _currentIndex is the only progress state, and Reset rewinds it.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using Selvolio.Common.Document.Core;
using Selvolio.Common.Document.Document;
using Selvolio.Common.Document.Printing.Core;
using Rectangle = Selvolio.Common.Document.Core.Rectangle;

namespace Selvolio.Common.Document.Printing.Implementation
{
    partial class DocumentBodyPrinter : IDocumentPartPrinter
    {
        PrintState _printState;
        IDocumentBody _documentBody;
        List<IDocumentPartPrinter> _documentPartPrinters;
        /// <summary>
        /// Index of the next part to print; it equals the number of parts once everything is
        /// printed, which is what IsDone tests, so an empty body is done from the start.
        /// </summary>
        int _currentIndex;
        log4net.ILog _logger = DebugUtils.GetLogger();

        public DocumentBodyPrinter(PrintState printState, IDocumentBody documentBody)
        {
            _printState = printState ?? throw new ArgumentNullException(nameof(printState));
            _documentBody = documentBody ?? throw new ArgumentNullException(nameof(documentBody));

            _documentPartPrinters = _documentBody.DocumentParts
                                                 .Select(part => PrintIteratorFactory.GetDocumentPartPrinter(_printState, part))
                                                 .ToList();
        }

        public IDocumentPart DocumentPart => _documentBody;

        public float FontSizeCorrection { get; private set; }

        public Length2D InitializationSize { get; private set; }

        public bool IsDone => _currentIndex == _documentPartPrinters.Count;

        public void Dispose()
        {
            foreach (var documentPartPrinter in _documentPartPrinters)
            {
                documentPartPrinter.Dispose();
            }
        }

        public Length GetMaximalWidth(Graphics graphics, Length availableWidth)
        {
            if (graphics == null)
            {
                throw new ArgumentNullException(nameof(graphics));
            }
            if (availableWidth < -Length.Nano)
            {
                throw new ArgumentException(nameof(availableWidth));
            }

            // Each part gets the body's inner width minus its own horizontal margins, and its
            // answer is widened by those margins again before the maximum is taken.
            var contentWidth = availableWidth - _documentBody.Padding.Horizontal;
            return _documentPartPrinters.Max(part =>
                                                 part.GetMaximalWidth(graphics,
                                                                      contentWidth - part.DocumentPart.Margins.Horizontal) +
                                                 part.DocumentPart.Margins.Horizontal) + _documentBody.Padding.Horizontal;
        }

        public Length GetMinimalWidth(Graphics graphics)
        {
            if (graphics == null)
            {
                throw new ArgumentNullException(nameof(graphics));
            }

            return _documentPartPrinters.Max(part => part.GetMinimalWidth(graphics) + part.DocumentPart.Margins.Horizontal) + 
                    _documentBody.Padding.Horizontal;
        }

        public Length2D GetTotalSize(Graphics graphics)
        {
            if (graphics == null)
            {
                throw new ArgumentNullException(nameof(graphics));
            }

            // The parts stand one below the other: the widest gives the width, the heights add up.
            var total = Length2D.Zero;
            foreach (var part in _documentPartPrinters)
            {
                var size = part.GetTotalSize(graphics) + part.DocumentPart.Margins.Size;
                // Example: parts of 100 by 20 mm and 80 by 30 mm, margins included, give 100 by 50
                // mm before the padding is added.
                total = new Length2D(Length.Max(total.X, size.X), total.Y + size.Y);
            }
            return total + _documentBody.Padding.Size;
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

            _logger.Debug($"DocumentBodyPrinter.Initialize(..., {maximalAvailableSize}, {fontSizeCorrection}");
            InitializationSize = maximalAvailableSize;
            FontSizeCorrection = fontSizeCorrection;


            var success = true;
            var contentAvailableSize = maximalAvailableSize - _documentBody.Padding.Size;

            // Every part is initialized with the full inner height, not with what earlier parts
            // leave over. The loop does not stop at a failure, so all parts are initialized, and
            // the result is false if any part reported false.
            foreach (var documentPartPrinter in _documentPartPrinters)
            {
                var partAvailableSize = contentAvailableSize - documentPartPrinter.DocumentPart.Margins.Size;

                var result = documentPartPrinter.Initialize(graphics, partAvailableSize, fontSizeCorrection);
                success &= result;
            }

            _logger.Debug($"DocumentBodyPrinter.Initialize(...) returns {success}");
            return success;
        }

        /// <summary>
        /// Does the actual printing - and deligates to the sub printers.
        /// </summary>
        /// <param name="graphics">Graphics context to draw onto.</param>
        /// <param name="availableArea">Available area within the graphics area for drawing operations.</param>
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
            // A finished body returns a zero-size rectangle at the top-left of the area and draws
            // no background.
            if (IsDone)
            {
                return Rectangle.Empty(availableArea.TopLeft);
            }

            _printState.Printer.DrawBackground(graphics, _documentBody.Background.ActualValue, availableArea);

            // Stays true until some part actually prints something with height; while it is true,
            // parts get no top margin.
            bool firstElement = isFirstElement;

            var contentArea = availableArea.RemoveMargins(_documentBody.Padding);
            // Zero-height rectangle at the inner top-left; its bottom edge grows as parts print
            // and always marks where the next part starts.
            var neededSpace = new Rectangle(contentArea.TopLeft, contentArea.Width, Length.Zero);

            while (!IsDone)
            {
                var documentPartPrinter = _documentPartPrinters[_currentIndex];

                // The test area is the part of the inner area below what has been printed so far.
                var testArea = new Rectangle(neededSpace.BottomLeft, contentArea.Width, contentArea.Height - neededSpace.Height);

                var printArea = testArea
                    .GetChangedLeft(documentPartPrinter.DocumentPart.Margins.Left)
                    .GetChangedRight(-documentPartPrinter.DocumentPart.Margins.Right);

                // The top margin is skipped for the first printed element, so content at the top
                // of the area starts without a gap.
                if (!firstElement)
                {
                    printArea = printArea.GetChangedTop(documentPartPrinter.DocumentPart.Margins.Top);
                }

                var proceedResult = documentPartPrinter.Proceed(graphics, printArea, firstElement);

                // Example: with the bottom at 20 mm, a part that prints down to 40 mm and has a 5
                // mm bottom margin moves the bottom to 40 mm and then 45 mm, and a following part
                // with a 3 mm top margin starts at 48 mm.
                neededSpace = neededSpace.GetChangedBottom(proceedResult.Bottom - neededSpace.Bottom);
                var oneElementPrinted = proceedResult.Height > Length.Zero;
                firstElement = firstElement && !oneElementPrinted;

                // The bottom margin is added only when a part finishes after printing something,
                // so a part split over several areas gets its margin only after its last piece.
                if (oneElementPrinted && documentPartPrinter.IsDone)
                {
                    // margins
                    neededSpace = neededSpace.GetChangedBottom(documentPartPrinter.DocumentPart.Margins.Bottom);
                }
                // An unfinished part means the space ran out; the index stays on it, so the next
                // call resumes that part.
                if (!documentPartPrinter.IsDone)
                {
                    break;
                }

                ++_currentIndex;
            }

            // The returned rectangle spans from the inner top to the bottom of the last printed
            // part and does not include the body's bottom padding.
            return neededSpace;
        }

        public void Reset()
        {
            // Only the index is rewound; the part printers keep their own state.
            _currentIndex = 0;
        }
    }
}
