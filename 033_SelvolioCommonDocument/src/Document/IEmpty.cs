namespace Selvolio.Common.Document.Document
{
    /// <summary>
    /// Placeholder content of a cell that holds nothing; always empty.
    /// </summary>
    public interface IEmpty : IWriteableDocumentPart
    {
    }
}
