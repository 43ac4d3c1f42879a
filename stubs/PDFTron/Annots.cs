// Stand-in for the PDFTron PDFNet SDK (not served by any registry): annotations (over PDFsharp's annotation dictionaries) and XFDF.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Xml.Linq;
using PdfSharp.Drawing;
using PdfSharp.Pdf;
using PdfSharp.Pdf.Annotations;

namespace pdftron.PDF
{
    /// <summary>An annotation: a dictionary on a page.</summary>
    public class Annot : IDisposable
    {
        public enum Type { e_Text, e_Link, e_FreeText, e_Line, e_Square, e_Circle, e_Polygon, e_Polyline, e_Highlight, e_Underline, e_Squiggly, e_StrikeOut, e_Stamp, e_Caret, e_Ink, e_Popup, e_FileAttachment, e_Sound, e_Movie, e_Widget, e_Screen, e_PrinterMark, e_TrapNet, e_Watermark, e_3D, e_Redact, e_Projection, e_RichMedia, e_Unknown }
        [Flags] public enum Flag { e_invisible = 0, e_hidden = 1, e_print = 2, e_no_zoom = 3, e_no_rotate = 4, e_no_view = 5, e_read_only = 6, e_locked = 7, e_toggle_no_view = 8, e_locked_contents = 9 }

        public class BorderStyle : IDisposable
        {
            public enum Style { e_solid, e_dashed, e_beveled, e_inset, e_underline }
            internal readonly Style S; internal readonly double Width, HR, VR;
            public BorderStyle(Style s, double width) : this(s, width, 0, 0) { }
            public BorderStyle(Style s, double width, double hr, double vr) { S = s; Width = width; HR = hr; VR = vr; }
            public double GetWidth() => Width;
            public Style GetStyle() => S;
            public void Dispose() { }
        }

        internal static readonly string[] Subtypes = { "Text", "Link", "FreeText", "Line", "Square", "Circle", "Polygon", "PolyLine", "Highlight", "Underline", "Squiggly", "StrikeOut", "Stamp", "Caret", "Ink", "Popup", "FileAttachment", "Sound", "Movie", "Widget", "Screen", "PrinterMark", "TrapNet", "Watermark", "3D", "Redact", "Projection", "RichMedia" };

        internal PdfAnnotation A;
        internal Page Pg;
        protected Annot() { }
        public Annot(Annot other) { A = other.A; Pg = other.Pg; }
        internal static Annot Wrap(PdfAnnotation a, Page page) => new Annot { A = a, Pg = page };

        sealed class Dict : PdfAnnotation { public Dict(PdfDocument d, string subtype) : base(d) { Elements.SetName("/Subtype", "/" + subtype); } }
        internal static T Make<T>(PDFDoc doc, string subtype, Rect r) where T : Annot, new()
        {
            var a = new T { A = new Dict(doc.D, subtype) };
            a.SetRect(r);
            a.A.Elements.SetString("/NM", Guid.NewGuid().ToString());
            a.A.Elements.SetString("/M", "D:" + DateTime.Now.ToString("yyyyMMddHHmmss"));
            return a;
        }

