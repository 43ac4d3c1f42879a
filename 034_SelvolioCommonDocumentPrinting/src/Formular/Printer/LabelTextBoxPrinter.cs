/*
 * Prints a label or a text box as one text block; a text box may also fill its used area with a
 * background colour.
 */
using Selvolio.Common.Document.Core;
using Selvolio.Common.Document.Formular;

namespace Selvolio.Common.Document.Printing.Formular.Printer
{
    class LabelTextBoxPrinter : FlexibleTextElementPrinter
    {
        private bool _isDone;
        /// <summary>
        /// Stays null for labels and is taken from the text box otherwise.
        /// </summary>
        private Color? Background { get; }

        public LabelTextBoxPrinter(Label label, IFormularPrintHelper printHelper) : base(label, printHelper)
        {
            //no background
        }

        public LabelTextBoxPrinter(TextBox textBox, IFormularPrintHelper printHelper) : base(textBox, printHelper)
        {
            Background = textBox.Background;

        }
        public override bool IsDone => _isDone;

        public override Rectangle Proceed(System.Drawing.Graphics graphics, Rectangle availableArea, bool isFirstElement)
        {
            // Only the fit test guards printing here; IsDone is not checked.
            if (!CanProceed(graphics, availableArea, isFirstElement))
            {
                return Rectangle.Empty(availableArea.TopLeft);
            }
            var usedArea = ProceedPrintingText(graphics, availableArea);
            if (Background.HasValue)
            {
                // The background is drawn after the text, over the same used area.
                _printHelper.DrawBackground(graphics, Background.Value, usedArea);
            }
            _isDone = true;
            return usedArea;

        }

        public override Length2D RequiredSize(System.Drawing.Graphics graphics, Length availableWidth)
        {
            // The available width is unused, because the element's own widths set the size.
            return RequiredSizeTextElement(graphics, out _);
        }
    }
}
