/*
 * Renders an IDocument through System.Drawing printing, either to a physical printer or, through a
 * PDF print controller, to a file. Both entry points create a PrintDocument, configure its output
 * and hand it to the shared preparation routine. That routine checks the paper size, builds a
 * PrintState and attaches handlers for the four print events. The PrintState is captured by those
 * handlers and carries all per-job data: the page counter, the body, header, footer and signet
 * printers, and the drawing printer that buffers output until it is flushed. BeginPrint resets the
 * counter and layout, the first PrintPage performs the layout, and EndPrint disposes the state.
 */
namespace Selvolio.Common.Document.Printing {

    #region Using...

    using System;
    using System.Drawing;
    using System.Drawing.Printing;
    using System.IO;
    using log4net;
    using galvolin.common.@out.Printing.PrintController;
    using Selvolio.Common.Document.Core;
    using Selvolio.Common.Document.Document;
    using Selvolio.Common.Document.Printing.Core;
    using Selvolio.Common.Document.Printing.Exceptions;
    using Selvolio.Common.Document.Printing.Extensions;
    using PrinterSettings = Selvolio.Common.Document.Printing.Core.PrinterSettings;
    using Color = Selvolio.Common.Document.Core.Color;
    using FontStyle = Selvolio.Common.Document.Core.FontStyle;
    using Margins = System.Drawing.Printing.Margins;

    #endregion

    public class DocumentPrinter {

        /// <summary>
        /// Amount added to the font size reduction on each retry in InitializePrintIterators. With
        /// a maximum of 0.5, attempts run at 0, 0.2, 0.4 and about 0.6, so the last attempt can
        /// overshoot the maximum by up to one step.
        /// </summary>
        private const float _fontSizeReductionStep = 0.2f;
        /// <summary>
        /// Hard page cap. Once CurrentPageNumber reaches this value, PrintPage forces HasMorePages
        /// to false, so a body iterator that never reports done cannot keep the job running.
        /// </summary>
        private const int _maxPages = 100000;
        /// <summary>
        /// Fixed color for watermark text, shared by every print job.
        /// </summary>
        private static readonly Color _watermarkColor = Color.FromArgb(128, 128, 128, 128);

        /// <summary>
        /// Applies the settings to a fresh PrintDocument before preparing it, then prints. Handlers
        /// are attached unwrapped because this method's own catch blocks translate failures. The
        /// system InvalidPrinterException becomes the library's InvalidPrinterException carrying
        /// the printer name. Any other exception that is not already a PrintingException is logged
        /// and wrapped.
        /// </summary>
        public static void PrintDocument(IDocument document, PrinterSettings settings) {
            if (document == null) { throw new ArgumentNullException(nameof(document)); }
            if (settings == null) { throw new ArgumentNullException(nameof(settings)); }

            DebugUtils.GetLogger().Debug("PrintDocument(..., settings.PrinterName: " + settings?.PrinterName + " settings.Tray: " + settings?.PrinterTray + ")");
            try {
                using (var printDocument = new System.Drawing.Printing.PrintDocument()) {
                    printDocument.ApplyPrinterSettings(settings);
                    PreparePrintDocumentForPrint(printDocument, document, false);
                    // Print raises BeginPrint, QueryPageSettings/PrintPage per page and EndPrint
                    // before it returns, so every handler has finished before the PrintDocument is
                    // disposed.
                    printDocument.Print();
                }
            } catch (System.Drawing.Printing.InvalidPrinterException ex) {
                DebugUtils.GetLogger().Error("Error printing (settings: " + DebugUtils.PrintPrinterSettings(settings) + ".", ex);
                throw new Exceptions.InvalidPrinterException(ex, settings.PrinterName);
            } catch (Exception ex) when (!(ex is PrintingException)) {
                DebugUtils.GetLogger().Error("Error printing (settings: " + DebugUtils.PrintPrinterSettings(settings) + ".", ex);
                throw new Exceptions.PrintingException("Beim Druck ist ein unbekannter Fehler aufgetreten.", ex);
            }
        }

