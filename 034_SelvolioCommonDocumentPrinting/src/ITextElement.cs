/*
 * Common contract for decomposed text pieces: each knows the document part it belongs to.
 */
using Selvolio.Common.Document.Document;

namespace Selvolio.Common.Document.Printing
{
    internal interface ITextElement
    {
        IDocumentPartBase DocumentPart { get; }
    }
}
