/*
 * Converts Length values, points, sizes and rectangles to and from the page unit a Graphics object
 * currently uses. Point, Inch, Document and Millimeter map directly onto Length's own units.
 * Display, Pixel and World depend on the device, so a units-per-millimetre factor is measured on
 * the Graphics itself by switching it to millimetres and comparing clip widths. That factor is
 * cached for the most recently used Graphics and page unit, guarded by a lock and held through a
 * weak reference. The composite overloads all funnel into the two scalar methods.
 */
namespace Selvolio.Common.Document.Printing.Core
{
    using System;
    using System.Drawing;
    using Selvolio.Common.Document.Core;
    using Point = System.Drawing.Point;
    using Rectangle = Selvolio.Common.Document.Core.Rectangle;

    internal class LengthConverter
    {
        private object _graphicLock = new object();
        /// <summary>
        /// _graphicLock guards this cache; the weak reference lets the cached Graphics be collected
        /// rather than kept alive by this converter.
        /// </summary>
        private WeakReference<Graphics> _lastUsedGraphic = new WeakReference<Graphics>(null);
        private GraphicsUnit _lastConversionUnit;
        /// <summary>
        /// Graphics units per millimetre for _lastUsedGraphic at _lastConversionUnit.
        /// </summary>
        private decimal _lastRatioGraphicsToMillimeter;

        public decimal ToGraphics(Length length, Graphics graphics)
        {
            if (graphics == null)
            {
                throw new ArgumentNullException("graphics");
            }

            // Zero needs no unit and returns before the switch, so it never triggers the ratio
            // measurement, which can throw.
            if (length == Length.Zero)
            {
                return 0m;
            }

            switch (graphics.PageUnit)
            {
                case GraphicsUnit.Point:
                    return length.InPoint;
                case GraphicsUnit.Inch:
                    return length.InInch;
                case GraphicsUnit.Document:
                    return length.InDocument;
                case GraphicsUnit.Millimeter:
                    return length.InMillimeter;
                case GraphicsUnit.Display:
                case GraphicsUnit.Pixel:
                case GraphicsUnit.World:
                    // Example: at 300 dpi the factor is about 11.81 units per mm, so 10 mm becomes
                    // about 118.1.
                    return GetConversionFactorGraphicsToMillimeter(graphics) * length.InMillimeter;
            }

            // Reached for any PageUnit not listed above.
            throw new NotSupportedException();
        }

        public Length FromGraphics(decimal value, Graphics graphics)
        {
            if (graphics == null)
            {
                throw new ArgumentNullException("graphics");
            }

            if (value == 0m)
            {
                return Length.Zero;
            }

            switch (graphics.PageUnit)
            {
                case GraphicsUnit.Point:
                    return Length.FromPoint(value);
                case GraphicsUnit.Inch:
                    return Length.FromInch(value);
                case GraphicsUnit.Document:
                    return Length.FromDocument(value);
                case GraphicsUnit.Millimeter:
                    return Length.FromMillimeter(value);
                case GraphicsUnit.Display:
                case GraphicsUnit.Pixel:
                case GraphicsUnit.World:
                    // Inverse of ToGraphics: divides by the same factor, so 118.1 pixels at about
                    // 11.81 per mm gives about 10 mm.
                    return Length.FromMillimeter(
                        value / GetConversionFactorGraphicsToMillimeter(graphics));
            }

            throw new NotSupportedException();
        }

        public PointF ToGraphics(Length2D point, Graphics graphics)
        {
            if (graphics == null)
            {
                throw new ArgumentNullException("graphics");
            }

            // Each coordinate converts separately and is narrowed from decimal to float.
            return new PointF((float)ToGraphics(point.X, graphics), (float)ToGraphics(point.Y, graphics));
        }

        public SizeF ToGraphicsSizeF(Length2D point, Graphics graphics)
        {
            return new SizeF(ToGraphics(point, graphics));
        }

        public Length2D FromGraphics(SizeF sizeF, Graphics graphics)
        {
            return new Length2D(FromGraphics((decimal)sizeF.Width, graphics), FromGraphics((decimal)sizeF.Height, graphics));
        }

