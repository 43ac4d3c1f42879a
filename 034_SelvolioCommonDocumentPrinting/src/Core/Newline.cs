/*
 * Marks a line break in a text element sequence, carrying the document part passed to its base.
 */
namespace Selvolio.Common.Document.Printing.Core
{
    using Selvolio.Common.Document.Document;

    internal class Newline : TextElementBase
    {
        public Newline(IDocumentPartBase documentPart)
            : base(documentPart)
        {
        }

        public override string ToString()
        {
            return "<Newline>";
        }
    }
}
