/*
 * Serializable form of an image part: the constructor stores its sizes, aspect flag, horizontal
 * alignment and raw bytes, and Build creates a new image from those bytes and the desired size
 * through DocumentFactory, then sets the remaining values.
 */
namespace Selvolio.Common.Document.Serialization
{
    using Core;
    using Selvolio.Common.Document.Document;
    using Selvolio.Common.Document.Document.Implementation;
    using global::System.Runtime.Serialization;

    [DataContract]
    internal class Image : DocumentPart
    {
        [DataMember(EmitDefaultValue = false, Name = "desiredSize")]
        public Length2D DesiredSize { get; set; }

        [DataMember(EmitDefaultValue = false, Name = "minimalSize")]
        public Length2D MinimalSize { get; set; }

        [DataMember(EmitDefaultValue = false, Name = "forceAspectRatio")]
        public bool ForceAspectRatio { get; set; }

        [DataMember(EmitDefaultValue = false, Name = "horizontalAlignment")]
        public Alignment HorizontalAlignment { get; set; }

        /// <summary>
        /// Json.NET writes a byte array as a base64 string.
        /// </summary>
        [DataMember(EmitDefaultValue = false, Name = "rawData")]
        public byte[] RawData { get; set; }

        public Image()
        {
        }

        public Image(IImage image)
            : base(image)
        {
            DesiredSize = new Length2D(image.DesiredSize);
            MinimalSize = new Length2D(image.MinimalSize);
            ForceAspectRatio = image.ForceAspectRatio;
            HorizontalAlignment = image.HorizontalAlignment;

            RawData = image.AsRawData();
        }

        public IImage Build()
        {
            // The image is created from RawData rather than from a file, so the JSON alone is
            // enough to rebuild it.
            var documentImage = DocumentFactory.CreateImage(
                RawData,
                DesiredSize.AsCoreLength2D());

            documentImage.MinimalSize = MinimalSize.AsCoreLength2D();
            documentImage.ForceAspectRatio = ForceAspectRatio;
            documentImage.HorizontalAlignment = HorizontalAlignment;
            // Only margins and padding are restored; text properties are not applied.
            ApplyMarginsAndPadding(documentImage);
            return documentImage;
        }
    }
}
