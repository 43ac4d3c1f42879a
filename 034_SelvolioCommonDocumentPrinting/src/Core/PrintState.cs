/*
 * Holds everything one print run of a document needs: page geometry, a drawing printer, a text
 * decomposer, and part printers for the body and, when enabled, the header, footer and signet. The
 * constructor feeds the document's paper margins and even-odd setting into a PrintMargins
 * instance. CurrentPageNumber is passed through to that instance, so setting it here changes
 * IsBack and with it the margins and the resolved edge alignments. GetBodyContentArea picks a
 * Margins rectangle by whether the header and footer show on the page, then applies the body's own
 * margins. Disposing releases the part printers.
 */
using System;
using Selvolio.Common.Document.Core;
using Selvolio.Common.Document.Document;
using Selvolio.Common.Document.Printing.Implementation;

namespace Selvolio.Common.Document.Printing.Core
{
    internal class PrintState : IDisposable
    {
        public IDocumentPrinter Printer { get; }
        public TextDecomposerEx TextDecomposer { get; }

        public IDocumentPartPrinter HeaderPrinter { get; }
        public IDocumentPartPrinter FooterPrinter { get; }
        public IDocumentPartPrinter BodyIterator { get; }
        public IDocumentPartPrinter SignetPrinter { get; }

        /// <summary>
        /// Not set or read anywhere in this class; callers maintain it.
        /// </summary>
        public Boolean IsInitialized { get; set; }
        public PrintMargins Margins { get; }
        public Int32 CurrentPageNumber { get { return Margins.CurrentPageNumber; } set { Margins.CurrentPageNumber = value; } }
        public IDocument Document { get; }

        /// <summary>
        /// paperSize.X is the paper width and Y its height; PrintMargins throws if either is not
        /// positive or if the document's PaperMargins is null.
        /// </summary>
        public PrintState(IDocument document, Length2D paperSize)
        {
            Document = document ?? throw new ArgumentNullException(nameof(document));
            Margins = new PrintMargins(paperSize.X, paperSize.Y, Document.PaperMargins);
            Margins.UseEvenOddPaging = document.Settings.UseEvenOddPaging;

            Printer = new Printer();
            TextDecomposer = new TextDecomposerEx();

            // Each factory call receives this instance before the later printers are assigned, so
            // when the body printer is created HeaderPrinter, FooterPrinter and SignetPrinter are
            // still null.
            BodyIterator = PrintIteratorFactory.GetDocumentPartPrinter(this, Document.Body);

            // Header, footer and signet printers stay null when their part is not shown, so users
            // must null-check them.
            if (Document.ShowHeader != ShowInDocument.None)
            {
                HeaderPrinter = PrintIteratorFactory.GetDocumentPartPrinter(this, Document.Header);
            }
            if (Document.ShowFooter != ShowInDocument.None)
            {
                FooterPrinter = PrintIteratorFactory.GetDocumentPartPrinter(this, Document.Footer);
            }
            if (Document.Signet != null)
            {
                SignetPrinter = PrintIteratorFactory.GetDocumentPartPrinter(this, document.Signet);
            }
        }

        /// <summary>
        /// Needs a started page: CurrentPageNumber must be 1 or more.
        /// </summary>
        public Rectangle GetBodyContentArea()
        {
            if (CurrentPageNumber < 1)
            {
                throw new InvalidOperationException("No Body area for non-positive Page");
            }

            return GetBodyContentArea(CurrentPageNumber);
        }

        public Rectangle GetBodyContentArea(int page)
        {
            if (page < 1)
            {
                throw new ArgumentException("page must be positive");
            }

            var showHeader = ShowHeader(page);
            var showFooter = ShowFooter(page);

            // Hidden bands are given to the body. Example: header only on following pages and
            // footer on all pages gives, for page 1, showHeader false and showFooter true, so
            // HeaderAndContentArea is used and the body starts at HeaderTop.
            var area = showHeader && showFooter ?
                        Margins.ContentArea :
                            showHeader ?
                            Margins.ContentAndFooterArea :
                                showFooter ?
                                Margins.HeaderAndContentArea :
                                    Margins.HeaderFooterAndContentArea;

            // The body part's own margins are applied last, after the band choice.
            return area.RemoveMargins(Document.Body.Margins);
        }

