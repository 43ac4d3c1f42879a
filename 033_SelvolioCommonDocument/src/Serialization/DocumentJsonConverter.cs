/*
 * Lets an IDocument appear inside other Json.NET object graphs by handing reading and writing to
 * DocumentSerializer, which converts to and from the serializable Document form.
 */
namespace Selvolio.Common.Document.Serialization
{
    using global::System;
    using Selvolio.Common.Document.Document;
    using Newtonsoft.Json;

    /// <summary>
    /// Serialization converter for <see cref="IDocument"/>.
    /// </summary>
    public class DocumentJsonConverter : JsonConverter
    {
        /// <inheritdoc />
        public override bool CanConvert(Type objectType)
        {
            return objectType == typeof(IDocument) || objectType.IsSubclassOf(typeof(IDocument));
        }

        /// <inheritdoc />
        public override object ReadJson(
            JsonReader reader,
            Type objectType,
            object existingValue,
            JsonSerializer serializer)
        {
            // ReadJson ignores existingValue and the serializer passed in; the document is read
            // with the settings from DocumentSerializer.GetJsonSerializer, so outer settings do
            // not apply to it.
            if (!CanConvert(objectType))
            {
                throw new NotSupportedException(
                    $"Cannot deserialize {objectType}");
            }

            return DocumentSerializer.GetDocumentFromJson(reader);
        }

        /// <inheritdoc />
        public override void WriteJson(
            JsonWriter writer,
            object value,
            JsonSerializer serializer)
        {
            if (!(value is IDocument))
            {
                throw new NotSupportedException(
                    $"Cannot serialize {value.GetType()}");
            }

            // The writer is shared, so the document's JSON is written inline at the writer's
            // current position.
            DocumentSerializer.SerializeAsJson(writer, value as IDocument);
        }
    }
}
