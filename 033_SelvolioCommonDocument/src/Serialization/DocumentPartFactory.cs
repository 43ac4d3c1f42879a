/*
 * Maps between live document parts and their serializable counterparts in both directions by type
 * pattern matching; the first overload is used when capturing a document, the second when
 * rebuilding one.
 */
namespace Selvolio.Common.Document.Serialization
{
    using global::System;
    using Selvolio.Common.Document.Document;

    internal static class DocumentPartFactory
    {
        internal static DocumentPart GetDocumentPart(IDocumentPart documentPart)
        {
            // The first matching case wins, so a part that implements several of these interfaces
            // is converted as the earliest one listed; a type with no case throws
            // NotImplementedException.
            switch (documentPart)
            {
                case IParagraph paragraph:
                    return new Paragraph(paragraph);

                case ITextContainer textContainer:
                    return new TextContainer(textContainer);

                case IImage image:
                    return new Image(image);

                case IPageNumber pageNumber:
                    return new PageNumber(pageNumber);

                case IEmpty empty:
                    return new Empty(empty);

                case ITable table:
                    return new Table(table);

                default:
                    throw new NotImplementedException($"Cannont convert {documentPart.GetType()}");
            }
        }

        internal static IDocumentPart GetDocumentPart(DocumentPart documentPart)
        {
            // Each case calls the part's own Build, which creates a new live part; a DocumentPart
            // of any other class, including the plain base class, throws NotSupportedException.
            switch (documentPart)
            {
                case Paragraph paragraph:
                    return paragraph.Build();

                case TextContainer textContainer:
                    return textContainer.Build();

                case Image image:
                    return image.Build();

                case Table table:
                    return table.Build();

                case PageNumber pageNumber:
                    return pageNumber.Build();

                case Empty empty:
                    return empty.Build();

                default:
                    throw new NotSupportedException($"Conversion of {documentPart.GetType()} not supported.");
            }
        }
    }
}