        public bool IsValid() => A != null;
        public new Type GetType() { int i = Array.IndexOf(Subtypes, A.Elements.GetName("/Subtype").TrimStart('/')); return i < 0 ? Type.e_Unknown : (Type)i; }
        public Rect GetRect() { var r = A.Rectangle; return new Rect(r.X1, r.Y1, r.X2, r.Y2); }
        public void SetRect(Rect r) { var n = new Rect(r.x1, r.y1, r.x2, r.y2); n.Normalize(); A.Rectangle = new PdfRectangle(new XPoint(n.x1, n.y1), new XPoint(n.x2, n.y2)); }
        public string GetContents() => A.Contents ?? "";
        public void SetContents(string contents) { A.Contents = contents; }
        public SDF.Obj GetUniqueID() => A.Elements.ContainsKey("/NM") ? new SDF.Obj(A.Elements["/NM"]) : null;
        public void SetUniqueID(string id) { A.Elements.SetString("/NM", id); }
        public void SetUniqueID(string id, int length) => SetUniqueID(id);
        public bool GetFlag(Flag f) => ((int)A.Flags & (1 << (int)f)) != 0;
        public void SetFlag(Flag f, bool value) { int v = (int)A.Flags; v = value ? v | (1 << (int)f) : v & ~(1 << (int)f); A.Flags = (PdfAnnotationFlags)v; }
        public Page GetPage() => Pg;
        public SDF.Obj GetSDFObj() => new SDF.Obj(A);
        public void SetBorderStyle(BorderStyle bs) { var d = new PdfDictionary(); d.Elements.SetReal("/W", bs.Width); d.Elements.SetName("/S", "/" + "SDBIU"[(int)bs.S]); A.Elements["/BS"] = d; }
        /// <summary>
        /// The oldStyleOnly flag is ignored here and /BS is always written, unlike PDFNet, where
        /// true sets only the older /Border array.
        /// </summary>
        public void SetBorderStyle(BorderStyle bs, bool oldStyleOnly) => SetBorderStyle(bs);
        /// <summary>
        /// The style read back is always solid and the hr/vr radii are not kept, unlike PDFNet,
        /// which returns the style stored in /BS.
        /// </summary>
        public BorderStyle GetBorderStyle() { var d = A.Elements.GetDictionary("/BS"); return new BorderStyle(BorderStyle.Style.e_solid, d?.Elements.GetReal("/W") ?? 1); }
        /// <summary>
        /// The component count is ignored and the colour is always stored as RGB, unlike PDFNet,
        /// where 0 components removes the colour, 1 gives gray and 4 gives CMYK.
        /// </summary>
        public void SetColor(ColorPt c, int components) { var k = c.ToColor(); A.Color = XColor.FromArgb(k.R, k.G, k.B); }
        public void SetColor(ColorPt c) => SetColor(c, 3);
        public ColorPt GetColorAsRGB() { var c = A.Color; return new ColorPt(c.R / 255.0, c.G / 255.0, c.B / 255.0); }
        public void SetCustomData(string key, string value)
        {
            var d = A.Elements.GetDictionary("/PieceInfo") ?? new PdfDictionary();
            d.Elements.SetString("/" + key, value); A.Elements["/PieceInfo"] = d;
        }
        public string GetCustomData(string key) => A.Elements.GetDictionary("/PieceInfo")?.Elements.GetString("/" + key) ?? "";
        internal IEnumerable<KeyValuePair<string, string>> CustomData() =>
            (A.Elements.GetDictionary("/PieceInfo")?.Elements.Select(kv => new KeyValuePair<string, string>(kv.Key.TrimStart('/'), (kv.Value as PdfString)?.Value ?? kv.Value.ToString()))) ?? Enumerable.Empty<KeyValuePair<string, string>>();
        internal string DateString()
        {
            var m = A.Elements["/M"];
            if (m is PdfDate pd) return "D:" + pd.Value.ToString("yyyyMMddHHmmss");
            return (m as PdfString)?.Value ?? m?.ToString() ?? "";
        }
        public void SetDate(Date d) { A.Elements.SetString("/M", string.Format("D:{0:0000}{1:00}{2:00}{3:00}{4:00}{5:00}", d.year, d.month, d.day, d.hour, d.minute, d.second)); }
        public void SetRotation(int angle) { A.Elements.SetInteger("/Rotate", angle); }
        public int GetRotation() => A.Elements.GetInteger("/Rotate");
        /// <summary>Appearance streams are not built: readers draw the annotation from its colours and /DA.</summary>
        public void RefreshAppearance() { }
        /// <summary>
        /// Only an integer /Rotate entry is stored; no appearance stream is rotated.
        /// </summary>
        public void RotateAppearance(double angle) { SetRotation((int)angle); }

        internal void AddTo(Page page) { page.Pg.Annotations.Add(A); Pg = page; }
        internal void RemoveFrom(Page page) { page.Pg.Annotations.Remove(A); }

