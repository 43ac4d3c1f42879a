/*
 * Geometry helpers on Rectangle: shrinking or growing by Margins, placing an inner size by
 * horizontal and vertical Alignment, a size-only fit test, and the bounding box of many
 * rectangles. Each returns a new Rectangle and leaves its input unchanged.
 */
using System;
using System.Collections.Generic;
using System.Linq;

namespace Selvolio.Common.Document.Core
{
    public static class RectangleExtensions
    {
        /// <summary>
        /// Shifts the corner by the left and top margins and takes both side pairs off the size.
        /// For example, (0, 0) at 100 × 50 with 10 mm left and right and 5 mm top and bottom gives
        /// (10, 5) at 80 × 40.
        /// </summary>
        public static Rectangle RemoveMargins(this Rectangle rectangle, Margins margins)
        {
            if (rectangle == null)
            {
                throw new ArgumentNullException("rectangle");
            }
            if (margins == null)
            {
                throw new ArgumentNullException("margins");
            }

            return new Rectangle(
                rectangle.TopLeft.Translate(margins.Left, margins.Top),
                rectangle.Width - margins.Horizontal,
                rectangle.Height - margins.Vertical);
        }

        /// <summary>
        /// The inverse of RemoveMargins: the corner moves back out by left and top, and the size
        /// grows by both pairs.
        /// </summary>
        public static Rectangle AddMargin(this Rectangle rectangle, Margins margins)
        {
            if (rectangle == null)
            {
                throw new ArgumentNullException("rectangle");
            }
            if (margins == null)
            {
                throw new ArgumentNullException("margins");
            }

            return new Rectangle(
                rectangle.TopLeft.Translate(-margins.Left, -margins.Top),
                rectangle.Width + margins.Horizontal,
                rectangle.Height + margins.Vertical);
        }

        /// <summary>
        /// Horizontally, Default, Near and Inner align left, while Far and Outer align right; Fill
        /// and unlisted values throw NotImplementedException. Centring splits the spare width:
        /// width 100 and inner 40 give x = left + 30. An inner size larger than the rectangle gives
        /// a negative offset, so the result overhangs.
        /// </summary>
        public static Rectangle GetAlignedArea(this Rectangle rectangle, Length2D sizeOfInnerRectangle, Alignment horizontalAlignment, Alignment verticalAlignment = Alignment.Near)
        {
            Length x;
            switch (horizontalAlignment)
			{
                case Alignment.Default:
                case Alignment.Near:
                case Alignment.Inner:
                    x = rectangle.TopLeft.X;
                    break;
                case Alignment.Center:
                    x = rectangle.TopLeft.X + 0.5 * (rectangle.Width - sizeOfInnerRectangle.X);
                    break;
                case Alignment.Far:
                case Alignment.Outer:
                    x = rectangle.TopRight.X - sizeOfInnerRectangle.X;
                    break;
                default:
			        throw new NotImplementedException();
			}
            
            // Here Default centres vertically, unlike the horizontal Default. The parameter's own
            // default, Near, keeps the top.
            Length y;
            switch (verticalAlignment)
            {
                case Alignment.Default:
                case Alignment.Center:
                    y = rectangle.TopLeft.Y + 0.5 * (rectangle.Height - sizeOfInnerRectangle.Y);
                    break;
                case Alignment.Near:
                case Alignment.Inner:
                    y = rectangle.TopLeft.Y;
                    break;
                case Alignment.Far:
                case Alignment.Outer:
                    y = rectangle.BottomLeft.Y - sizeOfInnerRectangle.Y;
                    break;
                default:
                    throw new NotImplementedException();
            }

            return new Rectangle(x, y, sizeOfInnerRectangle.X, sizeOfInnerRectangle.Y);
        }

        /// <summary>
        /// Compares sizes only; the rectangle's position plays no part.
        /// </summary>
        public static bool CanInclude(this Rectangle rectangle, Length2D size)
        {
            return size.X <= rectangle.Width && size.Y <= rectangle.Height;
        }

        /// <summary>
        /// The bounding box of all the rectangles. An empty sequence returns null, and the sequence
        /// is walked once for Any and once per edge.
        /// </summary>
        public static Rectangle GetOuterRectangle(this IEnumerable<Rectangle> rectangles)
        {
            if (rectangles.Any())
            {
                var left = rectangles.Min(r => r.Left);
                var top = rectangles.Min(r => r.Top);
                var right = rectangles.Max(r => r.Right);
                var bottom = rectangles.Max(r => r.Bottom);

                return new Rectangle(left, top, right - left, bottom - top);
            }

            return null;
        }
    }
}
