/*
 * Reports a missing or unusable printer as a printing exception, optionally wrapping the
 * System.Drawing exception and keeping the requested name in a private property.
 */
namespace Selvolio.Common.Document.Printing.Exceptions
{
    public class InvalidPrinterException : PrintingException
    {
        private string PrinterName { get; }

        public InvalidPrinterException(string printerName) : base(MessageFromPrinterName(printerName))
        {
            PrinterName = printerName;
        }

        public InvalidPrinterException(System.Drawing.Printing.InvalidPrinterException invalidPrinterException, string requestedPrinterName) : base(MessageFromPrinterName(requestedPrinterName), invalidPrinterException)
        {
            PrinterName = requestedPrinterName;
        }

        private static string MessageFromPrinterName(string printerName)
        {
            // A null, empty or whitespace-only name gives the no-printer-selected message; any
            // other name is quoted in the invalid-printer message.
            return string.IsNullOrWhiteSpace(printerName) ? "Es ist kein Drucker ausgewählt." : "Der gewählte Drucker " + printerName + " ist ungültig.";
        }
    }
}
