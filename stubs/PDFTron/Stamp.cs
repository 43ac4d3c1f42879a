// Stand-in for the PDFTron PDFNet SDK (not served by any registry): fonts, images, stamps and page content, drawn with PDFsharp; text read with PdfPig.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using PdfSharp.Drawing;
using PdfSharp.Pdf;
using pdftron.Common;
using pdftron.SDF;

namespace pdftron.PDF
{
    public class Font : IDisposable
    {
        public enum StandardType1Font { e_times_roman, e_times_bold, e_times_italic, e_times_bold_italic, e_helvetica, e_helvetica_bold, e_helvetica_oblique, e_helvetica_bold_oblique, e_courier, e_courier_bold, e_courier_oblique, e_courier_bold_oblique, e_symbol, e_zapf_dingbats, e_null }
        public enum Type { e_Type1, e_TrueType, e_MMType1, e_Type3, e_Type0, e_CIDType0, e_CIDType2 }
        internal string Family = "Arial"; internal XFontStyleEx Style = XFontStyleEx.Regular; internal bool Embedded;
        StandardType1Font std = StandardType1Font.e_null;
        internal Obj Sdf;
        public Font() { }
        public Font(Obj fontDict) { Sdf = fontDict; Family = fontDict?.FindObj("BaseFont")?.GetName() ?? Family; Embedded = fontDict?.FindObj("FontDescriptor") != null; }
        public static Font Create(PDFDoc doc, StandardType1Font type)
        {
            var n = type.ToString();
            var f = new Font { std = type, Family = n.Contains("times") ? "Times New Roman" : n.Contains("courier") ? "Courier New" : "Arial" };
            if (n.Contains("bold")) f.Style |= XFontStyleEx.Bold;
            if (n.Contains("italic") || n.Contains("oblique")) f.Style |= XFontStyleEx.Italic;
            return f;
        }
        public static Font Create(SDFDoc doc, StandardType1Font type) => Create(doc.Pdf, type);
        /// <summary>
        /// The embed flag is ignored in this stub, and the font is built exactly as the
        /// two-argument overload builds it. PDFNet embeds the font program when embed is true.
        /// </summary>
        public static Font Create(PDFDoc doc, StandardType1Font type, bool embed) => Create(doc, type);
        public static Font Create(PDFDoc doc, string name, string chars) => new Font { Family = name };
        /// <summary>
        /// The subset flag is ignored here and in the path overload below; embed is only recorded
        /// for IsEmbedded. PDFNet embeds only the glyphs in use when subset is true.
        /// </summary>
        public static Font CreateTrueTypeFont(PDFDoc doc, System.Drawing.Font font, bool embed, bool subset)
            => new Font { Family = font.Name, Style = (XFontStyleEx)(int)(font.Style & (System.Drawing.FontStyle.Bold | System.Drawing.FontStyle.Italic)), Embedded = embed };
        public static Font CreateTrueTypeFont(PDFDoc doc, string fontPath, bool embed, bool subset)
            => new Font { Family = Path.GetFileNameWithoutExtension(fontPath), Embedded = embed };
        public string GetName() => Family;
        public string GetFamilyName() => Family;
        public string GetEmbeddedFontName() => Family;
        public bool IsEmbedded() => Embedded;
        public StandardType1Font GetStandardType1FontType() => std;
        public new Type GetType() => std != StandardType1Font.e_null ? Type.e_Type1 : Type.e_TrueType;
        public Obj GetSDFObj() => Sdf;
        /// <summary>The Unicode value of a code (the code itself for a simple font).</summary>
        public void MapToUnicode(int charCode, int[] unicode, int size, ref int count) { count = 0; if (size > 0 && charCode > 0) { unicode[0] = charCode; count = 1; } }
        public FontCharCodeIterator GetCharCodeIterator() => new FontCharCodeIterator();
        internal XFont X(double size) { SystemFonts.Install(); return XFontOf(size); }
        XFont XFontOf(double size) => new XFont(Family, size <= 0 ? 12 : size, Style);
        public void Dispose() { }
    }

