// Stand-in for the PDFTron PDFNet SDK (not served by any registry): page content. Builder elements are drawn with PDFsharp; the reader gives the page's words through PdfPig.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using PdfSharp.Drawing;
using pdftron.Common;

namespace pdftron.PDF
{
    /// <summary>The segments of a path: operators and their points.</summary>
    public class PathData
    {
        public enum PathSegmentType { e_moveto = 1, e_lineto, e_cubicto, e_conicto, e_rect, e_closepath }
        public byte[] operators = new byte[0];
        public double[] points = new double[0];
        public PathData() { }
        public PathData(bool closed, byte[] operators, double[] points) { this.operators = operators; this.points = points; }
    }

    public class ColorSpace
    {
        public enum Type { e_device_gray, e_device_rgb, e_device_cmyk, e_cal_gray, e_cal_rgb, e_lab, e_icc, e_indexed, e_pattern, e_separation, e_device_n, e_null }
        readonly Type t;
        ColorSpace(Type t) { this.t = t; }
        public static ColorSpace CreateDeviceRGB() => new ColorSpace(Type.e_device_rgb);
        public static ColorSpace CreateDeviceGray() => new ColorSpace(Type.e_device_gray);
        public static ColorSpace CreateDeviceCMYK() => new ColorSpace(Type.e_device_cmyk);
        public new Type GetType() => t;
    }

    public class PatternColor { }

    public class Element
    {
        public enum Type { e_null, e_path, e_text_begin, e_text, e_text_new_line, e_text_end, e_image, e_inline_image, e_shading, e_form, e_group_begin, e_group_end, e_marked_content_begin, e_marked_content_end, e_marked_content_point }
        internal Type Kind; internal Image Img; internal Matrix2D M; internal string Text = ""; internal Font Fnt; internal double Size; internal Rect Box;
        internal SDF.Obj XObject; GState gs;
        PathData path = new PathData(); bool stroke, fill, clip, winding, clipWinding; double posAdjust, lineDx, lineDy;
        internal Element(Type kind) { Kind = kind; }
        public new Type GetType() => Kind;
        public string GetTextString() => Text;
        public Rect GetBBox() => Box;
        public GState GetGState() => gs ?? (gs = new GState(this));
        public Matrix2D GetTextMatrix() => M ?? new Matrix2D();
        public bool HasTextMatrix() => M != null;
        public void SetTextMatrix(Matrix2D m) { M = m; }
        public void UpdateTextMetrics() { }
        public SDF.Obj GetXObject() => XObject;
        public PathData GetPathData() => path;
        public void SetPathData(PathData data) { path = data; }
        public bool IsStroked() => stroke; public void SetPathStroke(bool v) { stroke = v; }
        public bool IsFilled() => fill; public void SetPathFill(bool v) { fill = v; }
        public bool IsClippingPath() => clip; public void SetPathClip(bool v) { clip = v; }
        public bool IsWindingFill() => winding; public void SetWindingFill(bool v) { winding = v; }
        public bool IsClipWindingFill() => clipWinding; public void SetClipWindingFill(bool v) { clipWinding = v; }
        public double GetPosAdjustment() => posAdjust; public void SetPosAdjustment(double v) { posAdjust = v; }
        public void GetNewTextLineOffset(ref double dx, ref double dy) { dx = lineDx; dy = lineDy; }
        public void SetNewTextLineOffset(double dx, double dy) { lineDx = dx; lineDy = dy; }
    }