        /// <summary>
        /// Uses the same rendering path as PrintDocument, but installs a PDF print controller so
        /// the output is written to targetFile. The document's author and title are copied into the
        /// PDF metadata. File-system failures are turned into PdfCreateException with a user-facing
        /// message, and the rest go through the generic PrintingException wrapper.
        /// </summary>
        public static void PrintToPdf(IDocument document, string targetFile) {
            if (document == null) { throw new ArgumentNullException(nameof(document)); }
            if (string.IsNullOrWhiteSpace(targetFile)) {
                throw new ArgumentException("Zieldatei für den pdf-Druck darf nicht leer sein.", nameof(targetFile));
            }

            try {
                using (var printController = new PDFPrintController(targetFile)) {
                    using (var printDocument = new System.Drawing.Printing.PrintDocument()) {
                        printController.DocumentInfo = new galvolin.common.@out.DocumentInfo();
                        printController.DocumentInfo.Author = document.Metadata.Author;
                        printController.DocumentInfo.Title = document.Metadata.Title;
                        // Replacing the default controller redirects every page to the PDF file
                        // instead of a printer. The controller outlives the PrintDocument, because
                        // the using blocks dispose the document first.
                        printDocument.PrintController = printController;
                        printController.PrintingBounds = galvolin.common.@out.Printing.PrintingBounds.PrintableArea;
                        PreparePrintDocumentForPrint(printDocument, document, false);
                        printDocument.Print();
                    }
                }
            } catch (DirectoryNotFoundException ex) {
                DebugUtils.GetLogger().Error("Error printing to pdf (file: " + targetFile + ").", ex);
                string directoryName = "";
                try { directoryName = Path.GetDirectoryName(targetFile); } catch (Exception) {
                    throw new Exceptions.PdfCreateException(targetFile, "Das Zielverzeichnis für den pdf-Druck existiert nicht.", ex);
                }
                throw new Exceptions.PdfCreateException(targetFile, "Das Zielverzeichnis für den pdf-Druck (" + directoryName + ") existiert nicht.", ex);
            } catch (UnauthorizedAccessException ex) {
                throw new Exceptions.PdfCreateException(targetFile, "Der Zugriff auf die Datei " + targetFile + " wurde verweigert. Möglicherweise ist sie schreibgeschützt.", ex);
            } catch (IOException ex) when (ex.IsExceptionFromFileBeingBlockedByOtherProcess()) {
                throw new Exceptions.PdfCreateException(targetFile, "Die Datei " + targetFile + " wird von einem anderen Prozess verwendet und kann nicht überschrieben werden.", ex);
            } catch (Exception ex) when (!(ex is PrintingException)) {
                DebugUtils.GetLogger().Error("Error printing to pdf (file: " + targetFile + ").", ex);
                throw new Exceptions.PrintingException("Beim Druck in eine pdf-Datei ist ein unbekannter Fehler aufgetreten.", ex);
            }
        }

        /// <summary>
        /// Public entry for callers that call Print themselves. It always wraps the handlers, so an
        /// unexpected error inside an event surfaces as a PrintingException.
        /// </summary>
        public static void PreparePrintDocumentForPrint(PrintDocument printDocument, IDocument document) {
            PreparePrintDocumentForPrint(printDocument, document, true);
        }