    /// <summary>Walks the character codes 32..255 of a simple font.</summary>
    public class FontCharCodeIterator : IDisposable
    {
        public void Dispose() { }
        int code = 32;
        public bool HasNext() => code < 256;
        public void Next() { code++; }
        public int Current() => code;
    }

    /// <summary>An image to be placed on pages.</summary>
    public class Image : IDisposable
    {
        internal byte[] Data; int w, h;
        Image(byte[] data) { Data = data; using (var x = XImage.FromStream(new MemoryStream(data))) { w = x.PixelWidth; h = x.PixelHeight; } }
        static byte[] Png(System.Drawing.Image img) { var ms = new MemoryStream(); img.Save(ms, System.Drawing.Imaging.ImageFormat.Png); return ms.ToArray(); }
        public static Image Create(PDFDoc doc, string fileName) => new Image(File.ReadAllBytes(fileName));
        /// <summary>
        /// The encoder hints are dropped in this stub, and the same holds for the other overloads
        /// that take them. PDFNet uses the hints to choose how the image data is compressed.
        /// </summary>
        public static Image Create(PDFDoc doc, string fileName, Obj encoderHints) => Create(doc, fileName);
        public static Image Create(PDFDoc doc, System.Drawing.Bitmap bmp) => new Image(Png(bmp));
        public static Image Create(PDFDoc doc, System.Drawing.Bitmap bmp, Obj encoderHints) => Create(doc, bmp);
        public static Image Create(PDFDoc doc, System.Drawing.Image img) => new Image(Png(img));
        public static Image Create(SDFDoc doc, string fileName) => Create(doc.Pdf, fileName);
        public static Image Create(SDFDoc doc, System.Drawing.Bitmap bmp) => Create(doc.Pdf, bmp);
        public static Image Create(SDFDoc doc, System.Drawing.Bitmap bmp, Obj encoderHints) => Create(doc.Pdf, bmp);
        public int GetImageWidth() => w;
        public int GetImageHeight() => h;
        internal XImage X() => XImage.FromStream(new MemoryStream(Data));
        public void Dispose() { }
    }

    /// <summary>Draws text and images onto pages; its marks can be deleted again.</summary>
    public class Stamper : IDisposable
    {
        public enum SizeType { e_relative_scale = 1, e_absolute_size = 2, e_font_size = 3 }
        public enum HorizontalAlignment { e_horizontal_left = -1, e_horizontal_center = 0, e_horizontal_right = 1 }
        public enum VerticalAlignment { e_vertical_bottom = -1, e_vertical_center = 0, e_vertical_top = 1 }
        const string Mark = "/PDFNetStandInStamp";
        SizeType sizeType; double a, b, posX, posY, opacity = 1, rotation;
        HorizontalAlignment ha = HorizontalAlignment.e_horizontal_center; VerticalAlignment va = VerticalAlignment.e_vertical_center;
        Font font = new Font(); XColor color = XColors.Black; bool asAnnotation;

        public Stamper(SizeType sizeType, double a, double b) { SetSize(sizeType, a, b); }
        public void SetSize(SizeType type, double a, double b) { sizeType = type; this.a = a; this.b = b; }
        public void SetAlignment(HorizontalAlignment h, VerticalAlignment v) { ha = h; va = v; }
        public void SetPosition(double horizontalDistance, double verticalDistance) { posX = horizontalDistance; posY = verticalDistance; }
        /// <summary>
        /// The usePercentage flag is ignored, so the distances are always taken as points. In
        /// PDFNet, true makes them fractions of the page's width and height.
        /// </summary>
        public void SetPosition(double horizontalDistance, double verticalDistance, bool usePercentage) => SetPosition(horizontalDistance, verticalDistance);
        public void SetFont(Font f) { font = f; }
        public void SetFontColor(ColorPt c) { var k = c.ToColor(); color = XColor.FromArgb(k.R, k.G, k.B); }
        /// <summary>
        /// The opacity is stored but never applied when Draw paints, so stamps come out fully
        /// opaque. PDFNet draws them with this opacity.
        /// </summary>
        public void SetOpacity(double o) { opacity = o; }
        public void SetRotation(double r) { rotation = r; }
        /// <summary>
        /// This flag is stored but never read, so stamps are always written into the page content
        /// stream. In PDFNet, true adds them as annotations instead.
        /// </summary>
        public void SetAsAnnotation(bool annot) { asAnnotation = annot; }

