/*
 * Serializable copy of a document's title and author, taken from an IMetadata and written back
 * with ApplyTo.
 */
using System.Runtime.Serialization;

using Doc = Selvolio.Common.Document.Document;

namespace Selvolio.Common.Document.Serialization
{
    [DataContract()]
    public class Metadata
    {
        [DataMember(Name = "title", EmitDefaultValue = false)]
        public string Title { get; set; }
        [DataMember(Name = "author", EmitDefaultValue = false)]
        public string Author { get; set; }

        public Metadata()
        {
        }

        public Metadata(Doc.IMetadata metadata)
        {
            Title = metadata.Title;
            Author = metadata.Author;
        }

        /// <summary>
        /// Overwrites both fields, so a title or author that was absent in the stored data sets the
        /// target's value to null.
        /// </summary>
        public void ApplyTo(Doc.IMetadata metadata)
        {
            metadata.Title = Title;
            metadata.Author = Author;
        }
    }
}
