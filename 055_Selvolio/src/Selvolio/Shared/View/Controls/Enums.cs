namespace Selvolio.Shared.View.Controls.Enums
{
    /// <summary>
    /// How the preview fits its pages; the values follow PDFViewWPF.PageViewMode, so a cast hands
    /// the mode to the viewer. Empty leaves the viewer's mode as it is.
    /// </summary>
    public enum PdfPageViewMode
    {
        Empty = 0,
        FitPage = 1,
        FitWidth = 2,
        FitHeight = 3,
        Zoom = 4,
    }

    /// <summary>
    /// The direction in which the preview slides to the next (Left) or previous (Right) document.
    /// </summary>
    public enum PreviewSwipeDirections
    {
        None = 0,
        Left = 1,
        Right = 2,
        SwipeLeft = Left,
        SwipeRight = Right,
    }
}
