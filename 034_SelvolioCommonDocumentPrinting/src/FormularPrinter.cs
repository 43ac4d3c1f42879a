/*
 * Turns a Formular into printed pages, either on a printer chosen by PrinterSettings or into a PDF
 * file through a PDF print controller. Both public entry points check their arguments, prepare a
 * PrintDocument and call its Print method, and they log failures and rethrow them as
 * PrintingException or one of its subtypes. Preparation zeroes the page margins and hooks
 * BeginPrint, QueryPageSettings, PrintPage and EndPrint to handlers that share one
 * FormularPrintState per document. The framework raises BeginPrint once, then QueryPageSettings
 * and PrintPage for each page, then EndPrint. PrintPage draws the next slice of content, the
 * optional watermark and the page number, and asks for another page until the content printer
 * reports it is done.
 */
using System;
using System.Diagnostics;
using System.Drawing.Printing;
using Selvolio.Common.Document.Core;
using Selvolio.Common.Document.Formular;
using Selvolio.Common.Document.Printing.Core;
using Selvolio.Common.Document.Printing.Exceptions;
using Selvolio.Common.Document.Printing.Extensions;
using Selvolio.Common.Document.Printing.Formular;
using Selvolio.Common.Document.Printing.Implementation;
using Font = System.Drawing.Font;
using Margins = System.Drawing.Printing.Margins;

namespace Selvolio.Common.Document.Printing
{
    /// <summary>
    /// Public class to deal with printing.
    /// </summary>
    public class FormularPrinter
    {
        /// <summary>
        /// If value in not empty string it is written as watermark on every page.
        /// </summary>
        public string WatermarkText { get; set; }

        /// <summary>
        /// Font instance used for the watermark printing.
        /// </summary>
        readonly Font _watermarkFont = new Font("Arial", 144);

        /// <summary>
        /// Color instance used for the watermark printing.
        /// </summary>
        readonly Color _watermarkColor = Color.FromArgb(128, 128, 128, 128);

        /// <summary>
        /// Handle everything to get the Formular to be printed.
        /// </summary>
        /// <param name="formular">Formular to be printed.</param>
        /// <param name="settings">Instance of PrintSettings to specify the printer and so on.</param>
        public void Print(Selvolio.Common.Document.Formular.Formular formular, Core.PrinterSettings settings)
        {
            if (formular == null)
            {
                throw new ArgumentNullException(nameof(formular));
            }
            if (settings == null)
            {
                throw new ArgumentNullException(nameof(settings));
            }


            try
            {
                using (var printDocument = new PrintDocument())
                {
                    // Printer choice and related options are applied from the settings before
                    // preparation, which then overrides the default margins.
                    printDocument.ApplyPrinterSettings(settings);
                    // Handlers are hooked without their own wrapping (false) because this
                    // surrounding try already logs and converts exceptions raised while Print runs
                    // the events.
                    PreparePrintDocumentForPrint(printDocument, formular, false);
                    printDocument.Print();
                }
            }
            catch (System.Drawing.Printing.InvalidPrinterException e)
            {
                // System.Drawing reports an unknown or unavailable printer with its own
                // InvalidPrinterException; it is logged and rethrown as the library's exception
                // type carrying the configured printer name.
                DebugUtils.GetLogger().Error( "Error printing (settings: " + DebugUtils.PrintPrinterSettings(settings) + ".",e);
                throw new Exceptions.InvalidPrinterException(e, settings.PrinterName);
            }
            catch (Exception e) when (!(e is PrintingException))
            {
                // The filter lets PrintingException and its subtypes pass through unchanged, so
                // only foreign exceptions are logged and wrapped, and each is wrapped once.
                DebugUtils.GetLogger().Error("Error printing (settings: " + DebugUtils.PrintPrinterSettings(settings) + ".", e);
                throw new PrintingException("Beim Druck ist ein unbekannter Fehler aufgetreten.", e);
            }

        }

