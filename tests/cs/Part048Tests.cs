/*
 * Tests the PDF helpers on files generated in a temporary folder per test instance: blank images
 * from System.Drawing, a TIFF written byte by byte with one frame per page, password-protected
 * PDFs made with the PDFNet security handler, and PDFsharp documents whose XMP declares a chosen
 * PDF/A level. CreatePDFDocObject returns object, so tests cast the result to PDFDoc and hand it
 * to ClosePDFDoc when done. Dispose removes the folder after each test.
 */
using System;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using System.Linq;
using pdftron.PDF;
using pdftron.SDF;
using SELVOLIO.SA.Central.Data.PDF;
using Xunit;

namespace Tests.Cs
{
    public class Part048Tests : IDisposable
    {
        private readonly string _dir = Path.Combine(Path.GetTempPath(), "p048_" + Guid.NewGuid().ToString("N")) + "/";

        public Part048Tests() { Directory.CreateDirectory(_dir); }

        /// <summary>
        /// Deletion errors are swallowed, so a file that cannot be removed does not turn a passed
        /// test into a failure.
        /// </summary>
        public void Dispose() { try { Directory.Delete(_dir, true); } catch { } }

        private string Image(string name, int width, int height, ImageFormat format)
        {
            using (var bmp = new Bitmap(width, height))
                bmp.Save(_dir + name, format);
            return _dir + name;
        }

        /// <summary>A one-page PDF with a user password, made with the PDFNet calls the suite uses.</summary>
        private string EncryptedPdf(string password)
        {
            var doc = (PDFDoc)PDFTronHelper.CreatePDFDocObject(Image("e.png", 10, 10, ImageFormat.Png));
            var handler = new StdSecurityHandler();
            handler.ChangeUserPassword(password);
            doc.SetSecurityHandler(handler);
            doc.Save(_dir + "e.pdf", SDFDoc.SaveOptions.e_remove_unused);
            PDFTronHelper.ClosePDFDoc(doc);
            return _dir + "e.pdf";
        }

        /// <summary>An RGB TIFF with one black page per width/height pair (libgdiplus writes no multi-page TIFF).</summary>
        private string Tiff(string name, params int[] sizes)
        {
            using (var w = new BinaryWriter(File.Create(_dir + name)))
            {
                // The header is one little-endian 32-bit value. The first page directory starts at
                // offset 8, straight after it.
                w.Write(0x002A4949);
                int pos = 8;
                w.Write(pos);
                for (int i = 0; i < sizes.Length; i += 2)
                {
                    // Each page is a directory (a 2-byte entry count, nine 12-byte entries and a
                    // 4-byte link), then six bytes of sample sizes at bps, then pixel data at
                    // data. For the first 100 by 200 page at pos 8: bps = 8 + 2 + 108 + 4 = 122,
                    // data = 128, bytes = 100 * 200 * 3 = 60000.
                    int pw = sizes[i], ph = sizes[i + 1], bytes = pw * ph * 3, bps = pos + 2 + 9 * 12 + 4, data = bps + 6;
                    // Pixel data is padded to an even length, so the next directory starts on an
                    // even offset; the last page links to 0, which ends the chain. For the first
                    // page, next = 128 + 60000 + 0 = 60128.
                    int next = i + 2 < sizes.Length ? data + bytes + (bytes & 1) : 0;
                    w.Write((short)9);
                    foreach (var t in new[] { (256, 4, 1, pw), (257, 4, 1, ph), (258, 3, 3, bps), (259, 3, 1, 1), (262, 3, 1, 2), (273, 4, 1, data), (277, 3, 1, 3), (278, 4, 1, ph), (279, 4, 1, bytes) })
                    {
                        // Two shorts and two ints make each entry exactly 12 bytes, matching the 9
                        // * 12 in bps. The entries carry pw, ph, bytes and the offsets bps and
                        // data.
                        w.Write((short)t.Item1); w.Write((short)t.Item2); w.Write(t.Item3); w.Write(t.Item4);
                    }
                    w.Write(next);
                    // Three 16-bit values of 8, one per RGB sample, fill the six bytes between bps
                    // and data.
                    w.Write(new byte[] { 8, 0, 8, 0, 8, 0 });
                    w.Write(new byte[bytes + (bytes & 1)]);
                    pos = next;
                }
            }
            return _dir + name;
        }

