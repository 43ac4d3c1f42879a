/*
 * The root of a document tree. It redeclares the text defaults of IDocumentPartBase as
 * IWriteableProperty, so they can be set at document level. It holds settings, metadata, paper
 * margins, an optional signet image, a body, and a header and footer shown on the pages that
 * ShowHeader and ShowFooter select. Its Add methods have the same signatures as those on
 * IDocumentBody.
 */
using Newtonsoft.Json;
using Selvolio.Common.Document.Core;
using Selvolio.Common.Document.Serialization;
using System.Drawing;
using Color = Selvolio.Common.Document.Core.Color;
using Image = System.Drawing.Image;
using Length2D = Selvolio.Common.Document.Core.Length2D;
using PaperMargins = Selvolio.Common.Document.Core.PaperMargins;
using FontStyle = Selvolio.Common.Document.Core.FontStyle;
using Length = Selvolio.Common.Document.Core.Length;
using Margins = Selvolio.Common.Document.Core.Margins;

namespace Selvolio.Common.Document.Document
{
    /// <summary>
    /// Newtonsoft.Json reads and writes any IDocument through DocumentJsonConverter, even when it
    /// is typed only by the interface.
    /// </summary>
    [JsonConverter(typeof(DocumentJsonConverter))]
    public interface IDocument : IDocumentPartBase
    {
        IWriteableProperty<float> FontSize { get; }

        IWriteableProperty<string> FontName { get; }

        IWriteableProperty<FontStyle> FontStyle { get; }
        
        IWriteableProperty<LineStyle> UnderlineStyle { get; }
        
        IWriteableProperty<LineStyle> StrikeoutStyle { get; }

        IWriteableProperty<TextAlignment> TextAlignment { get; }

        IWriteableProperty<Color> Foreground { get; }

        IWriteableProperty<Color> Background { get; }

        IWriteableProperty<Length> DefaultTabulator { get; }

        IWriteableProperty<double> LineSpacing { get; }

        IDocumentSettings Settings { get; }

        IMetadata Metadata { get; }

        ShowInDocument ShowHeader { get; set; }

        IFloatContainer Header { get; }

        ShowInDocument ShowFooter { get; set; }

        IFloatContainer Footer { get; }

        IDocumentBody Body { get; }

        IImage Signet { get; }

        IImage AddSignet(string file, Length2D desiredSize);

        IImage AddSignet(Image image, Length2D desiredSize);

        void AddSignet(IImage image);

        void RemoveSignet();

        bool PrintSignet { get; }

        PaperMargins PaperMargins { get; }

        /// <summary>
        /// Marked obsolete with error set to true, so any use fails to compile; the setting is on
        /// IDocumentSettings.
        /// </summary>
        [System.Obsolete("Use Settings.UseEvenOddPaging!",true)]
        bool UseEvenOddPaging { get; set; }

        IParagraph AddParagraph();

        ITable AddTable(int columnCount);

        IImage AddImage(string file, Length2D desiredSize);

        IImage AddImage(Image image, Length2D desiredSize);

        IPageBreak AddPageBreak();

        void Add(IDocumentPart documentPart);
    }
}
