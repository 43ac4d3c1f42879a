/*
 * Serializable form of a page-number part: the shared part state handled by DocumentPart, plus the
 * format string.
 */
using System.Runtime.Serialization;

using Doc = Selvolio.Common.Document.Document;

namespace Selvolio.Common.Document.Serialization
{
    [DataContract()]
    internal class PageNumber : DocumentPart
    {
        [DataMember(Name = "pageNumberFormat", EmitDefaultValue = false)] 
        public string PageNumberFormat { get; set; }

        public PageNumber()
        {
        }

        public PageNumber(Doc.IPageNumber pageNumber) : base(pageNumber)
        {
            PageNumberFormat = pageNumber.PageNumberFormat;
        }

        /// <summary>
        /// Creates a fresh page number through DocumentFactory and applies the inherited part state
        /// first. It then sets the format, which stays null when the stored data had none.
        /// </summary>
        public Doc.IPageNumber Build()
        {
            Doc.IPageNumber pageNumber = Doc.Implementation.DocumentFactory.CreatePageNumber();
            this.ApplyTo(pageNumber);
            pageNumber.PageNumberFormat = PageNumberFormat;
            return pageNumber;
        }
    }
}