        private static Rect MediaBox(object doc, int page) => ((PDFDoc)doc).GetPage(page).GetMediaBox();

        /// <summary>A one-page PDF whose XMP declares the PDF/A part and conformance (PDFsharp declares 1A; the text is patched in place).</summary>
        private string DeclaredPdfA(string name, char part, char conformance)
        {
            var d = new PdfSharp.Pdf.PdfDocument();
            d.AddPage();
            d.SetPdfA();
            var ms = new MemoryStream();
            d.Save(ms);
            var latin1 = System.Text.Encoding.GetEncoding(28591);
            // Latin-1 maps every byte to one character and back, so the binary PDF survives the
            // string Replace, changed only in the patched XMP text. For part 1 and conformance A,
            // both replacements put back the same text.
            string pdf = latin1.GetString(ms.ToArray()).Replace("<pdfaid:part>1<", "<pdfaid:part>" + part + "<").Replace("conformance>A<", "conformance>" + conformance + "<");
            File.WriteAllBytes(_dir + name, latin1.GetBytes(pdf));
            return _dir + name;
        }

        [Fact]
        public void HtmlConversionThrowsWithTheConverterLogWhenNothingIsConverted()
        {
            string html = _dir + "a.html";
            File.WriteAllText(html, "<html><body><p>Kostennote</p></body></html>");
            var e = Assert.Throws<Exception>(() => PDFHelper.HtmlFileToPDFFile(html, _dir + "f.pdf"));
            // Every entry point throws when nothing is converted. The message carries the
            // converter's log, which includes the input path, and no output file may be left
            // behind.
            Assert.StartsWith("HTTP error code: 0\r\nLOG: ", e.Message);
            Assert.Contains(html, e.Message);
            Assert.Throws<Exception>(() => PDFHelper.HtmlTextToPDFFile("<p>Mandant</p>", _dir + "t.pdf"));
            Assert.Throws<Exception>(() => PDFHelper.HtmlFileToPDFBytes(html));
            Assert.False(File.Exists(_dir + "f.pdf") || File.Exists(_dir + "t.pdf"));
        }

        [Fact]
        public void ChecksTellEncryptionAndDeclaredPdfALevel()
        {
            string locked = EncryptedPdf("geheim");
            Assert.True(PDFHelper.IsEncrypted(locked));
            // The protected PDF is not reported as PDF/A even with its correct password. Of the
            // declared levels, 1A and 2U pass and 3B does not.
            Assert.False(PDFHelper.IsPDF_A(locked, "geheim"));
            Assert.True(PDFHelper.IsPDF_A(DeclaredPdfA("1a.pdf", '1', 'A'), null));
            Assert.False(PDFHelper.IsEncrypted(_dir + "1a.pdf"));
            Assert.True(PDFHelper.IsPDF_A(DeclaredPdfA("2u.pdf", '2', 'U'), null));
            Assert.False(PDFHelper.IsPDF_A(DeclaredPdfA("3b.pdf", '3', 'B'), null));
        }

        [Fact]
        public void PlainMissingOrBrokenFilesAreNeitherEncryptedNorPdfA()
        {
            var doc = (PDFDoc)PDFTronHelper.CreatePDFDocObject(Image("p.png", 10, 10, ImageFormat.Png));
            doc.Save(_dir + "plain.pdf", SDFDoc.SaveOptions.e_remove_unused);
            PDFTronHelper.ClosePDFDoc(doc);
            File.WriteAllText(_dir + "broken.pdf", "kein PDF");
            foreach (string f in new[] { _dir + "plain.pdf", _dir + "broken.pdf", _dir + "fehlt.pdf" })
            {
                Assert.False(PDFHelper.IsEncrypted(f));
                Assert.False(PDFHelper.IsPDF_A(f, null));
            }
        }

