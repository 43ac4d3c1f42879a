/*
 * Lays out and draws a container whose non-empty cells are all printed over the same area, each
 * inset by the container padding and its own margins. The constructor builds one
 * FloatingCellPrinter per non-empty cell. Width queries return the widest cell, measured with its
 * margins, plus the container padding. Initialize records the full available size and initializes
 * every cell within the inner size. Proceed draws the container background over the whole area and
 * then prints each cell into its inset rectangle. Initialize must run before GetTotalSize and
 * Proceed, and Proceed requires an area matching the initialized size within Length.Nano.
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

internal class FloatContainerPrinter : IDocumentPartPrinter
{
    public FloatContainerPrinter(PrintState printState, IFloatContainer floatContainer)
    {
        _printState = printState ?? throw new ArgumentNullException("printState");
        _floatContainer = floatContainer ?? throw new ArgumentNullException("floatContainer");
        // Empty cells get no printer, so they affect neither the widths nor the result of
        // Initialize.
        _cellPrinters = (from cell in _floatContainer.Cells
            where !cell.IsEmpty
            select cell into cell
            select new FloatingCellPrinter(_printState, cell)).ToList();
    }

    private readonly PrintState _printState;

    private readonly IFloatContainer _floatContainer;

    /// <summary>
    /// The constructor replaces this initial list with the per-cell printers.
    /// </summary>
    private readonly List<FloatingCellPrinter> _cellPrinters = new List<FloatingCellPrinter>();

    public IDocumentPart DocumentPart => _floatContainer;

    public float FontSizeCorrection { get; private set; }

    public Length2D InitializationSize { get; private set; }

    public bool IsDone => _currentIndex == _cellPrinters.Count;

    private int _currentIndex;

    public void Dispose()
    {
        foreach (FloatingCellPrinter cellPrinter in _cellPrinters)
        {
            cellPrinter.Dispose();
        }
    }

    public Length GetMaximalWidth(Graphics graphics, Length availableWidth)
    {
        if (graphics == null)
        {
            throw new ArgumentNullException("graphics");
        }
        // Small negative widths down to -Length.Nano, as left by rounding, are accepted; anything
        // lower is rejected.
        if (availableWidth < -Length.Nano)
        {
            throw new ArgumentException("availableWidth");
        }
        // Each cell is asked with its own margins taken off and gets them added back, so the
        // maximum compares outer widths. Example: available 100, padding 10, cell margins 4: the
        // cell is asked with 86, answers 50, counts as 54, and the result is 64.
        Length length = availableWidth - _floatContainer.Padding.Horizontal;
        Length length2 = Length.Zero;
        foreach (FloatingCellPrinter item in _cellPrinters)
        {
            Length val = item.GetMaximalWidth(graphics, length - item.DocumentPart.Margins.Horizontal) + item.DocumentPart.Margins.Horizontal;
            length2 = Length.Max(length2, val);
        }
        return length2 + _floatContainer.Padding.Horizontal;
    }

    public Length GetMinimalWidth(Graphics graphics)
    {
        if (graphics == null)
        {
            throw new ArgumentNullException("graphics");
        }
        // With no cells the minimal width is just the container padding.
        Length length = Length.Zero;
        foreach (FloatingCellPrinter item in _cellPrinters)
        {
            Length val = item.GetMinimalWidth(graphics) + item.DocumentPart.Margins.Horizontal;
            length = Length.Max(length, val);
        }
        return length + _floatContainer.Padding.Horizontal;
    }

    public Length2D GetTotalSize(Graphics graphics)
    {
        if (graphics == null)
        {
            throw new ArgumentNullException("graphics");
        }
        // Length2D.Zero marks the printer as not initialized, so a zero-size Initialize also makes
        // this call throw.
        if (InitializationSize == Length2D.Zero)
        {
            throw new InvalidOperationException("Not initialized");
        }
        return InitializationSize;
    }

    public bool Initialize(Graphics graphics, Length2D maximalAvailableSize, float fontSizeCorrection)
    {
        if (graphics == null)
        {
            throw new ArgumentNullException("graphics");
        }
        if (maximalAvailableSize.X < Length.Zero || maximalAvailableSize.Y < Length.Zero)
        {
            throw new ArgumentException("maximalAvailableSize");
        }
        FontSizeCorrection = fontSizeCorrection;
        // The stored size includes the padding; GetTotalSize returns it and Proceed checks the
        // area against it.
        InitializationSize = maximalAvailableSize;
        Length2D length2D = maximalAvailableSize - _floatContainer.Padding.Size;
        // The result is true only if every cell fits, and true when there are no cells. Because &=
        // does not short-circuit, every cell is still initialized after one fails.
        bool result = true;
        foreach (FloatingCellPrinter item in _cellPrinters)
        {
            Length2D maximalAvailableSize2 = length2D - item.DocumentPart.Margins.Size;
            result &= item.Initialize(graphics, maximalAvailableSize2, fontSizeCorrection);
        }
        return result;
    }

    public Rectangle Proceed(Graphics graphics, Rectangle availableArea, bool isFirstElement)
    {
        if (InitializationSize == Length2D.Zero)
        {
            throw new InvalidOperationException("Not initialized");
        }
        if (graphics == null)
        {
            throw new ArgumentNullException("graphics");
        }
        if (availableArea is null)
        {
            throw new ArgumentNullException("availableArea");
        }
        // The cells were initialized for this exact size, so an area differing by more than
        // Length.Nano on either axis is rejected.
        if ((availableArea.Width - InitializationSize.X).Abs > Length.Nano || (availableArea.Height - InitializationSize.Y).Abs > Length.Nano)
        {
            throw new InvalidOperationException("InitializationSize is incompatible with availableArea");
        }
        // The background is drawn first so that the cells paint over it.
        _printState.Printer.DrawBackground(graphics, _floatContainer.Background.ActualValue, availableArea);
        foreach (FloatingCellPrinter cellPrinter in _cellPrinters)
        {
            // Every cell gets the area minus the container padding minus its own margins, so cells
            // overlap instead of stacking. The rectangle each cell returns is ignored.
            cellPrinter.Proceed(graphics, availableArea.RemoveMargins(_floatContainer.Padding).RemoveMargins(cellPrinter.DocumentPart.Margins), isFirstElement);
            // Each cell is reset right after printing so it can print again on a later call.
            cellPrinter.Reset();
        }
        // The whole area is reported as used, which matches GetTotalSize.
        return availableArea;
    }

    public void Reset()
    {
        _currentIndex = 0;
        foreach (FloatingCellPrinter cellPrinter in _cellPrinters)
        {
            cellPrinter.Reset();
        }
    }
}
