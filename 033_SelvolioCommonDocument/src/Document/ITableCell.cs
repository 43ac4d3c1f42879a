/*
 * Describes a table cell that knows its table, its row, its column index and how many columns it
 * spans, plus a typed variant that fixes the content type.
 */
namespace Selvolio.Common.Document.Document
{
    public interface ITableCell : ICell
    {
        ITable ParentTable { get; }

        ITableRow ParentRow { get; }

        int ColumnSpan { get; }

        int ColumnIndex { get; }

        Core.BorderLocations? Border { get; set; }
    }

    /// <summary>
    /// The out modifier makes this covariant, so an ITableCell&lt;ITable&gt; can be used where an
    /// ITableCell&lt;IDocumentPart&gt; is expected.
    /// </summary>
    public interface ITableCell<out TContent> : ITableCell, ICell<TContent>
            where TContent : IDocumentPart
    {
    }
}
