/*
 * Collects drawing requests for filled backgrounds, boxed strings, rectangle outlines, polylines
 * and rotated centred strings into per-layer buckets instead of painting them at once, and
 * measures text with the same typographic string formats that are used to draw it. PerformPrints
 * replays the layers in ascending key order. Within a layer it draws backgrounds first, then boxed
 * strings, rectangles, paths and centred strings, so a background never covers text of its own
 * layer. The queuing methods ignore their Graphics argument: lengths are converted to Graphics
 * units only at replay, with the Graphics passed to PerformPrints. Replay empties the queue, so
 * each page needs its own queue-then-perform cycle.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Linq;
using Selvolio.Common.Document.Core;
using Selvolio.Common.Document.Printing.Core;
using Color = Selvolio.Common.Document.Core.Color;
using Rectangle = Selvolio.Common.Document.Core.Rectangle;

namespace Selvolio.Common.Document.Printing.Formular
{
    internal class FormularPrintHelper : IFormularPrintHelper
    {
        /// <summary>
        /// Wrap and no-wrap variants for left, right and centre alignment, built once in the
        /// constructor and shared by every queued string; GetStringFormat picks among them.
        /// </summary>
        private readonly StringFormat _formatLeft;
        private readonly StringFormat _formatRight;
        private readonly StringFormat _formatCenter;
        private readonly StringFormat _formatLeftNoWrap;
        private readonly StringFormat _formatRightNoWrap;
        private readonly StringFormat _formatCenterNoWrap;
        /// <summary>
        /// Converts Length values to and from the device units of whichever Graphics is passed in.
        /// Measuring and drawing use the same conversion, so measured sizes fit the drawn text.
        /// </summary>
        private readonly LengthConverter _converter = new LengthConverter();
        /// <summary>
        /// Keyed by layer number, and any int works, negatives included. Keys are sorted only in
        /// PerformPrints, so the order in which layers are first used does not affect the paint
        /// order.
        /// </summary>
        private Dictionary<int, PrintInfo> _printInfos = new Dictionary<int, PrintInfo>();

        public FormularPrintHelper()
        {
            // Need to use generic typographic because:
            // 1. We only need one blank before a string after a new line and not three
            // 2. We like to use the MeasureString function to measure string length (which would result in errors w/o it)
            _formatLeft = new StringFormat(StringFormat.GenericTypographic);
            // GenericTypographic sets LineLimit; clearing it lets a last line that only partly
            // fits be laid out instead of dropped.
            _formatLeft.FormatFlags &= ~StringFormatFlags.LineLimit;
            // The base format wraps; the three NoWrap variants below set the flag again on their
            // own copies.
            _formatLeft.FormatFlags &= ~StringFormatFlags.NoWrap;
            // Copying _formatLeft carries over the cleared flags, so the right and centre formats
            // differ from it only in alignment.
            _formatRight = new StringFormat(_formatLeft){ Alignment = StringAlignment.Far };
            _formatCenter = new StringFormat(_formatLeft){ Alignment = StringAlignment.Center };
            _formatLeftNoWrap = new StringFormat(_formatLeft);
            _formatLeftNoWrap.FormatFlags |= StringFormatFlags.NoWrap;
            _formatRightNoWrap = new StringFormat(_formatRight);
            _formatRightNoWrap.FormatFlags |= StringFormatFlags.NoWrap;
            _formatCenterNoWrap = new StringFormat(_formatCenter);
            _formatCenterNoWrap.FormatFlags |= StringFormatFlags.NoWrap;
        }

        /// <summary>
        /// Length.Kilometer serves as a width far beyond any page, so wrapping in effect happens
        /// only at explicit line breaks.
        /// </summary>
        public Length2D RequiredSizeRaw(Graphics graphics, string text, Font font, bool allowWordWrap, StringFormat stringFormat = null)
        {
            return RequiredSizeRaw(graphics, text, font, Length.Kilometer, allowWordWrap, stringFormat);
        }

        /// <summary>
        /// The height bound is also a kilometre, so the height is never cut off. When a
        /// stringFormat is given it overrides allowWordWrap entirely.
        /// </summary>
        public Length2D RequiredSizeRaw(Graphics graphics, string text, Font font, Length maxWidth, bool allowWordWrap, StringFormat stringFormat = null)
        {
            var size = _converter.ToGraphicsSizeF(new Length2D(maxWidth, Length.Kilometer), graphics);
            var measured = graphics.MeasureString(text, font, size, stringFormat ?? (allowWordWrap ? _formatLeft : _formatLeftNoWrap));
            return _converter.FromGraphics(measured, graphics);
        }

        /// <summary>
        /// Only records the request; the colour and rectangle are drawn when PerformPrints runs.
        /// </summary>
        public void DrawBackground(Graphics graphics, Color color, Rectangle rectangle, int layer = 0)
        {
            GetPrintInfo(layer).Backgrounds.Add(new BackgroundInfo(rectangle, color));
        }

        public void DrawRectangle(Graphics graphics, Rectangle rectangle, Length thickness, Color color, int layer = 0)
        {
            GetPrintInfo(layer).RectangleInfos.Add(new RectangleInfo(rectangle, thickness, color));
        }

        public void DrawPath(Graphics graphics, IEnumerable<Length2D> points, Length thickness, Color color, int layer = 0)
        {
            GetPrintInfo(layer).PathInfos.Add(new PathInfo(points, thickness, color));
        }
        
        /// <summary>
        /// A null stringFormat falls back to _formatLeft at draw time, and null text is stored as
        /// an empty string.
        /// </summary>
        public void DrawRawString(Graphics graphics, string rawString, Font font, Color color, Rectangle rectangle, int layer = 0, StringFormat stringFormat = null)
        {
            GetPrintInfo(layer).RawStringInfos.Add(new RawStringInfo(rawString, font, color, rectangle, stringFormat));
        }

        /// <summary>
        /// UpperLeft is treated the same as Left; any alignment other than the four listed throws
        /// NotSupportedException here, at queue time rather than at print time.
        /// </summary>
        public void DrawRawString(Graphics graphics, string rawString, Font font, Color color, Rectangle rectangle, TextAlignment textAlignment, bool allowWordWrap = true, int layer = 0)
        {
            var stringFormat = GetStringFormat(textAlignment, allowWordWrap);
            DrawRawString(graphics, rawString, font, color, rectangle, layer, stringFormat);
        }

        /// <summary>
        /// The angle is in degrees and the text rotates around center, because the drawing step
        /// translates to that point before rotating.
        /// </summary>
        public void DrawCenteredString(Graphics graphics, string text, Font font, Color color, Length2D center, float rotaionAngleInDegree = 0, int layer = 0, StringFormat stringFormat = null)
        {
            GetPrintInfo(layer).CenteredStrings.Add(new CenteredStringInfo(text, font, color, center, rotaionAngleInDegree, stringFormat));
        }

        private StringFormat GetStringFormat(TextAlignment textAlignment, bool allowWordWrap)
        {
            switch (textAlignment)
            {
                case TextAlignment.UpperLeft:
                case TextAlignment.Left:
                    return allowWordWrap ? _formatLeft : _formatLeftNoWrap;
                case TextAlignment.Right:
                    return allowWordWrap ? _formatRight : _formatRightNoWrap;
                case TextAlignment.Center:
                    return allowWordWrap ? _formatCenter : _formatCenterNoWrap;
                default:
                    throw new NotSupportedException(string.Format("TextAlignment {0} not supported", textAlignment));
            }
        }

        public void ClearPrints()
        {
            _printInfos.Clear();
        }

        /// <summary>
        /// Order matters: a higher layer paints over a lower one, and within a layer later
        /// categories paint over earlier ones.
        /// </summary>
        public void PerformPrints(Graphics graphics)
        {
            foreach (var printInfo in _printInfos.OrderBy(kvp => kvp.Key).Select(kvp => kvp.Value))
            {
                foreach (var backgroundInfo in printInfo.Backgrounds)
                {
                    Draw(graphics, backgroundInfo);
                }
                foreach (var rawStringInfo in printInfo.RawStringInfos)
                {
                    Draw(graphics, rawStringInfo);
                }
                foreach (var rectangleInfo in printInfo.RectangleInfos)
                {
                    Draw(graphics, rectangleInfo);
                }
                foreach (var pathInfo in printInfo.PathInfos)
                {
                    Draw(graphics, pathInfo);
                }
                foreach (var centeredStringInfo in printInfo.CenteredStrings)
                {
                    Draw(graphics, centeredStringInfo);
                }
            }
            // Reached only if every draw succeeds; if a draw throws, the queued items stay in
            // place until ClearPrints is called.
            ClearPrints();
        }

        private void Draw(Graphics graphics, PathInfo pathInfo)
        {
            // The thickness is converted per call, so the pen width follows the units of the
            // Graphics being printed to.
            using (var pen = new Pen(GetBrush(pathInfo.Color), (float)_converter.ToGraphics(pathInfo.Thickness, graphics)))
            {
                var points = pathInfo.Points.Select(p => _converter.ToGraphics(p, graphics)).ToArray();
                graphics.DrawLines(pen, points);
            }
        }

        private void Draw(Graphics graphics, RectangleInfo rectangleInfo)
        {
            using (var pen = new Pen(GetBrush(rectangleInfo.Color), (float)_converter.ToGraphics(rectangleInfo.Thickness, graphics)))
            {
                var rectangle = _converter.ToGraphics(rectangleInfo.Rectangle, graphics);
                graphics.DrawRectangle(pen, rectangle.X, rectangle.Y, rectangle.Width, rectangle.Height);
            }
        }

        private void Draw(Graphics graphics, RawStringInfo rawStringInfo)
        {
            var brush = GetBrush(rawStringInfo.Color);
            var rectangle = _converter.ToGraphics(rawStringInfo.Rectangle, graphics);
            // A string queued without a format is drawn with the wrapping left-aligned format.
            graphics.DrawString(rawStringInfo.Text, rawStringInfo.Font, brush, rectangle, rawStringInfo.StringFormat ?? _formatLeft);
        }

        private void Draw(Graphics graphics, BackgroundInfo backgroundInfo)
        {
            var rectangle = _converter.ToGraphics(backgroundInfo.Rectangle, graphics);
            var brush = GetBrush(backgroundInfo.Color);
            graphics.FillRectangle(brush, rectangle);
        }


        private void Draw(Graphics graphics, CenteredStringInfo centeredStringInfo)
        {
            // Moving the origin to the centre point lets DrawString at (0,0) with centred
            // alignment place the text's middle exactly on that point.
            graphics.TranslateTransform((float)_converter.ToGraphics(centeredStringInfo.Center.X, graphics), (float)_converter.ToGraphics(centeredStringInfo.Center.Y, graphics));
            // Prepending the rotation applies it in the translated space, so the text turns around
            // the centre point rather than the page origin.
            graphics.RotateTransform(centeredStringInfo.AngleInDegree, MatrixOrder.Prepend);
            try
            {
                var brush = GetBrush(centeredStringInfo.Color);
                // A copy is used so that setting the alignments below does not change the caller's
                // format or the shared GenericTypographic instance.
                using (var stringFormat = new StringFormat(centeredStringInfo.StringFormat ?? StringFormat.GenericTypographic))
                {
                    stringFormat.Alignment = StringAlignment.Center;
                    stringFormat.LineAlignment = StringAlignment.Center;

                    graphics.DrawString(centeredStringInfo.Text, centeredStringInfo.Font, brush, new PointF(), stringFormat);
                }
            }
            finally
            {
                // Undoes the rotation, then the translation, in reverse order, even if DrawString
                // throws, so later draws are not offset or rotated.
                graphics.RotateTransform(-centeredStringInfo.AngleInDegree, MatrixOrder.Prepend);
                graphics.TranslateTransform(-(float)_converter.ToGraphics(centeredStringInfo.Center.X, graphics), -(float)_converter.ToGraphics(centeredStringInfo.Center.Y, graphics));
            }
        }

        private Brush GetBrush(Color color)
        {
            // Copies the alpha, red, green and blue components one to one into a GDI+ colour.
            return new SolidBrush(System.Drawing.Color.FromArgb(color.A, color.R, color.G, color.B));
        }

        /// <summary>
        /// Creates a layer's bucket the first time that layer is used; later calls return the same
        /// instance.
        /// </summary>
        private PrintInfo GetPrintInfo(int layer)
        {
            if (!_printInfos.ContainsKey(layer))
                _printInfos[layer] = new PrintInfo();
            return _printInfos[layer];
        }


        /// <summary>
        /// One bucket per layer. The order of these lists does not set the paint order;
        /// PerformPrints does.
        /// </summary>
        private class PrintInfo
        {
            public List<CenteredStringInfo> CenteredStrings { get; } = new List<CenteredStringInfo>();
            public List<BackgroundInfo> Backgrounds { get; } = new List<BackgroundInfo>();
            public List<RawStringInfo> RawStringInfos { get; } = new List<RawStringInfo>();
            public List<RectangleInfo> RectangleInfos { get; } = new List<RectangleInfo>();
            public List<PathInfo> PathInfos { get; } = new List<PathInfo>();
        }

        private class BackgroundInfo
        {
            public Color Color { get; }
            public Rectangle Rectangle { get; }

            public BackgroundInfo(Rectangle rectangle, Color color)
            {
                Color = color;
                // The rectangle is required; the colour is stored without any check.
                Rectangle = rectangle ?? throw new ArgumentNullException(nameof(rectangle));
            }
        }

        private class RawStringInfo
        {
            public string Text { get; }
            public Rectangle Rectangle { get; }
            public Font Font { get; }
            public Color Color { get; }
            public StringFormat StringFormat { get; }

            public RawStringInfo(string text, Font font, Color color, Rectangle rectangle, StringFormat stringFormat)
            {
                // Null text becomes empty here, whereas CenteredStringInfo throws on null text.
                Text = text ?? "";
                Rectangle = rectangle ?? throw new ArgumentNullException(nameof(rectangle));
                Font = font ?? throw new ArgumentNullException(nameof(font));
                Color = color;
                StringFormat = stringFormat;
            }
        }

        private class RectangleInfo
        {
            public Rectangle Rectangle { get; }
            public Length Thickness { get; }
            public Color Color { get; }

            public RectangleInfo(Rectangle rectangle, Length thickness, Color color)
            {
                Rectangle = rectangle ?? throw new ArgumentNullException(nameof(rectangle));
                Thickness = thickness;
                Color = color;
            }
        }

        private class PathInfo
        {
            public IEnumerable<Length2D> Points { get; }
            public Length Thickness { get; }
            public Color Color { get; }

            public PathInfo(IEnumerable<Length2D> points, Length thickness, Color color)
            {
                // ToArray takes a snapshot, so later changes to the caller's sequence do not
                // affect what is drawn; a null sequence throws.
                Points = points?.ToArray() ?? throw new ArgumentNullException(nameof(points));
                Thickness = thickness;
                Color = color;
            }
        }

        private class CenteredStringInfo
        {
            public string Text { get; }
            public Font Font { get; }
            public Color Color { get; }
            public Length2D Center { get; }
            public float AngleInDegree { get; }
            public StringFormat StringFormat { get; }

            public CenteredStringInfo(string text, Font font, Color color, Length2D center, float angleInDegree, StringFormat stringFormat)
            {
                // Null text throws here, at queue time.
                Text = text ?? throw new ArgumentNullException(nameof(text));
                Font = font ?? throw new ArgumentNullException(nameof(font));
                Color = color;
                Center = center;
                AngleInDegree = angleInDegree;
                StringFormat = stringFormat;
            }
        }
    }
}
