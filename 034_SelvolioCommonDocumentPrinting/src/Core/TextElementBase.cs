/*
 * Shared base for text elements: it stores the owning document part and rejects null at
 * construction, so DocumentPart is never null.
 */
using System;
using Selvolio.Common.Document.Document;

namespace Selvolio.Common.Document.Printing.Core
{
    internal abstract class TextElementBase : ITextElement
    {
        public IDocumentPartBase DocumentPart { get; }

        protected TextElementBase(IDocumentPartBase documentPart)
        {
            DocumentPart = documentPart ?? throw new ArgumentNullException(nameof(documentPart));
        }
    }
}
