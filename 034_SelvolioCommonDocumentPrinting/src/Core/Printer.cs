/*
 * Records drawing requests in per-layer queues instead of painting at once, and measures text for
 * layout through GDI+. Each public Draw call, with its layer number, lands in a PrintInfo for that
 * layer, and PerformPrints later replays every layer in ascending order onto a Graphics. Underline
 * and strikeout segments go to a separate list where touching segments with the same angle,
 * colour, style and thickness are joined, so contiguous segments become one line record.
 * Measurements go through dictionaries keyed on text, font and format flags, so repeated words are
 * measured once. ClearPrints empties the queues and ClearCaches empties the size and baseline
 * caches; neither method calls the other.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using Selvolio.Common.Document.Core;
using FontStyle = System.Drawing.FontStyle;
using Graphics = System.Drawing.Graphics;
using Length = Selvolio.Common.Document.Core.Length;
using Point = System.Drawing.Point;
using PointF = System.Drawing.PointF;
using Rectangle = System.Drawing.Rectangle;

[assembly: CLSCompliant(true)]
namespace Selvolio.Common.Document.Printing.Core
{
    using Core = Selvolio.Common.Document.Core;

    /// <summary>
    /// Callers lay out and queue through the IDocumentPrinter methods, then call PerformPrints for
    /// a target Graphics; queued records stay in place after PerformPrints until ClearPrints
    /// removes them.
    /// </summary>
    internal class Printer : IDocumentPrinter, IDisposable
    {
        /// <summary>
        /// Queued drawing records per layer number; a layer's PrintInfo is created on first use by
        /// the Add overloads and AddToMerge.
        /// </summary>
        private readonly Dictionary<int, PrintInfo> _printInfos = new Dictionary<int, PrintInfo>();

        /// <summary>
        /// Default format for measuring and drawing whenever a caller passes null; it is disposed
        /// in Dispose. Measuring methods copy it before adding flags, so this instance is not
        /// altered.
        /// </summary>
        private readonly StringFormat _genericTypographic = new StringFormat(StringFormat.GenericTypographic)
        {
        };

        /// <summary>
        /// Baseline offsets keyed by a string that BaseLineHeight builds from font name, size,
        /// bold/italic and format flags.
        /// </summary>
        private readonly Dictionary<string, Length> _baseLineCache = new Dictionary<string, Length>();
        private readonly LengthConverter _converter;

        /// <summary>
        /// Unbounded layout area handed to MeasureString, so text is measured on one line without
        /// wrapping to a width.
        /// </summary>
        private readonly SizeF _maximalLayoutArea = new SizeF(float.MaxValue, float.MaxValue);
        /// <summary>
        /// Measured sizes keyed by text, font and format flags; created in the constructor.
        /// </summary>
        private Dictionary<SizeCacheInfo, Length2D> _sizeCache;

        /// <summary>
        /// Font objects keyed by name, size and bold/italic only; ClearCaches leaves this
        /// dictionary untouched.
        /// </summary>
        private Dictionary<FontCacheInfo, Font> _fontCache =
          new Dictionary<FontCacheInfo, Font>(new FontCacheInfo.Comparer());

        public Printer()
        {
            _converter = new LengthConverter();
            _sizeCache = new Dictionary<SizeCacheInfo, Length2D>(new SizeCacheInfo.Comparer());
        }
        public void DrawBackground(Graphics graphics, Core.Color color, Core.Rectangle rectangle, int layer = 0)
        {
            // A fully transparent colour would paint nothing, so no record is queued for it.
            if (color.A == 0)
                return;
            Add(layer, new BackgroundInfo(rectangle, color));
        }

        public void DrawImage(Graphics graphics, Image image, Core.Rectangle rectangle, int layer = 0)
        {
            Add(layer, new ImageInfo(image, rectangle));
        }
        public void DrawLine(Graphics graphics, Core.Color color, Length2D start, Length2D end, Length thickness, LineStyle lineStyle = LineStyle.Solid, int layer = 0)
        {
            Add(layer, new LineInfo(start, end, lineStyle, thickness, color));
        }

        /// <summary>
        /// Queues no text, only the underline and strikeout segments over the space's rectangle,
        /// which can then merge with the segments of the words on either side.
        /// </summary>
        public void DrawSpace(Graphics graphics, IFontInfo fontInfo, Core.Rectangle rectangle, int layer = 0, StringFormat stringFormat = null)
        {
            if (fontInfo.FontStyle.HasFlag(Core.FontStyle.Underline))
                DrawUnderline(graphics, fontInfo, rectangle, stringFormat, layer);
            if (fontInfo.FontStyle.HasFlag(Core.FontStyle.Strikeout))
                DrawStrikeout(graphics, fontInfo, rectangle, stringFormat, layer);
        }

        public void DrawString(Graphics graphics, Word word, IFontInfo fontInfo, Core.Rectangle rectangle, int layer = 0, StringFormat stringFormat = null)
        {
            // The text record and its decoration lines are queued separately; decorations go
            // through AddToMerge, not the plain line list.
            Add(layer, new StringInfo(word.Content, fontInfo, rectangle, stringFormat));

            if (fontInfo.FontStyle.HasFlag(Core.FontStyle.Underline))
                DrawUnderline(graphics, fontInfo, rectangle, stringFormat, layer);
            if (fontInfo.FontStyle.HasFlag(Core.FontStyle.Strikeout))
                DrawStrikeout(graphics, fontInfo, rectangle, stringFormat, layer);
        }

        public void DrawCenteredString(Graphics graphics, string text, IFontInfo fontInfo, Length2D center, float rotaionAngleInDegree = 0f, int layer = 0, StringFormat stringFormat = null)
        {
            Add(layer, new CenteredStringInfo(text, fontInfo, center, rotaionAngleInDegree, stringFormat));
        }

        public Length NewLineHeight(Graphics graphics, IFontInfo fontInfo, StringFormat stringFormat = null)
        {
            // Works on a copy so that neither the caller's format nor _genericTypographic is
            // changed by the added flag. The Y of the size measured for a line break is returned
            // as the line height, and the copy's flags become part of the size cache key.
            using (var correctStringFormat = new StringFormat(stringFormat ?? _genericTypographic))
            {
                correctStringFormat.FormatFlags |= StringFormatFlags.MeasureTrailingSpaces;
                var size = RequiredSizeInternal(graphics, "\r\n", fontInfo, correctStringFormat);
                return size.Y;
            }
        }

        public Length2D WhiteSpaceSize(Graphics graphics, IFontInfo fontInfo, StringFormat stringFormat = null)
        {
            using (var correctStringFormat = new StringFormat(stringFormat ?? _genericTypographic))
            {
                // Without MeasureTrailingSpaces a lone space counts as trailing and is left out of
                // the measurement, so the flag is forced on a copy.
                correctStringFormat.FormatFlags |= StringFormatFlags.MeasureTrailingSpaces;
                return RequiredSizeInternal(graphics, " ", fontInfo, correctStringFormat);
            }
        }

        public Length2D RequiredSize(Graphics graphics, Word word, IFontInfo fontInfo, StringFormat stringFormat = null)
        {
            return RequiredSizeInternal(graphics, word.Content, fontInfo, stringFormat);
        }

        /// <summary>
        /// Baseline distance from the top of the line: the font's cell ascent, in design units,
        /// scaled by the measured line height over the design-unit line spacing. Example: ascent
        /// 1600, line spacing 2000 and a measured line height of 10 mm give 1600 * (10 mm / 2000) =
        /// 8 mm.
        /// </summary>
        public Length BaseLineHeight(Graphics graphics, IFontInfo fontInfo, StringFormat stringFormat = null)
        {
            var fontStyle = GetBasicStyle(fontInfo);
            var stringFormatFlags = (int)(stringFormat?.FormatFlags ?? 0);
            // Style is shifted by 15 bits so it cannot collide with the format flags, whose
            // defined values all lie below 0x8000. Example: bold and italic (3) give 98304, and
            // adding NoWrap (4096) gives 102400.
            string cacheString = $"{fontInfo.FontName}_{fontInfo.FontSize}_{((int)fontStyle << 15) + stringFormatFlags}";

            if (_baseLineCache.TryGetValue(cacheString, out var result))
            {
                return result;
            }
            var font = GetFont(fontInfo);
            var fontFamily = font.FontFamily;
            var ascent = fontFamily.GetCellAscent(fontStyle);
            var lineSpacing = fontFamily.GetLineSpacing(fontStyle);
            var newLineHeight = NewLineHeight(graphics, fontInfo, stringFormat);
            var actualBaseLine = ascent * (newLineHeight / lineSpacing);
            _baseLineCache.Add(cacheString, actualBaseLine);

            return actualBaseLine;
        }

        [Obsolete("Method is not supported anymore")]
        public Length2D RequiredSize(Graphics graphics, string text, IFontInfo fontInfo, Length width, StringFormat stringFormat = null)
        {
            throw new NotSupportedException("Method is not supported anymore");
        }

        /// <summary>
        /// Replays every queued record without removing it, so a second call draws the same records
        /// again unless ClearPrints runs in between. Layers go from the lowest to the highest key,
        /// so a higher layer paints over a lower one.
        /// </summary>
        public void PerformPrints(Graphics graphics)
        {
            foreach (var printInfo in _printInfos.OrderBy(kvp => kvp.Key).Select(kvp => kvp.Value))
            {
                // Within one layer the order is fixed: backgrounds, text, images, plain lines,
                // merged decoration lines, then centred text, with each later group painting over
                // the earlier ones.
                foreach (var backgroundInfo in printInfo.Backgrounds)
                {
                    Draw(graphics, backgroundInfo);
                }
                foreach (var stringInfo in printInfo.StringInfos)
                {
                    Draw(graphics, stringInfo);
                }
                foreach (var imageInfo in printInfo.ImageInfos)
                {
                    Draw(graphics, imageInfo);
                }
                foreach (var lineInfo in printInfo.LineInfos)
                {
                    Draw(graphics, lineInfo);
                }

                foreach (var lineInfo in printInfo.LineInfosToMerge)
                {
                    Draw(graphics, lineInfo);
                }

                foreach (var centeredStringInfo in printInfo.CenteredStringInfos)
                {
                    Draw(graphics, centeredStringInfo);
                }
            }
        }

        /// <summary>
        /// Drops the queued records of every layer; the measurement caches are kept.
        /// </summary>
        public void ClearPrints()
        {
            _printInfos.Clear();
        }

        /// <summary>
        /// Cache keys do not include the Graphics, so sizes measured on one Graphics are returned
        /// for any other until this runs. The font cache is not cleared.
        /// </summary>
        public void ClearCaches()
        {
            _sizeCache.Clear();
            _baseLineCache.Clear();
        }

        private Length2D RequiredSizeInternal(Graphics graphics, string text, IFontInfo fontInfo, StringFormat stringFormat = null)
        {
            // A null format is keyed with null flags but measured with _genericTypographic, so it
            // never shares an entry with an explicitly passed format.
            var searchKeyInfo = new SizeCacheInfo(text, fontInfo.FontName, fontInfo.FontSize, GetBasicStyle(fontInfo), stringFormat?.FormatFlags);
            if (_sizeCache.TryGetValue(searchKeyInfo, out var size))
            {
                return size;
            }
            // The size is measured in the Graphics' units, then turned into a Length by the
            // converter before it is cached.
            var pixelSize = graphics.MeasureString(text, GetFont(fontInfo), _maximalLayoutArea, stringFormat ?? _genericTypographic);
            var lengthSize = _converter.FromGraphics(pixelSize, graphics);
            _sizeCache.Add(searchKeyInfo, lengthSize);
            return lengthSize;
        }

        private Font GetFont(IFontInfo fontInfo)
        {
            // The same Font instance is returned for every IFontInfo with equal name, size and
            // bold/italic.
            var searchKeyInfo = new FontCacheInfo(fontInfo);
            if (!_fontCache.TryGetValue(searchKeyInfo, out var font))
            {
                font = new Font(fontInfo.FontName, fontInfo.FontSize, GetBasicStyle(fontInfo));
                _fontCache.Add(searchKeyInfo, font);
            }
            return font;
        }

        /// <summary>
        /// Keeps only bold and italic; underline and strikeout are drawn as separate line records,
        /// so fonts and cache keys ignore them.
        /// </summary>
        private static FontStyle GetBasicStyle(IFontInfo fontInfo)
        {
            var fontStyle = FontStyle.Regular;
            if (fontInfo.FontStyle.HasFlag(Core.FontStyle.Bold))
                fontStyle |= FontStyle.Bold;
            if (fontInfo.FontStyle.HasFlag(Core.FontStyle.Italic))
                fontStyle |= FontStyle.Italic;
            return fontStyle;
        }

        /// <summary>
        /// Places the underline halfway into the descent below the baseline, with design units
        /// scaled by the measured line height over the line spacing. Example: ascent 1600, descent
        /// 400, line spacing 2000 and line height 10 mm give 10 mm / 2000 * (1600 + 200) = 9 mm
        /// below the rectangle top.
        /// </summary>
        private void DrawUnderline(Graphics graphics, IFontInfo fontInfo, Core.Rectangle rectangle, StringFormat stringFormat, int layer)
        {
            var fontFamily = GetFont(fontInfo).FontFamily;
            var fontStyle = GetBasicStyle(fontInfo);
            var ascent = fontFamily.GetCellAscent(fontStyle);
            var descent = fontFamily.GetCellDescent(fontStyle);
            var lineSpacing = fontFamily.GetLineSpacing(fontStyle);
            var newLineHeight = NewLineHeight(graphics, fontInfo, stringFormat);
            var yOffsetInTarget = newLineHeight / lineSpacing * (ascent + 0.5 * descent);
            var leftUnderline = rectangle.TopLeft.TranslateY(yOffsetInTarget);
            var rightUnderline = leftUnderline.TranslateX(rectangle.Width);

            // Thickness is 5.5 % of the line height but never below 0.2 mm: a 10 mm line gives
            // 0.55 mm, while 3 mm gives 0.165 mm, which is raised to 0.2 mm.
            var thickness = Length.Max(5.5 / 100 * newLineHeight, Length.FromMillimeter(0.2));

            // Double styles are drawn thicker; Draw renders DoubleSolid as one solid line of this
            // thickness and DoubleDashed as two thinner parallel lines inside it.
            if (fontInfo.UnderlineStyle == LineStyle.DoubleSolid)
                thickness *= 1.5;
            else if (fontInfo.UnderlineStyle == LineStyle.DoubleDashed)
                thickness *= 2;

            AddToMerge(layer, new LineInfo(leftUnderline, rightUnderline, fontInfo.UnderlineStyle, thickness, fontInfo.Foreground));
        }

        private void DrawStrikeout(Graphics graphics, IFontInfo fontInfo, Core.Rectangle rectangle, StringFormat stringFormat, int layer)
        {
            var fontFamily = GetFont(fontInfo).FontFamily;
            var fontStyle = GetBasicStyle(fontInfo);
            var ascent = fontFamily.GetCellAscent(fontStyle);
            var lineSpacing = fontFamily.GetLineSpacing(fontStyle);
            var newLineHeight = NewLineHeight(graphics, fontInfo, stringFormat);
            // The strikeout sits at 70 % of the ascent below the top; with the numbers above, 10
            // mm / 2000 * 0.7 * 1600 = 5.6 mm.
            var yOffsetInTarget = newLineHeight / lineSpacing * (0.7 * ascent);
            var leftUnderline = rectangle.TopLeft.TranslateY(yOffsetInTarget);
            var rightUnderline = leftUnderline.TranslateX(rectangle.Width);

            var thickness = Length.Max(5.5 / 100 * newLineHeight, Length.FromMillimeter(0.2));

            // Unlike underlines, both double styles use the factor 1.5 here.
            if (fontInfo.StrikeoutStyle == LineStyle.DoubleSolid || fontInfo.StrikeoutStyle == LineStyle.DoubleDashed)
                thickness *= 1.5;

            AddToMerge(layer, new LineInfo(leftUnderline, rightUnderline, fontInfo.StrikeoutStyle, thickness, fontInfo.Foreground));
        }

        private Brush GetBrush(Core.Color color)
        {
            // A new solid brush is built from the four colour channels on each call.
            return new SolidBrush(System.Drawing.Color.FromArgb(color.A, color.R, color.G, color.B));
        }

        /// <summary>
        /// Plain lines from DrawLine are never merged, even when they touch.
        /// </summary>
        private void Add(int layer, LineInfo lineInfo)
        {
            if (!_printInfos.ContainsKey(layer))
                _printInfos[layer] = new PrintInfo();
            _printInfos[layer].LineInfos.Add(lineInfo);
        }

        /// <summary>
        /// Joins the new segment with the first queued segment of this layer that IsMergeable
        /// accepts, replacing it in place; otherwise the segment is appended. The joined result is
        /// not compared again against the rest of the list. Example: underlines (0,5)-(10,5) and
        /// (10,5)-(20,5) in the same style become one (0,5)-(20,5) record.
        /// </summary>
        private void AddToMerge(int layer, LineInfo lineInfo)
        {
            if (!_printInfos.ContainsKey(layer))
                _printInfos[layer] = new PrintInfo();
            var candidateForExtension = _printInfos[layer].LineInfosToMerge.FirstOrDefault(info => IsMergeable(info, lineInfo));
            if (candidateForExtension == null)
            {
                _printInfos[layer].LineInfosToMerge.Add(lineInfo);
                return;
            }
            var extendingIndex = _printInfos[layer].LineInfosToMerge.IndexOf(candidateForExtension);
            _printInfos[layer].LineInfosToMerge[extendingIndex] = Merge(_printInfos[layer].LineInfosToMerge[extendingIndex], lineInfo);
        }

        /// <summary>
        /// Points count as equal when each coordinate differs by at most 0.001 mm, bounds included,
        /// compared as decimal millimetre values.
        /// </summary>
        internal static bool IsEqualPoint(Length2D point1, Length2D point2)
        {
            System.Decimal xDif = point1.X.InMillimeter - point2.X.InMillimeter;
            if (xDif < (System.Decimal)(-0.001) || (System.Decimal)0.001 < xDif)
                return false;
            System.Decimal yDif = point1.Y.InMillimeter - point2.Y.InMillimeter;
            return (System.Decimal)(-0.001) <= yDif && yDif <= (System.Decimal)0.001;

        }

        /// <summary>
        /// Two segments merge only if one's start meets the other's end, their angles agree within
        /// 1e-6 rad, and colour channels, style and thickness are exactly equal. Parallel segments
        /// that overlap without touching ends are not merged.
        /// </summary>
        static private bool IsMergeable(LineInfo info1, LineInfo info2)
        {
            if (!(IsEqualPoint(info1.Start, info2.End) || IsEqualPoint(info1.End, info2.Start)))
                return false;
            if (System.Math.Abs(info1.AngleInRadiant - info2.AngleInRadiant) >= 1e-06)
                return false;
            if (info1.Color.A != info2.Color.A)
                return false;
            if (info1.Color.R != info2.Color.R)
                return false;
            if (info1.Color.G != info2.Color.G)
                return false;
            if (info1.Color.B != info2.Color.B)
                return false;
            if (info1.LineStyle != info2.LineStyle)
                return false;
            if (info1.Thickness != info2.Thickness)
                return false;
            return true;
        }

        /// <summary>
        /// Because LineInfo stores its endpoints in a fixed order, the joined segment runs from
        /// info1.Start to info2.End when info1 ends where info2 starts, and from info2.Start to
        /// info1.End otherwise.
        /// </summary>
        static private LineInfo Merge(LineInfo info1, LineInfo info2) // Infos have to fulfill IsMergeable
        {
            Length2D start;
            Length2D end;
            if (IsEqualPoint(info1.End, info2.Start))
            {
                start = info1.Start;
                end = info2.End;
            }
            else
            {
                start = info2.Start;
                end = info1.End;
            }
            return new LineInfo(start, end, info1.LineStyle, info1.Thickness, info1.Color);
        }

        private void Add(int layer, ImageInfo imageInfo)
        {
            if (!_printInfos.ContainsKey(layer))
                _printInfos[layer] = new PrintInfo();
            _printInfos[layer].ImageInfos.Add(imageInfo);
        }

        private void Add(int layer, StringInfo stringInfo)
        {
            if (!_printInfos.ContainsKey(layer))
                _printInfos[layer] = new PrintInfo();
            _printInfos[layer].StringInfos.Add(stringInfo);
        }

        private void Add(int layer, BackgroundInfo backgroundInfo)
        {
            if (!_printInfos.ContainsKey(layer))
                _printInfos[layer] = new PrintInfo();
            _printInfos[layer].Backgrounds.Add(backgroundInfo);
        }

        private void Add(int layer, CenteredStringInfo centeredStringInfo)
        {
            if (!_printInfos.ContainsKey(layer))
                _printInfos[layer] = new PrintInfo();
            _printInfos[layer].CenteredStringInfos.Add(centeredStringInfo);
        }

        private void Draw(Graphics graphics, LineInfo lineInfo)
        {
            var brush = GetBrush(lineInfo.Color);
            // DoubleDashed is handled separately below; every other style is one line drawn with
            // one pen, whose dash style is picked from the line style.
            if (lineInfo.LineStyle != LineStyle.DoubleDashed)
            {
                var upperPoint = _converter.ToGraphics(lineInfo.Start, graphics);
                var lowerPoint = _converter.ToGraphics(lineInfo.End, graphics);
                using (var pen = new Pen(brush, (float)_converter.ToGraphics(lineInfo.Thickness, graphics)))
                {
                    switch (lineInfo.LineStyle)
                    {
                        case LineStyle.Solid:
                        case LineStyle.DoubleSolid:
                            pen.DashStyle = System.Drawing.Drawing2D.DashStyle.Solid;
                            break;

                        case LineStyle.Dashed:
                            pen.DashStyle = System.Drawing.Drawing2D.DashStyle.Dash;
                            break;

                        case LineStyle.DashedDotted:
                            pen.DashStyle = System.Drawing.Drawing2D.DashStyle.DashDot;
                            break;

                        case LineStyle.Dotted:
                            pen.DashStyle = System.Drawing.Drawing2D.DashStyle.Dot;
                            break;

                        // Unknown styles fail only here, during PerformPrints, not when they are
                        // queued.
                        default:
                            throw new NotSupportedException($"Incompatible lineStyle {lineInfo.LineStyle}");
                    }
                    graphics.DrawLine(pen, upperPoint, lowerPoint);
                }
            }
            else
            {
                // DoubleDashed becomes two lines each 40 % as thick, shifted up and down by 30 %
                // of the thickness, so their outer edges span the full thickness. Example: a 1 mm
                // thickness gives two 0.4 mm lines centred 0.3 mm above and below, leaving a 0.2
                // mm gap between them.
                var smallerThickness = lineInfo.Thickness * 0.4;
                var gap = 0.5 * (lineInfo.Thickness - smallerThickness);
                var upperStartPoint = lineInfo.Start.TranslateY(-gap);
                var upperEndPoint = lineInfo.End.TranslateY(-gap);
                var lowerStartPoint = lineInfo.Start.TranslateY(+gap);
                var lowerEndPoint = lineInfo.End.TranslateY(+gap);
                using (var pen = new Pen(brush, (float)_converter.ToGraphics(smallerThickness, graphics)))
                {
                    graphics.DrawLine(pen, _converter.ToGraphics(upperStartPoint, graphics), _converter.ToGraphics(upperEndPoint, graphics));
                    graphics.DrawLine(pen, _converter.ToGraphics(lowerStartPoint, graphics), _converter.ToGraphics(lowerEndPoint, graphics));
                }
            }
        }

        private void Draw(Graphics graphics, ImageInfo imageInfo)
        {
            var rectangle = _converter.ToGraphics(imageInfo.Rectangle, graphics);
            // The image is scaled to fill the converted rectangle.
            graphics.DrawImage(imageInfo.Image, rectangle);
        }

        private void Draw(Graphics graphics, StringInfo stringInfo)
        {
            var font = GetFont(stringInfo.FontInfo);
            var brush = GetBrush(stringInfo.FontInfo.Foreground);
            var topLeft = _converter.ToGraphics(stringInfo.Rectangle.TopLeft, graphics);
            // Only the rectangle's top-left corner is used: the text is drawn from that point and
            // is not wrapped or clipped to the rectangle's size.
            graphics.DrawString(stringInfo.Text, font, brush, topLeft, stringInfo.StringFormat ?? _genericTypographic);
        }

        private void Draw(Graphics graphics, BackgroundInfo backgroundInfo)
        {
            var rectangle = _converter.ToGraphics(backgroundInfo.Rectangle, graphics);
            var brush = GetBrush(backgroundInfo.Color);
            graphics.FillRectangle(brush, rectangle);
        }

        private void Draw(Graphics graphics, CenteredStringInfo centeredStringInfo)
        {
            // Moves the origin to the centre, then prepends the rotation so the text turns about
            // that centre; the text is drawn at the new origin, centred on both axes.
            graphics.TranslateTransform((float)_converter.ToGraphics(centeredStringInfo.Center.X, graphics), (float)_converter.ToGraphics(centeredStringInfo.Center.Y, graphics));
            graphics.RotateTransform(centeredStringInfo.AngleInDegree, System.Drawing.Drawing2D.MatrixOrder.Prepend);
            try
            {
                var font = GetFont(centeredStringInfo.FontInfo);
                var brush = GetBrush(centeredStringInfo.FontInfo.Foreground);
                // Falls back to GenericTypographic, not _genericTypographic, and works on a copy
                // so that setting both alignments leaves the source format unchanged.
                using (var correctStringFormat = new StringFormat(centeredStringInfo.StringFormat ?? StringFormat.GenericTypographic))
                {
                    correctStringFormat.Alignment = StringAlignment.Center;
                    correctStringFormat.LineAlignment = StringAlignment.Center;
                    graphics.DrawString(centeredStringInfo.Text, font, brush, new PointF(0, 0), correctStringFormat);
                }
            }
            finally
            {
                // Undoes the rotation and then the translation in the finally block, so the
                // Graphics transform is restored even when drawing throws.
                graphics.RotateTransform(-centeredStringInfo.AngleInDegree, System.Drawing.Drawing2D.MatrixOrder.Prepend);
                graphics.TranslateTransform(-(float)_converter.ToGraphics(centeredStringInfo.Center.X, graphics), -(float)_converter.ToGraphics(centeredStringInfo.Center.Y, graphics));
            }
        }

        public void Dispose()
        {
            _genericTypographic.Dispose();
        }

        /// <summary>
        /// A null image or rectangle throws at queue time in DrawImage, not later in PerformPrints.
        /// </summary>
        private class ImageInfo
        {
            public ImageInfo(Image image, Core.Rectangle rectangle)
            {
                Image = image ?? throw new ArgumentNullException(nameof(image));
                Rectangle = rectangle ?? throw new ArgumentNullException(nameof(rectangle));
            }

            public Image Image { get; }

            public Core.Rectangle Rectangle { get; }
        }

        /// <summary>
        /// Segment record whose endpoints are stored in a fixed order, so Merge can match one
        /// segment's End with another's Start whichever direction the caller gave.
        /// </summary>
        private class LineInfo
        {
            public LineInfo(Length2D start, Length2D end, LineStyle lineStyle, Length thickness, Core.Color color)
            {
                LineStyle = lineStyle;
                Thickness = thickness;
                Color = color;
                // Start is the point with the smaller Y, or for equal Y the one with the smaller
                // X; (20,5)-(0,5) is stored as Start (0,5) and End (20,5).
                if (start.Y < end.Y || (start.Y == end.Y && start.X <= end.X))
                {
                    Start = start;
                    End = end;
                }
                else
                {
                    Start = end;
                    End = start;
                }
                var deltaY = end.Y - start.Y;
                var deltaX = end.X - start.X;
                // The angle comes from the slope, which swapping the points does not change. Lines
                // whose horizontal extent is under Length.Nano get π/2 instead of a division by a
                // near-zero width.
                AngleInRadiant = deltaX.Abs < Length.Nano ? Math.PI / 2 : Math.Atan((double)(deltaY / deltaX));
            }
            public Length2D Start { get; }

            public Length2D End { get; }

            public LineStyle LineStyle { get; }
            public Length Thickness { get; }

            public Core.Color Color { get; }

            public double AngleInRadiant { get; }
        }

        /// <summary>
        /// StringFormat may be null; Draw then falls back to _genericTypographic.
        /// </summary>
        private class StringInfo
        {
            public StringInfo(string text, IFontInfo fontInfo, Core.Rectangle rectangle, StringFormat stringFormat)
            {
                Text = text ?? throw new ArgumentNullException(nameof(text));
                Rectangle = rectangle ?? throw new ArgumentNullException(nameof(rectangle));
                FontInfo = fontInfo ?? throw new ArgumentNullException(nameof(fontInfo));
                StringFormat = stringFormat;
            }

            public string Text { get; }
            public Core.Rectangle Rectangle { get; }
            public IFontInfo FontInfo { get; }
            public StringFormat StringFormat { get; }
        }

        private class BackgroundInfo
        {
            public BackgroundInfo(Core.Rectangle rectangle, Core.Color color)
            {
                Color = color;
                Rectangle = rectangle ?? throw new ArgumentNullException(nameof(rectangle));
            }

            public Core.Color Color { get; }

            public Core.Rectangle Rectangle { get; }
        }

        private class CenteredStringInfo
        {
            public CenteredStringInfo(string text, IFontInfo fontInfo, Length2D center, float angleInDegree, StringFormat stringFormat)
            {
                Text = text ?? throw new ArgumentNullException(nameof(text));
                FontInfo = fontInfo ?? throw new ArgumentNullException(nameof(fontInfo));
                Center = center;
                AngleInDegree = angleInDegree;
                StringFormat = stringFormat;
            }

            public string Text { get; }
            public IFontInfo FontInfo { get; }

            public Length2D Center { get; }
            public float AngleInDegree { get; }
            public StringFormat StringFormat { get; }
        }

        /// <summary>
        /// The queued records of one layer, one list per kind; PerformPrints draws the lists in a
        /// fixed order that differs from their declaration order.
        /// </summary>
        private class PrintInfo
        {
            public List<BackgroundInfo> Backgrounds { get; } = new List<BackgroundInfo>();
            public List<ImageInfo> ImageInfos { get; } = new List<ImageInfo>();
            public List<StringInfo> StringInfos { get; } = new List<StringInfo>();
            public List<LineInfo> LineInfos { get; } = new List<LineInfo>();
            /// <summary>
            /// Decoration segments are kept apart from LineInfos so that only they are joined by
            /// AddToMerge.
            /// </summary>
            public List<LineInfo> LineInfosToMerge { get; } = new List<LineInfo>();
            public List<CenteredStringInfo> CenteredStringInfos { get; } = new List<CenteredStringInfo>();
        }
        /// <summary>
        /// Key for _sizeCache; the Graphics is not part of it.
        /// </summary>
        private class SizeCacheInfo
        {
            public SizeCacheInfo(string text, string fontName, float fontSize, FontStyle basicStyle, StringFormatFlags? stringFormatFlags)
            {
                Text = text ?? throw new ArgumentNullException(nameof(text));
                FontName = fontName ?? throw new ArgumentNullException(nameof(fontName));
                FontSize = fontSize;
                BasicStyle = basicStyle;
                StringFormatFlags = stringFormatFlags;
            }

            public string Text { get; }
            public string FontName { get; }
            public float FontSize { get; }
            public FontStyle BasicStyle { get; }
            public StringFormatFlags? StringFormatFlags { get; }

            public class Comparer : IEqualityComparer<SizeCacheInfo>
            {
                public bool Equals(SizeCacheInfo x, SizeCacheInfo y)
                {
                    if (ReferenceEquals(x, y))
                        return true;
                    if (x == null || y == null)
                        return false;

                    // Text and font name are compared ordinally and the size exactly as a float,
                    // so 10f and 10.0001f are separate entries.
                    return string.Equals(x.Text, y.Text, StringComparison.Ordinal) &&
                           string.Equals(x.FontName, y.FontName, StringComparison.Ordinal) &&
                           x.FontSize == y.FontSize &&
                           x.BasicStyle == y.BasicStyle &&
                           x.StringFormatFlags == y.StringFormatFlags;
                }

                public int GetHashCode(SizeCacheInfo obj)
                {
                    // The hash is built from the same five fields as Equals through an anonymous
                    // type, so equal keys always hash alike.
                    return new { obj.Text, obj.FontName, obj.FontSize, obj.BasicStyle, obj.StringFormatFlags }.GetHashCode();
                }
            }
        }
        /// <summary>
        /// Key for _fontCache; the colour and underline or strikeout settings of IFontInfo are left
        /// out, so all such variants share one Font.
        /// </summary>
        private class FontCacheInfo
        {
            public FontCacheInfo(IFontInfo fontInfo)
            {
                FontName = fontInfo.FontName;
                FontSize = fontInfo.FontSize;
                BasicStyle = GetBasicStyle(fontInfo);
            }

            public string FontName { get; }
            public float FontSize { get; }
            public FontStyle BasicStyle { get; }

            public class Comparer : IEqualityComparer<FontCacheInfo>
            {
                public bool Equals(FontCacheInfo x, FontCacheInfo y)
                {
                    if (ReferenceEquals(x, y))
                        return true;
                    if (x == null || y == null)
                        return false;

                    return string.Equals(x.FontName, y.FontName, StringComparison.Ordinal) && x.FontSize == y.FontSize && x.BasicStyle == y.BasicStyle;
                }

                public int GetHashCode(FontCacheInfo obj)
                {
                    return new { obj.FontName, obj.FontSize, obj.BasicStyle }.GetHashCode();
                }
            }
        }
    }
}
