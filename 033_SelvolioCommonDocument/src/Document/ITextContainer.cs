/*
 * Describes a writable part that holds text runs and tab stops, with methods to add and remove
 * each.
 */
using System.Collections.Generic;

namespace Selvolio.Common.Document.Document
{
    public interface ITextContainer : IWriteableDocumentPart
    {
        IEnumerable<IText> Texts { get; }

        /// <summary>
        /// One AddText overload takes no content and the other takes a string, and both return an
        /// IText.
        /// </summary>
        IText AddText();

        IText AddText(string content);

        void RemoveText(IText text);

        IEnumerable<Core.TabStop> TabStops { get; }

        void RemoveTabulator(Core.TabStop tabStop);

        void AddTabStop(Core.TabStop tabStop);
    }
}
