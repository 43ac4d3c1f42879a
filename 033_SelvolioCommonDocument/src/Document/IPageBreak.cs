namespace Selvolio.Common.Document.Document
{
    /// <summary>
    /// Starts a new page in the document body; it holds no content.
    /// </summary>
    public interface IPageBreak : IWriteableDocumentPart
    {
    }
}
