/*
 * Adds margins and padding to the text properties of DocumentPartBase and is the base of the
 * serializable parts that have a box; ApplyTo writes text properties first, then margins and
 * padding.
 */
namespace Selvolio.Common.Document.Serialization
{
    using Selvolio.Common.Document.Document;
    using global::System.Runtime.Serialization;

    [DataContract]
    internal class DocumentPart : DocumentPartBase
    {
        [DataMember(EmitDefaultValue = false, Name = "margins")]
        public Margins Margins { get; set; }

        [DataMember(EmitDefaultValue = false, Name = "padding")]
        public Margins Padding { get; set; }

        public DocumentPart()
        {
        }

        public DocumentPart(IDocumentPart documentPart)
            : base(documentPart)
        {
            // Zero margins or padding are left null so they do not appear in the JSON.
            if (!documentPart.Margins.IsZero)
            {
                Margins = new Margins(documentPart.Margins);
            }

            if (!documentPart.Padding.IsZero)
            {
                Padding = new Margins(documentPart.Padding);
            }
        }

        public void ApplyTo(IWriteableDocumentPart writeableDocumentPart)
        {
            ApplyPropertiesTo(writeableDocumentPart);
            ApplyMarginsAndPadding(writeableDocumentPart);
        }

        /// <summary>
        /// Called on its own by parts such as Empty and Image, which skip the text properties.
        /// </summary>
        protected void ApplyMarginsAndPadding(IDocumentPart documentPart)
        {
            Margins.ApplyTo(documentPart.Margins);
            Padding.ApplyTo(documentPart.Padding);
        }
    }
}
