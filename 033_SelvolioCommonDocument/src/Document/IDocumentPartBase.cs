/*
 * Members common to the document and its parts: the parent link, the owning document, read-only
 * text properties, an emptiness flag and the child parts. IDocument hides these properties with
 * writable versions of the same names.
 */
using Selvolio.Common.Document.Core;
using System.Collections.Generic;

namespace Selvolio.Common.Document.Document
{
    public interface IDocumentPartBase
    {
        IDocumentPartBase Parent { get; }

        IDocument ParentDocument { get; }

        IProperty<float> FontSize { get; }

        IProperty<string> FontName { get; }

        IProperty<FontStyle> FontStyle { get; }
        
        IProperty<LineStyle> UnderlineStyle { get; }
       
        IProperty<LineStyle> StrikeoutStyle { get; }
       
        IProperty<TextAlignment> TextAlignment { get; }

        IProperty<Color> Foreground { get; }
        
        IProperty<Color> Background { get; }

        IProperty<Length> DefaultTabulator { get; }

        IProperty<double> LineSpacing { get; }

        bool IsEmpty { get; }

        IEnumerable<IDocumentPartBase> Children { get; }
    }
}
