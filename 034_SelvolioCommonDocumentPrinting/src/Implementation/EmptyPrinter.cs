/*
 * Prints a part without content as a blank line that has no width and the height of one whitespace
 * in the part's font times the absolute line spacing. One Proceed call reports that area and marks
 * the part done, and Reset makes it printable again.
 */
using System;
using System.Drawing;
using Selvolio.Common.Document.Core;
using Selvolio.Common.Document.Document;
using Selvolio.Common.Document.Printing.Core;
using Rectangle = Selvolio.Common.Document.Core.Rectangle;

namespace Selvolio.Common.Document.Printing.Implementation
{
    class EmptyPrinter : IDocumentPartPrinter
    {
        private readonly PrintState _printState;

        /// <summary>
        /// Initializes a EmptyPrinter to print anything.
        /// </summary>
        /// <param name="printState">Internal printer state (e.a. measure).</param>
        /// <param name="empty">Item ot be printed.</param>
        public EmptyPrinter(PrintState printState, IDocumentPart empty)
        {
            DocumentPart = empty ?? throw new ArgumentNullException(nameof(empty));
            _printState = printState ?? throw new ArgumentNullException(nameof(printState));
        }

        /// <summary>
        /// Gets the internal item to be printed.
        /// </summary>
        public IDocumentPart DocumentPart { get; private set; }

        public float FontSizeCorrection { get; private set; }
        public Length2D InitializationSize { get; private set; }

        public bool IsDone { get; private set; }

        public void Dispose()
        {
        }

        public Length GetMaximalWidth(Graphics graphics, Length availableWidth)
        {
            return Length.Zero;
        }

        public Length GetMinimalWidth(Graphics graphics)
        {
            return Length.Zero;
        }

        public Length2D GetTotalSize(Graphics graphics)
        {
            // Uses the font correction stored by Initialize, which is the default 0 before
            // Initialize runs. Example: a whitespace height of 4 mm with line spacing 1.5 gives 6
            // mm, and line spacing -1.5 gives the same.
            var fontInfo = new FontInfoDocumentPart(DocumentPart, FontSizeCorrection);
            return new Length2D(Length.Zero, _printState.Printer.WhiteSpaceSize(graphics, fontInfo).Y * Math.Abs(DocumentPart.LineSpacing.ActualValue));
        }

        public bool Initialize(Graphics graphics, Length2D maximalAvailableSize, float fontSizeCorrection)
        {
            InitializationSize = maximalAvailableSize;
            FontSizeCorrection = fontSizeCorrection;

            // Fits when the blank line's height fits the available height; the width always fits
            // because it is zero.
            return GetTotalSize(graphics).Y <= maximalAvailableSize.Y;
        }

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

            var neededSpace = GetTotalSize(graphics);

            // The part finishes in a single call, even when availableArea is lower than the needed
            // height.
            IsDone = true;

            return new Rectangle(availableArea.TopLeft, neededSpace);
        }

        public void Reset()
        {
            IsDone = false;
        }
    }
}
