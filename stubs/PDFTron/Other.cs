// Stand-in for the PDFTron PDFNet SDK (not served by any registry): renderer, HTML conversion and optimizer are plain stand-ins; PDF/A reports what it sees in the file.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text;
using pdftron.Common;
using pdftron.SDF;

namespace pdftron.PDF
{
    public static class PrinterMode { public enum PaperSize { e_letter, e_legal, e_a3, e_a4, e_a5 } }
    public static class PDFRasterizer { public enum Type { e_BuiltIn, e_GDIPlus } }

    /// <summary>No renderer: pages come back as white bitmaps of the page's size.</summary>
    public class PDFDraw : IDisposable
    {
        double dpi = 92; int rotate;
        public PDFDraw() { }
        public PDFDraw(double dpi) { this.dpi = dpi; }
        public void SetDPI(double dpi) { this.dpi = dpi; }
        public void SetRotate(Page.Rotate r) { rotate = (int)r; }
        public void SetAntiAliasing(bool v) { }
        public void SetImageSmoothing(bool v) { }
        public void SetImageSmoothing(bool smoothing, bool highQuality) { }
        public void SetPageTransparent(bool v) { }
        public void SetPrintMode(bool v) { }
        public void SetRasterizerType(PDFRasterizer.Type t) { }
        public System.Drawing.Bitmap GetBitmap(Page page)
        {
            var b = new System.Drawing.Bitmap(Math.Max(1, (int)(page.GetPageWidth() * dpi / 72)), Math.Max(1, (int)(page.GetPageHeight() * dpi / 72)));
            using (var g = System.Drawing.Graphics.FromImage(b)) g.Clear(System.Drawing.Color.White);
            return b;
        }
        public void DrawInRect(Page page, System.Drawing.Graphics g, System.Drawing.Rectangle rect) { g.FillRectangle(System.Drawing.Brushes.White, rect); }
        public void DrawInRect(Page page, System.Drawing.Graphics g, System.Drawing.RectangleF rect) { g.FillRectangle(System.Drawing.Brushes.White, rect); }
        public void DrawInRect(Page page, System.Drawing.Graphics g, Rect rect) { g.FillRectangle(System.Drawing.Brushes.White, (float)Math.Min(rect.x1, rect.x2), (float)Math.Min(rect.y1, rect.y2), (float)rect.Width(), (float)rect.Height()); }
        public void Dispose() { }
    }

    /// <summary>The HTML conversion module is not here: Convert converts nothing and says so in the log.</summary>
    public class HTML2PDF : IDisposable
    {
        public class WebPageSettings : IDisposable
        {
            public void SetAllowPlugins(bool v) { }
            public void SetBlockLocalFileAccess(bool v) { }
            public void SetDefaultEncoding(string v) { }
            public void SetExternalLinks(bool v) { }
            public void SetInternalLinks(bool v) { }
            public void SetJavaScriptDelay(int ms) { }
            public enum ErrorHandling { e_abort, e_skip, e_ignore }
            public void SetLoadErrorHandling(ErrorHandling mode) { }
            public void SetPrintBackground(bool v) { }
            public void SetSmartShrinking(bool v) { }
            public void SetZoom(double z) { }
            public void Dispose() { }
        }
        string log = "";
        public void InsertFromURL(string url) { log += "not converted: " + url + "\n"; }
        public void InsertFromURL(string url, WebPageSettings s) => InsertFromURL(url);
        public void InsertFromHtmlString(string html) { log += "not converted: HTML text\n"; }
        public void InsertFromHtmlString(string html, WebPageSettings s) => InsertFromHtmlString(html);
        public void SetImageDPI(int dpi) { }
        public void SetLandscape(bool v) { }
        public void SetMargins(string top, string bottom, string left, string right) { }
        public void SetPaperSize(PrinterMode.PaperSize size) { }
        public void SetQuiet(bool v) { }
        public void SetSmartShrinking(bool v) { }
        public void SetZoom(double z) { }
        public bool Convert(PDFDoc doc) { log += "HTML2PDF module is not available\n"; return false; }
        public static bool Convert(PDFDoc doc, string url) => false;
        public static bool Convert(PDFDoc doc, string url, WebPageSettings s) => false;
        public int GetHTTPErrorCode() => 0;
        public string GetLog() => log;
        public void Dispose() { }
    }

