/*
 * Carries the ordered list of top-level parts of a document body; each part is converted to its
 * serializable form on capture and rebuilt into a live part on apply.
 */
namespace Selvolio.Common.Document.Serialization
{
    using global::System.Collections.Generic;
    using Selvolio.Common.Document.Document;
    using global::System.Runtime.Serialization;

    [DataContract]
    internal class DocumentBody : DocumentPart
    {
        [DataMember(EmitDefaultValue = false, Name = "documentParts")]
        public List<DocumentPart> DocumentParts { get; set; }

        public DocumentBody()
        {
        }

        public DocumentBody(IDocumentBody documentBody)
            : base(documentBody)
        {
            this.DocumentParts = new List<DocumentPart>();
            foreach (var documentPart in documentBody.DocumentParts)
            {
                this.DocumentParts.Add(DocumentPartFactory.GetDocumentPart(documentPart));
            }
        }

        public void ApplyTo(IDocumentBody documentBody)
        {
            base.ApplyTo(documentBody);
            // Parts are added in list order, so the body keeps the sequence it had when
            // serialized; nothing is removed from the target first.
            foreach (var documentPart in this.DocumentParts)
            {
                var corePart = DocumentPartFactory.GetDocumentPart(documentPart);
                documentBody.Add(corePart);
            }
        }
    }
}