        /// <summary>
        /// Sets the job name only when a title exists, so a blank title keeps the PrintDocument
        /// default. Zero margins combined with OriginAtMargins place the drawing origin at the page
        /// corner. The printer's hard margins are then stored in the PrintState, where the layout
        /// can account for them.
        /// </summary>
        private static void PreparePrintDocumentForPrint(PrintDocument printDocument, IDocument document, bool wrapEventhandlerWithExceptionHandling) {
            DebugUtils.GetLogger().Debug("PreparePrintDocumentForPrint(...)");
            if (!string.IsNullOrWhiteSpace(document.Metadata.Title)) {
                printDocument.DocumentName = document.Metadata.Title;
            }
            printDocument.DefaultPageSettings.Margins = new Margins(0, 0, 0, 0);
            printDocument.OriginAtMargins = true;
            printDocument.DefaultPageSettings.Landscape = document.PaperMargins.IsLandscape;

            var tempExpectedPaperFormat = printDocument.DefaultPageSettings.PaperSize;
            // PaperSize reports hundredths of an inch. For example, 827 x 1169 becomes 8.27 x
            // 11.69 inch, about 210.1 x 296.9 mm.
            Length2D expectedPaperFormat = new Length2D(0.01 * Length.FromInch(tempExpectedPaperFormat.Width), 0.01 * Length.FromInch(tempExpectedPaperFormat.Height));
            if (document.PaperMargins.PreferredPaperSizeInPortrait != null) {
                Length tolerance = Length.Millimeter;
                Length requestWidth = document.PaperMargins.PreferredPaperSizeInPortrait.Value.X;
                Length requestHeight = document.PaperMargins.PreferredPaperSizeInPortrait.Value.Y;
                // Each axis may differ from the preferred portrait size by at most one millimetre.
                // A requested 210 x 297 mm passes against the example above. When no preferred
                // size is set, any paper is accepted.
                if ((expectedPaperFormat.X - requestWidth).Abs > tolerance || (expectedPaperFormat.Y - requestHeight).Abs > tolerance) {
                    DebugUtils.GetLogger().Error($"Invalid paperFormat: Requested: {document.PaperMargins.PreferredPaperSizeInPortrait.Value}, actual: {expectedPaperFormat}");
                    throw new Exceptions.InvalidPaperFormatException(document.PaperMargins.PreferredPaperSizeInPortrait.Value, expectedPaperFormat);
                }
            }
            var printState = new PrintState(document, expectedPaperFormat);
            // For example, a reported hard margin of 25 hundredths is stored as 0.27 inch.
            printState.Margins.HardMarginX = Length.FromInch(0.01 * (printDocument.PrinterSettings.DefaultPageSettings.HardMarginX + 2)); // Windows fügt 2/100 inch hinzu, entfern wir daher
            printState.Margins.HardMarginY = Length.FromInch(0.01 * (printDocument.PrinterSettings.DefaultPageSettings.HardMarginY + 2)); // Windows fügt 2/100 inch hinzu, entfern wir daher

            AddPrintEvents(printDocument, printState, wrapEventhandlerWithExceptionHandling);
        }

        /// <summary>
        /// With wrapping, each of the four handlers logs and converts any non-PrintingException
        /// into a PrintingException before it leaves the event. Without wrapping, exceptions
        /// propagate raw out of Print, where the calling entry method translates them. Every
        /// handler shares the same captured printState.
        /// </summary>
        private static void AddPrintEvents(PrintDocument printDocument, PrintState printState, bool wrapEventhandlerWithExceptionHandling) {
            if (wrapEventhandlerWithExceptionHandling) {
                printDocument.BeginPrint += new PrintEventHandler((s, e) => {
                    try { PrintDocument_BeginPrint(s, e, printState); } catch (Exception ex) when (!(ex is PrintingException)) {
                        DebugUtils.GetLogger().Error("Error during BeginPrint.", ex);
                        throw new Exceptions.PrintingException("Es ist ein unbekannter Fehler aufgetreten.", ex);
                    }
                });
                printDocument.QueryPageSettings += new QueryPageSettingsEventHandler((s, e) => {
                    try { PrintDocument_QueryPageSettings(s, e, printState); } catch (Exception ex) when (!(ex is PrintingException)) {
                        DebugUtils.GetLogger().Error("Error during QueryPageSettings.", ex);
                        throw new Exceptions.PrintingException("Es ist ein unbekannter Fehler aufgetreten.", ex);
                    }
                });
                printDocument.PrintPage += new PrintPageEventHandler((s, e) => {
                    try { PrintDocument_PrintPage(s, e, printState); } catch (Exception ex) when (!(ex is PrintingException)) {
                        DebugUtils.GetLogger().Error("Error during PrintPage.", ex);
                        throw new Exceptions.PrintingException("Es ist ein unbekannter Fehler aufgetreten.", ex);
                    }
                });
                printDocument.EndPrint += new PrintEventHandler((s, e) => {
                    try { PrintDocument_EndPrint(s, e, printState); } catch (Exception ex) when (!(ex is PrintingException)) {
                        DebugUtils.GetLogger().Error("Error during EndPrint .", ex);
                        throw new Exceptions.PrintingException("Es ist ein unbekannter Fehler aufgetreten.", ex);
                    }
                });
            } else {
                printDocument.BeginPrint += new PrintEventHandler((s, e) => { PrintDocument_BeginPrint(s, e, printState); });
                printDocument.QueryPageSettings += new QueryPageSettingsEventHandler((s, e) => { PrintDocument_QueryPageSettings(s, e, printState); });
                printDocument.PrintPage += new PrintPageEventHandler((s, e) => { PrintDocument_PrintPage(s, e, printState); });
                printDocument.EndPrint += new PrintEventHandler((s, e) => { PrintDocument_EndPrint(s, e, printState); });
            }
        }