        [Fact]
        public void OpensTiffFramesAsPagesAndPdfAsItIs()
        {
            string tif = Tiff("scan.TIF", 100, 200, 300, 150, 50, 50);
            object doc = PDFTronHelper.CreatePDFDocObject(tif);
            Assert.Equal(3, ((PDFDoc)doc).GetPageCount());
            Assert.False(PDFTronHelper.IsEncrypted(doc));
            // The 100 by 200 frame is taller than wide and gets a page 792 high. The 300 by 150
            // frame gets a page 612 wide, as images do in the test below.
            Assert.Equal(792, MediaBox(doc, 1).Height(), 3);
            Assert.Equal(612, MediaBox(doc, 2).Width(), 3);
            ((PDFDoc)doc).Save(_dir + "scan.pdf", SDFDoc.SaveOptions.e_remove_unused);
            PDFTronHelper.ClosePDFDoc(doc);

            object again = PDFTronHelper.CreatePDFDocObject(_dir + "scan.pdf");
            Assert.Equal(3, ((PDFDoc)again).GetPageCount());
            PDFTronHelper.ClosePDFDoc(again);
        }

        [Fact]
        public void ImageGetsOnePageWithItsLongerSideFitted()
        {
            object tall = PDFTronHelper.CreatePDFDocObject(Image("tall.PNG", 248, 351, ImageFormat.Png));
            object wide = PDFTronHelper.CreatePDFDocObject(Image("wide.jpg", 300, 200, ImageFormat.Jpeg));
            object square = PDFTronHelper.CreatePDFDocObject(Image("square.bmp", 40, 40, ImageFormat.Bmp));
            Assert.Equal(1, ((PDFDoc)tall).GetPageCount());
            Assert.Equal(792, MediaBox(tall, 1).Height(), 3);
            // The tall image fits its height to 792, so its width scales by the same factor: 248 *
            // 792 / 351 ≈ 559.6. The wide image fits its width to 612, so its height is 200 * 612
            // / 300 = 408.
            Assert.Equal(248 * 792.0 / 351, MediaBox(tall, 1).Width(), 3);
            Assert.Equal(612, MediaBox(wide, 1).Width(), 3);
            Assert.Equal(408, MediaBox(wide, 1).Height(), 3);
            Assert.Equal(612, MediaBox(square, 1).Height(), 3);
            foreach (var d in new[] { tall, wide, square }) PDFTronHelper.ClosePDFDoc(d);
        }

        [Fact]
        public void UnreadableFilesGiveNoDocument()
        {
            File.WriteAllText(_dir + "x.txt", "Text");
            File.WriteAllText(_dir + "bad.png", "kein Bild");
            Assert.Null(PDFTronHelper.CreatePDFDocObject(_dir + "x.txt"));
            Assert.Null(PDFTronHelper.CreatePDFDocObject(_dir + "bad.png"));
            Assert.Null(PDFTronHelper.CreatePDFDocObject(_dir + "fehlt.tif"));
        }

        [Fact]
        public void PasswordUnlocksProtectedPdf()
        {
            object doc = PDFTronHelper.CreatePDFDocObject(EncryptedPdf("geheim"));
            Assert.True(PDFTronHelper.IsEncrypted(doc));
            // Without a password the security handler cannot be set up, and a wrong password fails
            // too. Only the right one unlocks the document, after which its page can be counted.
            Assert.False(PDFTronHelper.InitSecurityHandler(doc));
            Assert.False(PDFTronHelper.InitStdSecurityHandler(doc, "falsch"));
            Assert.True(PDFTronHelper.InitStdSecurityHandler(doc, "geheim"));
            Assert.Equal(1, ((PDFDoc)doc).GetPageCount());
            PDFTronHelper.ClosePDFDoc(doc);
        }

        [Fact]
        public void SecurityCallsRefuseWhatIsNoDocument()
        {
            Assert.False(PDFTronHelper.InitSecurityHandler(null));
            Assert.False(PDFTronHelper.InitStdSecurityHandler("kein Dokument", "geheim"));
            Assert.False(PDFTronHelper.IsEncrypted(null));
            Assert.False(PDFTronHelper.IsPDF_A((object)null));
            PDFTronHelper.ClosePDFDoc("kein Dokument");
        }
    }
}