    /// <summary>No optimizer: the document stays as it is.</summary>
    public static class Optimizer
    {
        public class ImageSettings { }
        public class TextSettings { }
        public class OptimizerSettings { }
        public static void Optimize(PDFDoc doc) { }
        public static void Optimize(PDFDoc doc, OptimizerSettings settings) { }
    }

    /// <summary>Conversions that need a renderer are not here; images and PDFs become PDF pages.</summary>
    public static class Convert
    {
        // Callers that import pdftron.PDF (or live in it) reach System.Convert under this name.
        public static int ToInt32(object value) => System.Convert.ToInt32(value);
        public static uint ToUInt32(object value) => System.Convert.ToUInt32(value);
        public static double ToDouble(object value) => System.Convert.ToDouble(value);
        public static bool ToBoolean(object value) => System.Convert.ToBoolean(value);
        public static DateTime ToDateTime(object value) => System.Convert.ToDateTime(value);
        public class XPSOutputOptions { internal uint Dpi = 600; public void SetDPI(uint dpi) { Dpi = dpi; } }
        public static void ToPdf(PDFDoc doc, string inFile)
        {
            if (Path.GetExtension(inFile).Equals(".pdf", StringComparison.OrdinalIgnoreCase))
            { var src = new PDFDoc(inFile); doc.InsertPages(doc.GetPageCount() + 1, src, 1, src.GetPageCount(), PDFDoc.InsertFlag.e_none); return; }
            using (var bmp = new System.Drawing.Bitmap(inFile))
            {
                double w = bmp.Width * 72.0 / (bmp.HorizontalResolution > 0 ? bmp.HorizontalResolution : 96), h = bmp.Height * 72.0 / (bmp.VerticalResolution > 0 ? bmp.VerticalResolution : 96);
                var page = doc.PageCreate(new Rect(0, 0, w, h));
                doc.PagePushBack(page);
                using (var wr = new ElementWriter())
                { wr.Begin(page); wr.WritePlacedElement(new ElementBuilder().CreateImage(Image.Create(doc, bmp), new Matrix2D(w, 0, 0, h, 0, 0))); wr.End(); }
            }
        }
        public static void ToXps(PDFDoc doc, string outFile) => throw new PDFNetException("XPS output needs the PDFNet renderer, which this stand-in does not have.");
        public static void ToXps(PDFDoc doc, string outFile, XPSOutputOptions options) => ToXps(doc, outFile);
        public static void ToXps(string inFile, string outFile, XPSOutputOptions options) => throw new PDFNetException("XPS output needs the PDFNet renderer, which this stand-in does not have.");
        public static void ToEmf(Page page, string outFile) => throw new PDFNetException("EMF output needs the PDFNet renderer, which this stand-in does not have.");
        public static void ToEmf(PDFDoc doc, string outFile) => throw new PDFNetException("EMF output needs the PDFNet renderer, which this stand-in does not have.");
    }
}

namespace pdftron.PDF.PDFA
{
    /// <summary>Reports what it can see in the file (version, encryption, embedded fonts, declared level); it converts nothing.</summary>
    public class PDFACompliance : IDisposable
    {
        public enum Conformance { e_NoConformance, e_Level1A, e_Level1B, e_Level2A, e_Level2B, e_Level2U, e_Level3A, e_Level3B, e_Level3U }
        public enum ErrorCode { e_PDFA_Version = 1, e_PDFA_Encrypted, e_PDFA_FontNotEmbedded, e_PDFA_NoOutputIntent, e_PDFA_NotOpened }
        readonly List<ErrorCode> errors = new List<ErrorCode>();
        readonly PDFDoc doc;

