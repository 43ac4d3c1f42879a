/*
 * Describes a run of text with its content and its own writable font, line-style and colour
 * properties, each holding a value source.
 */
namespace Selvolio.Common.Document.Document
{
    /// <summary>
    /// It extends IDocumentPartBase rather than IWriteableDocumentPart, so it declares its
    /// formatting itself and has no alignment, tabulator or line spacing.
    /// </summary>
    public interface IText : IDocumentPartBase
    {
        IWriteableProperty<string> FontName { get; }

        IWriteableProperty<float> FontSize { get; }

        IWriteableProperty<Core.FontStyle> FontStyle { get; }

        IWriteableProperty<Core.LineStyle> UnderlineStyle { get; }

        IWriteableProperty<Core.LineStyle> StrikeoutStyle { get; }

        IWriteableProperty<Core.Color> Foreground { get; }

        IWriteableProperty<Core.Color> Background { get; }

        string Content { get; set; }
    }
}
