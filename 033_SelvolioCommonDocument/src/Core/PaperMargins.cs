/*
 * Page layout settings. The four paper margins live in a private Margins object and, like the
 * header and footer heights, start at 10 mm. No preferred portrait paper size is set, and
 * IsLandscape starts false.
 */
namespace Selvolio.Common.Document.Core
{
    public class PaperMargins
    {
        private static readonly Length _default = new Length(10, LengthUnit.Millimeter);
        private Margins _margins = new Margins(_default);

        public Length2D? PreferredPaperSizeInPortrait { get; set; }

        public Length LeftPaperMargin { get { return _margins.Left; } set { _margins.Left = value; } }

        public Length RightPaperMargin { get { return _margins.Right; } set { _margins.Right = value; } }

        public Length TopPaperMargin { get { return _margins.Top; } set { _margins.Top = value; } }

        public Length BottomPaperMargin { get { return _margins.Bottom; } set { _margins.Bottom = value; } }

        public Length HeaderHeight { get; set; } = _default;

        public Length FooterHeight { get; set; } = _default;

        public bool IsLandscape { get; set; }
    }
}
