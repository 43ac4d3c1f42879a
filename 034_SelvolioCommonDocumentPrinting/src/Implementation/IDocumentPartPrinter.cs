/*
 * Contract for printing one document part in steps. Initialize it with a Graphics, a maximum size
 * and a font size correction, then call Proceed with the remaining area until IsDone. Reset
 * restarts it. Width and total-size queries let containers size the part.
 */
using System;
using Selvolio.Common.Document.Core;
using Selvolio.Common.Document.Document;

namespace Selvolio.Common.Document.Printing.Implementation
{
    internal interface IDocumentPartPrinter : IDisposable
    {
        IDocumentPart DocumentPart { get; }

        /// <param name="availableArea">The remaining available area</param>
        /// <returns>The required area of the document part</returns>
        Rectangle Proceed(System.Drawing.Graphics graphics, Rectangle availableArea, Boolean isFirstElement);

        Length GetMinimalWidth(System.Drawing.Graphics graphics);

        Length GetMaximalWidth(System.Drawing.Graphics graphics, Length availableWidth);

        Length2D GetTotalSize(System.Drawing.Graphics graphics);

        Boolean Initialize(System.Drawing.Graphics graphics, Length2D maximalAvailableSize, float fontSizeCorrection);

        Single FontSizeCorrection { get; }
        Length2D InitializationSize { get; }

        void Reset();
        Boolean IsDone { get; }
    }
}
