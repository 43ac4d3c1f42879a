/*
 * A text element for one space character; it holds only the document part it came from.
 */
using Selvolio.Common.Document.Document;

namespace Selvolio.Common.Document.Printing.Core
{
    internal class Whitespace : TextElementBase
    {
        public Whitespace(IDocumentPartBase documentPart) : base(documentPart)
        {
        }

        public override string ToString()
        {
            return "<Whitespace>";
        }
    }
}
