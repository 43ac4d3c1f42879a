/*
 * Container used for the document's header and footer, holding floating cells that are each placed
 * by a horizontal and a vertical Alignment. The helper methods create text, tables, images or page
 * numbers and wrap them in typed cells. Add wraps any existing part, and RemoveCell takes a cell
 * out.
 */
using Selvolio.Common.Document.Core;
using System.Collections.Generic;
using System.Drawing;

namespace Selvolio.Common.Document.Document
{
    public interface IFloatContainer : IWriteableDocumentPart
    {
        IEnumerable<IFloatingCell> Cells { get; }

        /// <summary>
        /// The text starts empty unless content is given.
        /// </summary>
        IFloatingCell<ITextContainer> AddText(Alignment horiziontalAlignment, Alignment verticalAlignment, string content = "");

        IFloatingCell<ITable> AddTable(Alignment horiziontalAlignment, Alignment verticalAlignment, int columnCount);

        IFloatingCell<IImage> AddImage(Alignment horiziontalAlignment, Alignment verticalAlignment, string file, Length2D desiredSize);

        IFloatingCell<IImage> AddImage(Alignment horiziontalAlignment, Alignment verticalAlignment, Image image, Length2D desiredSize);

        IFloatingCell<IPageNumber> AddPageNumber(Alignment horiziontalAlignment, Alignment verticalAlignment);

        IFloatingCell<TContent> Add<TContent>(TContent content, Alignment horiziontalAlignment, Alignment verticalAlignment)
            where TContent : IDocumentPart;

        void RemoveCell(IFloatingCell cell);
    }
}