        /// <summary>
        /// Handle everything to get the Formular to be printed into a pdf file.
        /// </summary>
        /// <param name="formular">Formular to be printed.</param>
        /// <param name="targetFile">Path to the file you want to generate.</param>
        public void PrintToPdf(Selvolio.Common.Document.Formular.Formular formular, string targetFile)
        {
            // ------------- check parameters -------------
            if (formular == null)
            {
                throw new ArgumentNullException(nameof(formular));
            }
            // Whitespace-only paths are rejected as well as null and empty ones, before any file
            // is touched.
            if (string.IsNullOrWhiteSpace(targetFile))
            {
                throw new ArgumentException("Zieldatei für den pdf-Druck darf nicht leer sein.", nameof(targetFile));
            }

            try
            {
                // The PDF controller replaces the default printer output for this document; the
                // inner using block ends first, so the PrintDocument is disposed before the
                // controller.
                using (var tempController = new galvolin.common.@out.Printing.PrintController.PDFPrintController(targetFile))
                {
                    using (var printDocument = new PrintDocument())
                    {
                        printDocument.PrintController = tempController;
                        tempController.PrintingBounds = galvolin.common.@out.Printing.PrintingBounds.CutsAtPageMargin;
                        PreparePrintDocumentForPrint(printDocument, formular, false);

                        printDocument.Print();
                    }
                }
            }
            catch (System.IO.DirectoryNotFoundException e)
            {
                // A missing target folder is logged and reported with the folder name when that
                // name can be taken from the path.
                DebugUtils.GetLogger().Error("Error printing to pdf (file: " + targetFile + ").", e);

                var directory = "";

                try
                {
                    // GetDirectoryName can itself throw for a malformed path; in that case the
                    // message leaves out the folder but still wraps the original
                    // DirectoryNotFoundException.
                    directory = System.IO.Path.GetDirectoryName(targetFile);
                }
                catch (Exception)
                {
                    throw new PdfCreateException(targetFile,
                        "Das Zielverzeichnis für den pdf-Druck existiert nicht.", e);
                }

                throw new PdfCreateException(targetFile,
                    "Das Zielverzeichnis für den pdf-Druck (" + directory + ") existiert nicht.", e);
            }
            catch (System.UnauthorizedAccessException e)
            {
                // Access denial is converted without logging, and the message suggests that the
                // file may be read-only.
                throw new PdfCreateException(targetFile,
                    "Der Zugriff auf die Datei " + targetFile + " wurde verweigert. Möglicherweise ist sie schreibgeschützt.",
                    e);
            }
            catch (System.IO.IOException e) when (e.IsExceptionFromFileBeingBlockedByOtherProcess())
            {
                // Only IOExceptions that the extension recognises as a lock held by another
                // process land here; other IOExceptions fall through to the generic handler below.
                throw new PdfCreateException(targetFile,
                    "Die Datei " + targetFile + " wird von einem anderen Prozess verwendet und kann nicht überschrieben werden.",
                    e);
            }
            catch (Exception e) when (!(e is PrintingException))
            {
                // As in Print, exceptions that already are PrintingException pass unchanged, and
                // everything else is logged and wrapped.
                DebugUtils.GetLogger().Error("Error printing to pdf (file: " + targetFile + ").", e);

                throw new PrintingException("Beim Druck in eine pdf-Datei ist ein unbekannter Fehler aufgetreten.", e);
            }
        }

        /// <summary>
        /// Variant for callers that drive a PrintDocument themselves: the handlers are wrapped, so
        /// exceptions inside the print events are logged and surface as PrintingException, since no
        /// surrounding handler exists here.
        /// </summary>
        public void PreparePrintDocumentForPrint(PrintDocument printDocument, Selvolio.Common.Document.Formular.Formular formular)
        {
            PreparePrintDocumentForPrint(printDocument, formular, true);
        }