        /// <summary>
        /// Returns the header band whether or not the header is shown on the current page.
        /// </summary>
        public Rectangle GetHeaderContentArea()
        {
            return Margins.HeaderArea.RemoveMargins(Document.Header.Margins);
        }

        public Rectangle GetFooterContentArea()
        {
            return Margins.FooterArea.RemoveMargins(Document.Footer.Margins);
        }

        public Boolean ShowHeader()
        {
            if (CurrentPageNumber < 1)
            {
                throw new InvalidOperationException("No Body area for non-positive Page");
            }

            return ShowHeader(CurrentPageNumber);
        }

        /// <summary>
        /// Page 1 is governed by the OnFirstPage flag and every later page by OnFollowingPages;
        /// zero or negative pages give false without throwing.
        /// </summary>
        public Boolean ShowHeader(Int32 page)
        {
            return (page == 1 && Document.ShowHeader.HasFlag(ShowInDocument.OnFirstPage)) ||
                 (page > 1 && Document.ShowHeader.HasFlag(ShowInDocument.OnFollowingPages));
        }

        public Boolean ShowFooter()
        {
            if (CurrentPageNumber < 1)
            {
                throw new InvalidOperationException("No Body area for non-positive Page");
            }

            return ShowFooter(CurrentPageNumber);
        }

        public Boolean ShowFooter(Int32 page)
        {
            return (page == 1 && Document.ShowFooter.HasFlag(ShowInDocument.OnFirstPage)) ||
                (page > 1 && Document.ShowFooter.HasFlag(ShowInDocument.OnFollowingPages));
        }

        /// <summary>
        /// Page-relative edges resolve to Left or Right. In portrait, PageOuterEdge is Left on
        /// front pages and Right on back pages; in landscape the horizontal result never flips.
        /// </summary>
        public Alignment AsHorizontalAlignment(Alignment alignment)
        {
            switch (alignment)
            {
                case Alignment.Left:
                case Alignment.Center:
                case Alignment.Right:
                case Alignment.Justified:
                    return alignment;
                case Alignment.PageOuterEdge:
                    return Margins.IsBack && !Margins.PaperMargins.IsLandscape ? Alignment.Right : Alignment.Left;
                case Alignment.PageInnerEdge:
                    return Margins.IsBack && !Margins.PaperMargins.IsLandscape ? Alignment.Left : Alignment.Right;
                default:
                    throw new NotImplementedException($"{nameof(alignment)}={alignment} not implemented");
            }
        }

        /// <summary>
        /// Same mapping, but it flips only on landscape back pages, because rotation moves the
        /// mirrored paper margins to the top and bottom of the page (see TopMargin and
        /// BottomMargin).
        /// </summary>
        public Alignment AsVerticalAlignment(Alignment alignment)
        {
            switch (alignment)
            {
                case Alignment.Left:
                case Alignment.Center:
                case Alignment.Right:
                case Alignment.Justified:
                    return alignment;
                case Alignment.PageOuterEdge:
                    return Margins.IsBack && Margins.PaperMargins.IsLandscape ? Alignment.Right : Alignment.Left;
                case Alignment.PageInnerEdge:
                    return Margins.IsBack && Margins.PaperMargins.IsLandscape ? Alignment.Left : Alignment.Right;
                default:
                    throw new NotImplementedException($"{nameof(alignment)}={alignment} not implemented");
            }
        }

        #region IDisposable Support

        private Boolean disposedValue = false;

        /// <summary>
        /// The same release steps run from Dispose and from the finalizer; disposedValue turns
        /// repeated calls into no-ops.
        /// </summary>
        protected virtual void Dispose(Boolean disposing)
        {
            if (!disposedValue)
            {
                HeaderPrinter?.Dispose();
                FooterPrinter?.Dispose();
                BodyIterator?.Dispose();
                SignetPrinter?.Dispose();
                disposedValue = true;
            }
        }

        ~PrintState()
        {
            Dispose(false);
        }

        // The following code added to correctly implement the disposable pattern.
        public void Dispose()
        {
            Dispose(true);
            // Cleanup has already run, so the finalizer is suppressed.
            GC.SuppressFinalize(this);
        }
        #endregion
    }

}