        /// <summary>Draws each annotation's box and text into the page and removes it.</summary>
        internal static void Flatten(Page page)
        {
            var annots = page.Annots().ToList();
            if (annots.Count == 0) return;
            using (var g = XGraphics.FromPdfPage(page.Pg, XGraphicsPdfPageOptions.Append))
            {
                double h = page.Pg.MediaBox.Y2;
                foreach (var a in annots)
                {
                    var r = a.GetRect(); r.Normalize();
                    var box = new XRect(r.x1, h - r.y2, r.Width(), r.Height());
                    // Only Circle, Square and FreeText get a border, and any text is drawn in
                    // black Arial in the box centre, unlike PDFNet, which merges each annotation's
                    // appearance stream into the page content.
                    var pen = new XPen(a.A.Color.IsEmpty ? XColors.Black : a.A.Color, a.GetBorderStyle().Width);
                    var type = a.GetType();
                    if (type == Type.e_Circle) g.DrawEllipse(pen, box);
                    else if (type == Type.e_Square || type == Type.e_FreeText) g.DrawRectangle(pen, box);
                    SystemFonts.Install();
                    if (!string.IsNullOrEmpty(a.GetContents()))
                        g.DrawString(a.GetContents(), new XFont("Arial", a.A.Elements.GetReal("/FontSize") > 0 ? a.A.Elements.GetReal("/FontSize") : 12), XBrushes.Black, box, XStringFormats.Center);
                    page.Pg.Annotations.Remove(a.A);
                }
            }
        }
        public void Dispose() { }
    }
}

namespace pdftron.PDF.Annots
{
    public class Markup : Annot
    {
        public Markup() { }
        public Markup(Annot a) : base(a) { }
        public string GetTitle() => A.Title ?? "";
        public void SetTitle(string title) { A.Title = title; }
        public Date GetCreationDates() => GetDate();
        public Date GetDate()
        {
            var s = DateString();
            return s.Length >= 16 && DateTime.TryParseExact(s.Substring(2, 14), "yyyyMMddHHmmss", CultureInfo.InvariantCulture, DateTimeStyles.None, out var d) ? Date.From(d) : new Date();
        }
        public void SetOpacity(double o) { A.Opacity = o; }
        /// <summary>
        /// This wraps the markup annotation itself, so IsOpen and SetOpen act on the markup's own
        /// /Open entry, unlike PDFNet, which returns the popup annotation linked through /Popup.
        /// </summary>
        public Popup GetPopup() => new Popup(this);
        /// <summary>
        /// The popup passed in is ignored here, whereas PDFNet links it to the markup through
        /// /Popup.
        /// </summary>
        public void SetPopup(Popup p) { }
        /// <summary>
        /// The component count is ignored and /IC is always an RGB array.
        /// </summary>
        public void SetInteriorColor(ColorPt c, int components) { A.Elements["/IC"] = Rgb(c); }
        internal static PdfArray Rgb(ColorPt c) { var a = new PdfArray(); var col = c.ToColor(); a.Elements.Add(new PdfReal(col.R / 255.0)); a.Elements.Add(new PdfReal(col.G / 255.0)); a.Elements.Add(new PdfReal(col.B / 255.0)); return a; }
    }

    public class FreeText : Markup
    {
        public FreeText() { }
        public FreeText(Annot a) : base(a) { }
        public static FreeText Create(PDFDoc doc, Rect pos) { var f = Make<FreeText>(doc, "FreeText", pos); f.SetDefaultAppearance("0 0 0 rg /Helv 12 Tf"); return f; }
        public static FreeText Create(SDF.SDFDoc doc, Rect pos) => Create(doc.Pdf, pos);
        public void SetDefaultAppearance(string da) { A.Elements.SetString("/DA", da); }
        public string GetDefaultAppearance() => A.Elements.GetString("/DA");
        public void SetFontSize(double size) { A.Elements.SetReal("/FontSize", size); }
        public double GetFontSize() => A.Elements.GetReal("/FontSize");
        public void SetTextColor(ColorPt c, int components) { A.Elements["/TextColor"] = Rgb(c); }
        public void SetLineColor(ColorPt c, int components) { SetColor(c, components); }
        public void SetQuaddingFormat(int format) { A.Elements.SetInteger("/Q", format); }
        public int GetQuaddingFormat() => A.Elements.GetInteger("/Q");
        public void SetBorderEffectIntensity(double i) { var d = new PdfDictionary(); d.Elements.SetName("/S", i > 0 ? "/C" : "/S"); d.Elements.SetReal("/I", i); A.Elements["/BE"] = d; }
    }

    public class Square : Markup
    {
        public Square() { }
        public Square(Annot a) : base(a) { }
        public static Square Create(PDFDoc doc, Rect pos) => Make<Square>(doc, "Square", pos);
        public static Square Create(SDF.SDFDoc doc, Rect pos) => Create(doc.Pdf, pos);
    }

