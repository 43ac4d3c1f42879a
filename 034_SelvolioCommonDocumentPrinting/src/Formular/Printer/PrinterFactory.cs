/*
 * Maps each form element type to the printer that lays it out, and is passed into composite
 * printers so they can build printers for their children recursively.
 */
using System;
using Selvolio.Common.Document.Formular;

namespace Selvolio.Common.Document.Printing.Formular.Printer
{
    internal class PrinterFactory
    {
        private readonly IFormularPrintHelper _printHelper;

        public PrinterFactory(IFormularPrintHelper printHelper)
        {
            _printHelper = printHelper ?? throw new ArgumentNullException(nameof(printHelper));
        }

        /// <summary>
        /// Dispatches on runtime type in the listed order and returns a fresh printer on every
        /// call. Labels and text boxes share one printer class, as do both column kinds and both
        /// check-box kinds. Rows and multi-columns receive only the factory, and spaces get neither
        /// the factory nor the print helper.
        /// </summary>
        public IFormularPartPrinter GetElementPrinter(IElement element)
        {
            switch (element)
            {
                case Label label:
                    return new LabelTextBoxPrinter(label, _printHelper);
                case TextBox textBox:
                    return new LabelTextBoxPrinter(textBox, _printHelper);
                case FixedPositionContainer container:
                    return new FixedPositionContainerPrinter(container, this, _printHelper);
                case FixedWidthColumn column:
                    return new ColumnPrinter(column, this, _printHelper);
                case MaxWidthColumn column:
                    return new ColumnPrinter(column, this, _printHelper);
                case CheckBoxTextElement checkBox:
                    return new CheckBoxPrinter(checkBox, this, _printHelper);
                case CheckBoxAutoLabel autoLabelCheckBox:
                    return new CheckBoxPrinter(autoLabelCheckBox, this, _printHelper);
                case VerticalSpace verticalSpace:
                    return new VerticalSpacePrinter(verticalSpace);
                case HorizontalSpace horizontalSpace:
                    return new HorizontalSpacePrinter(horizontalSpace);
                case HorizontalLine horizontalLine:
                    return new HorizontalLinePrinter(horizontalLine, _printHelper);
                case LabeledColumn labeledColumn:
                    return new LabeledColumnPrinter(labeledColumn, this, _printHelper);
                case MultiColumn multiColumn:
                    return new MultiColumnPrinter(multiColumn, this);
                case AutoSizeLabel autoSizeLabel:
                    return new AutoSizeLabelPrinter(autoSizeLabel, _printHelper);
                case Row row:
                    return new RowPrinter(row, this);
                // Unlisted types throw NotSupportedException naming the type. A null element also
                // reaches this branch, because type patterns never match null, and it then fails
                // when GetType is called on it.
                default:
                    throw new NotSupportedException($"No FormularPrinter for {element.GetType()}");
            }
        }
    }
}
