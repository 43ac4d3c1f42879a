/*
 * Contract for measuring and drawing text elements and graphic primitives in Length units on a
 * Graphics. Drawing calls take a layer number, and prints and caches are cleared by separate
 * members. It is disposable.
 */
using System;
using Selvolio.Common.Document.Core;

namespace Selvolio.Common.Document.Printing
{
    internal interface IDocumentPrinter : IDisposable
    {
        Length2D WhiteSpaceSize(System.Drawing.Graphics graphics, IFontInfo fontInfo, System.Drawing.StringFormat stringFormat = null);

        Length NewLineHeight(System.Drawing.Graphics graphics, IFontInfo fontInfo, System.Drawing.StringFormat stringFormat = null);

        /// <summary>
        /// Measures a decomposed Word, not raw text; raw strings go through DrawCenteredString or
        /// the form helper.
        /// </summary>
        Length2D RequiredSize(System.Drawing.Graphics graphics, Core.Word word, IFontInfo fontInfo, System.Drawing.StringFormat stringFormat = null);

        /// <summary>
        /// The height of the base line of the specified font (locks glyphs to this height)
        /// 
        /// e.g. "abc" has this height for 'a','b' and higher for 'c'
        /// </summary>
        Length BaseLineHeight(System.Drawing.Graphics graphics, IFontInfo fontInfo, System.Drawing.StringFormat stringFormat = null);

        /// <summary>
        /// Marked obsolete with error set to true, so any call fails to compile.
        /// </summary>
        [Obsolete("Method is not supported anymore", true)]
        Length2D RequiredSize(System.Drawing.Graphics graphics, String text, IFontInfo fontInfo, Length width, System.Drawing.StringFormat stringFormat = null);

        void DrawString(System.Drawing.Graphics graphics, Core.Word word, IFontInfo fontInfo, Rectangle rectangle, int layer = 0, System.Drawing.StringFormat stringFormat = null);

        void DrawCenteredString(System.Drawing.Graphics graphics, String text, IFontInfo fontInfo, Length2D center, Single rotaionAngleInDegree = 0f, int layer = 0, System.Drawing.StringFormat stringFormat = null);

        /// <summary>
        /// Draws one space element into the rectangle it was given in the line layout.
        /// </summary>
        void DrawSpace(System.Drawing.Graphics graphics, IFontInfo fontInfo, Rectangle rectangle, int layer = 0, System.Drawing.StringFormat stringFormat = null);

        void DrawLine(System.Drawing.Graphics graphics, Color color, Length2D start, Length2D end, Length thickness, LineStyle lineStyle = LineStyle.Solid, int layer = 0);

        void DrawBackground(System.Drawing.Graphics graphics, Color color, Rectangle rectangle, int layer = 0);

        void DrawImage(System.Drawing.Graphics graphics, System.Drawing.Image image, Rectangle rectangle, int layer = 0);

        void PerformPrints(System.Drawing.Graphics graphics);

        void ClearPrints();

        /// <summary>
        /// Separate from ClearPrints, which handles drawing calls rather than cached data.
        /// </summary>
        void ClearCaches();
    }

}
