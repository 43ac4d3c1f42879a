using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using Selvolio.Common.Document.Core;
using Selvolio.Common.Document.Document;
using Selvolio.Common.Document.Printing.Core;

namespace Selvolio.Common.Document.Printing.Implementation;

/// <summary>
/// Cell printer for tables that adds column-span information, border resolution and a minimum-width
/// rule. A border set on the cell overrides everything else. Otherwise each side comes from the
/// parent table's border flags: the outer flag when the side lies on the table edge (the first or
/// last column spanned, or the first or last row as the caller states) and the inner flag
/// otherwise.
/// </summary>
internal class TableCellPrinter : CellPrinter
{
    private readonly ITableCell _cell;

    public int ColumnIndex => _cell.ColumnIndex;

    public int ColumnSpan => _cell.ColumnSpan;

    public bool HasOverlap(int index)
    {
        // Example: ColumnIndex 2 with span 3 covers columns 2, 3 and 4, so HasOverlap(4) is true
        // and HasOverlap(5) is false.
        return ColumnIndex <= index && index < ColumnIndex + ColumnSpan;
    }

    public TableCellPrinter(PrintState printState, ITableCell cell)
        : base(printState, cell)
    {
        _cell = cell;
    }

    public BorderLocations GetBorders(bool isFirstRow, bool isLastRow)
    {
        if (_cell.Border.HasValue)
        {
            // An explicit cell border is returned as is, whatever the row position.
            return _cell.Border.Value;
        }
        BorderLocations borderLocations = BorderLocations.None;
        // A cell spanning column 0 uses the table's Left flag; any other cell uses InnerVertical.
        if ((HasOverlap(0) && _cell.ParentTable.Border.HasFlag(BorderLocations.Left)) || (!HasOverlap(0) && _cell.ParentTable.Border.HasFlag(BorderLocations.InnerVertical)))
        {
            borderLocations |= BorderLocations.Left;
        }
        // A cell spanning every column uses both outer flags, Left and Right.
        if ((HasOverlap(_cell.ParentTable.ColumnCount - 1) && _cell.ParentTable.Border.HasFlag(BorderLocations.Right)) || (!HasOverlap(_cell.ParentTable.ColumnCount - 1) && _cell.ParentTable.Border.HasFlag(BorderLocations.InnerVertical)))
        {
            borderLocations |= BorderLocations.Right;
        }
        // Whether the row is first or last is known only to the caller and decides between the Top
        // or Bottom flags and InnerHorizontal.
        if ((isFirstRow && _cell.ParentTable.Border.HasFlag(BorderLocations.Top)) || (!isFirstRow && _cell.ParentTable.Border.HasFlag(BorderLocations.InnerHorizontal)))
        {
            borderLocations |= BorderLocations.Top;
        }
        if ((isLastRow && _cell.ParentTable.Border.HasFlag(BorderLocations.Bottom)) || (!isLastRow && _cell.ParentTable.Border.HasFlag(BorderLocations.InnerHorizontal)))
        {
            borderLocations |= BorderLocations.Bottom;
        }
        return borderLocations;
    }

    public bool HasBorderLeft()
    {
        if (!_cell.Border.HasValue)
        {
            return (HasOverlap(0) && _cell.ParentTable.Border.HasFlag(BorderLocations.Left)) || (!HasOverlap(0) && _cell.ParentTable.Border.HasFlag(BorderLocations.InnerVertical));
        }
        return _cell.Border.Value.HasFlag(BorderLocations.Left);
    }

    public bool HasBorderRight()
    {
        if (!_cell.Border.HasValue)
        {
            return (HasOverlap(_cell.ParentTable.ColumnCount - 1) && _cell.ParentTable.Border.HasFlag(BorderLocations.Right)) || (!HasOverlap(_cell.ParentTable.ColumnCount - 1) && _cell.ParentTable.Border.HasFlag(BorderLocations.InnerVertical));
        }
        return _cell.Border.Value.HasFlag(BorderLocations.Right);
    }

    public bool HasBorderTop(bool isFirstRow)
    {
        if (!_cell.Border.HasValue)
        {
            return (isFirstRow && _cell.ParentTable.Border.HasFlag(BorderLocations.Top)) || (!isFirstRow && _cell.ParentTable.Border.HasFlag(BorderLocations.InnerHorizontal));
        }
        return _cell.Border.Value.HasFlag(BorderLocations.Top);
    }

    public bool HasBorderBottom(bool isLastRow)
    {
        if (!_cell.Border.HasValue)
        {
            return (isLastRow && _cell.ParentTable.Border.HasFlag(BorderLocations.Bottom)) || (!isLastRow && _cell.ParentTable.Border.HasFlag(BorderLocations.InnerHorizontal));
        }
        return _cell.Border.Value.HasFlag(BorderLocations.Bottom);
    }

    /// <summary>
    /// Yields one ColumnSetup for each column the cell spans, looked up by column number in the
    /// parent table.
    /// </summary>
    public IEnumerable<ColumnSetup> ColumnSetups => Enumerable.Range(ColumnIndex, ColumnSpan).Select((int index) => _cell.ParentTable.ColumnSetup[index]);

    internal override bool ShouldCellDrawBackground()
    {
        return true;
    }

    public override Length GetMinimalWidth(Graphics graphics)
    {
        if (graphics == null)
        {
            throw new System.ArgumentNullException("graphics");
        }
        // Content is skipped only when every spanned column ignores it. Then the minimum is the
        // cell padding plus the content margins; if any column does not ignore content, the base
        // measurement is used.
        if (!ColumnSetups.All((ColumnSetup s) => s.IgnoreContentForMeasurementMinimum))
        {
            return base.GetMinimalWidth(graphics);
        }
        return _cell.Padding.Horizontal + _cell.Content.Margins.Horizontal;
    }
}
