/*
 * Turns a physical paper size, the document's paper margins and the printer's hard margins into
 * page-relative measures and layout rectangles. Each effective margin is the larger of the
 * requested paper margin and the hard margin on the same axis. Landscape swaps page width and
 * height and rotates which paper margin lands on which page side. Even-odd paging mirrors the left
 * and right paper margins on back pages. Header, content and footer bands stack top to bottom
 * between the top and bottom margins. Every value is computed on read, so changing a hard margin
 * or CurrentPageNumber affects all later results at once.
 */
using System;
using Selvolio.Common.Document.Core;

namespace Selvolio.Common.Document.Printing.Core
{
    internal class PrintMargins
    {
        private readonly Length _paperWidth;
        private readonly Length _paperHeight;
        /// <summary>
        /// Hard margins are not constructor arguments; they are assigned afterwards through the
        /// validating properties below and hold the default Length until then.
        /// </summary>
        private Length _hardMarginX;
        private Length _hardMarginY;

        public PrintMargins(Length paperWidth, Length paperHeight, PaperMargins margins)
        {
            // Only strictly positive paper sizes are accepted; the margins are not checked against
            // them.
            if (paperWidth <= Length.Zero)
            {
                throw new ArgumentException(nameof(paperWidth));
            }
            if (paperHeight <= Length.Zero)
            {
                throw new ArgumentException(nameof(paperHeight));
            }

            _paperWidth = paperWidth;
            _paperHeight = paperHeight;

            PaperMargins = margins ?? throw new ArgumentNullException(nameof(margins));
        }

        public PaperMargins PaperMargins { get; }
        public Length HardMarginX { get { return _hardMarginX; } set { if (value < Length.Zero) { throw new ArgumentException("HardMarginX cannot be negative"); } _hardMarginX = value; } }
        public Length HardMarginY { get { return _hardMarginY; } set { if (value < Length.Zero) { throw new ArgumentException("HardMarginY cannot be negative"); } _hardMarginY = value; } }
        public bool UseEvenOddPaging { get; set; }
        public int CurrentPageNumber { get; set; }
        /// <summary>
        /// Back side only when even-odd paging is on and the page is positive and even: page 2 is
        /// back, pages 1, 3 and 0 are front.
        /// </summary>
        public bool IsBack => UseEvenOddPaging && CurrentPageNumber > 0 && CurrentPageNumber % 2 == 0;

        /// <summary>
        /// Effective margin example: paper margin 10 with hard margin 4 gives 10, while paper
        /// margin 2 with hard margin 4 gives 4, so content never reaches the unprintable edge.
        /// </summary>
        private Length BottomPaperMargin => Length.Max(PaperMargins.BottomPaperMargin, HardMarginY);
        private Length TopPaperMargin => Length.Max(PaperMargins.TopPaperMargin, HardMarginY);
        private Length LeftPaperMargin => Length.Max(PaperMargins.LeftPaperMargin, HardMarginX);
        private Length RightPaperMargin => Length.Max(PaperMargins.RightPaperMargin, HardMarginX);

        public Length LeftMargin
        {
            get
            {
                // In landscape the page's left side corresponds to the paper's bottom edge, and
                // the right/left mirroring moves to the top and bottom margins below.
                if (PaperMargins.IsLandscape)
                {
                    return BottomPaperMargin;
                }
                else
                {
                    // On back pages the paper's right margin is used on the left, mirroring front
                    // and back.
                    return IsBack ? RightPaperMargin : LeftPaperMargin;
                }
            }
        }

        public Length RightMargin
        {
            get
            {
                if (PaperMargins.IsLandscape)
                {
                    return TopPaperMargin;
                }
                else
                {
                    return IsBack ? LeftPaperMargin : RightPaperMargin;
                }
            }
        }

        public Length TopMargin
        {
            get
            {
                if (PaperMargins.IsLandscape)
                {
                    return IsBack ? RightPaperMargin : LeftPaperMargin;
                }
                else
                {
                    return TopPaperMargin;
                }
            }
        }

        public Length BottomMargin
        {
            get
            {
                if (PaperMargins.IsLandscape)
                {
                    return IsBack ? LeftPaperMargin : RightPaperMargin;
                }
                else
                {
                    return BottomPaperMargin;
                }
            }
        }

        /// <summary>
        /// Landscape swaps the paper axes, so a 210 x 297 sheet yields a 297 wide, 210 high page.
        /// </summary>
        public Length PageWidth => PaperMargins.IsLandscape ? _paperHeight : _paperWidth;
        public Length ContentWidth => PageWidth - LeftMargin - RightMargin;
        public Length HeaderWidth => ContentWidth;
        public Length FooterWidth => ContentWidth;

        public Length PageHeight => PaperMargins.IsLandscape ? _paperWidth : _paperHeight;

        /// <summary>
        /// Example: page height 297, top 20, bottom 15, header 10 and footer 10 leave 242 for
        /// content.
        /// </summary>
        public Length ContentHeight => PageHeight - TopMargin - BottomMargin - PaperMargins.HeaderHeight - PaperMargins.FooterHeight;
        public Length HeaderHeight => PaperMargins.HeaderHeight;
        public Length FooterHeight => PaperMargins.FooterHeight;


        public Length ContentTop => TopMargin + PaperMargins.HeaderHeight;
        /// <summary>
        /// Computed upward from FooterBottom, which gives the same value as ContentTop +
        /// ContentHeight: PageHeight - BottomMargin - FooterHeight.
        /// </summary>
        public Length ContentBottom => FooterBottom - FooterHeight;
        public Length HeaderTop => TopMargin;
        public Length HeaderBottom => ContentTop;
        public Length FooterTop => ContentBottom;
        public Length FooterBottom => PageHeight - BottomMargin;

        public Rectangle HeaderArea => new Rectangle(LeftMargin, HeaderTop, HeaderWidth, HeaderHeight);
        public Rectangle ContentArea => new Rectangle(LeftMargin, ContentTop, ContentWidth, ContentHeight);
        public Rectangle FooterArea => new Rectangle(LeftMargin, FooterTop, FooterWidth, FooterHeight);
        /// <summary>
        /// Header band plus content, used when the footer band is not shown, so content can extend
        /// into it.
        /// </summary>
        public Rectangle HeaderAndContentArea => new Rectangle(LeftMargin, HeaderTop, ContentWidth, HeaderHeight + ContentHeight);
        public Rectangle ContentAndFooterArea => new Rectangle(LeftMargin, ContentTop, ContentWidth, ContentHeight + FooterHeight);
        public Rectangle HeaderFooterAndContentArea => new Rectangle(LeftMargin, HeaderTop, ContentWidth, HeaderHeight + ContentHeight + FooterHeight);

        /// <summary>
        /// Uses only the hard margins, with the X and Y hard margins swapped in landscape because
        /// the paper is rotated.
        /// </summary>
        public Rectangle PrintableArea
        {
            get
            {
                // Not using PhysicalPage* here because those doesn't respect the print rotation...
                return PaperMargins.IsLandscape
                    ? new Rectangle(HardMarginY, HardMarginX, PageWidth - 2 * HardMarginY, PageHeight - 2 * HardMarginX)
                    : new Rectangle(HardMarginX, HardMarginY, PageWidth - 2 * HardMarginX, PageHeight - 2 * HardMarginY);
            }
        }
    }
}
