/*
 * Holds the state of one print run for a formular: a fresh print helper, a printer factory bound
 * to it, the content's printer, and a page number and initialised flag that the caller updates.
 */
using System;
using Selvolio.Common.Document.Formular;
using Selvolio.Common.Document.Printing.Formular.Printer;

namespace Selvolio.Common.Document.Printing.Formular
{
    internal class FormularPrintState
    {
        private readonly PrinterFactory _printerFactory;
        public Selvolio.Common.Document.Formular.Formular Formular { get; }
        public IFormularPartPrinter ContentPrinter { get; }
        public IFormularPrintHelper PrintHelper { get; } = new FormularPrintHelper();
        public int CurrentPageNumber { get; set; }
        public bool IsInitialized { get; set; }

        public FormularPrintState(Selvolio.Common.Document.Formular.Formular formular)
        {
            Formular = formular ?? throw new ArgumentNullException(nameof(formular));

            // Passing the same helper means every element printer the factory creates queues into
            // this one helper.
            _printerFactory = new PrinterFactory(PrintHelper);
            ContentPrinter = _printerFactory.GetElementPrinter(formular.Content);
        }
    }
}
