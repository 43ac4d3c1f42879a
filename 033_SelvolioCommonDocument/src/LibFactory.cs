namespace Selvolio.Common.Document
{
    using Document;
    using Document.Implementation;

    /// <summary>
    /// Provides the creation of documents and document parts as well as their serialization.
    /// </summary>
    public static class LibFactory
    {
        /// <summary>
        /// Creates a new empty <see cref="IDocument"/>.
        /// </summary>
        /// <returns>The created document.</returns>
        public static IDocument CreateDocument()
        {
            return DocumentFactory.CreateDocument();
        }

        /// <summary>
        /// Creates a new <see cref="ITextContainer"/>.
        /// </summary>
        /// <returns>The created text container.</returns>
        public static ITextContainer CreateTextContainer()
        {
            return DocumentFactory.CreateTextContainer();
        }

        /// <summary>
        /// Creates a new <see cref="IParagraph"/>.
        /// </summary>
        /// <returns>The created paragraph.</returns>
        public static IParagraph CreateParagraph()
        {
            return DocumentFactory.CreateParagraph();
        }

        /// <summary>
        /// Creates a new <see cref="IImage"/> from the given file.
        /// </summary>
        /// <param name="file">The path of the image file.</param>
        /// <param name="desiredSize">The desired size of the image.</param>
        /// <returns>The created image.</returns>
        public static IImage CreateImage(string file, Core.Length2D desiredSize)
        {
            return DocumentFactory.CreateImage(file, desiredSize);
        }

        /// <summary>
        /// Creates a new <see cref="IImage"/> from the given image.
        /// </summary>
        /// <param name="image">The source image.</param>
        /// <param name="desiredSize">The desired size of the image.</param>
        /// <returns>The created image.</returns>
        public static IImage CreateImage(global::System.Drawing.Image image, Core.Length2D desiredSize)
        {
            return DocumentFactory.CreateImage(image, desiredSize);
        }

        /// <summary>
        /// Creates a new <see cref="IPageNumber"/>.
        /// </summary>
        /// <returns>The created page number.</returns>
        public static IPageNumber CreatePageNumber()
        {
            return DocumentFactory.CreatePageNumber();
        }

        /// <summary>
        /// Creates a new <see cref="ITable"/> with the given number of columns.
        /// </summary>
        /// <param name="columnCount">The number of columns.</param>
        /// <returns>The created table.</returns>
        public static ITable CreateTable(int columnCount)
        {
            return DocumentFactory.CreateTable(columnCount);
        }

        /// <summary>
        /// Serializes the given <see cref="IDocument"/> as JSON.
        /// </summary>
        /// <param name="document">The document to serialize.</param>
        /// <returns>The serialized JSON as string.</returns>
        public static string SerializeAsJson(IDocument document)
        {
            return Serialization.DocumentSerializer.SerializeAsJson(document);
        }

        /// <summary>
        /// Get the serialized <see cref="IDocument"/> from the given JSON.
        /// </summary>
        /// <param name="json">The JSON string to deserialize the <see cref="IDocument"/> from.</param>
        /// <returns>The deserialized <see cref="IDocument"/>.</returns>
        public static IDocument GetDocumentFromJson(string json)
        {
            return Serialization.DocumentSerializer.GetDocumentFromJson(json);
        }
    }
}
