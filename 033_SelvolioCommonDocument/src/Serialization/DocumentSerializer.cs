/*
 * Public entry point for turning an IDocument into JSON text and back: writing converts the
 * document into the serializable Document tree and hands it to a Json.NET serializer, and reading
 * deserializes that tree and calls Build to produce a fresh document. Both directions take their
 * serializer from GetJsonSerializer, so settings and type binding match on each side.
 */
namespace Selvolio.Common.Document.Serialization
{
    using Core;
    using Selvolio.Common.Document.Document;
    using Selvolio.Common.Document.Document.Implementation;
    using global::System.IO;
    using global::System.Text;
    using Newtonsoft.Json;
    using Newtonsoft.Json.Serialization;

    /// <summary>
    /// Provides the serialization and deserialization of a <see cref="IDocument"/>.
    /// </summary>
    public static class DocumentSerializer
    {
        #region Serialization

        /// <summary>
        /// Serializes the given <see cref="IDocument"/> as JSON.
        /// </summary>
        /// <param name="document">The document to serialize.</param>
        /// <returns>The serialized JSON as string.</returns>
        public static string SerializeAsJson(IDocument document)
        {
            var stringBuilder = new StringBuilder();

            // Disposing the writers flushes them; the StringBuilder stays readable afterwards, so
            // ToString runs after the using block.
            using (var stringWriter = new StringWriter(stringBuilder))
            using (JsonWriter writer = new JsonTextWriter(stringWriter))
            {
                SerializeAsJson(writer, document);
            }

            return stringBuilder.ToString();
        }

        internal static void SerializeAsJson(
            JsonWriter writer,
            IDocument document)
        {
            Document serializableDocument = new Document(document);
            JsonSerializer serializer = GetJsonSerializer();
            // With typeof(Document) as the declared root type, TypeNameHandling.Auto writes no
            // type name for the root, only for parts whose runtime type differs from the declared
            // member type.
            serializer.Serialize(writer, serializableDocument, typeof(Document));
        }

        #endregion

        #region Deserialization

        /// <summary>
        /// Get the serialized <see cref="IDocument"/> from the given JSON.
        /// </summary>
        /// <param name="json">The JSON string to deserialize the <see cref="IDocument"/> from.</param>
        /// <returns>The deserialized <see cref="IDocument"/>.</returns>
        public static IDocument GetDocumentFromJson(string json)
        {
            using (var stringReader = new StringReader(json))
            using (JsonReader jsonReader = new JsonTextReader(stringReader))
            {
                return GetDocumentFromJson(jsonReader);
            }
        }

        internal static IDocument GetDocumentFromJson(JsonReader reader)
        {
            JsonSerializer serializer = GetJsonSerializer();
            // The root type is fixed to Document here, matching how it was written.
            Document serializableDocument = serializer.Deserialize(reader, typeof(Document)) as Document;
            return serializableDocument.Build();
        }

        #endregion

        internal static JsonSerializer GetJsonSerializer()
        {
            var serializer = new JsonSerializer();
            serializer.NullValueHandling = NullValueHandling.Ignore;
            // The binder writes the simple assembly name and full type name for type entries and,
            // on read, looks the name up only among the types defined in this assembly.
            var binder = new DocumentJsonSerializationBinder(typeof(Document).Assembly);
            serializer.SerializationBinder = binder;
            serializer.TypeNameHandling = TypeNameHandling.Auto;

            DefaultContractResolver resolver = new DefaultContractResolver();
            resolver.NamingStrategy = new CamelCaseNamingStrategy { OverrideSpecifiedNames = false };

            serializer.ContractResolver = resolver;

            return serializer;
        }
    }
}
