// Stand-in for the PDFTron PDFNet SDK (not served by any registry): the viewer controls. No renderer: they keep the document, page, zoom and modes callers set, and show an empty page area.
using System;
using System.Linq;

namespace pdftron.PDF
{
    /// <summary>An action with the context it runs in.</summary>
    public class ActionParameter
    {
        /// <summary>
        /// The viewers here keep the document, page, zoom, scroll and mode values that callers set.
        /// The WPF viewer raises its change events straight from those setters. Nothing is laid
        /// out, so coordinate, scroll and hit-test answers follow fixed rules rather than a page
        /// layout.
        /// </summary>
        readonly Action action;
        public ActionParameter(Action action) { this.action = action; }
        public Action GetAction() => action;
    }

    public enum DownloadedType { e_opened, e_page, e_thumb, e_finished, e_error }

    /// <summary>WinForms viewer: keeps document, page, zoom, scroll and modes; paints an empty page area.</summary>
    public class PDFViewCtrl : System.Windows.Forms.Control
    {
        public enum PageViewMode { e_fit_page = 0, e_fit_width = 1, e_zoom = 2, e_fit_height = 3 }
        public enum PagePresentationMode { e_single_page = 1, e_single_continuous, e_facing, e_facing_continuous, e_facing_cover, e_facing_continuous_cover }
        PDFDoc doc; int page = 1; double zoom = 1, hScroll, vScroll; PageViewMode viewMode = PageViewMode.e_fit_width; PagePresentationMode presentation = PagePresentationMode.e_single_continuous;
        public PDFViewCtrl() { BackColor = System.Drawing.Color.Gray; }
        public PDFViewCtrl(bool compatibility) : this() { }
        public bool SetDoc(PDFDoc d) { doc = d; page = 1; Invalidate(); return true; }
        public PDFDoc GetDoc() => doc;
        public void CloseDoc() { doc = null; Invalidate(); }
        public int GetPageCount() => doc?.GetPageCount() ?? 0;
        public int GetCurrentPage() => page;
        public bool SetCurrentPage(int p) { if (doc == null || p < 1 || p > GetPageCount()) return false; page = p; Invalidate(); return true; }
        public bool GotoNextPage() => SetCurrentPage(page + 1);
        public bool GotoPreviousPage() => SetCurrentPage(page - 1);
        public bool GotoFirstPage() => SetCurrentPage(1);
        public bool GotoLastPage() => SetCurrentPage(GetPageCount());
        public double GetZoom() => zoom;
        public bool SetZoom(double z) { zoom = z; viewMode = PageViewMode.e_zoom; Invalidate(); return true; }
        public PageViewMode GetPageViewMode() => viewMode;
        public void SetPageViewMode(PageViewMode m) { viewMode = m; Invalidate(); }
        public PagePresentationMode GetPagePresentationMode() => presentation;
        public void SetPagePresentationMode(PagePresentationMode m) { presentation = m; Invalidate(); }
        public double GetHScrollPos() => hScroll;
        public double GetVScrollPos() => vScroll;
        public void SetHScrollPos(double p) { hScroll = p; }
        public void SetVScrollPos(double p) { vScroll = p; }
        public void RotateClockwise() { var p = doc?.GetPage(page); if (p != null && p.IsValid()) p.SetRotation((Page.Rotate)(((int)p.GetRotation() + 1) % 4)); Invalidate(); }
        public void RotateCounterClockwise() { var p = doc?.GetPage(page); if (p != null && p.IsValid()) p.SetRotation((Page.Rotate)(((int)p.GetRotation() + 3) % 4)); Invalidate(); }
        public void SetBackgroundColor(System.Drawing.Color c) { BackColor = c; }
        public void SetPageBorderVisibility(bool v) { }
        public void SetAntiAliasing(bool v) { }
        public void SetImageSmoothing(bool v) { }
        public void SetPathHinting(bool v) { }
        public void SetThinLineAdjustment(bool pixelGrid, bool strokeAdjust) { }
        public void SetProgressiveRendering(bool v) { }
        public void SetUrlExtraction(bool v) { }
        public void EnableLinkActivation(bool v) { }
        public void SetFocus() { Focus(); }
        public Rect GetChildWindowPosition() => new Rect(ClientRectangle.Left, ClientRectangle.Top, ClientRectangle.Right, ClientRectangle.Bottom);
        public void Update(bool all) { Invalidate(); }

        protected override void OnPaint(System.Windows.Forms.PaintEventArgs e)
        {
            base.OnPaint(e);
            var p = doc?.GetPage(page);
            if (p == null || !p.IsValid()) return;
            double scale = viewMode == PageViewMode.e_fit_page ? Math.Min((Width - 20) / p.GetPageWidth(), (Height - 20) / p.GetPageHeight())
                : viewMode == PageViewMode.e_fit_height ? (Height - 20) / p.GetPageHeight() : viewMode == PageViewMode.e_fit_width ? (Width - 20) / p.GetPageWidth() : zoom;
            int w = Math.Max(1, (int)(p.GetPageWidth() * scale)), h = Math.Max(1, (int)(p.GetPageHeight() * scale));
            e.Graphics.FillRectangle(System.Drawing.Brushes.White, Math.Max(10, (Width - w) / 2), 10, w, h);
        }
    }

