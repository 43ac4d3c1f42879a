/*
 * Serializable paragraph that reuses TextContainer for its tab stops and texts. Build creates a
 * new paragraph through DocumentFactory and fills it with that state.
 */
using System.Runtime.Serialization;

using Doc = Selvolio.Common.Document.Document;

namespace Selvolio.Common.Document.Serialization
{
    [DataContract()]
    internal class Paragraph : TextContainer
    {
        public Paragraph()
        {
        }

        public Paragraph(Doc.IParagraph paragraph) : base(paragraph)
        {
        }

        public Doc.IParagraph Build()
        {
            Doc.IParagraph paragraph = Doc.Implementation.DocumentFactory.CreateParagraph();
            this.ApplyTo(paragraph);
            return paragraph;
        }
    }
}
