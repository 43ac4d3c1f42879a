/*
 * Serializable form of an empty placeholder part; Build creates a new empty part and restores only
 * its margins and padding, not the text properties captured by the base constructor.
 */
namespace Selvolio.Common.Document.Serialization
{
    using Selvolio.Common.Document.Document;
    using Selvolio.Common.Document.Document.Implementation;
    using global::System.Runtime.Serialization;

    [DataContract]
    internal class Empty : DocumentPart
    {
        public Empty()
        {
        }

        public Empty(IEmpty empty)
            : base(empty)
        {
        }

        public IEmpty Build()
        {
            var empty = DocumentFactory.CreateEmpty();
            ApplyMarginsAndPadding(empty);
            return empty;
        }
    }
}
