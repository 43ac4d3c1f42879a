/*
 * Page break that occupies no size. Proceed finishes it only when it is the first element of the
 * area, returning an empty rectangle at the area's top-left corner. Otherwise it returns the whole
 * available area and stays not done. Reset clears the done state.
 */
using System;
using System.Drawing;
using Selvolio.Common.Document.Core;
using Selvolio.Common.Document.Document;
using Selvolio.Common.Document.Printing.Core;
using Rectangle = Selvolio.Common.Document.Core.Rectangle;

namespace Selvolio.Common.Document.Printing.Implementation;

internal class PageBreakPrinter : IDocumentPartPrinter
{
    public PageBreakPrinter(PrintState printState, IPageBreak pageBreak)
    {
        _pageBreak = pageBreak ?? throw new ArgumentNullException("pageBreak");
        _printState = printState ?? throw new ArgumentNullException("printState");
    }

    private readonly PrintState _printState;

    private readonly IPageBreak _pageBreak;

    public IDocumentPart DocumentPart => _pageBreak;

    public float FontSizeCorrection { get; private set; }

    public Length2D InitializationSize { get; private set; }

    public bool IsDone { get; private set; }

    public void Dispose()
    {
    }

    public Length GetMaximalWidth(Graphics graphics, Length availableWidth)
    {
        // Zero widths keep a page break from widening any layout it sits in.
        return Length.Zero;
    }

    public Length GetMinimalWidth(Graphics graphics)
    {
        return Length.Zero;
    }

    public Length2D GetTotalSize(Graphics graphics)
    {
        return new Length2D(Length.Zero, Length.Zero);
    }

    public bool Initialize(Graphics graphics, Length2D maximalAvailableSize, float fontSizeCorrection)
    {
        // Nothing is checked, so initialization always succeeds.
        InitializationSize = maximalAvailableSize;
        FontSizeCorrection = fontSizeCorrection;
        return true;
    }

    public Rectangle Proceed(Graphics graphics, Rectangle availableArea, bool isFirstElement)
    {
        // At the top of an area the break is consumed without using space; later in an area it
        // claims all the remaining space.
        if (isFirstElement)
        {
            IsDone = true;
            return Rectangle.Empty(availableArea.TopLeft);
        }
        return availableArea;
    }

    public void Reset()
    {
        IsDone = false;
    }
}
