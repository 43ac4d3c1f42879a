/*
 * Presents a document part's font properties as IFontInfo, reading each resolved ActualValue on
 * every access so that later changes to the part show through, and shrinks the font size by a
 * fixed correction.
 */
namespace Selvolio.Common.Document.Printing.Core
{
    using System;
    using Selvolio.Common.Document.Core;
    using Selvolio.Common.Document.Document;

    internal class FontInfoDocumentPart : IFontInfo
    {
        private readonly float _fontSizeCorrection;
        private readonly IDocumentPartBase _documentPartBase;
        private const float _minimalFontSize = 0.5f;

        public FontInfoDocumentPart(IDocumentPartBase documentPartBase, float fontSizeCorrection)
        {
            _documentPartBase = documentPartBase ?? throw new ArgumentNullException("documentPartBase");
            _fontSizeCorrection = fontSizeCorrection;
        }

        public string FontName => _documentPartBase.FontName.ActualValue;

        /// <summary>
        /// Subtract, then clamp to 0.5: size 10 with correction 1.5 gives 8.5; size 1 with
        /// correction 1 gives 0, which is raised to 0.5. A negative correction enlarges the font.
        /// </summary>
        public float FontSize => Math.Max(_documentPartBase.FontSize.ActualValue - _fontSizeCorrection, _minimalFontSize);

        public FontStyle FontStyle => _documentPartBase.FontStyle.ActualValue;

        public Selvolio.Common.Document.Core.Color Foreground => _documentPartBase.Foreground.ActualValue;

        public LineStyle UnderlineStyle => _documentPartBase.UnderlineStyle.ActualValue;

        public LineStyle StrikeoutStyle => _documentPartBase.StrikeoutStyle.ActualValue;
    }
}