    public class Circle : Markup
    {
        public Circle() { }
        public Circle(Annot a) : base(a) { }
        public static Circle Create(PDFDoc doc, Rect pos) => Make<Circle>(doc, "Circle", pos);
        public static Circle Create(SDF.SDFDoc doc, Rect pos) => Create(doc.Pdf, pos);
    }

    public class Popup : Annot
    {
        public Popup() { }
        public Popup(Annot a) : base(a) { }
        public bool IsOpen() => A?.Elements.GetBoolean("/Open") ?? false;
        public void SetOpen(bool open) { A?.Elements.SetBoolean("/Open", open); }
    }

    public class FileAttachment : Markup
    {
        public FileAttachment() { }
        public FileAttachment(Annot a) : base(a) { }
        public static FileAttachment Create(PDFDoc doc, Rect pos, string path)
        {
            var f = Make<FileAttachment>(doc, "FileAttachment", pos);
            var fs = new PdfDictionary(doc.D); doc.D.Internals.AddObject(fs);
            fs.Elements.SetName("/Type", "/Filespec"); fs.Elements.SetString("/F", Path.GetFileName(path));
            var ef = new PdfDictionary(doc.D); doc.D.Internals.AddObject(ef);
            ef.CreateStream(File.ReadAllBytes(path)); ef.Elements.SetName("/Type", "/EmbeddedFile");
            var efd = new PdfDictionary(); efd.Elements["/F"] = ef.Reference; fs.Elements["/EF"] = efd;
            f.A.Elements["/FS"] = fs.Reference;
            return f;
        }
        public static FileAttachment Create(SDF.SDFDoc doc, Rect pos, string path) => Create(doc.Pdf, pos, path);
        public FileSpec GetFileSpec() => new FileSpec(new SDF.Obj(A.Elements.GetDictionary("/FS")));
    }
}

namespace pdftron.FDF
{
    /// <summary>Annotations as XFDF (XML), the form the callers keep beside a PDF.</summary>
    public class FDFDoc : IDisposable
    {
        static readonly XNamespace X = "http://ns.adobe.com/xfdf/";
        internal XDocument Xml;
        public FDFDoc() { Xml = new XDocument(new XElement(X + "xfdf", new XElement(X + "annots"))); }
        public FDFDoc(FDFDoc other) { Xml = new XDocument(other.Xml); }
        /// <summary>
        /// The file is loaded as XML (XFDF) here, whereas PDFNet's FDFDoc reads an FDF file from
        /// the path.
        /// </summary>
        public FDFDoc(string path) { Xml = XDocument.Load(path); }
        /// <summary>From an XFDF file path or XFDF text.</summary>
        public static FDFDoc CreateFromXFDF(string fileNameOrXml)
        {
            var s = fileNameOrXml.TrimStart();
            return new FDFDoc { Xml = s.StartsWith("<") ? XDocument.Parse(s) : XDocument.Load(fileNameOrXml) };
        }
        public void SaveAsXFDF(string path) { Xml.Save(path); }
        public string SaveAsXFDF() => Xml.ToString();
        /// <summary>
        /// This writes the XFDF XML, the same as SaveAsXFDF, whereas PDFNet's FDFDoc.Save writes
        /// FDF.
        /// </summary>
        public void Save(string path) { Xml.Save(path); }
        XElement Annots => Xml.Root.Element(X + "annots") ?? AddAnnots();
        XElement AddAnnots() { var a = new XElement(X + "annots"); Xml.Root.Add(a); return a; }

        static string Num(double d) => d.ToString("0.######", CultureInfo.InvariantCulture);
        static string Hex(XColor c) => string.Format("#{0:X2}{1:X2}{2:X2}", c.R, c.G, c.B);