        public void StampText(PDFDoc doc, string text, PageSet pages)
        {
            double size = sizeType == SizeType.e_font_size ? a : 12;
            Draw(doc, pages, (g, w, h) =>
            {
                var f = font.X(size);
                var lines = (text ?? "").Replace("\r\n", "\n").Split('\n');
                var sz = lines.Select(l => g.MeasureString(l.Length == 0 ? " " : l, f)).ToList();
                double tw = sz.Max(s => s.Width), th = sz.Sum(s => s.Height);
                var origin = Place(w, h, tw, th);
                double y = origin.Y;
                for (int i = 0; i < lines.Length; i++) { g.DrawString(lines[i], f, new XSolidBrush(color), origin.X, y, XStringFormats.TopLeft); y += sz[i].Height; }
            });
        }

        public void StampImage(PDFDoc doc, Image img, PageSet pages)
        {
            Draw(doc, pages, (g, w, h) =>
            {
                using (var x = img.X())
                {
                    double iw = sizeType == SizeType.e_absolute_size ? a : x.PointWidth * (sizeType == SizeType.e_relative_scale ? a : 1);
                    double ih = sizeType == SizeType.e_absolute_size ? b : x.PointHeight * (sizeType == SizeType.e_relative_scale ? b : 1);
                    var o = Place(w, h, iw, ih);
                    g.DrawImage(x, o.X, o.Y, iw, ih);
                }
            });
        }

        XPoint Place(double w, double h, double tw, double th)
        {
            double x = ha == HorizontalAlignment.e_horizontal_left ? posX : ha == HorizontalAlignment.e_horizontal_right ? w - tw - posX : (w - tw) / 2 + posX;
            double y = va == VerticalAlignment.e_vertical_top ? posY : va == VerticalAlignment.e_vertical_bottom ? h - th - posY : (h - th) / 2 - posY;
            return new XPoint(x, y);
        }

        void Draw(PDFDoc doc, PageSet pages, Action<XGraphics, double, double> paint)
        {
            foreach (int n in pages.Pages(doc.GetPageCount()))
            {
                var page = doc.D.Pages[n - 1];
                int before = page.Contents.Elements.Count;
                using (var g = XGraphics.FromPdfPage(page, XGraphicsPdfPageOptions.Append))
                {
                    if (rotation != 0) g.RotateAtTransform(-rotation, new XPoint(g.PageSize.Width / 2, g.PageSize.Height / 2));
                    paint(g, g.PageSize.Width, g.PageSize.Height);
                }
                for (int i = before; i < page.Contents.Elements.Count; i++)
                    (page.Contents.Elements.GetObject(i) as PdfDictionary)?.Elements.SetBoolean(Mark, true);
            }
        }

        /// <summary>Removes the content this stamper class drew on the pages.</summary>
        public static void DeleteStamps(PDFDoc doc, PageSet pages)
        {
            foreach (int n in pages.Pages(doc.GetPageCount()))
            {
                var c = doc.D.Pages[n - 1].Contents.Elements;
                for (int i = c.Count - 1; i >= 0; i--)
                    if ((c.GetObject(i) as PdfDictionary)?.Elements.GetBoolean(Mark) == true) c.RemoveAt(i);
            }
        }
        public static bool HasStamps(PDFDoc doc, PageSet pages) =>
            pages.Pages(doc.GetPageCount()).Any(n => { var c = doc.D.Pages[n - 1].Contents.Elements; return Enumerable.Range(0, c.Count).Any(i => (c.GetObject(i) as PdfDictionary)?.Elements.GetBoolean(Mark) == true); });
        public void Dispose() { }
    }
}
