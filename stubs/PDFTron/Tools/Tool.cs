// Stand-in for the PDFTron PDFNet SDK (not served by any registry): the WPF tool sources that come with PDFNet and are
// compiled into the viewer part's own assembly (ToolManager lives there). WPF does not run under Mono: compile only.
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using System.Windows.Media;
using System.Windows.Shapes;
using pdftron.PDF.Annots;

namespace pdftron.PDF.Tools
{
    /// <summary>
    /// The tool classes here only store the viewer, the manager, their own tool mode and the next
    /// tool mode. Every input handler in Tool has an empty body, and no subclass overrides one, so
    /// no tool here answers mouse, stylus or key input. In PDFNet, the tools draw and edit
    /// annotations from that input.
    /// </summary>
    public delegate void ToolModeChangedHandler(ToolManager.ToolType newToolType);
    public delegate void StampModeChangedHandler(bool isStampMode);
    public delegate void AnnotationModificationHandler(Annot annotation);
    public delegate void EventHandlerGeneric<TArgs, TValue>(object sender, TArgs args, TValue value);

    /// <summary>Base of all tools: gets the viewer's input events from the ToolManager.</summary>
    public class Tool : Canvas
    {
        protected PDFViewWPF mPDFView;
        protected ToolManager mToolManager;
        protected ToolManager.ToolType mToolMode = ToolManager.ToolType.e_none;
        protected ToolManager.ToolType mNextToolMode = ToolManager.ToolType.e_none;
        protected Annot mAnnot;
        protected int mAnnotPageNum;
        protected bool mJustSwitchedFromAnotherTool;

        public Tool(PDFViewWPF view, ToolManager manager) { mPDFView = view; mToolManager = manager; }

        public ToolManager ToolManager => mToolManager;
        public ToolManager.ToolType ToolMode => mToolMode;
        /// <summary>The pointer position relative to the viewer.</summary>
        public static Point GetPosition(InputEventArgs e, IInputElement relativeTo) =>
            e is MouseEventArgs m ? m.GetPosition(relativeTo) : e is StylusEventArgs st ? st.GetPosition(relativeTo) : new Point();
        /// <summary>The page rotation plus the viewer rotation, in degrees.</summary>
        protected int CumulativeRotation
        {
            get
            {
                var page = mPDFView?.GetDoc()?.GetPage(mPDFView.GetCurrentPage());
                int r = (page != null && page.IsValid() ? (int)page.GetRotation() : 0) + (int)(mPDFView?.GetRotation() ?? Page.Rotate.e_0);
                return (r % 4) * 90;
            }
        }
        public ToolManager.ToolType NextToolMode { get => mNextToolMode; set => mNextToolMode = value; }
        public bool UseSameToolWhenDone { get; set; }

        public virtual void OnCreate() { }
        public virtual void OnClose() { }
        public virtual void Transfer(Tool t) { mAnnot = t?.mAnnot; mAnnotPageNum = t?.mAnnotPageNum ?? 0; mJustSwitchedFromAnotherTool = true; }
        public virtual void SelectAll() { }
        public virtual void DeselectAll() { }

