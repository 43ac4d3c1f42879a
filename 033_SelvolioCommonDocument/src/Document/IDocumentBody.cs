/*
 * The main content area. The Add methods create or attach paragraphs, tables, images and page
 * breaks, and the Remove methods detach parts. Typed sequences expose the paragraphs, tables and
 * images, or every part at once.
 */
using Selvolio.Common.Document.Core;
using System.Collections.Generic;
using System.Drawing;

namespace Selvolio.Common.Document.Document
{
    public interface IDocumentBody : IWriteableDocumentPart
    {
        IParagraph AddParagraph();

        ITable AddTable(int columnCount);

        IImage AddImage(string file, Length2D desiredSize);

        IImage AddImage(Image image, Length2D desiredSize);

        IPageBreak AddPageBreak();

        void Add(IDocumentPart documentPart);

        void RemoveParagraph(IParagraph paragraph);

        void RemoveTable(ITable table);

        void RemoveImage(IImage image);

        void Remove(IDocumentPart documentPart);

        IEnumerable<IParagraph> Paragraphs { get; }

        IEnumerable<ITable> Tables { get; }
        
        IEnumerable<IImage> Images { get; }

        IEnumerable<IDocumentPart> DocumentParts { get; }
    }
}
