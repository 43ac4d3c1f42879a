/*
 * Picks the printer for a document part by testing its interfaces in a fixed order: body, text
 * container, table, image, float container, page number, empty, page break. The first match wins,
 * so a part implementing several interfaces gets the earliest printer. Any other part type throws
 * NotImplementedException.
 */
using System;
using Selvolio.Common.Document.Document;
using Selvolio.Common.Document.Printing.Core;

namespace Selvolio.Common.Document.Printing.Implementation;

internal static class PrintIteratorFactory
{
    public static IDocumentPartPrinter GetDocumentPartPrinter(PrintState printState, IDocumentPart documentPart)
    {
        if (!(documentPart is IDocumentBody documentBody))
        {
            if (!(documentPart is ITextContainer textContainer))
            {
                if (!(documentPart is ITable table))
                {
                    if (!(documentPart is IImage image))
                    {
                        if (!(documentPart is IFloatContainer floatContainer))
                        {
                            if (!(documentPart is IPageNumber pageNumber))
                            {
                                if (!(documentPart is IEmpty empty))
                                {
                                    if (documentPart is IPageBreak pageBreak)
                                    {
                                        return new PageBreakPrinter(printState, pageBreak);
                                    }
                                    throw new NotImplementedException($"Printing of {documentPart.GetType()} not implemented.");
                                }
                                return new EmptyPrinter(printState, empty);
                            }
                            return new PageNumberPrinterEx(printState, pageNumber);
                        }
                        return new FloatContainerPrinter(printState, floatContainer);
                    }
                    return new ImagePrinter(printState, image);
                }
                return new TablePrinterEx(printState, table);
            }
            IDocumentPartPrinter result;
            // An empty text container gets an EmptyPrinter instead of a text printer.
            if (!textContainer.IsEmpty)
            {
                IDocumentPartPrinter documentPartPrinter = new TextContainerPrinterEx(printState, textContainer);
                result = documentPartPrinter;
            }
            else
            {
                result = new EmptyPrinter(printState, textContainer);
            }
            return result;
        }
        return new DocumentBodyPrinter(printState, documentBody);
    }
}
