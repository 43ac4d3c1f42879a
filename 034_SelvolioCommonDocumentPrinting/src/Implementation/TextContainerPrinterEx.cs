/*
 * Adapts an ITextContainer to the IDocumentPartPrinter interface by configuring one
 * TextPrinterBase with all of the container's texts and its tab stops. The constructor sets the
 * content, the measure strings and the tab stops on that helper. Every interface member then
 * forwards directly to it, so layout, measuring, printing and reset behaviour all come from
 * TextPrinterBase.
 */
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using Selvolio.Common.Document.Core;
using Selvolio.Common.Document.Document;
using Selvolio.Common.Document.Printing.Core;
using Length = Selvolio.Common.Document.Core.Length;
using Rectangle = Selvolio.Common.Document.Core.Rectangle;

namespace Selvolio.Common.Document.Printing.Implementation
{
    /// <summary>
    ///     IDocumentPartPrinter for a text container, all 'Text Content's' printed as one continuous text.
    /// </summary>
    internal class TextContainerPrinterEx : IDocumentPartPrinter
    {
        /// <summary>
        /// Created and owned by this printer; it holds all the printing state, and Dispose releases
        /// it.
        /// </summary>
        private readonly TextPrinterBase _textPrinterBase;
        public TextContainerPrinterEx(PrintState printState, ITextContainer textContainer)
        {
            this._textPrinterBase = new TextPrinterBase(printState, textContainer);
            // Each text becomes a pair of its string and the part it came from; the Select is
            // lazy, so the pairs are produced only when the helper enumerates them.
            this._textPrinterBase.Content = textContainer.Texts.Select(text => new KeyValuePair<string, IDocumentPartBase>(text.Content, text));
            // A single entry holding the whole content sequence, so measuring sees all the texts
            // as one run rather than one entry per text.
            this._textPrinterBase.MeasureStrings = new[]
            {
                this._textPrinterBase.Content
            };

            this._textPrinterBase.TabStops = textContainer.TabStops;
        }

        #region IDocumentPartPrinter Members

        public IDocumentPart DocumentPart
        {
            get { return this._textPrinterBase.DocumentPart; }
        }

        public float FontSizeCorrection
        {
            get { return this._textPrinterBase.FontSizeCorrection; }
        }

        public Length2D InitializationSize
        {
            get { return this._textPrinterBase.InitializationSize; }
        }

        public bool IsDone
        {
            get { return this._textPrinterBase.IsDone; }
        }

        public void Dispose()
        {
            this._textPrinterBase.Dispose();
        }

        public Length GetMaximalWidth(Graphics graphics, Length availableWidth)
        {
            return this._textPrinterBase.GetMaximalWidth(graphics, availableWidth);
        }

        public Length GetMinimalWidth(Graphics graphics)
        {
            return this._textPrinterBase.GetMinimalWidth(graphics);
        }

        public Length2D GetTotalSize(Graphics graphics)
        {
            return this._textPrinterBase.GetTotalSize(graphics);
        }

        public bool Initialize(Graphics graphics, Length2D maximalAvailableSize, float fontSizeCorrection)
        {
            return this._textPrinterBase.Initialize(graphics, maximalAvailableSize, fontSizeCorrection);
        }

        public Rectangle Proceed(Graphics graphics, Rectangle availableArea, bool isFirstElement)
        {
            return this._textPrinterBase.Proceed(graphics, availableArea, isFirstElement);
        }

        /// <summary>
        /// Delegates resetting to the helper, since it holds all the state.
        /// </summary>
        public void Reset()
        {
            this._textPrinterBase.Reset();
        }

        #endregion
    }
}
