/*
 * A text element holding one decomposed word, which may end in a hyphen. ToString wraps it in
 * brackets, as in "[well-]".
 */
using System;
using Selvolio.Common.Document.Document;

namespace Selvolio.Common.Document.Printing.Core
{
    internal class Word : TextElementBase
    {
        public String Content { get; }

        public Word(IDocumentPartBase documentPart, String content) : base(documentPart)
        {
            Content = content;
        }

        public override String ToString()
        {
            return $"[" + Content + "]";
        }

    }
}