        /// <summary>
        /// Resetting here makes a repeated Print on the same PrintDocument restart page numbering
        /// and redo the layout.
        /// </summary>
        private static void PrintDocument_BeginPrint(object s, PrintEventArgs e, PrintState printState) {
            printState.CurrentPageNumber = 0;
            printState.IsInitialized = false;
        }

        /// <summary>
        /// QueryPageSettings fires before each PrintPage, so the counter already reads 1 when the
        /// first page is drawn.
        /// </summary>
        private static void PrintDocument_QueryPageSettings(object s, QueryPageSettingsEventArgs e, PrintState printState) {
            printState.CurrentPageNumber++;
            DebugUtils.GetLogger().Debug($"{nameof(PrintDocument_QueryPageSettings)}, {nameof(printState.CurrentPageNumber)}={printState.CurrentPageNumber}");
        }

        /// <summary>
        /// Layout is deferred to the first page because measuring needs the page Graphics. Header
        /// and footer are drawn before the body, and only the body decides whether more pages
        /// follow. Signet and watermark are then added, and the buffered draws are flushed and
        /// cleared so nothing carries over to the next page.
        /// </summary>
        private static void PrintDocument_PrintPage(object s, PrintPageEventArgs e, PrintState printState) {
            e.Graphics.TextRenderingHint = System.Drawing.Text.TextRenderingHint.AntiAlias;
            if (!printState.IsInitialized) {
                InitializePrintIterators(e.Graphics, printState);
            }
            if (printState.ShowHeader()) {
                PrintHeader(e.Graphics, printState);
            }
            if (printState.ShowFooter()) {
                PrintFooter(e.Graphics, printState);
            }
            IterateBody(e.Graphics, printState);
            // HasMorePages starts false for each page, so it is only set while body content
            // remains.
            if (!printState.BodyIterator.IsDone) {
                e.HasMorePages = true;
            }
            if (printState.Document.PrintSignet) {
                PrintSignet(e.Graphics, printState);
            }
            if (printState.Document.Settings.ShowWatermark) {
                PrintWatermark(e.Graphics, printState);
            }
            printState.Printer.PerformPrints(e.Graphics);
            printState.Printer.ClearPrints();
            // An equality check is enough because the counter rises by exactly one per page.
            if (printState.CurrentPageNumber == _maxPages) {
                e.HasMorePages = false;
            }
        }

        private static void PrintDocument_EndPrint(object s, PrintEventArgs e, PrintState printState) {
            printState.Dispose();
        }

        /// <summary>
        /// Fits the layout by shrinking fonts. Each pass initializes the body, plus the header and
        /// footer when they are shown, at the current reduction. The AND of their results is false
        /// if any part does not fit. The signet's result is ignored. The loop stops when everything
        /// fits, when correction is disabled, or once the reduction is no longer below the absolute
        /// maximum. Otherwise it grows the reduction and clears the size caches. The state is
        /// marked initialized even when nothing fits, and printing proceeds with the last attempt.
        /// </summary>
        private static void InitializePrintIterators(Graphics graphics, PrintState printState) {
            var log = DebugUtils.GetLogger();
            log.Debug("InitializePrintIterators(...)");
            var doc = printState.Document;
            var bodyArea = printState.GetBodyContentArea(2);
            float fontSizeReduction = 0f;
            do {
                log.Debug($"Begin initialization with {nameof(fontSizeReduction)}={fontSizeReduction}");
                bool initResult = printState.BodyIterator.Initialize(graphics, bodyArea.Size, fontSizeReduction);
                if (doc.ShowHeader != ShowInDocument.Nothing) {
                    initResult &= printState.HeaderPrinter.Initialize(graphics, printState.GetHeaderContentArea().Size, fontSizeReduction);
                }
                if (doc.ShowFooter != ShowInDocument.Nothing) {
                    initResult &= printState.FooterPrinter.Initialize(graphics, printState.GetFooterContentArea().Size, fontSizeReduction);
                }
                if (printState.Document.PrintSignet) {
                    printState.SignetPrinter.Initialize(graphics, printState.Margins.ContentArea.Size, fontSizeReduction);
                }
                log.Debug($"Done: {nameof(initResult)}={initResult}");
                if (initResult || !doc.Settings.PerformFontsizeCorrection || !(fontSizeReduction < Math.Abs(doc.Settings.MaximalFontsizeReduction))) {
                    break;
                }
                fontSizeReduction += _fontSizeReductionStep;
                printState.Printer.ClearCaches(); // Cache löschen, damit die Größen erneut berechnet werden.
            } while (true);
            printState.IsInitialized = true;
        }

