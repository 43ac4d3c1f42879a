/*
 * A placeable part with a settable parent and its own margins and padding.
 */
using Selvolio.Common.Document.Core;
namespace Selvolio.Common.Document.Document
{
    public interface IDocumentPart : IDocumentPartBase
    {
        IDocumentPartBase Parent { get; set; }

        Margins Margins { get; }

        Margins Padding { get; }
    }
}
