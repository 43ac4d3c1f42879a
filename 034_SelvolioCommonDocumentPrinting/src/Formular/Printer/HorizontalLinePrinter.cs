/*
 * Draws one horizontal line, once, at the top-left of the offered area; the line's size is both
 * its requirement and its result.
 */
using Selvolio.Common.Document.Core;
using Selvolio.Common.Document.Formular;
using System;

namespace Selvolio.Common.Document.Printing.Formular.Printer
{
    class HorizontalLinePrinter : IFormularPartPrinter
    {
        private readonly HorizontalLine _line;
        private readonly IFormularPrintHelper _printHelper;

        private bool _isDone = false;
        public bool IsDone => _isDone;

        public HorizontalLinePrinter(HorizontalLine line, IFormularPrintHelper printHelper)
        {
            _line = line ?? throw new ArgumentNullException(nameof(line));
            _printHelper = printHelper ?? throw new ArgumentNullException(nameof(printHelper));
        }


        public bool CanProceed(System.Drawing.Graphics graphics, Rectangle availableArea, bool isFirstElement)
        {
            return availableArea.CanInclude(_line.Size);
        }

        public Rectangle Proceed(System.Drawing.Graphics graphics, Rectangle availableArea, bool isFirstElement)
        {
            // Returns empty when already drawn or when the line's size does not fit.
            if (IsDone || !CanProceed(graphics, availableArea, isFirstElement))
            {
                return Rectangle.Empty(availableArea.TopLeft);
            }
            // The path runs half the thickness below the top, so a stroke centred on it stays
            // within the line's box.
            var startPoint = availableArea.TopLeft.TranslateY(_line.Thickness * 0.5);
            var endPoint = startPoint.TranslateX(_line.Length);
            _printHelper.DrawPath(graphics, new[] { startPoint, endPoint }, _line.Thickness, _line.Color);
            _isDone = true;
            return new Rectangle(availableArea.TopLeft, _line.Size);
        }

        public Length2D RequiredSize(System.Drawing.Graphics graphics, Length availableWidth)
        {
            // The size does not depend on the available width.
            return _line.Size;
        }
    }
}
