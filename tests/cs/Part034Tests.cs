/*
 * Prints documents and forms from Selvolio.Common.Document through System.Drawing.Printing, in one
 * of two ways. One way sends the job to the CUPS queue "Datei" and polls its PostScript output
 * file. The other draws each page into a bitmap through the PageImages print controller. Render
 * hands a fresh PrintDocument to a callback that prepares it, prints, and returns the page
 * bitmaps. Count then counts grey pixels in horizontal bands to find footer, text, watermark and
 * page numbers without comparing exact images. NewDocument and NewForm build content of a chosen
 * length to get one page or several.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Printing;
using System.IO;
using System.Threading;
using Selvolio.Common.Document;
using Selvolio.Common.Document.Document;
using Selvolio.Common.Document.Printing;
using Selvolio.Common.Document.Printing.Exceptions;
using Xunit;
using Core = Selvolio.Common.Document.Core;
using Formular = Selvolio.Common.Document.Formular;

namespace Tests.Cs
{
    // The printer is the file queue "Datei" of 034_SelvolioCommonDocumentPrinting/printer/cups.sh (CUPS_SERVER set by test.sh).
    public class Part034Tests
    {
        /// <summary>Draws each page into a 96 dpi image, as a print preview does.</summary>
        private sealed class PageImages : PrintController
        {
            /// <summary>
            /// One bitmap per printed page, in print order. The bitmaps are returned to the test
            /// and are not disposed here.
            /// </summary>
            public readonly List<Bitmap> Pages = new List<Bitmap>();

            public override Graphics OnStartPage(PrintDocument document, PrintPageEventArgs e)
            {
                // PageBounds is in hundredths of an inch, so × 96 / 100 gives pixels at 96 dpi; A4
                // (827 × 1169) becomes 793 × 1122.
                var page = new Bitmap(e.PageBounds.Width * 96 / 100, e.PageBounds.Height * 96 / 100);
                page.SetResolution(96, 96);
                Pages.Add(page);
                Graphics graphics = Graphics.FromImage(page);
                graphics.Clear(Color.White);
                // The page is drawn in pixels of the 96 dpi bitmap.
                graphics.PageUnit = GraphicsUnit.Pixel;
                return graphics;
            }

            public override void OnEndPage(PrintDocument document, PrintPageEventArgs e)
            {
                // Only the Graphics created in OnStartPage is disposed; the bitmap stays in Pages.
                e.Graphics.Dispose();
            }
        }

        private static List<Bitmap> Render(Action<PrintDocument> prepare)
        {
            var controller = new PageImages();
            using (var printDocument = new PrintDocument { PrintController = controller })
            {
                prepare(printDocument);
                // Print raises the page events through the controller and returns after the last
                // page.
                printDocument.Print();
            }
            return controller.Pages;
        }

        /// <summary>Pixels of the page part (fractions of the page) whose colour is between the given brightness bounds.</summary>
        private static int Count(Bitmap page, double top, double bottom, int darkest, int lightest)
        {
            int count = 0;
            // Fractions of the height pick the rows. For 0.9 to 1.0 on a 1122-pixel page, these
            // are rows 1009 to 1121.
            for (int y = (int)(top * page.Height); y < (int)(bottom * page.Height); y++)
            {
                for (int x = 0; x < page.Width; x++)
                {
                    Color c = page.GetPixel(x, y);
                    // Only neutral grey pixels (R = G = B) inside the bounds are counted. Coloured
                    // pixels are ignored, so 0–100 finds dark text and 185–197 a light grey.
                    if (c.R >= darkest && c.R <= lightest && c.G == c.R && c.B == c.R) { count++; }
                }
            }
            return count;
        }

        private static IDocument NewDocument(int paragraphs)
        {
            IDocument document = LibFactory.CreateDocument();
            document.Metadata.Title = "Akte 12/26";
            // The footer is shown on all pages, so every page of a long document should carry it.
            document.ShowFooter = Core.ShowInDocument.AllPages;
            document.Footer.AddText(Core.Alignment.Near, Core.Alignment.Far, "Kanzlei Müller, Seite unten");
            for (int i = 0; i < paragraphs; i++)
            {
                document.Body.AddParagraph().AddText("Absatz " + i + ": Die Klage wird mit den folgenden Anträgen erhoben und begründet.");
            }
            return document;
        }

        private static Formular.Formular NewForm(int rows)
        {
            // The form area starts 20 mm from the top left and is 170 × 250 mm.
            var formular = new Formular.Formular(new Core.Rectangle(Core.Length2D.FromMillimeter(20, 20), Core.Length.FromMillimeter(170), Core.Length.FromMillimeter(250)));
            formular.PrintPageNumber = true;
            var factory = new Formular.FormularFactory();
            for (int i = 0; i < rows; i++)
            {
                var row = new Formular.Row();
                row.Add(factory.Label(Core.Length.FromMillimeter(40), "Posten " + i));
                row.Add(factory.TextBox(Core.Length.FromMillimeter(130), "1.234,56 EUR"));
                formular.Content.Add(row);
            }
            return formular;
        }

        [Fact]
        public void PrintsADocumentOnThePrinter()
        {
            // Two copies are asked for, and the PostScript output must report at least one page.
            string printed = PrintedOnTheFilePrinter(() => DocumentPrinter.PrintDocument(NewDocument(3), new Selvolio.Common.Document.Printing.Core.PrinterSettings { PrinterName = "Datei", NumberOfCopies = 2 }));

            Assert.Matches(@"%%Pages: [1-9]", printed);
        }

        /// <summary>What the CUPS file printer "Datei" (printer/cups.sh, CUPS_SERVER) wrote for the print job.</summary>
        internal static string PrintedOnTheFilePrinter(Action print)
        {
            // The output file is out/print.ps, in the folder of the CUPS_SERVER path.
            string output = Path.Combine(Path.GetDirectoryName(Environment.GetEnvironmentVariable("CUPS_SERVER")), "out", "print.ps");
            // Going back one second lets a file written just before or at the call still count as
            // new.
            DateTime before = DateTime.UtcNow.AddSeconds(-1);
            print();
            // Polls at most 100 × 200 ms = 20 s until the file is newer than the start and
            // contains %%EOF, which marks the job as fully written.
            for (int i = 0; i < 100 && !(File.Exists(output) && File.GetLastWriteTimeUtc(output) > before && File.ReadAllText(output).Contains("%%EOF")); i++) Thread.Sleep(200);
            // After the loop only the timestamp is asserted; the content is left to the caller's
            // checks.
            Assert.True(File.GetLastWriteTimeUtc(output) > before, "nothing printed");
            return File.ReadAllText(output);
        }

        [Fact]
        public void AnUnknownPrinterIsAPrintingError()
        {
            var settings = new Selvolio.Common.Document.Printing.Core.PrinterSettings { PrinterName = "Kein Drucker" };

            Assert.ThrowsAny<PrintingException>(() => DocumentPrinter.PrintDocument(NewDocument(1), settings));
            Assert.ThrowsAny<PrintingException>(() => new FormularPrinter().Print(NewForm(1), settings));
            // Null settings give ArgumentNullException rather than a PrintingException.
            Assert.Throws<ArgumentNullException>(() => DocumentPrinter.PrintDocument(NewDocument(1), null));
        }

        [Fact]
        public void PdfNeedsATargetFile()
        {
            // A target of whitespace alone is rejected like an empty one.
            Assert.Throws<ArgumentException>(() => DocumentPrinter.PrintToPdf(NewDocument(1), " "));
            Assert.Throws<ArgumentException>(() => new FormularPrinter().PrintToPdf(NewForm(1), ""));
            Assert.Throws<ArgumentNullException>(() => DocumentPrinter.PrintToPdf(null, "a.pdf"));
        }

        [Fact]
        public void LongTextFlowsOntoFurtherPagesWithTheFooterOnEach()
        {
            // 80 paragraphs must spill over onto a second page but stay within five.
            List<Bitmap> pages = Render(pd => DocumentPrinter.PreparePrintDocumentForPrint(pd, NewDocument(80)));

            Assert.InRange(pages.Count, 2, 5);
            // Each page needs more than 50 dark pixels in its bottom tenth, where the footer is
            // printed.
            Assert.All(pages, page => Assert.True(Count(page, 0.9, 1.0, 0, 100) > 50));
            // The last page holds less text than the first, so the flow ends partway down the last
            // page.
            Assert.True(Count(pages[0], 0.1, 0.8, 0, 100) > Count(pages[pages.Count - 1], 0.1, 0.8, 0, 100));
        }

        [Fact]
        public void FooterOnTheFirstPageOnlyAndPageBreak()
        {
            IDocument document = NewDocument(1);
            document.ShowFooter = Core.ShowInDocument.FirstPage;
            document.Body.AddPageBreak();
            document.Body.AddParagraph().AddText("Zweite Seite");

            List<Bitmap> pages = Render(pd => DocumentPrinter.PreparePrintDocumentForPrint(pd, document));

            Assert.Equal(2, pages.Count);
            Assert.True(Count(pages[0], 0.9, 1.0, 0, 100) > 50);
            // With FirstPage, the second page's bottom band has no dark pixels at all.
            Assert.Equal(0, Count(pages[1], 0.9, 1.0, 0, 100));
            // The text after the page break starts in the top fifth of page two.
            Assert.True(Count(pages[1], 0.0, 0.2, 0, 100) > 50);
        }

        [Fact]
        public void WatermarkOnlyWhenSet()
        {
            IDocument document = NewDocument(1);
            // 185–197 is the light grey band counted in the middle of the page; the document is
            // rendered twice, without and with the watermark.
            int plain = Count(Render(pd => DocumentPrinter.PreparePrintDocumentForPrint(pd, document))[0], 0.3, 0.7, 185, 197);
            document.Settings.ShowWatermark = true;
            int marked = Count(Render(pd => DocumentPrinter.PreparePrintDocumentForPrint(pd, document))[0], 0.3, 0.7, 185, 197);

            // The watermark must add more than 1000 such pixels; the message shows both counts
            // when it fails.
            Assert.True(marked > 1000 + plain, $"{plain} / {marked}");
        }

        [Fact]
        public void APaperFormatOtherThanThePrintersIsRefused()
        {
            IDocument document = NewDocument(1);
            // 215.9 × 279.4 mm differs from the printer's format and is refused when the print is
            // prepared.
            document.PaperMargins.PreferredPaperSizeInPortrait = Core.Length2D.FromMillimeter(215.9, 279.4);

            Assert.Throws<InvalidPaperFormatException>(() => DocumentPrinter.PreparePrintDocumentForPrint(new PrintDocument(), document));
            // A size within half a millimetre of 210 × 297 is accepted and prints on one page.
            document.PaperMargins.PreferredPaperSizeInPortrait = Core.Length2D.FromMillimeter(210.5, 296.5);
            Assert.Single(Render(pd => DocumentPrinter.PreparePrintDocumentForPrint(pd, document)));
        }

        [Fact]
        public void PrintsAFormWithWatermarkAndPageNumbersOverPages()
        {
            var printer = new FormularPrinter { WatermarkText = "ENTWURF" };
            // The watermark text is set on the printer and applies to each form it prints.
            List<Bitmap> one = Render(pd => printer.PreparePrintDocumentForPrint(pd, NewForm(3)));
            List<Bitmap> many = Render(pd => printer.PreparePrintDocumentForPrint(pd, NewForm(60)));

            Assert.Single(one);
            Assert.True(Count(one[0], 0.3, 0.7, 185, 197) > 1000);
            // The page number sits in the bottom 5 % of the page.
            Assert.True(Count(one[0], 0.95, 1.0, 0, 100) > 5);
            // 60 rows need exactly two pages.
            Assert.Equal(2, many.Count);
            // The second page has more dark pixels in its 5–30 % band than the whole 3-row form
            // has, so the rows continue from the top of page two.
            Assert.True(Count(many[1], 0.05, 0.3, 0, 100) > Count(one[0], 0.3, 0.9, 0, 100));
        }
    }
}
