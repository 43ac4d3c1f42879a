/*
 * Base for text elements whose height follows their text. It measures the text at the element's
 * own text width, adds padding and clamps the height, then draws the text aligned inside the
 * padded box. Subclasses decide when they are done and may draw more around ProceedPrintingText.
 */
using Selvolio.Common.Document.Core;
using Selvolio.Common.Document.Formular;
using System;

namespace Selvolio.Common.Document.Printing.Formular.Printer
{
    abstract class FlexibleTextElementPrinter : IFormularPartPrinter
    {
        protected readonly FlexibleHeightTextElemet _textElement;
        protected readonly IFormularPrintHelper _printHelper;
        public abstract bool IsDone { get; }
        public abstract Rectangle Proceed(System.Drawing.Graphics graphics, Rectangle availableArea, bool isFirstElement);

        public abstract Length2D RequiredSize(System.Drawing.Graphics graphics, Length availableWidth);

        protected FlexibleTextElementPrinter(FlexibleHeightTextElemet textElement, IFormularPrintHelper printHelper)
        {
            _textElement = textElement ?? throw new ArgumentNullException(nameof(textElement));
            _printHelper = printHelper ?? throw new ArgumentNullException(nameof(printHelper));
        }
        /// <summary>
        /// Whole element only: it fits when the full required size fits, so text is never split
        /// across areas.
        /// </summary>
        public bool CanProceed(System.Drawing.Graphics graphics, Rectangle availableArea, bool isFirstElement)
        {
            //we ignore the style for now
            return availableArea.CanInclude(RequiredSize(graphics, availableArea.Width));
        }

        protected Rectangle ProceedPrintingText(System.Drawing.Graphics graphics, Rectangle availableArea)
        {
            // The box is placed at the area's top-left with the element's own width, not the
            // area's.
            var requiredSize = RequiredSizeTextElement(graphics, out var textRectangleSize);

            var usedAreaRectangle = new Rectangle(availableArea.TopLeft, requiredSize);
            // The measured text block is aligned inside the padding-free box by the element's
            // horizontal and vertical alignments.
            var printAreaRectangle = usedAreaRectangle.RemoveMargins(_textElement.Padding).
                GetAlignedArea(textRectangleSize, _textElement.HorizontalTextAlignment, _textElement.VerticalTextAlignment);
            _printHelper.DrawRawString(graphics, _textElement.Text, _textElement.Font, _textElement.Color, printAreaRectangle, _textElement.TextAlignment, _textElement.AllowWordWrap);

            return usedAreaRectangle;

        }

        protected Length2D RequiredSizeTextElement(System.Drawing.Graphics graphics, out Length2D textRectangleSize)
        {
            textRectangleSize = _printHelper.RequiredSizeRaw(graphics, _textElement.Text, _textElement.Font, _textElement.TextWidth, _textElement.AllowWordWrap);
            // Text height plus vertical padding, clamped to the element's bounds: text 14 high
            // with padding 4 and minimum 20 gives 20.
            var requiredHeight = (textRectangleSize.Y + _textElement.Padding.Vertical).MinMax(_textElement.MinimalHeight,
                 _textElement.MaximalHeight);

            return new Length2D(_textElement.Width, requiredHeight);
        }
    }
}