        /// <summary>
        /// Prepares a native .Net PrintDocument instance to print the given Formular instance, using the given PrintDocument and PageSetup.
        /// </summary>
        /// <param name="printDocument">PrintDocument instance to extend with printing capacity.</param>
        /// <param name="formular">Formular instance to use for printing.</param>
        /// <param name="wrapEventhandlerWithExceptionHandling"></param>
        void PreparePrintDocumentForPrint(PrintDocument printDocument, Selvolio.Common.Document.Formular.Formular formular, bool wrapEventhandlerWithExceptionHandling)
        {
            DebugUtils.GetLogger().Debug("PreparePrintDocumentForPrint(...)");
            // Zero margins with OriginAtMargins set put the graphics origin at the top-left corner
            // of the page, so all drawing coordinates, including the A4-based watermark and page
            // number areas, are measured from the paper edge.
            printDocument.DefaultPageSettings.Margins = new Margins(0, 0, 0, 0);
            printDocument.OriginAtMargins = true;

            // One state per prepared document; the handlers capture it in their closures, so the
            // page counter and content progress are shared across all events of that document.
            var printState = new FormularPrintState(formular);

            AddPrintEvents(printDocument, printState, wrapEventhandlerWithExceptionHandling);
        }

        void AddPrintEvents(PrintDocument printDocument, FormularPrintState printState, bool wrapEventhandlerWithExceptionHandling)
        {
            // With wrapping, each handler logs any exception that is not a PrintingException and
            // rethrows it as one; without wrapping, exceptions propagate unchanged to whoever
            // calls Print.
            if (wrapEventhandlerWithExceptionHandling)
            {
                printDocument.BeginPrint += (s, e) =>
                {
                    try
                    {
                        PrintDocument_BeginPrint(s, e, printState);
                    }
                    catch (Exception ex) when (!(ex is PrintingException))
                    {
                        DebugUtils.GetLogger().Error("Error during BeginPrint.", ex);
                        throw new PrintingException("Es ist ein unbekannter Fehler aufgetreten.", ex);
                    }

                };
                printDocument.QueryPageSettings += (s, e) =>
                {
                    try
                    {
                        PrintDocument_QueryPageSettings(s, e, printState);
                    }
                    catch (Exception ex) when (!(ex is PrintingException))
                    {
                        DebugUtils.GetLogger().Error("Error during QueryPageSettings.", ex);
                        throw new PrintingException("Es ist ein unbekannter Fehler aufgetreten.", ex);
                    }
                };
                printDocument.PrintPage += (s, e) =>
                {
                    try
                    {
                        PrintDocument_PrintPage(s, e, printState);
                    }
                    catch (Exception ex) when (!(ex is PrintingException))
                    {
                        DebugUtils.GetLogger().Error("Error during PrintPage.", ex);
                        throw new PrintingException("Es ist ein unbekannter Fehler aufgetreten.", ex);
                    }
                };
                printDocument.EndPrint += (s, e) =>
                {
                    try
                    {
                        PrintDocument_EndPrint(s, e, printState);
                    }
                    catch (Exception ex) when (!(ex is PrintingException))
                    {
                        DebugUtils.GetLogger().Error("Error during EndPrint .", ex);
                        throw new PrintingException("Es ist ein unbekannter Fehler aufgetreten.", ex);
                    }
                };
            }
            else
            {
                printDocument.BeginPrint += (s, e) => PrintDocument_BeginPrint(s, e, printState);
                printDocument.QueryPageSettings += (s, e) => PrintDocument_QueryPageSettings(s, e, printState);
                printDocument.PrintPage += (s, e) => PrintDocument_PrintPage(s, e, printState);
                printDocument.EndPrint += (s, e) => PrintDocument_EndPrint(s, e, printState);
            }

        }

        void PrintDocument_EndPrint(object s, PrintEventArgs e, FormularPrintState printState)
        {

        }