        internal virtual void MouseLeftButtonDownHandler(object sender, MouseButtonEventArgs e) { }
        internal virtual void MouseRightButtonDownHandler(object sender, MouseButtonEventArgs e) { }
        internal virtual void MouseMovedHandler(object sender, MouseEventArgs e) { }
        internal virtual void MouseLeftButtonUpHandler(object sender, MouseButtonEventArgs e) { }
        internal virtual void MouseRightButtonUpHandler(object sender, MouseButtonEventArgs e) { }
        internal virtual void PreviewMouseRightButtonUpHandler(object sender, MouseButtonEventArgs e) { }
        internal virtual void MouseEnterHandler(object sender, MouseEventArgs e) { }
        internal virtual void MouseLeaveHandler(object sender, MouseEventArgs e) { }
        internal virtual void PreviewMouseWheelHandler(object sender, MouseWheelEventArgs e) { }
        internal virtual void MouseWheelHandler(object sender, MouseWheelEventArgs e) { }
        internal virtual void KeyDownHandler(object sender, KeyEventArgs e) { }
        internal virtual void KeyUpHandler(object sender, KeyEventArgs e) { }
        internal virtual void MouseClickHandler(object sender, MouseEventArgs e) { }
        internal virtual void MouseDoubleClickHandler(object sender, MouseButtonEventArgs e) { }
        internal virtual void ZoomChangedHandler(object sender, RoutedEventArgs e) { }
        internal virtual void LayoutChangedHandler(object sender, RoutedEventArgs e) { }
        internal virtual void CurrentPageNumberChangedHandler(PDFViewWPF viewer, int currentPage, int totalPages) { }
        internal virtual void CurrentScrollChangedHandler(PDFViewWPF viewer, ScrollChangedEventArgs e) { }
        internal virtual void StylusDownHandler(object sender, StylusDownEventArgs e) { }
        internal virtual void StylusMoveHandler(object sender, StylusEventArgs e) { }
        internal virtual void StylusUpHandler(object sender, StylusEventArgs e) { }
        internal virtual void StylusCaptureLostHandler(object sender, StylusEventArgs e) { }
        internal virtual void LongPressHandler(object sender, StylusEventArgs e) { }
        internal virtual void TapHandler(object sender, StylusEventArgs e) { }
    }

    /// <summary>Base of the tools that draw a shape by dragging and then create an annotation.</summary>
    public class SimpleShapeCreate : Tool
    {
        protected Point mDownPoint, mDragPoint;
        protected int mDownPageNumber = -1;
        protected Rect mPageCropOnClient;  // pdftron.PDF.Rect, client coordinates
        protected bool mShapeHasBeenCreated, mUseStroke = true, mUseFill;
        protected double mStrokeThickness = 1, mDrawThickness = 1, mHalfThickness = 0.5;
        protected Brush mStrokeBrush = Brushes.Red, mFillBrush = Brushes.Transparent;
        protected Canvas mViewerCanvas;
        public SimpleShapeCreate(PDFViewWPF view, ToolManager manager) : base(view, manager) { mNextToolMode = ToolManager.ToolType.e_pan; mViewerCanvas = view?.GetCanvas(); }
        protected virtual void Draw() { }
        /// <summary>The dragged box in page coordinates.</summary>
        protected Rect GetShapeBBox()
        {
            double x1 = mDownPoint.X, y1 = mDownPoint.Y, x2 = mDragPoint.X, y2 = mDragPoint.Y;
            mPDFView.ConvScreenPtToPagePt(ref x1, ref y1, mDownPageNumber);
            mPDFView.ConvScreenPtToPagePt(ref x2, ref y2, mDownPageNumber);
            return new Rect(x1, y1, x2, y2);
        }
        /// <summary>Gives a markup annotation the tool's stroke and fill.</summary>
        protected void SetStyle(Markup annot, bool hasFill)
        {
            var stroke = (mStrokeBrush as SolidColorBrush)?.Color ?? Colors.Red;
            annot.SetColor(new ColorPt(stroke.R / 255.0, stroke.G / 255.0, stroke.B / 255.0), 3);
            annot.SetBorderStyle(new Annot.BorderStyle(Annot.BorderStyle.Style.e_solid, mStrokeThickness));
            var fill = (mFillBrush as SolidColorBrush)?.Color;
            if (hasFill && mUseFill && fill.HasValue && fill.Value.A > 0) annot.SetInteriorColor(new ColorPt(fill.Value.R / 255.0, fill.Value.G / 255.0, fill.Value.B / 255.0), 3);
        }
        /// <summary>
        /// Draw and Create are empty here, so no shape preview appears and no annotation is added
        /// to the page. In PDFNet, the shape tools draw while the user drags and add the annotation
        /// when the drag ends.
        /// </summary>
        protected virtual void Create() { }
        /// <summary>Keeps a point inside the page the drag began on.</summary>
        protected virtual void CheckBounds(ref Point point)
        {
            if (mPageCropOnClient == null) return;
            point.X = System.Math.Min(System.Math.Max(point.X, mPageCropOnClient.x1 + mHalfThickness), mPageCropOnClient.x2 - mHalfThickness);
            point.Y = System.Math.Min(System.Math.Max(point.Y, mPageCropOnClient.y1 + mHalfThickness), mPageCropOnClient.y2 - mHalfThickness);
        }
        protected virtual void EndCurrentTool(ToolManager.ToolType nextTool) { mNextToolMode = nextTool; }
    }

