/*
 * Contract for drawing and measuring raw strings, rectangles, paths and backgrounds on a
 * System.Drawing Graphics. It uses the document library's Color, Length, Length2D and Rectangle
 * types through aliases. Draw calls take a layer number, and PerformPrints and ClearPrints are
 * separate members from the draw calls.
 */
using System;
using System.Collections.Generic;
using Color = Selvolio.Common.Document.Core.Color;
using Rectangle = Selvolio.Common.Document.Core.Rectangle;
using Length2D = Selvolio.Common.Document.Core.Length2D;
using Length = Selvolio.Common.Document.Core.Length;

namespace Selvolio.Common.Document.Printing.Formular
{
    internal interface IFormularPrintHelper
    {
        void DrawRawString(System.Drawing.Graphics graphics, String rawString, System.Drawing.Font font, Color color, Rectangle rectangle, int layer = 0, System.Drawing.StringFormat stringFormat = null);

        /// <summary>
        /// Overload taking the library's TextAlignment and a word-wrap switch instead of a
        /// StringFormat.
        /// </summary>
        void DrawRawString(System.Drawing.Graphics graphics, String rawString, System.Drawing.Font font, Color color, Rectangle rectangle, Selvolio.Common.Document.Core.TextAlignment textAlignment, bool allowWordWrap = true, int layer = 0);

        Length2D RequiredSizeRaw(System.Drawing.Graphics graphics, String text, System.Drawing.Font font, bool allowWordWrap = false, System.Drawing.StringFormat stringFormat = null);

        /// <summary>
        /// Same measurement as the overload above, limited to maxWidth; here allowWordWrap must be
        /// given explicitly.
        /// </summary>
        Length2D RequiredSizeRaw(System.Drawing.Graphics graphics, String text, System.Drawing.Font font, Length maxWidth, bool allowWordWrap, System.Drawing.StringFormat stringFormat = null);

        void DrawRectangle(System.Drawing.Graphics graphics, Rectangle rectangle, Length thickness, Color color, int layer = 0);

        void DrawPath(System.Drawing.Graphics graphics, IEnumerable<Length2D> points, Length thickness, Color color, int layer = 0);

        void DrawBackground(System.Drawing.Graphics graphics, Color color, Rectangle rectangle, int layer = 0);

        /// <summary>
        /// The text is centred on the given point and rotated by an angle in degrees, 0 by default.
        /// </summary>
        void DrawCenteredString(System.Drawing.Graphics graphics, String text, System.Drawing.Font font, Color color, Length2D center, Single rotaionAngleInDegree = 0f, int layer = 0, System.Drawing.StringFormat stringFormat = null);

        void PerformPrints(System.Drawing.Graphics graphics);

        void ClearPrints();
    }

}