        /// <summary>
        /// Called once per page; draws the part of the content that fits, then the watermark and
        /// page number, and requests another page while the content printer still has parts left.
        /// </summary>
        void PrintDocument_PrintPage(object s, PrintPageEventArgs e, FormularPrintState printState)
        {
            // Anti-aliased text rendering applies to everything drawn on this page, content and
            // decorations alike.
            e.Graphics.TextRenderingHint = System.Drawing.Text.TextRenderingHint.AntiAlias;

            // The content printer continues where the previous page stopped; the returned area
            // tells how much height this page used.
            var contentArea = printState.ContentPrinter.Proceed(e.Graphics, printState.Formular.PageContent, true);

            // Guards against a page that makes no progress: with nothing drawn and content still
            // pending, HasMorePages would stay true and the same content would be tried on page
            // after page.
            if (contentArea.Height <= Length.Zero && !printState.ContentPrinter.IsDone)
            {
                throw new InvalidOperationException("Nothing printed on top level.");
            }

            // An empty or whitespace-only watermark text draws no watermark.
            if (!string.IsNullOrWhiteSpace(WatermarkText))
            {
                // atan(Y/X) is the angle of the page diagonal; for portrait A4 (210 by 297 mm) it
                // is atan(1.414), about 54.7 degrees, so the watermark is rotated by about -54.7
                // degrees to run along the diagonal.
                var deltaAngle =
                    -(float)
                    (180*Math.Atan((double) (Length2D.A4.Y/Length2D.A4.X))/Math.PI);
                // Half the A4 size is the page centre, about (105 mm, 148.5 mm) in portrait, and
                // the string is centred on it.
                var targetPoint = 0.5*Length2D.A4;

                printState.PrintHelper.DrawCenteredString(e.Graphics, WatermarkText, _watermarkFont, _watermarkColor,
                    targetPoint, deltaAngle, 0, null);
            }

            if (printState.Formular.PrintPageNumber)
            {
                // QueryPageSettings has already advanced the counter for this page, so the first
                // page prints 1.
                var text = printState.CurrentPageNumber.ToString();
                var size = printState.PrintHelper.RequiredSizeRaw(e.Graphics, text, printState.Formular.PageNumberFont,
                                                                  false, null);
                // The whole A4 page minus PageNumberPadding is the frame in which the measured
                // number is aligned; for example, bottom and right alignment with 10 mm padding
                // places the number 10 mm inside the bottom-right corner.
                var availablePageNumberArea = new Rectangle(Length2D.Zero, Length2D.A4).RemoveMargins(printState.Formular.PageNumberPadding);
                var targetArea = availablePageNumberArea.GetAlignedArea(
                    size, printState.Formular.PageNumberHorizontalAlignment,
                    printState.Formular.PageNumberVerticalAlignment);

                printState.PrintHelper.DrawRawString(e.Graphics, text, printState.Formular.PageNumberFont,
                    printState.Formular.PageNumberColor, targetArea, 0, null);
            }

            // Runs after the content, the watermark and the page number have all been passed to
            // the helper for this page.
            printState.PrintHelper.PerformPrints(e.Graphics);
            // The framework raises QueryPageSettings and PrintPage again as long as this is true.
            e.HasMorePages = !printState.ContentPrinter.IsDone;
        }

        void PrintDocument_QueryPageSettings(object s, QueryPageSettingsEventArgs e, FormularPrintState printState)
        {
            // Raised before each page, so the number is incremented before PrintPage reads it.
            printState.CurrentPageNumber = printState.CurrentPageNumber + 1;
        }

        void PrintDocument_BeginPrint(object s, PrintEventArgs e, FormularPrintState printState)
        {
            // Resetting here lets the same PrintDocument be printed again with numbering starting
            // at 1 and IsInitialized cleared.
            printState.CurrentPageNumber = 0;
            printState.IsInitialized = false;
        }
    }
}
