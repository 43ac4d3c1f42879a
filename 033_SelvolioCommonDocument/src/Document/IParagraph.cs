namespace Selvolio.Common.Document.Document
{
    /// <summary>
    /// A text container that stands as its own paragraph in the document body.
    /// </summary>
    public interface IParagraph : ITextContainer
    {
    }
}
