/*
 * Prints a label as a single unwrapped line, sized to its text plus padding. CanProceed and
 * Proceed share RequiredSizeInternal: it narrows the width by the horizontal padding, measures
 * without word wrap, and adds the full padding size back. Proceed queues the text inside the
 * padding at the area's top-left and returns the padded rectangle. If the label is already
 * printed, or it does not fit, Proceed returns an empty rectangle at the top-left and queues
 * nothing.
 */
using System;
using System.Drawing;
using Selvolio.Common.Document.Core;
using Selvolio.Common.Document.Formular;
using Rectangle = Selvolio.Common.Document.Core.Rectangle;

namespace Selvolio.Common.Document.Printing.Formular.Printer
{
    internal class AutoSizeLabelPrinter : IFormularPartPrinter
    {
        private readonly AutoSizeLabel _label;
        private readonly IFormularPrintHelper _printHelper;
        private bool _isDone;

        public AutoSizeLabelPrinter(AutoSizeLabel label, IFormularPrintHelper printHelper)
        {
            _label = label ?? throw new ArgumentNullException(nameof(label));
            _printHelper = printHelper ?? throw new ArgumentNullException(nameof(printHelper));
        }

        public bool IsDone => _isDone;

        public bool CanProceed(Graphics graphics, Rectangle availableArea, bool isFirstElement)
        {
            return availableArea.CanInclude(RequiredSize(graphics, availableArea.Width));
        }

        /// <summary>
        /// The text rectangle is built even when the label does not fit; Proceed uses it only when
        /// this returns true.
        /// </summary>
        private bool CanProceedInternal(Graphics graphics, Rectangle availableArea, out Rectangle textRectangle)
        {
            var fullSize = RequiredSizeInternal(graphics, availableArea.Width, out var requiredTextSize);
            textRectangle = new Rectangle(availableArea.RemoveMargins(_label.Padding).TopLeft, requiredTextSize);
            return availableArea.CanInclude(fullSize);
        }

        public Rectangle Proceed(Graphics graphics, Rectangle availableArea, bool isFirstElement)
        {
            if (_isDone)
                return Rectangle.Empty(availableArea.TopLeft);

            if (!CanProceedInternal(graphics, availableArea, out var textRectangle))
                return Rectangle.Empty(availableArea.TopLeft);

            // False turns word wrap off, which matches the single-line measurement used for
            // sizing.
            _printHelper.DrawRawString(graphics, _label.Text, _label.Font, _label.Color, textRectangle, _label.TextAlignment, false);
            _isDone = true;
            return textRectangle.AddMargin(_label.Padding);
        }

        public Length2D RequiredSize(Graphics graphics, Length availableWidth)
        {
            return RequiredSizeInternal(graphics, availableWidth, out _);
        }

        /// <summary>
        /// Example: measured text of 40×12 with a padding size of 10×4 gives a full size of 50×16.
        /// </summary>
        private Length2D RequiredSizeInternal(Graphics graphics, Length availableWidth, out Length2D requiredTextSize)
        {
            var adjustedAvailableWidth = availableWidth - _label.Padding.Horizontal;
            requiredTextSize = _printHelper.RequiredSizeRaw(graphics, _label.Text, _label.Font, adjustedAvailableWidth, false);
            return requiredTextSize + _label.Padding.Size;
        }
    }
}