        internal static FDFDoc FromAnnots(IEnumerable<PDF.Annot> annots)
        {
            var f = new FDFDoc();
            foreach (var a in annots)
            {
                var r = a.GetRect();
                var e = new XElement(X + PDF.Annot.Subtypes[(int)a.GetType() % PDF.Annot.Subtypes.Length].ToLowerInvariant(),
                    new XAttribute("page", (a.Pg?.GetIndex() ?? 1) - 1),
                    new XAttribute("rect", string.Join(",", new[] { r.x1, r.y1, r.x2, r.y2 }.Select(Num))),
                    new XAttribute("name", a.GetUniqueID()?.GetAsPDFText() ?? ""),
                    new XAttribute("flags", ((int)a.A.Flags).ToString()));
                if (!string.IsNullOrEmpty(a.A.Title)) e.Add(new XAttribute("title", a.A.Title));
                if (!a.A.Color.IsEmpty) e.Add(new XAttribute("color", Hex(a.A.Color)));
                var w = a.A.Elements.GetDictionary("/BS")?.Elements.GetReal("/W"); if (w.HasValue) e.Add(new XAttribute("width", Num(w.Value)));
                var rot = a.GetRotation(); if (rot != 0) e.Add(new XAttribute("rotation", rot));
                var q = a.A.Elements.GetInteger("/Q"); if (q != 0) e.Add(new XAttribute("justification", q == 1 ? "centered" : "right"));
                if (a.A.Elements.ContainsKey("/M")) e.Add(new XAttribute("date", a.DateString()));
                var custom = a.CustomData().ToList();
                if (custom.Count > 0) e.Add(new XElement(X + "trn-custom-data", new XAttribute("bytes", "{" + string.Join(",", custom.Select(kv => "\"" + kv.Key + "\":\"" + kv.Value + "\"")) + "}")));
                e.Add(new XElement(X + "contents", a.GetContents()));
                var da = a.A.Elements.GetString("/DA"); if (da.Length > 0) e.Add(new XElement(X + "defaultappearance", da));
                var fs = a.A.Elements.GetReal("/FontSize"); if (fs > 0) e.Add(new XElement(X + "fontsize", Num(fs)));
                f.Annots.Add(e);
            }
            return f;
        }

        internal void MergeInto(PDF.PDFDoc doc)
        {
            foreach (var e in Annots.Elements())
            {
                int i = Array.FindIndex(PDF.Annot.Subtypes, s => s.Equals(e.Name.LocalName, StringComparison.OrdinalIgnoreCase));
                if (i < 0) continue;
                var page = doc.GetPage(((int?)e.Attribute("page") ?? 0) + 1);
                if (!page.IsValid()) continue;
                var r = ((string)e.Attribute("rect") ?? "0,0,0,0").Split(',').Select(v => double.Parse(v, CultureInfo.InvariantCulture)).ToArray();
                // Each merged element becomes a plain Markup with the element's subtype, whatever
                // its kind.
                var a = PDF.Annot.Make<PDF.Annots.Markup>(doc, PDF.Annot.Subtypes[i], new PDF.Rect(r[0], r[1], r[2], r[3]));
                if (e.Attribute("name") != null) a.SetUniqueID((string)e.Attribute("name"));
                if (e.Attribute("title") != null) a.SetTitle((string)e.Attribute("title"));
                if (e.Attribute("flags") != null) a.A.Flags = (PdfAnnotationFlags)int.Parse((string)e.Attribute("flags"));
                var c = (string)e.Attribute("color");
                if (c != null && c.Length == 7) a.A.Color = XColor.FromArgb(System.Convert.ToInt32(c.Substring(1, 2), 16), System.Convert.ToInt32(c.Substring(3, 2), 16), System.Convert.ToInt32(c.Substring(5, 2), 16));
                if (e.Attribute("width") != null) a.SetBorderStyle(new PDF.Annot.BorderStyle(PDF.Annot.BorderStyle.Style.e_solid, double.Parse((string)e.Attribute("width"), CultureInfo.InvariantCulture)));
                if (e.Attribute("rotation") != null) a.SetRotation((int)e.Attribute("rotation"));
                if (e.Attribute("date") != null) a.A.Elements.SetString("/M", (string)e.Attribute("date"));
                a.SetContents((string)e.Element(X + "contents") ?? "");
                if (e.Element(X + "defaultappearance") != null) a.A.Elements.SetString("/DA", (string)e.Element(X + "defaultappearance"));
                if (e.Element(X + "fontsize") != null) a.A.Elements.SetReal("/FontSize", double.Parse((string)e.Element(X + "fontsize"), CultureInfo.InvariantCulture));
                var cd = (string)e.Element(X + "trn-custom-data")?.Attribute("bytes");
                if (cd != null)
                    foreach (var kv in cd.Trim('{', '}').Split(new[] { "\",\"" }, StringSplitOptions.RemoveEmptyEntries))
                    {
                        var p = kv.Trim('"').Split(new[] { "\":\"" }, StringSplitOptions.None);
                        if (p.Length == 2) a.SetCustomData(p[0], p[1]);
                    }
                page.AnnotPushBack(a);
            }
        }
        public void Dispose() { }
    }
}