    /// <summary>WPF viewer (compile only here: WPF does not run under Mono). Keeps document, page, zoom, modes and rotation; no renderer.</summary>
    public class PDFViewWPF : System.Windows.Controls.ContentControl, IDisposable
    {
        public enum PageViewMode { e_fit_page = 1, e_fit_width, e_fit_height, e_zoom, FitPage = e_fit_page, FitWidth = e_fit_width, FitHeight = e_fit_height, Zoom = e_zoom }
        public enum PagePresentationMode
        {
            e_single_page = 1, e_single_continuous, e_facing, e_facing_continuous, e_facing_cover, e_facing_continuous_cover,
            SinglePage = e_single_page, SinglePageContinuous = e_single_continuous, Facing = e_facing, FacingContinuous = e_facing_continuous, FacingCover = e_facing_cover, FacingContinuousCover = e_facing_continuous_cover
        }
        public delegate void CurrentPageNumberChangedHandler(PDFViewWPF viewer, int currentPage, int numPages);
        public delegate void CurrentZoomChangedHandler(PDFViewWPF viewer);
        public delegate void CurrentScrollChangedHandler(PDFViewWPF viewer, System.Windows.Controls.ScrollChangedEventArgs e);
        public delegate void LayoutChangedHandler(PDFViewWPF viewer);
        public delegate void OnSetdocHandler(PDFViewWPF viewer);
        public delegate void FindTextFinishedHandler(PDFViewWPF viewer, bool found, Selection selection);
        public delegate void DownloadReportHandler(DownloadedType type, int pageNum, int objNum, string message, object data);

        /// <summary>A text selection: its page and quads (none without a renderer).</summary>
        public class Selection
        {
            public int GetPageNum() => 0;
            public string GetAsUnicode() => "";
            public double[] GetQuads() => new double[0];
        }

        PDFDoc doc; int page = 1; double zoom = 1, hScroll, vScroll; Page.Rotate rotation;
        PageViewMode viewMode = PageViewMode.e_fit_width; PagePresentationMode presentation = PagePresentationMode.e_single_continuous;
        readonly System.Windows.Controls.Canvas canvas = new System.Windows.Controls.Canvas();
        public event CurrentPageNumberChangedHandler CurrentPageNumberChanged;
        public event CurrentZoomChangedHandler CurrentZoomChanged;
        public event CurrentScrollChangedHandler CurrentScrollChanged;
        public event LayoutChangedHandler LayoutChanged;
        public event OnSetdocHandler OnSetDoc;
        public event FindTextFinishedHandler FindTextFinished;

