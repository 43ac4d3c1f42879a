/*
 * Holds font values given directly to the constructor as IFontInfo; unlike the document-part
 * variant, nothing is read later and no size correction applies.
 */
namespace Selvolio.Common.Document.Printing.Core
{
    using System;
    using Selvolio.Common.Document.Core;

    internal class FontInfoSimply : IFontInfo
    {
        private const float _minimalFontSize = 0.5f;

        public FontInfoSimply(string fontName, float fontSize, FontStyle fontStyle, Selvolio.Common.Document.Core.Color foreground, LineStyle underlineStyle = LineStyle.Solid, LineStyle strikeThroughStyle = LineStyle.Solid)
        {
            FontName = fontName ?? throw new ArgumentNullException("fontName");
            // Sizes below 0.5, including zero or negative ones, are raised to 0.5.
            FontSize = Math.Max(fontSize, _minimalFontSize);
            FontStyle = fontStyle;
            Foreground = foreground;
            UnderlineStyle = underlineStyle;
            StrikeoutStyle = strikeThroughStyle;
        }

        public string FontName { get; }

        public float FontSize { get; }

        public FontStyle FontStyle { get; }

        public Selvolio.Common.Document.Core.Color Foreground { get; }

        /// <summary>
        /// Unlike the other properties, both line styles can be changed after construction; they
        /// default to Solid.
        /// </summary>
        public LineStyle UnderlineStyle { get; set; }

        public LineStyle StrikeoutStyle { get; set; }
    }
}
