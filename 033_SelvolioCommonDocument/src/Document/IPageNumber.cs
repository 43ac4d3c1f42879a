/*
 * Describes a writable page-number part whose number format can be set and whose placeholder text
 * can be read.
 */
using System;

namespace Selvolio.Common.Document.Document
{
        public interface IPageNumber : IWriteableDocumentPart
        {
                /// <summary>
                /// Obsolete only as a warning, so existing callers still compile while PlaceHolder
                /// is the replacement.
                /// </summary>
                [Obsolete("Use PlaceHolder instead")]
                string PageNumberInFormat { get; }
                string PlaceHolder { get; }
                string PageNumberFormat { get; set; }
        }
}