    /// <summary>Base of the shape tools that finish with one drag.</summary>
    public class SingleDragShapeCreate : SimpleShapeCreate
    {
        public SingleDragShapeCreate(PDFViewWPF view, ToolManager manager) : base(view, manager) { }
    }

    public class Pan : Tool { public Pan(PDFViewWPF v, ToolManager m) : base(v, m) { mToolMode = ToolManager.ToolType.e_pan; mNextToolMode = mToolMode; } }
    public class AnnotEdit : Tool { public AnnotEdit(PDFViewWPF v, ToolManager m) : base(v, m) { mToolMode = ToolManager.ToolType.e_annot_edit; } }
    public class LinkAction : Tool { public LinkAction(PDFViewWPF v, ToolManager m) : base(v, m) { mToolMode = ToolManager.ToolType.e_link_action; } }
    public class FormFill : Tool { public FormFill(PDFViewWPF v, ToolManager m) : base(v, m) { mToolMode = ToolManager.ToolType.e_form_fill; } }
    public class TextSelectStructural : Tool { public TextSelectStructural(PDFViewWPF v, ToolManager m) : base(v, m) { mToolMode = ToolManager.ToolType.e_text_select; mNextToolMode = mToolMode; } }
    public class TextSelectRectangular : Tool { public TextSelectRectangular(PDFViewWPF v, ToolManager m) : base(v, m) { mToolMode = ToolManager.ToolType.e_text_select_rectangular; mNextToolMode = mToolMode; } }
    public class LineCreate : SimpleShapeCreate { public LineCreate(PDFViewWPF v, ToolManager m) : base(v, m) { mToolMode = ToolManager.ToolType.e_line_create; } }
    public class ArrowCreate : LineCreate { public ArrowCreate(PDFViewWPF v, ToolManager m) : base(v, m) { mToolMode = ToolManager.ToolType.e_arrow_create; } }
    public class FreehandCreate : SimpleShapeCreate { public FreehandCreate(PDFViewWPF v, ToolManager m) : base(v, m) { mToolMode = ToolManager.ToolType.e_ink_create; } }
    public class FreeTextCreate : SimpleShapeCreate { public FreeTextCreate(PDFViewWPF v, ToolManager m) : base(v, m) { mToolMode = ToolManager.ToolType.e_text_annot_create; } }
    public class StickyNoteCreate : SimpleShapeCreate { public StickyNoteCreate(PDFViewWPF v, ToolManager m) : base(v, m) { mToolMode = ToolManager.ToolType.e_sticky_note_create; } }
    public class TextHighlightCreate : Tool { public TextHighlightCreate(PDFViewWPF v, ToolManager m) : base(v, m) { mToolMode = ToolManager.ToolType.e_text_highlight; } }
    public class TextUnderlineCreate : Tool { public TextUnderlineCreate(PDFViewWPF v, ToolManager m) : base(v, m) { mToolMode = ToolManager.ToolType.e_text_underline; } }
    public class TextStrikeoutCreate : Tool { public TextStrikeoutCreate(PDFViewWPF v, ToolManager m) : base(v, m) { mToolMode = ToolManager.ToolType.e_text_strikeout; } }
    public class TextSquigglyCreate : Tool { public TextSquigglyCreate(PDFViewWPF v, ToolManager m) : base(v, m) { mToolMode = ToolManager.ToolType.e_text_squiggly; } }

    /// <summary>Keeps the sticky-note popups of a viewer.</summary>
    public class NoteManager
    {
        readonly PDFViewWPF view; readonly ToolManager manager;
        public NoteManager(PDFViewWPF view, ToolManager manager) { this.view = view; this.manager = manager; }
        public void CloseAllNotes() { }
    }

}
