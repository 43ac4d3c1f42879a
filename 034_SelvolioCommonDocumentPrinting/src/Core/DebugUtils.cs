/*
 * Supplies the printing logger, switching it to debug output when a flag file sits on the user's
 * desktop, and formats printer settings into one log line.
 */
namespace Selvolio.Common.Document.Printing.Core
{
    using System;
    using System.Diagnostics;
    using System.IO;
    using log4net;
    using galvolin.common.logging;

    internal static class DebugUtils
    {
        private const string _loggerName = "common.document.printing";
        private const string _debugLogFlagName = "printDebug.flg";

        /// <summary>
        /// Conditional: calls to this method are removed from builds that do not define DEBUG.
        /// </summary>
        [Conditional("DEBUG")]
        internal static void ProfileOutput(string message)
        {
        }

        internal static ILog GetLogger()
        {
            var debug = false;

            try
            {
                // The flag is checked on every call, so creating or deleting the file affects
                // loggers fetched afterwards; any exception here leaves debug off rather than
                // reaching the caller.
                if (File.Exists(Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.Desktop), _debugLogFlagName)))
                {
                    debug = true;
                }
            }
            catch (Exception)
            {
                // ignored
            }

            return Factory.GetLogger(_loggerName, debug, true);
        }

        internal static string PrintPrinterSettings(PrinterSettings settings)
        {
            return string.Format("printer: {0}; tray: {1}; duplex: {2}; Copies: {3}; Collate: {4}; color: {5}",
                settings.PrinterName, settings.PrinterTray, settings.Duplex, settings.NumberOfCopies, settings.Collate, settings.PrintColor);
        }
    }
}
