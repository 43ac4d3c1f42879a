/*
 * Queries Windows printers through System.Drawing.Printing and the winspool default-printer
 * function, caching results in static fields for the life of the process. The installed printer
 * list is filled once under a lock; paper trays and duplex capability are cached per printer name
 * in dictionaries on first query. Names that are blank or do not give valid printer settings
 * return empty or false results and are not cached, so they are checked again on each call.
 */
using System.Collections.Generic;
using System.Linq;
using System.Runtime.InteropServices;
using System.Text;

namespace Selvolio.Common.Settings.IO
{
    /// <summary>
    /// Class containing print information utilities
    /// </summary>
    public static class PrintInfoHelper
    {
        /// <summary>
        /// Guards only the lazy fill of _installedPrinters; the list is never refreshed, so
        /// printers installed later are not returned.
        /// </summary>
        private static object _installedPrintersLock = new object();
        private static List<string> _installedPrinters = null;

        /// <summary>
        /// Tray names per printer name, filled by GetPaperTrays.
        /// </summary>
        private static Dictionary<string, IEnumerable<string>> _paperTrays = new Dictionary<string, IEnumerable<string>>();

        /// <summary>
        /// Duplex capability per printer name, filled by CanDuplex.
        /// </summary>
        private static Dictionary<string, bool> _canDuplex = new Dictionary<string, bool>();

        /// <summary>
        /// Fills pszBuffer with the default printer name; size carries the buffer capacity in
        /// characters.
        /// </summary>
        [DllImport("winspool.drv", CharSet = CharSet.Auto, SetLastError = true)]
        private static extern bool GetDefaultPrinter(StringBuilder pszBuffer, ref int size);

        /// <summary>
        /// Returns null when the native call reports failure. The catch branch runs only when the
        /// call throws, and then walks the installed printers asking each whether it is the
        /// default.
        /// </summary>
        public static string GetDefaultPrinter()
        {
            try
            {
                StringBuilder dp = new StringBuilder(256);
                int size = dp.Capacity;
                if (GetDefaultPrinter(dp, ref size))
                {
                    return dp.ToString().Trim();
                }
            }
            catch
            {
                var printers = GetPrinterNames();
                foreach (var printer in printers)
                {
                    System.Drawing.Printing.PrinterSettings settings =
                        new System.Drawing.Printing.PrinterSettings { PrinterName = printer };

                    if (settings.IsDefaultPrinter)
                    {
                        return printer;
                    }
                }
            }

            return null;
        }

        /// <summary>
        /// Get window printer names
        /// </summary>
        public static IEnumerable<string> GetPrinterNames()
        {
            lock (_installedPrintersLock)
            {
                if (_installedPrinters == null)
                {
                    _installedPrinters =
                        System.Drawing.Printing.PrinterSettings.InstalledPrinters.Cast<string>().ToList();
                }
            }
            // The Select projection hands out a sequence over the cached list instead of the list
            // itself.
            return _installedPrinters.Select(x => x);
        }

        /// <summary>
        /// Get paper sources given printerName from the printerSettings
        /// </summary>
        public static IEnumerable<string> GetPaperTrays(string printerName)
        {
            if (string.IsNullOrWhiteSpace(printerName))
            {
                return Enumerable.Empty<string>();
            }
            else if (_paperTrays.ContainsKey(printerName))
            {
                return _paperTrays[printerName];
            }
            else
            {
                System.Drawing.Printing.PrinterSettings printerSettings =
                    new System.Drawing.Printing.PrinterSettings();
                {
                    printerSettings.PrinterName = printerName;
                }
                if (!printerSettings.IsValid)
                {
                    return Enumerable.Empty<string>();
                }
                else
                {
                    // Keeps only sources whose RawKind is below 1000, stores their trimmed names
                    // as an array, and later calls return that same cached array.
                    _paperTrays.Add(printerName,
                        printerSettings.PaperSources.Cast<System.Drawing.Printing.PaperSource>()
                        .Where(x => x.RawKind < 1000)
                        .Select(x => x.SourceName.Trim()).ToArray());
                }
                return _paperTrays[printerName];
            }
        }

        public static bool CanDuplex(string printerName)
        {
            if (string.IsNullOrWhiteSpace(printerName))
            {
                return false;
            }
            else if (_canDuplex.ContainsKey(printerName))
            {
                return _canDuplex[printerName];
            }
            else
            {
                System.Drawing.Printing.PrinterSettings printerSettings =
                    new System.Drawing.Printing.PrinterSettings();
                {
                    printerSettings.PrinterName = printerName;
                }
                // An invalid name returns false without being cached.
                if (!printerSettings.IsValid)
                {
                    return false;
                }
                _canDuplex.Add(printerName, printerSettings.CanDuplex);
                return _canDuplex[printerName];
            }
        }
    }
}
