// Stand-in for the PDFTron PDFNet SDK (not served by any registry): page content. Builder elements are drawn with PDFsharp; the reader gives the page's words through PdfPig.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using PdfSharp.Drawing;
using pdftron.Common;

namespace pdftron.PDF
{
    public class Element
    {
        public enum Type { e_null, e_path, e_text_begin, e_text, e_text_new_line, e_text_end, e_image, e_inline_image, e_shading, e_form, e_group_begin, e_group_end, e_marked_content_begin, e_marked_content_end, e_marked_content_point }
        internal Type Kind; internal Image Img; internal Matrix2D M; internal string Text = ""; internal Font Fnt; internal double Size; internal Rect Box;
        internal Element(Type kind) { Kind = kind; }
        public new Type GetType() => Kind;
        public string GetTextString() => Text;
        public Rect GetBBox() => Box;
        public GState GetGState() => new GState(this);
        public Matrix2D GetTextMatrix() => M ?? new Matrix2D();
        public bool HasTextMatrix() => M != null;
    }

    /// <summary>The graphics state of an element: its font and size.</summary>
    public class GState
    {
        public enum TextRenderingMode { e_fill_text, e_stroke_text, e_fill_stroke_text, e_invisible_text, e_fill_clip_text, e_stroke_clip_text, e_fill_stroke_clip_text, e_clip_text }
        readonly Element e;
        internal GState(Element e) { this.e = e; }
        public Font GetFont() => e.Fnt;
        public double GetFontSize() => e.Size;
        public void SetFont(Font f, double size) { e.Fnt = f; e.Size = size; }
    }

    public class ElementBuilder : IDisposable
    {
        Font font; double size;
        public Element CreateImage(Image img, Matrix2D m) => new Element(Element.Type.e_image) { Img = img, M = m };
        public Element CreateImage(Image img, double x, double y, double w, double h) => CreateImage(img, new Matrix2D(w, 0, 0, h, x, y));
        public Element CreateTextBegin(Font f, double fontSize) { font = f; size = fontSize; return new Element(Element.Type.e_text_begin) { Fnt = f, Size = fontSize }; }
        public Element CreateTextBegin() => new Element(Element.Type.e_text_begin);
        public Element CreateTextRun(string text) => new Element(Element.Type.e_text) { Text = text, Fnt = font, Size = size, M = new Matrix2D() };
        public Element CreateTextRun(string text, Font f, double fontSize) => new Element(Element.Type.e_text) { Text = text, Fnt = f, Size = fontSize, M = new Matrix2D() };
        public Element CreateTextNewLine() => new Element(Element.Type.e_text_new_line);
        public Element CreateTextEnd() => new Element(Element.Type.e_text_end);
        public Element CreateGroupBegin() => new Element(Element.Type.e_group_begin);
        public Element CreateGroupEnd() => new Element(Element.Type.e_group_end);
        public Element CreateForm(Page page) => new Element(Element.Type.e_form);
        public void Reset() { font = null; }
        public void Dispose() { }
    }

    /// <summary>Draws builder elements onto a page (images, text runs).</summary>
    public class ElementWriter : IDisposable
    {
        public enum WriteMode { e_underlay, e_overlay, e_replacement }
        XGraphics g; double pageHeight;
        public void Begin(Page page) => Begin(page, WriteMode.e_overlay);
        public void Begin(Page page, WriteMode mode) => Begin(page, mode, true);
        public void Begin(Page page, WriteMode mode, bool pageCoordSys)
        {
            SystemFonts.Install();
            g = XGraphics.FromPdfPage(page.Pg, mode == WriteMode.e_underlay ? XGraphicsPdfPageOptions.Prepend : mode == WriteMode.e_replacement ? XGraphicsPdfPageOptions.Replace : XGraphicsPdfPageOptions.Append);
            pageHeight = g.PageSize.Height;
        }
        public void WritePlacedElement(Element e) => WriteElement(e);
        /// <summary>Image and text elements are drawn; elements read from a page stay where they are.</summary>
        public void WriteElement(Element e)
        {
            if (e.Kind == Element.Type.e_image && e.Img != null)
                using (var x = e.Img.X())
                {
                    double w = e.M.m_a, h = e.M.m_d;
                    g.DrawImage(x, e.M.m_h, pageHeight - e.M.m_v - h, w, h);
                }
            else if (e.Kind == Element.Type.e_text && e.Fnt != null && e.M != null && e.Box == null)
                g.DrawString(e.Text, e.Fnt.X(e.Size), XBrushes.Black, e.M.m_h, pageHeight - e.M.m_v);
        }
        public void End() { g?.Dispose(); g = null; }
        public void Dispose() { End(); }
    }

    /// <summary>Reads a page's words (PdfPig) as text elements.</summary>
    public class ElementReader : IDisposable
    {
        Queue<Element> items = new Queue<Element>();
        public void Begin(Page page)
        {
            items = new Queue<Element>();
            var bytes = page.Doc.Bytes();
            int index = page.GetIndex();
            using (var pig = UglyToad.PdfPig.PdfDocument.Open(bytes))
            {
                var p = pig.GetPage(index);
                foreach (var w in p.GetWords())
                {
                    var b = w.BoundingBox;
                    var letter = w.Letters.FirstOrDefault();
                    items.Enqueue(new Element(Element.Type.e_text)
                    {
                        Text = w.Text, Box = new Rect(b.Left, b.Bottom, b.Right, b.Top), Size = letter?.PointSize ?? 0,
                        Fnt = new Font { Family = letter?.FontName ?? "" }, M = new Matrix2D(1, 0, 0, 1, b.Left, b.Bottom)
                    });
                }
            }
        }
        public Element Next() => items.Count > 0 ? items.Dequeue() : null;
        public void FormBegin() { }
        public void End() { items.Clear(); }
        public void Dispose() { }
    }
}
