/*
 * Declares an internal class with only an empty constructor and no data.
 */
namespace Selvolio.Common.Document.Core
{
    class DocumentMetaData
    {
        public DocumentMetaData()
        {
        }
    }
}
