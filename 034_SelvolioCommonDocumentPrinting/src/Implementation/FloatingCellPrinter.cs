/*
 * Table-independent cell printer whose ShouldCellDrawBackground answers false, unlike
 * TableCellPrinter.
 */
using Selvolio.Common.Document.Document;
using Selvolio.Common.Document.Printing.Core;

namespace Selvolio.Common.Document.Printing.Implementation;

internal class FloatingCellPrinter : CellPrinter
{
    public FloatingCellPrinter(PrintState printState, IFloatingCell cell)
        : base(printState, cell)
    {
    }

    internal override bool ShouldCellDrawBackground()
    {
        return false;
    }
}
