/*
 * Holds printing options: printer and tray names, duplex, copy count (default one), collation and
 * colour (both default on).
 */
namespace Selvolio.Common.Document.Printing.Core
{
    public class PrinterSettings
    {
        public string PrinterName { get; set; }
        public string PrinterTray { get; set; }
        public bool Duplex { get; set; }
        public short NumberOfCopies { get; set; } = 1;
        public bool Collate { get; set; } = true;
        public bool PrintColor { get; set; } = true;
    }
}
