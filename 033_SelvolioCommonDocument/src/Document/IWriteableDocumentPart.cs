/*
 * Adds the formatting properties a caller can change to a document part: font, underline and
 * strikeout styles, text alignment, colours, default tabulator width and line spacing.
 */
namespace Selvolio.Common.Document.Document
{
    public interface IWriteableDocumentPart : IDocumentPart
    {
        /// <summary>
        /// Each property is an IWriteableProperty that can only be read, so callers set its value
        /// and source and never swap in another property object.
        /// </summary>
        IWriteableProperty<float> FontSize { get; }

        IWriteableProperty<string> FontName { get; }

        IWriteableProperty<Core.FontStyle> FontStyle { get; }

        IWriteableProperty<Core.LineStyle> UnderlineStyle { get; }

        IWriteableProperty<Core.LineStyle> StrikeoutStyle { get; }

        IWriteableProperty<Core.TextAlignment> TextAlignment { get; }

        IWriteableProperty<Core.Color> Foreground { get; }

        IWriteableProperty<Core.Color> Background { get; }

        IWriteableProperty<Core.Length> DefaultTabulator { get; }

        IWriteableProperty<double> LineSpacing { get; }
    }
}
