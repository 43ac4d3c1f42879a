/*
 * Document-wide options for the watermark, even/odd paging and font size reduction. The obsolete
 * flag's message points to setting the maximal reduction to zero instead.
 */
using System;

namespace Selvolio.Common.Document.Document
{
    public interface IDocumentSettings
    {
        bool ShowWatermark { get; set; }

        string Watermark { get; set; }

        float WatermarkFontSize { get; set; }

        bool UseEvenOddPaging { get; set; }

        [Obsolete("To prevent fontsizereduction, set MaximalFontsizeResuction to zero")]
        bool PerformFontsizeCorrection { get; set; }

        float MaximalFontsizeReduction { get; set; }
    }
}