    /// <summary>The graphics state of an element. Values set are kept and read back; unset ones are the PDF defaults.</summary>
    public class GState
    {
        public enum TextRenderingMode { e_fill_text, e_stroke_text, e_fill_stroke_text, e_invisible_text, e_fill_clip_text, e_stroke_clip_text, e_fill_stroke_clip_text, e_clip_text }
        public enum LineCap { e_butt_cap, e_round_cap, e_square_cap }
        public enum LineJoin { e_miter_join, e_round_join, e_bevel_join }
        public enum BlendMode { e_bl_normal, e_bl_multiply, e_bl_screen, e_bl_overlay, e_bl_darken, e_bl_lighten, e_bl_color_dodge, e_bl_color_burn, e_bl_hard_light, e_bl_soft_light, e_bl_difference, e_bl_exclusion, e_bl_hue, e_bl_saturation, e_bl_color, e_bl_luminosity, e_bl_compatible }
        public enum RenderingIntent { e_absolute_colorimetric, e_relative_colorimetric, e_saturation, e_perceptual }
        readonly Element e;
        readonly Dictionary<string, object> v = new Dictionary<string, object>();
        internal GState(Element e) { this.e = e; }
        T G<T>(string k, T d) => v.TryGetValue(k, out var o) ? (T)o : d;
        void S(string k, object o) { v[k] = o; }
        public Font GetFont() => e.Fnt;
        public double GetFontSize() => e.Size;
        public void SetFont(Font f, double size) { e.Fnt = f; e.Size = size; }
        public bool GetAISFlag() => G("ais", false); public void SetAISFlag(bool x) => S("ais", x);
        public bool GetAutoStrokeAdjust() => G("sa", false); public void SetAutoStrokeAdjust(bool x) => S("sa", x);
        public SDF.Obj GetBlackGenFunct() => G<SDF.Obj>("bg", null); public void SetBlackGenFunct(SDF.Obj x) => S("bg", x);
        public SDF.Obj GetUCRFunct() => G<SDF.Obj>("ucr", null); public void SetUCRFunct(SDF.Obj x) => S("ucr", x);
        public SDF.Obj GetTransferFunct() => G<SDF.Obj>("tr", null); public void SetTransferFunct(SDF.Obj x) => S("tr", x);
        public SDF.Obj GetHalftone() => G<SDF.Obj>("ht", null); public void SetHalftone(SDF.Obj x) => S("ht", x);
        public SDF.Obj GetSoftMask() => G<SDF.Obj>("smask", null); public void SetSoftMask(SDF.Obj x) => S("smask", x);
        public Matrix2D GetSoftMaskTransform() => G("smt", new Matrix2D(0, 0, 0, 0, 0, 0));
        public BlendMode GetBlendMode() => G("bm", BlendMode.e_bl_normal); public void SetBlendMode(BlendMode x) => S("bm", x);
        public double GetCharSpacing() => G("tc", 0.0); public void SetCharSpacing(double x) => S("tc", x);
        public double GetWordSpacing() => G("tw", 0.0); public void SetWordSpacing(double x) => S("tw", x);
        public double GetHorizontalScale() => G("tz", 100.0); public void SetHorizontalScale(double x) => S("tz", x);
        public double GetLeading() => G("tl", 0.0); public void SetLeading(double x) => S("tl", x);
        public double GetTextRise() => G("ts", 0.0); public void SetTextRise(double x) => S("ts", x);
        public TextRenderingMode GetTextRenderMode() => G("tr_mode", TextRenderingMode.e_fill_text); public void SetTextRenderMode(TextRenderingMode x) => S("tr_mode", x);
        public bool IsTextKnockout() => G("tk", true); public void SetTextKnockout(bool x) => S("tk", x);
        public ColorSpace GetFillColorSpace() => G("fcs", ColorSpace.CreateDeviceGray()); public void SetFillColorSpace(ColorSpace x) => S("fcs", x);
        public ColorSpace GetStrokeColorSpace() => G("scs", ColorSpace.CreateDeviceGray()); public void SetStrokeColorSpace(ColorSpace x) => S("scs", x);
        public ColorPt GetFillColor() => G("fc", new ColorPt()); public void SetFillColor(ColorPt x) => S("fc", x);
        public void SetFillColor(PatternColor p, ColorPt x) => S("fc", x);
        public ColorPt GetStrokeColor() => G("sc", new ColorPt()); public void SetStrokeColor(ColorPt x) => S("sc", x);
        public void SetStrokeColor(PatternColor p, ColorPt x) => S("sc", x);
        public PatternColor GetFillPattern() => null;
        public PatternColor GetStrokePattern() => null;
        public double GetFillOpacity() => G("ca", 1.0); public void SetFillOpacity(double x) => S("ca", x);
        public double GetStrokeOpacity() => G("CA", 1.0); public void SetStrokeOpacity(double x) => S("CA", x);
        public bool GetFillOverprint() => G("op", false); public void SetFillOverprint(bool x) => S("op", x);
        public bool GetStrokeOverprint() => G("OP", false); public void SetStrokeOverprint(bool x) => S("OP", x);
        public int GetOverprintMode() => G("opm", 0); public void SetOverprintMode(int x) => S("opm", x);
        public double GetFlatness() => G("fl", 1.0); public void SetFlatness(double x) => S("fl", x);
        public double GetSmoothnessTolerance() => G("sm", 0.0); public void SetSmoothnessTolerance(double x) => S("sm", x);
        public RenderingIntent GetRenderingIntent() => G("ri", RenderingIntent.e_relative_colorimetric); public void SetRenderingIntent(RenderingIntent x) => S("ri", x);
        public double GetLineWidth() => G("lw", 1.0); public void SetLineWidth(double x) => S("lw", x);
        public LineCap GetLineCap() => G("lc", LineCap.e_butt_cap); public void SetLineCap(LineCap x) => S("lc", x);
        public LineJoin GetLineJoin() => G("lj", LineJoin.e_miter_join); public void SetLineJoin(LineJoin x) => S("lj", x);
        public double GetMiterLimit() => G("ml", 10.0); public void SetMiterLimit(double x) => S("ml", x);
        public double[] GetDashes() => G("d", new double[0]);
        public double GetPhase() => G("dp", 0.0);
        public void SetDashPattern(double[] dashes, double phase) { S("d", dashes); S("dp", phase); }
        public Matrix2D GetTransform() => G("ctm", new Matrix2D()); public void SetTransform(Matrix2D x) => S("ctm", x);
        public void SetTransform(double a, double b, double c, double d, double h, double v2) => S("ctm", new Matrix2D(a, b, c, d, h, v2));
        public void Concat(Matrix2D m)
        {
            var t = GetTransform();
            S("ctm", new Matrix2D(m.m_a * t.m_a + m.m_b * t.m_c, m.m_a * t.m_b + m.m_b * t.m_d, m.m_c * t.m_a + m.m_d * t.m_c, m.m_c * t.m_b + m.m_d * t.m_d,
                m.m_h * t.m_a + m.m_v * t.m_c + t.m_h, m.m_h * t.m_b + m.m_v * t.m_d + t.m_v));
        }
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
        public Element CreateForm(Page page) => CreateForm(page, page.Doc);
        /// <summary>A form XObject (empty content) of the page's size in the document.</summary>
        public Element CreateForm(Page page, PDFDoc doc)
        {
            var f = new PdfSharp.Pdf.PdfDictionary(doc.D);
            f.Elements.SetName("/Type", "/XObject"); f.Elements.SetName("/Subtype", "/Form");
            var r = page.GetMediaBox(); f.Elements["/BBox"] = new PdfSharp.Pdf.PdfRectangle(new XPoint(r.x1, r.y1), new XPoint(r.x2, r.y2));
            f.CreateStream(new byte[0]);
            doc.D.Internals.AddObject(f);
            return new Element(Element.Type.e_form) { XObject = new SDF.Obj(f) };
        }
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
        /// <summary>Writing into a form XObject: the form keeps its content (or is cleared); builder elements are not drawn into forms.</summary>
        public void Begin(SDF.Obj formXObject, bool clear) { if (clear) (formXObject?.Item as PdfSharp.Pdf.PdfDictionary)?.CreateStream(new byte[0]); g = null; }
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
            if (g == null) return;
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
