// Stand-in for the PDFTron PDFNet SDK (not served by any registry): the viewer controls. No renderer: they keep the document, page, zoom and modes callers set, and show an empty page area.
using System;

namespace pdftron.PDF
{
    /// <summary>WinForms viewer: keeps document, page, zoom, scroll and modes; paints an empty page area.</summary>
    public class PDFViewCtrl : System.Windows.Forms.Control
    {
        public enum PageViewMode { e_fit_page = 1, e_fit_width, e_fit_height, e_zoom }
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

    /// <summary>WPF viewer (compile only here: WPF does not run under Mono). Keeps document, page and zoom.</summary>
    public class PDFViewWPF : System.Windows.Controls.ContentControl, IDisposable
    {
        public enum PageViewMode { e_fit_page = 1, e_fit_width, e_fit_height, e_zoom }
        public enum PagePresentationMode { e_single_page = 1, e_single_continuous, e_facing, e_facing_continuous, e_facing_cover, e_facing_continuous_cover }
        public delegate void CurrentPageNumberChangedHandler(PDFViewWPF viewer, int currentPage, int numPages);
        public delegate void CurrentZoomChangedHandler(PDFViewWPF viewer);
        public delegate void OnSetDocHandler(PDFViewWPF viewer);
        public delegate void OnSetdocHandler(PDFViewWPF viewer);
        public class Selection
        {
            public int GetPageNum() => 0;
            public string GetAsUnicode() => "";
        }
        PDFDoc doc; int page = 1; double zoom = 1;
        readonly System.Windows.Controls.Canvas canvas = new System.Windows.Controls.Canvas();
        public event CurrentPageNumberChangedHandler CurrentPageNumberChanged;
        public event CurrentZoomChangedHandler CurrentZoomChanged;
        public event OnSetdocHandler OnSetDoc;
        public bool SetDoc(PDFDoc d) { doc = d; page = 1; OnSetDoc?.Invoke(this); CurrentPageNumberChanged?.Invoke(this, page, GetPageCount()); return true; }
        public PDFDoc GetDoc() => doc;
        public void CloseDoc() { doc = null; }
        public int GetPageCount() => doc?.GetPageCount() ?? 0;
        public int GetCurrentPage() => page;
        public bool SetCurrentPage(int p) { if (doc == null || p < 1 || p > GetPageCount()) return false; page = p; CurrentPageNumberChanged?.Invoke(this, page, GetPageCount()); return true; }
        public double GetZoom() => zoom;
        public bool SetZoom(double z) { zoom = z; CurrentZoomChanged?.Invoke(this); return true; }
        public void SetVScrollPos(double p) { }
        public void SetHScrollPos(double p) { }
        public System.Windows.Controls.Canvas GetCanvas() => canvas;
        public void DocLockRead() { }
        public void DocUnlockRead() { }
        public void ClearSelection() { }
        public void ExecuteAction(Action action) { var d = action?.GetDest(); if (d != null && d.IsValid()) SetCurrentPage(d.GetPage().GetIndex()); }
        public void Update() { }
        public void Update(bool all) { }
        public void Dispose() { doc = null; }
    }
}