        public Length2D FromGraphics(PointF pointF, Graphics graphics)
        {
            // Routed through SizeF so X and Y convert as width and height; conversion works per
            // axis, so the result is the same.
            var sizeF = new SizeF(pointF);
            return FromGraphics(sizeF, graphics);
        }

        public RectangleF ToGraphics(Rectangle rectangle, Graphics graphics)
        {
            if (null == rectangle)
            {
                throw new ArgumentNullException("rectangle");
            }

            if (graphics == null)
            {
                throw new ArgumentNullException("graphics");
            }

            // Uses the top-left corner plus width and height, the layout RectangleF expects.
            return new RectangleF((float)ToGraphics(rectangle.TopLeft.X, graphics), (float)ToGraphics(rectangle.TopLeft.Y, graphics),
                (float)ToGraphics(rectangle.Width, graphics), (float)ToGraphics(rectangle.Height, graphics));
        }

        public Rectangle FromGraphics(RectangleF rectangleF, Graphics graphics)
        {
            return new Rectangle(FromGraphics(rectangleF.Location, graphics), FromGraphics(rectangleF.Size, graphics));
        }
        
        private decimal GetConversionFactorGraphicsToMillimeter(Graphics graphics)
        {
            // cache
            lock (_graphicLock)
            {
                Graphics lastGraphics;
                // A cache hit needs the same Graphics instance and the same page unit; a collected
                // target clears the reference.
                if (_lastUsedGraphic.TryGetTarget(out lastGraphics))
                {
                    if (lastGraphics == graphics && _lastConversionUnit == graphics.PageUnit)
                    {
                        return _lastRatioGraphicsToMillimeter;
                    }
                }
                else
                {
                    _lastUsedGraphic.SetTarget(null);
                }
            }

            // no cache -> calculate it
            var pageUnit = graphics.PageUnit;
            decimal? ratio = null;
            try
            {
                var clipWidthBefore = graphics.ClipBounds.Width;
                var visibleClipWidthBefore = graphics.VisibleClipBounds.Width;

                // Temporarily switches to millimetres; the finally block restores the caller's
                // unit even if the measurement throws.
                graphics.PageUnit = GraphicsUnit.Millimeter;
                var clipWidthAfter = graphics.ClipBounds.Width;
                
                // An empty or unbounded clip gives no usable width, so the visible clip bounds are
                // tried next.
                // Mono's libgdiplus keeps the clip in pixels in every unit: there the ratio is the
                // pixels per millimetre.
                if (clipWidthAfter == clipWidthBefore && pageUnit != GraphicsUnit.Millimeter)
                {
                    // Example: DpiX 96 gives 96 / 25.4, about 3.78 pixels per millimetre.
                    ratio = (decimal)(graphics.DpiX / 25.4f);
                }
                else if (clipWidthBefore > 0 && clipWidthAfter > 0)
                {
                    // The same clip is measured in both units: 1000 units before and about 84.67
                    // mm after gives about 11.81 units per mm.
                    ratio = (decimal)(clipWidthBefore / clipWidthAfter);
                }
                else
                {
                    // The visible clip is read again only now, after the switch, for the fallback
                    // ratio.
                    var visibleClipWidthAfter = graphics.VisibleClipBounds.Width;
                    if (visibleClipWidthBefore > 0 && visibleClipWidthAfter > 0)
                    {
                        ratio = (decimal)(visibleClipWidthBefore / visibleClipWidthAfter);
                    }
                    else
                    {
                        // Neither clip gives positive widths, so no factor can be derived and the
                        // caller receives this exception.
                        throw new InvalidOperationException("Cannot Determine ratio. Graphics object does not provide sizes.");
                    }
                }
            }
            finally
            {
                graphics.PageUnit = pageUnit;
            }

            // write cache
            lock (_graphicLock)
            {
                // The cache is written apart from the measurement, so two threads may both
                // measure; the later write wins.
                _lastUsedGraphic.SetTarget(graphics);
                _lastConversionUnit = pageUnit;
                _lastRatioGraphicsToMillimeter = ratio.Value;
            }

            return _lastRatioGraphicsToMillimeter;
        }
    }
}
