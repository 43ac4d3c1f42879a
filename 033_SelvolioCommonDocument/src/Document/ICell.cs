/*
 * A cell holding one document part with vertical and horizontal content alignment. The covariant
 * generic form narrows Content to a given part type.
 */
using Selvolio.Common.Document.Core;

namespace Selvolio.Common.Document.Document
{
    public interface ICell : IWriteableDocumentPart
    {
        IDocumentPart Content { get; }

        Alignment VerticalContentAlignment { get; set; }

        Alignment HorizontalContentAlignment { get; set; }
    }

    public interface ICell<out TContent> : ICell 
            where TContent : IDocumentPart
    {
        TContent Content { get; }
    }
}