        /// <summary>
        /// Header and footer are reset after drawing, so every page reprints them from their start.
        /// </summary>
        private static void PrintFooter(Graphics graphics, PrintState printState) {
            var footerArea = printState.GetFooterContentArea();
            printState.FooterPrinter.Proceed(graphics, footerArea, true);
            printState.FooterPrinter.Reset();
        }

        private static void PrintHeader(Graphics graphics, PrintState printState) {
            var headerArea = printState.GetHeaderContentArea();
            printState.HeaderPrinter.Proceed(graphics, headerArea, true);
            printState.HeaderPrinter.Reset();
        }

        /// <summary>
        /// The body iterator is not reset, so each page continues where the previous one stopped.
        /// IsDone becomes true once all content has been placed.
        /// </summary>
        private static void IterateBody(Graphics graphics, PrintState printState) {
            var bodyArea = printState.GetBodyContentArea();
            printState.BodyIterator.Proceed(graphics, bodyArea, true);
            // Kein Reset, weil das von der aufrufenden Routine (entweder hier oder in der Shell) durchgeführt wird, und weil die Area verwendet wird, ob das Element den Iterator verwendet oder nicht.
        }

        /// <summary>
        /// Measures the signet and aligns it within the printable area. In landscape it sits at the
        /// right edge, with vertical placement taken from AsVerticalAlignment. In portrait it sits
        /// at the top, with horizontal placement from AsHorizontalAlignment. It is reset so it is
        /// redrawn on every page.
        /// </summary>
        private static void PrintSignet(Graphics graphics, PrintState printState) {
            var totalSignetSize = printState.SignetPrinter.GetTotalSize(graphics);
            // Beachte, dass beim internen Alignment die Maximalmasse auf die angegebenen Zielmasse reduziert wird. D.h. wenn das PrintArea grösser ist als die Sollgrösse, wird ein Versatz rechts entstehen (nicht links), da die Ausdehnung am unteren/rechten Rand endet.
            var horizontalAlignment = printState.Document.PaperMargins.IsLandscape ? Alignment.Right : printState.AsHorizontalAlignment(Alignment.Left);
            var verticalAlignment = printState.Document.PaperMargins.IsLandscape ? printState.AsVerticalAlignment(Alignment.Left) : Alignment.Top;
            var signetArea = printState.Margins.PrintableArea.GetAlignedArea(totalSignetSize, horizontalAlignment, verticalAlignment);
            printState.SignetPrinter.Proceed(graphics, signetArea, false);
            printState.SignetPrinter.Reset();
        }

        private static void PrintWatermark(Graphics graphics, PrintState printState) {
            // Aligns the text with the page diagonal. For a 210 x 297 mm page, atan(297/210) is
            // about 54.7 degrees, so the angle is about -54.7, and the text is centered at 105 x
            // 148.5 mm.
            var angle = -(float)(180 * Math.Atan((double)(printState.Margins.PageHeight / printState.Margins.PageWidth)) / Math.PI);
            Length2D centerAbsolutePosition = 0.5 * new Length2D(printState.Margins.PageWidth, printState.Margins.PageHeight);
            printState.Printer.DrawCenteredString(graphics,
                                                  printState.Document.Settings.Watermark,
                                                  GetWatermarkFontInfo(printState),
                                                  centerAbsolutePosition,
                                                  angle);
        }

        /// <summary>
        /// Takes the font family from the document and the size from the settings, in regular style
        /// with the shared watermark color.
        /// </summary>
        private static IFontInfo GetWatermarkFontInfo(PrintState printState) {
            return new FontInfoSimply(printState.Document.FontName.ActualValue,
                                      printState.Document.Settings.WatermarkFontSize,
                                      FontStyle.Regular,
                                      _watermarkColor);
        }
    }
}
