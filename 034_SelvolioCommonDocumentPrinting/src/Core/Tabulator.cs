/*
 * A text element for a tab character; it carries only the document part it came from.
 */
using Selvolio.Common.Document.Document;

namespace Selvolio.Common.Document.Printing.Core
{
    internal class Tabulator : TextElementBase
    {
        public Tabulator(IDocumentPartBase documentPart) : base(documentPart)
        {
        }

        public override string ToString()
        {
            return $"<Tab>";
        }
    }
}
