/*
 * Declares a document's title and author as strings that callers can both read and change.
 */
namespace Selvolio.Common.Document.Document
{
        public interface IMetadata
        {
                string Title { get; set; }
                string Author { get; set; }
        }
}
