/*
 * Prints the page number as text by passing all layout and drawing to a TextPrinterBase. The
 * content is built from PrintState.CurrentPageNumber in the constructor and built again before
 * GetTotalSize and Proceed, so both the size and the drawn text follow the page being printed.
 * MeasureStrings gets the formatted strings for numbers 1 to 100.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using Selvolio.Common.Document.Core;
using Selvolio.Common.Document.Document;
using Selvolio.Common.Document.Printing.Core;
using Rectangle = Selvolio.Common.Document.Core.Rectangle;

namespace Selvolio.Common.Document.Printing.Implementation;

internal class PageNumberPrinterEx : IDocumentPartPrinter
{
    public PageNumberPrinterEx(PrintState printState, IPageNumber pageNumber)
    {
        _textPrinterBase = new TextPrinterBase(printState, pageNumber);
        _printState = printState;
        _pageNumber = pageNumber;
        // The content must be set before any size query reaches the text printer.
        SetCurrentPageNumber();
        SetMeasureStrings();
    }

    private void SetMeasureStrings()
    {
        // Range(1, 100) yields 1 through 100. The sequence is deferred, so each string is
        // formatted when the text printer enumerates it.
        _textPrinterBase.MeasureStrings = Enumerable.Range(1, 100).Select((int number) => new[]
        {
            new KeyValuePair<string, IDocumentPartBase>(GetPageNumberString(number), _pageNumber)
        });
    }

    private void SetCurrentPageNumber()
    {
        _textPrinterBase.Content = new KeyValuePair<string, IDocumentPartBase>[]
        {
            new KeyValuePair<string, IDocumentPartBase>(GetPageNumberString(_printState.CurrentPageNumber), _pageNumber)
        };
    }

    private readonly TextPrinterBase _textPrinterBase;

    private readonly PrintState _printState;

    private readonly IPageNumber _pageNumber;

    public IDocumentPart DocumentPart => _textPrinterBase.DocumentPart;

    public float FontSizeCorrection => _textPrinterBase.FontSizeCorrection;

    public Length2D InitializationSize => _textPrinterBase.InitializationSize;

    public bool IsDone => _textPrinterBase.IsDone;

    public void Dispose()
    {
        _textPrinterBase.Dispose();
    }

    public Length GetMaximalWidth(Graphics graphics, Length availableWidth)
    {
        return _textPrinterBase.GetMaximalWidth(graphics, availableWidth);
    }

    public Length GetMinimalWidth(Graphics graphics)
    {
        return _textPrinterBase.GetMinimalWidth(graphics);
    }

    public Length2D GetTotalSize(Graphics graphics)
    {
        // The current page may have changed since construction, so the content is refreshed before
        // measuring.
        SetCurrentPageNumber();
        return _textPrinterBase.GetTotalSize(graphics);
    }

    public bool Initialize(Graphics graphics, Length2D maximalAvailableSize, float fontSizeCorrection)
    {
        return _textPrinterBase.Initialize(graphics, maximalAvailableSize, fontSizeCorrection);
    }

    public Rectangle Proceed(Graphics graphics, Rectangle availableArea, bool isFirstElement)
    {
        SetCurrentPageNumber();
        return _textPrinterBase.Proceed(graphics, availableArea, isFirstElement);
    }

    public void Reset()
    {
        _textPrinterBase.Reset();
    }

    /// <summary>
    /// A null or whitespace format gives the bare number. Otherwise the placeholder is replaced:
    /// format "Page # of" with PlaceHolder "#" and page 7 gives "Page 7 of".
    /// </summary>
    private string GetPageNumberString(int pageNumber)
    {
        if (string.IsNullOrWhiteSpace(_pageNumber.PageNumberFormat))
        {
            return pageNumber.ToString();
        }
        return _pageNumber.PageNumberFormat.Replace(_pageNumber.PlaceHolder, pageNumber.ToString());
    }
}