        public PDFACompliance(bool convert, string fileName, string password, Conformance conf, ErrorCode[] exceptions, int maxRefObjs, bool firstStop)
        {
            doc = new PDFDoc(fileName);
            if (!doc.InitSecurityHandler() && !(password != null && doc.InitStdSecurityHandler(password))) { errors.Add(ErrorCode.e_PDFA_NotOpened); return; }
            Check(conf, exceptions);
        }
        public PDFACompliance(bool convert, byte[] buf, string password, Conformance conf, ErrorCode[] exceptions, int maxRefObjs, bool firstStop)
        {
            doc = new PDFDoc(buf);
            if (!doc.InitSecurityHandler() && !(password != null && doc.InitStdSecurityHandler(password))) { errors.Add(ErrorCode.e_PDFA_NotOpened); return; }
            Check(conf, exceptions);
        }

        void Check(Conformance conf, ErrorCode[] exceptions)
        {
            var d = doc.D;
            if (conf <= Conformance.e_Level1B && d.Version > 14) errors.Add(ErrorCode.e_PDFA_Version);
            if (doc.IsEncrypted()) errors.Add(ErrorCode.e_PDFA_Encrypted);
            if (d.Internals.Catalog.Elements.GetArray("/OutputIntents") == null) errors.Add(ErrorCode.e_PDFA_NoOutputIntent);
            foreach (var o in d.Internals.GetAllObjects().OfType<PdfSharp.Pdf.PdfDictionary>())
                if (o.Elements.GetName("/Type") == "/Font" && o.Elements.GetName("/Subtype") != "/Type0" && o.Elements.GetName("/Subtype") != "/Type3")
                {
                    var fd = o.Elements.GetDictionary("/FontDescriptor");
                    if (fd == null || !(fd.Elements.ContainsKey("/FontFile") || fd.Elements.ContainsKey("/FontFile2") || fd.Elements.ContainsKey("/FontFile3")))
                    { errors.Add(ErrorCode.e_PDFA_FontNotEmbedded); break; }
                }
            if (exceptions != null) errors.RemoveAll(exceptions.Contains);
        }

        public int GetErrorCount() => errors.Count;
        public ErrorCode GetError(int index) => errors[index];
        public static string GetPDFAErrorMessage(ErrorCode code)
        {
            switch (code)
            {
                case ErrorCode.e_PDFA_Version: return "The file version is above what the level allows.";
                case ErrorCode.e_PDFA_Encrypted: return "The file is encrypted.";
                case ErrorCode.e_PDFA_FontNotEmbedded: return "A font is not embedded.";
                case ErrorCode.e_PDFA_NoOutputIntent: return "The file has no output intent.";
                default: return "The file could not be opened.";
            }
        }
        /// <summary>The level the file's XMP metadata declares (pdfaid:part and pdfaid:conformance).</summary>
        public static Conformance GetDeclaredConformance(PDFDoc doc)
        {
            var meta = doc.D.Internals.Catalog.Elements.GetDictionary("/Metadata");
            var xmp = meta?.Stream?.UnfilteredValue;
            if (xmp == null) return Conformance.e_NoConformance;
            var s = Encoding.UTF8.GetString(xmp);
            string Find(string key)
            {
                var m = System.Text.RegularExpressions.Regex.Match(s, "pdfaid:" + key + "(?:=\"|>)\\s*([0-9A-Za-z])");
                return m.Success ? m.Groups[1].Value.ToUpperInvariant() : null;
            }
            var part = Find("part"); var level = Find("conformance");
            return part != null && level != null && Enum.TryParse("e_Level" + part + level, out Conformance c) ? c : Conformance.e_NoConformance;
        }
        /// <summary>Writes the checked document unchanged.</summary>
        public void SaveAs(string fileName, bool linearize) { doc.Save(fileName, SDFDoc.SaveOptions.e_remove_unused); }
        public void SaveAs(string fileName) => SaveAs(fileName, false);
        public byte[] SaveAs(bool linearize) => doc.Save(SDFDoc.SaveOptions.e_remove_unused);
        public void Dispose() { }
    }
}
