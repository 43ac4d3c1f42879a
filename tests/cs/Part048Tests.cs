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

        private static Rect MediaBox(object doc, int page) => ((PDFDoc)doc).GetPage(page).GetMediaBox();

        [Fact]
        public void HtmlFileAndTextBecomePdfA()
        {
            string html = _dir + "a.html";
            File.WriteAllText(html, "<html><body><h1>Kostennote</h1><p>Hallo</p></body></html>");
            Assert.True(PDFHelper.HtmlFileToPDFFile(html, _dir + "f.pdf"));
            Assert.True(PDFHelper.HtmlTextToPDFFile("<p>Mandant</p>", _dir + "t.pdf"));
            byte[] bytes = PDFHelper.HtmlFileToPDFBytes(html);
            Assert.Equal("%PDF-", System.Text.Encoding.ASCII.GetString(bytes, 0, 5));
            Assert.True(PDFHelper.IsPDF_A(_dir + "f.pdf", null));
            Assert.True(PDFHelper.IsPDF_A(_dir + "t.pdf", null));
            Assert.False(PDFHelper.IsEncrypted(_dir + "t.pdf"));
        }

        [Fact]
        public void ChecksTellEncryptionAndPdfA()
        {
            string locked = EncryptedPdf("geheim");
            Assert.True(PDFHelper.IsEncrypted(locked));
            Assert.False(PDFHelper.IsPDF_A(locked, "geheim"));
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
            string tif = _dir + "scan.TIF";
            using (var first = new Bitmap(100, 200))
            using (var second = new Bitmap(300, 150))
            using (var third = new Bitmap(50, 50))
            {
                var enc = ImageCodecInfo.GetImageEncoders().First(e => e.FormatID == ImageFormat.Tiff.Guid);
                var p = new EncoderParameters(1);
                p.Param[0] = new EncoderParameter(System.Drawing.Imaging.Encoder.SaveFlag, (long)EncoderValue.MultiFrame);
                first.Save(tif, enc, p);
                p.Param[0] = new EncoderParameter(System.Drawing.Imaging.Encoder.SaveFlag, (long)EncoderValue.FrameDimensionPage);
                first.SaveAdd(second, p);
                first.SaveAdd(third, p);
                p.Param[0] = new EncoderParameter(System.Drawing.Imaging.Encoder.SaveFlag, (long)EncoderValue.Flush);
                first.SaveAdd(p);
            }
            object doc = PDFTronHelper.CreatePDFDocObject(tif);
            Assert.Equal(3, ((PDFDoc)doc).GetPageCount());
            Assert.False(PDFTronHelper.IsEncrypted(doc));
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
