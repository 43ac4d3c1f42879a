/*
 * Mirrors a table or floating cell for JSON: the constructor copies the two alignments and
 * converts the content part through DocumentPartFactory, while BuildContent turns the stored
 * content back into a live part and ApplyTo writes text properties, margins, padding and
 * alignments onto an existing cell.
 */
namespace Selvolio.Common.Document.Serialization
{
    using Core;
    using Selvolio.Common.Document.Document;
    using global::System.Runtime.Serialization;
    using Newtonsoft.Json;

    [DataContract]
    internal class Cell : DocumentPart
    {
        /// <summary>
        /// Json.NET uses the JsonProperty name over the DataMember name, so the key written is
        /// "vAlign"; a null value is left out.
        /// </summary>
        [DataMember(EmitDefaultValue = false, Name = "verticalContentAlignment")]
        [JsonProperty("vAlign")]
        public Alignment? VerticalContentAlignment { get; set; }

        [DataMember(EmitDefaultValue = false, Name = "horizontalContentAlignment")]
        [JsonProperty("hAlign")]
        public Alignment? HorizontalContentAlignment { get; set; }

        [DataMember(EmitDefaultValue = false, Name = "content")]
        public DocumentPart Content { get; set; }

        public Cell()
        {
        }

        public Cell(ICell cell)
            : base(cell)
        {
            // Alignment.Default is stored as null so that it is omitted from the JSON.
            VerticalContentAlignment =
                cell.VerticalContentAlignment != Alignment.Default
                    ? (Alignment?)cell.VerticalContentAlignment
                    : null;

            HorizontalContentAlignment =
                cell.HorizontalContentAlignment != Alignment.Default
                    ? (Alignment?)cell.HorizontalContentAlignment
                    : null;

            Content = DocumentPartFactory.GetDocumentPart(cell.Content);
        }

        public IDocumentPart BuildContent()
        {
            return DocumentPartFactory.GetDocumentPart(Content);
        }

        public void ApplyTo(ICell cell)
        {
            base.ApplyTo(cell);
            // A null alignment becomes the enum's zero value through GetValueOrDefault.
            cell.VerticalContentAlignment = VerticalContentAlignment.GetValueOrDefault();
            cell.HorizontalContentAlignment = HorizontalContentAlignment.GetValueOrDefault();
        }
    }
}
