namespace Selvolio.Common.Document.Document
{
    /// <summary>
    /// A cell of a header or footer (<see cref="IFloatContainer"/>), placed by its alignments.
    /// </summary>
    public interface IFloatingCell : ICell
    {
    }

    public interface IFloatingCell<out TContent> : IFloatingCell, ICell<TContent>
            where TContent : IDocumentPart
    {
    }
}
