/*
 * Prints a content element with a label strip on its left. The content is shifted right by the
 * label width plus spacing and printed first. Only if it produced height is the strip filled and
 * the label text centred in it, as tall as the content. Split content therefore gets a label
 * beside each printed fragment.
 */
using Selvolio.Common.Document.Core;
using Selvolio.Common.Document.Formular;
using System;

namespace Selvolio.Common.Document.Printing.Formular.Printer
{
    class LabeledColumnPrinter : IFormularPartPrinter
    {
        private readonly LabeledColumn _labeledColumn;
        private readonly IFormularPrintHelper _printHelper;
        private readonly IFormularPartPrinter _contentPrinter;

        public LabeledColumnPrinter(LabeledColumn labeledColumn,
            PrinterFactory printerFactory, IFormularPrintHelper printHelper)
        {

            _labeledColumn = labeledColumn ?? throw new ArgumentNullException(nameof(labeledColumn));
            _printHelper = printHelper ?? throw new ArgumentNullException(nameof(printHelper));
            _contentPrinter = printerFactory.GetElementPrinter(_labeledColumn.Content);
        }

        /// <summary>
        /// Progress belongs entirely to the content printer.
        /// </summary>
        public bool IsDone => _contentPrinter.IsDone;


        public bool CanProceed(System.Drawing.Graphics graphics, Rectangle availableArea, bool isFirstElement)
        {
            // The content area starts after the label and spacing.
            var areaForContent = availableArea.GetChangedLeft(_labeledColumn.LabelWidth + _labeledColumn.LabelSpacing);
            return _contentPrinter.CanProceed(graphics, areaForContent, isFirstElement);
        }
        public Rectangle Proceed(System.Drawing.Graphics graphics, Rectangle availableArea, bool isFirstElement)
        {
            var areaForContent = availableArea.GetChangedLeft(_labeledColumn.LabelWidth + _labeledColumn.LabelSpacing);
            var drawingResult = _contentPrinter.Proceed(graphics, areaForContent, isFirstElement);
            if (drawingResult.Height > Length.Zero)
            {
                // The label strip runs from the area's top-left across the label width and down to
                // the content's bottom.
                var rectangleForLabel = Rectangle.CreateFrom(availableArea.TopLeft, new Length2D(availableArea.Left + _labeledColumn.LabelWidth, drawingResult.Bottom));
                var requiredLabelSize = _printHelper.RequiredSizeRaw(graphics, _labeledColumn.LabelText, _labeledColumn.LabelFont);
                var areaForLabel = rectangleForLabel.GetAlignedArea(requiredLabelSize, Alignment.Center, Alignment.Center);

                _printHelper.DrawBackground(graphics, _labeledColumn.LabelBackground, rectangleForLabel);
                _printHelper.DrawRawString(graphics, _labeledColumn.LabelText, _labeledColumn.LabelFont, _labeledColumn.LabelColor, areaForLabel);

                // The result ends at the content's bottom-left corner, so it covers the label
                // strip and spacing.
                return Rectangle.CreateFrom(availableArea.TopLeft, drawingResult.BottomLeft);
            }
            else
            {
                // The content printed nothing, so no label is drawn either.
                return Rectangle.Empty(availableArea.TopLeft);
            }
        }

        public Length2D RequiredSize(System.Drawing.Graphics graphics, Length availableWidth)
        {
            // Width 200, label 50 and spacing 10 measure the content at 140, then shift its size
            // by 60 in X.
            var remainingWidth = availableWidth - _labeledColumn.LabelWidth - _labeledColumn.LabelSpacing;
            return _contentPrinter.RequiredSize(graphics, remainingWidth).TranslateX(_labeledColumn.LabelWidth + _labeledColumn.LabelSpacing);
        }
    }
}
