/*
 * Copies the four watermark and paging settings out of an IDocumentSettings and back into one;
 * unlike the part classes it is public and holds plain values, not Property wrappers.
 */
namespace Selvolio.Common.Document.Serialization
{
    using Selvolio.Common.Document.Document;
    using global::System.Runtime.Serialization;

    [DataContract]
    public class DocumentSettings
    {
        /// <summary>
        /// False, null and 0 are omitted from the JSON and come back as the same values, since they
        /// are the property defaults.
        /// </summary>
        [DataMember(EmitDefaultValue = false, Name = "showWatermark")]
        public bool ShowWatermark { get; set; }

        [DataMember(EmitDefaultValue = false, Name = "watermark")]
        public string Watermark { get; set; }

        [DataMember(EmitDefaultValue = false, Name = "watermarkFontSize")]
        public float WatermarkFontSize { get; set; }

        [DataMember(EmitDefaultValue = false, Name = "useEvenOddPaging")]
        public bool UseEvenOddPaging { get; set; }

        public DocumentSettings()
        {
        }

        public DocumentSettings(IDocumentSettings settings)
        {
            ShowWatermark = settings.ShowWatermark;
            Watermark = settings.Watermark;
            WatermarkFontSize = settings.WatermarkFontSize;

            UseEvenOddPaging = settings.UseEvenOddPaging;
        }

        /// <summary>
        /// ApplyTo overwrites all four settings on the target, including ones absent from the JSON.
        /// </summary>
        public void ApplyTo(IDocumentSettings settings)
        {
            settings.ShowWatermark = ShowWatermark;
            settings.Watermark = Watermark;
            settings.WatermarkFontSize = WatermarkFontSize;

            settings.UseEvenOddPaging = UseEvenOddPaging;
        }
    }
}
