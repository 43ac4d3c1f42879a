/*
 * Lays out a check box as a mark column followed by a nested text element, which is printed by its
 * own printer from the factory. The required width is the mark size plus the padded text width,
 * and the height is the taller of the two. CanProceed tests that size against the area. Proceed
 * queues the mark's outline and, when checked, two diagonal paths. It then places the text inside
 * a row of that common height, aligned vertically as configured, and marks the box done.
 */
using System;
using System.Drawing;
using Selvolio.Common.Document.Core;
using Selvolio.Common.Document.Formular;
using Rectangle = Selvolio.Common.Document.Core.Rectangle;

namespace Selvolio.Common.Document.Printing.Formular.Printer
{
    internal class CheckBoxPrinter : IFormularPartPrinter
    {
        private readonly IFormularPrintHelper _printHelper;
        private readonly CheckBoxBase _checkBox;
        private readonly IFormularPartPrinter _textElementPrinter;
        private bool _isDone;

        public CheckBoxPrinter(CheckBoxBase checkBox,  PrinterFactory printerFactory, IFormularPrintHelper printHelper)
        {
            _checkBox = checkBox ?? throw new ArgumentNullException(nameof(checkBox));
            _printHelper = printHelper ?? throw new ArgumentNullException(nameof(printHelper));
            // The text printer is created once, so any state it keeps carries across RequiredSize
            // and Proceed calls.
            _textElementPrinter = printerFactory.GetElementPrinter(checkBox.TextElement);
        }

        public bool IsDone => _isDone;

        public bool CanProceed(Graphics graphics, Rectangle availableArea, bool isFirstElement)
        {
            return availableArea.CanInclude(RequiredSize(graphics, availableArea.Width));
        }

        public Rectangle Proceed(Graphics graphics, Rectangle availableArea, bool isFirstElement)
        {
            if (!CanProceed(graphics, availableArea, isFirstElement))
                return Rectangle.Empty(availableArea.TopLeft);

            var checkMarkSize = GetCheckMarkSize();
            var requiredTextSize = _textElementPrinter.RequiredSize(graphics, availableArea.Width - checkMarkSize.X) + 
                                   _checkBox.TextElementPadding.Size;
            // Example: a mark of 16 with padding, next to padded text 12 high, gives a row height
            // of 16 for both columns.
            Length allLineHeight = Length.Max(requiredTextSize.Y, checkMarkSize.Y);

            // The mark column spans the full row height so that CheckVerticalAlignment can place
            // the box within it.
            var checkMarkRectangle = new Rectangle(availableArea.TopLeft, checkMarkSize.X, allLineHeight);
            PrintCheckMark(graphics, checkMarkRectangle);
            var textRectangle = new Rectangle(checkMarkRectangle.TopRight, requiredTextSize.X, allLineHeight);
            // The padded text block is aligned vertically within the row; the padding is then
            // removed, so the text printer receives only the inner text area.
            var textRectangleAdjusted = textRectangle.GetAlignedArea(requiredTextSize, Alignment.Left, _checkBox.TextElementVerticalAlignment);
            _textElementPrinter.Proceed(graphics, textRectangleAdjusted.RemoveMargins(_checkBox.TextElementPadding), isFirstElement);
            _isDone = true;
            // The returned size is built from the column widths and the row height, not from what
            // the text printer returns.
            return new Rectangle(availableArea.TopLeft, checkMarkRectangle.Width + textRectangle.Width, allLineHeight);
        }

        private void PrintCheckMark(Graphics graphics, Rectangle fullCheckBoxRectangle)
        {
            // The aligned area is CheckSize plus CheckPadding; removing the padding leaves the
            // CheckSize square that is outlined.
            var checkMarkRectangle = fullCheckBoxRectangle.GetAlignedArea(GetCheckMarkSize(), Alignment.Center, _checkBox.CheckVerticalAlignment).RemoveMargins(_checkBox.CheckPadding);
            _printHelper.DrawRectangle(graphics, checkMarkRectangle, _checkBox.CheckLineThickness, _checkBox.CheckColor);

            if (_checkBox.IsChecked)
            {
                // The two diagonals together form an X across the box.
                _printHelper.DrawPath(graphics, new [] {checkMarkRectangle.TopLeft, checkMarkRectangle.BottomRight }, _checkBox.CheckLineThickness, _checkBox.CheckColor);
                _printHelper.DrawPath(graphics, new [] {checkMarkRectangle.BottomLeft, checkMarkRectangle.TopRight }, _checkBox.CheckLineThickness, _checkBox.CheckColor);
            }
        }

        public Length2D RequiredSize(Graphics graphics, Length availableWidth)
        {
            var checkMarkSize = GetCheckMarkSize();
            // The text is measured against the width that remains after the mark column and the
            // text's horizontal padding.
            var availableWidtheForText = availableWidth - checkMarkSize.X - _checkBox.TextElementPadding.Horizontal;
            var requiredTextSize = _textElementPrinter.RequiredSize(graphics, availableWidtheForText);
            var requiredTextSizeWithPadding = requiredTextSize + _checkBox.TextElementPadding.Size;
            return new Length2D(checkMarkSize.X + requiredTextSizeWithPadding.X, Length.Max(requiredTextSizeWithPadding.Y, checkMarkSize.Y));
        }

        private Length2D GetCheckMarkSize()
        {
            // A CheckSize square enlarged by the check padding on both axes.
            return new Length2D(_checkBox.CheckSize, _checkBox.CheckSize) + _checkBox.CheckPadding.Size;
        }
    }
}