        public bool SetDoc(PDFDoc d) { doc = d; page = 1; OnSetDoc?.Invoke(this); CurrentPageNumberChanged?.Invoke(this, page, GetPageCount()); LayoutChanged?.Invoke(this); return true; }
        public PDFDoc GetDoc() => doc;
        public PDFDoc CurrentDocument => doc;
        /// <summary>Opening from a URL needs the download engine: the report says it failed.</summary>
        public void OpenURLAsync(string url, string cacheFile, string password) { download?.Invoke(DownloadedType.e_error, 0, 0, "URL download is not available: " + url, downloadData); }
        DownloadReportHandler download; object downloadData;
        public void SetDownloadReportHandler(DownloadReportHandler handler, object data) { download = handler; downloadData = data; }
        public void CloseDoc() { doc = null; }
        public int GetPageCount() => doc?.GetPageCount() ?? 0;
        public int GetCurrentPage() => page;
        public int CurrentPageNumber { get => page; set => SetCurrentPage(value); }
        public bool SetCurrentPage(int p) { if (doc == null || p < 1 || p > GetPageCount()) return false; page = p; CurrentPageNumberChanged?.Invoke(this, page, GetPageCount()); return true; }
        public bool GotoFirstPage() => SetCurrentPage(1);
        public bool GotoLastPage() => SetCurrentPage(GetPageCount());
        public bool GotoNextPage() => SetCurrentPage(page + 1);
        public bool GotoPreviousPage() => SetCurrentPage(page - 1);
        public double GetZoom() => zoom;
        public double Zoom => zoom;
        public bool SetZoom(double z) { zoom = z; viewMode = PageViewMode.e_zoom; CurrentZoomChanged?.Invoke(this); return true; }
        public double PixelsPerUnitWidth { get; set; } = 1;
        public PageViewMode GetPageViewMode() => viewMode;
        public void SetPageViewMode(PageViewMode m) { viewMode = m; LayoutChanged?.Invoke(this); }
        public PagePresentationMode GetPagePresentationMode() => presentation;
        public void SetPagePresentationMode(PagePresentationMode m) { presentation = m; LayoutChanged?.Invoke(this); }
        public Page.Rotate GetRotation() => rotation;
        public void RotateClockwise() { rotation = (Page.Rotate)(((int)rotation + 1) % 4); LayoutChanged?.Invoke(this); }
        public void RotateCounterClockwise() { rotation = (Page.Rotate)(((int)rotation + 3) % 4); LayoutChanged?.Invoke(this); }
        public void UpdatePageLayout() { LayoutChanged?.Invoke(this); }
        public double GetHScrollPos() => hScroll;
        public double GetVScrollPos() => vScroll;
        public void SetHScrollPos(double p) { hScroll = p; }
        public void SetVScrollPos(double p) { vScroll = p; }
        public bool CanViewerScrollLeft() => hScroll > 0;
        /// <summary>
        /// Right and down always give false here, and left and up only check for a positive stored
        /// position, because there is no content extent to compare with.
        /// </summary>
        public bool CanViewerScrollRight() => false;
        public bool CanViewerScrollUp() => vScroll > 0;
        public bool CanViewerScrollDown() => false;
        public double GetCanvasHeight() => doc == null ? 0 : Enumerable.Range(1, GetPageCount()).Sum(i => doc.GetPage(i).GetPageHeight()) * zoom;
        public bool SetZoom(int x, int y, double z, bool animate) => SetZoom(z);
        /// <summary>Screen and page points: with no layout, one screen unit is one point at the zoom.</summary>
        public void ConvScreenPtToPagePt(ref double x, ref double y, int pageNum) { x /= zoom; y /= zoom; }
        public void ConvPagePtToScreenPt(ref double x, ref double y, int pageNum) { x *= zoom; y *= zoom; }
        public void ConvCanvasPtToPagePt(ref double x, ref double y, int pageNum) { x /= zoom; y /= zoom; }
        public void ConvPagePtToCanvasPt(ref double x, ref double y, int pageNum) { x *= zoom; y *= zoom; }
        /// <summary>
        /// Once a document is set, this gives the current page for any point. PDFNet gives the page
        /// under the point.
        /// </summary>
        public int GetPageNumberFromScreenPt(double x, double y) => doc == null ? -1 : page;
        /// <summary>No text layout without a renderer: the search ends with nothing found.</summary>
        public void FindText(string text, bool matchCase, bool wholeWord, bool searchUp, bool regExp) { FindTextFinished?.Invoke(this, false, null); }
        /// <summary>
        /// Nothing is copied to the clipboard here.
        /// </summary>
        public void CopySelectedTextToClipboardAsUnicode() { }
        public System.Windows.Controls.Canvas GetCanvas() => canvas;
        /// <summary>
        /// The four lock calls do nothing here, unlike PDFNet, where they take and release the
        /// document's lock.
        /// </summary>
        public void DocLock(bool cancelThreads) { }
        public void DocUnlock() { }
        public void DocLockRead() { }
        public void DocUnlockRead() { }
        public void ClearSelection() { }
        /// <summary>
        /// Only an action with a valid destination does anything: the viewer moves to that page.
        /// PDFNet also carries out other kinds of action, such as opening a URI, which are ignored
        /// here.
        /// </summary>
        public void ExecuteAction(Action action) { var d = action?.GetDest(); if (d != null && d.IsValid()) SetCurrentPage(d.GetPage().GetIndex()); }
        public void ExecuteAction(ActionParameter p) => ExecuteAction(p?.GetAction());
        /// <summary>Redraws the area of an annotation (nothing to draw without a renderer).</summary>
        public void Update(Annot annot, int pageNum) { }
        public void SetAntiAliasing(bool v) { }
        public void SetBackgroundColor(System.Windows.Media.Color c) { Background = new System.Windows.Media.SolidColorBrush(c); }
        public void SetCaching(bool v) { }
        public void SetImageSmoothing(bool v) { }
        public void SetPageBorderVisibility(bool v) { }
        public void SetPathHinting(bool v) { }
        public void SetProgressiveRendering(bool v) { }
        public void SetProgressiveRenderingInterval(int ms) { }
        public void SetRasterizerType(PDFRasterizer.Type t) { }
        public void SetRenderedContentCacheSize(uint mb) { }
        public void SetThinLineAdjustment(bool pixelGrid, bool strokeAdjust) { }
        public void SetUrlExtraction(bool v) { }
        public void SetupThumbnails(bool useEmbedded, bool generateAtRuntime, bool useDiskCache, int thumbMaxSide, ulong cacheBytes, double cacheDataFile) { }
        public void Update() { }
        public void Update(bool all) { }
        public void Dispose() { doc = null; }
    }
}

namespace pdftron.PDF.WindowsMedia
{
    /// <summary>Colour conversion between PDF and WPF.</summary>
    internal static class ColorConvert
    {
        internal static System.Windows.Media.Color ToWpf(ColorPt c) { var k = c.ToColor(); return System.Windows.Media.Color.FromRgb(k.R, k.G, k.B); }
    }
}
