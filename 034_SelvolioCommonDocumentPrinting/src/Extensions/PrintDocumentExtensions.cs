/*
 * Copies the library's printer settings onto a System.Drawing PrintDocument, covering printer
 * name, paper tray, duplex, copies, collation and colour, and throws if the named printer is not
 * valid.
 */
using System.Drawing.Printing;
using System.Linq;

namespace Selvolio.Common.Document.Printing.Extensions
{
    internal static class PrintDocumentExtensions
    {
        public static void ApplyPrinterSettings(this PrintDocument printDocument, Core.PrinterSettings settings)
        {
            var printerSttings = printDocument.PrinterSettings;
            printerSttings.PrinterName = settings.PrinterName;

            if (!string.IsNullOrWhiteSpace(settings.PrinterTray))
            {
                // Tray names are compared after trimming and case-sensitively; if no source
                // matches, the document keeps its default paper source.
                var paperSource = printerSttings.DefaultPageSettings.PrinterSettings.PaperSources.OfType<PaperSource>()
                    .FirstOrDefault(s => string.Equals(s.SourceName?.Trim(), settings.PrinterTray.Trim()));
                if (paperSource != null)
                {
                    printDocument.DefaultPageSettings.PaperSource = paperSource;
                }
            }

            // Validity is checked only after the name and tray are set, so an unknown printer
            // throws here before copies, duplex or colour are applied.
            if (!printerSttings.IsValid)
            {
                throw new System.Drawing.Printing.InvalidPrinterException(printerSttings);
            }

            // Two-sided printing is used only when it is requested and the printer reports that it
            // can duplex; otherwise one-sided printing is set.
            printerSttings.Duplex = settings.Duplex && printerSttings.CanDuplex ? Duplex.Vertical : Duplex.Simplex;
            printerSttings.Copies = settings.NumberOfCopies;
            printerSttings.Collate = settings.Collate;

            printDocument.DefaultPageSettings.Color = settings.PrintColor;
        }
    }
}
