using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using Selvolio.Common.Document.Core;
using Selvolio.Common.Document.Formular;

namespace Selvolio.Common.Document.Rtf
{
    /// <summary>
    /// Describes a table with a fixed column count, its rows, and how column widths are worked out
    /// from a total width in twips.
    /// </summary>
    public class Table
    {

        public enum ColumnWidthStyle
        {
            None,
            Relative,
            Determine,
            Fixed,
            FromColumnWidths = Fixed,
            /// <summary> Widths as Determine gives them, widened in proportion until the table fills the width. </summary>
            ContentFill
        }

        /// <summary>
        /// Half of the gap between columns; it is added to every measured width so text does not
        /// touch the neighbouring column.
        /// </summary>
        readonly Length _halfHorizontalGap = Length.FromTwips(100);
        readonly Length _borderWidth = Length.FromTwips(10);



        int _numberOfColumns;



        List<Row> _allRows;

        private Style _defaultCellStyle;

        private double[] _columnWidthsRelative;

        private Length[] _fixedColumnWidths;



        public Core.Color? BorderColor { get; set; }

        public BorderLocations Border { get; set; }



        /// <summary>
        /// With no style set, the first read creates a plain Style that later reads return, so the
        /// measured fonts and the rows look up the same instance.
        /// </summary>
        public Style DefaultCellStyle
        {
            get
            {
                if (_defaultCellStyle == null)
                {
                    _defaultCellStyle = new Style();
                }
                return _defaultCellStyle;
            }
            set { _defaultCellStyle = value; }
        }

        public int NumberOfColumns
        {
            get { return _numberOfColumns; }
        }



        public IEnumerable<Row> Rows
        {
            get { return _allRows.AsEnumerable(); }
        }



        public Table(int numberOfcolumns)
        {
            _numberOfColumns = numberOfcolumns;

            _allRows = new List<Row>();
        }



        /// <summary>
        /// Returns a new Length on each call, so callers changing InTwips on the result leave the
        /// stored gap unchanged.
        /// </summary>
        public Length HalfHorizontalGap
        {
            get
            {
                return Length.FromTwips(_halfHorizontalGap.InTwips);
            }
        }

        /// <summary>
        /// Returns a new Length on each call for the same reason as HalfHorizontalGap.
        /// </summary>
        public Length BorderWidth
        {
            get
            {
                return Length.FromTwips(_borderWidth.InTwips);
            }
        }



        public string TableName { get; set; }

        public ColumnWidthStyle WidthStyle { get; set; }

        [Obsolete("Use ColumnPriorities instead!", true)]
        public int[] RowPriorities
        {
            get { return ColumnPriorities; }
            set { ColumnPriorities = value; }
        }
        public int[] ColumnPriorities { get; set; }

        [Obsolete("Use ColumnWidthsRelative instead!", true)]
        public double[] RowWidthsRelative
        {
            get { return ColumnWidthsRelative; }
            set { ColumnWidthsRelative = value; }
        }


        /// <summary>
        /// Null is allowed and makes Relative mode fall back to equal widths; otherwise there must
        /// be exactly one share per column and none negative.
        /// </summary>
        public double[] ColumnWidthsRelative
        {
            get
            {
                return _columnWidthsRelative;
            }
            set
            {
                if (value != null)
                {
                    if (value.Length != NumberOfColumns || value.Any(x => x < 0))
                        throw new ArgumentException("wrong number of elements or negative entries");
                }
                _columnWidthsRelative = value;
            }
        }

        /// <summary>
        /// Null is allowed and makes Fixed mode fall back to equal widths; an array longer than the
        /// column count is accepted and returned as it is.
        /// </summary>
        public Length[] FixedColumnWidths
        {
            get
            {
                return _fixedColumnWidths;
            }
            set
            {
                if (value != null && value.Length < NumberOfColumns)
                {
                    throw new ArgumentException("Not enough columnLength given");
                }
                _fixedColumnWidths = value;
            }
        }

        public void AddRow(Row row)
        {
            if (row == null)
                throw new ArgumentNullException("row");
            _allRows.Add(row);
        }

        /// <summary>
        /// Throws on null or a width of zero or less, so the widths from the fill loops always add
        /// up to the positive total.
        /// </summary>
        public IEnumerable<Length> GetColumnWidth(Length totalAvailableWidth)
        {
            if (totalAvailableWidth == null)
                throw new ArgumentNullException("totalAvailableWidth");
            if (totalAvailableWidth.InTwips <= 0)
                throw new ArgumentException("totalAvailableWidth must be positive");

            switch (WidthStyle)
            {
                case ColumnWidthStyle.None:
                    {
                        // equally distribute width
                        return GetEquidistantColumnWidths(totalAvailableWidth);
                    }

                case ColumnWidthStyle.Relative:
                    {
                        // distribute columns relative to each other
                        return GetRelativeColumnWidths(totalAvailableWidth);
                    }

                case ColumnWidthStyle.Determine:
                    {
                        // ordering of the columns that determines the width shrinking
                        return DetermineColumnWidths(totalAvailableWidth, ColumnPriorities);
                    }

                case ColumnWidthStyle.Fixed:
                    {
                        // user defined column widths
                        if (FixedColumnWidths == null)
                        {
                            return GetEquidistantColumnWidths(totalAvailableWidth);
                        }
                        // Fixed widths are returned as given and may not add up to
                        // totalAvailableWidth.
                        return FixedColumnWidths.AsEnumerable();
                    }

                case ColumnWidthStyle.ContentFill:
                    {
                        var widths = DetermineColumnWidths(totalAvailableWidth).ToArray();
                        if (widths.Sum(l => l.InTwips) >= totalAvailableWidth.InTwips || widths.All(l => l.InTwips == 0))
                            return widths;
                        return GetRelativeColumnWidths(totalAvailableWidth, widths.Select(l => (double)l.InTwips).ToArray());
                    }

                default:
                    return GetEquidistantColumnWidths(totalAvailableWidth);
            }
        }

        /// <summary>
        /// Sum of each column's larger minimal width from header and content, the narrowest size at
        /// which no word has to be split.
        /// </summary>
        public Length GetMinimalWidth()
        {
            Length[] maximalHeaderWidth;
            Length[] minimalHeaderWidth;
            Length[] maximalContentWidth;
            Length[] minimalContentWidth;
            GetDesiredColumnInformation(out maximalHeaderWidth, out minimalHeaderWidth, out maximalContentWidth, out minimalContentWidth);

            int[] minimalWidths = new int[NumberOfColumns];
            int[] maximalWidths = new int[NumberOfColumns];
            for (int i = 0; i < NumberOfColumns; i++)
            {
                minimalWidths[i] = Math.Max(minimalHeaderWidth[i].InTwips, minimalContentWidth[i].InTwips);
                maximalWidths[i] = Math.Max(maximalHeaderWidth[i].InTwips, maximalContentWidth[i].InTwips);
            }

            return Length.FromTwips(minimalWidths.Sum());
        }

        void CheckConsistency()
        {
            // check all row consistency
            int countRow = 0;
            foreach (var row in _allRows)
            {
                var columnCountInRow = row.Sum(cell => cell.ColumnSpan);
                countRow++;
            }
        }

        /// <summary>
        /// Valid indices from the priority list come first in the order given, then every other
        /// column in ascending order; out-of-range entries are dropped. Example: priorities {2, 9}
        /// with 4 columns give 2, 0, 1, 3.
        /// </summary>
        List<int> GetWidthAdjustmentOrder(int[] rowPriorities)
        {
            var widthCalulcationOrder = new List<int>();
            if (rowPriorities != null)
            {
                foreach (var item in rowPriorities)
                {
                    if (item >= 0 && item < NumberOfColumns)
                        widthCalulcationOrder.Add(item);
                }
            }

            for (int i = 0; i < NumberOfColumns; i++)
            {
                if (!widthCalulcationOrder.Contains(i))
                    widthCalulcationOrder.Add(i);
            }
            return widthCalulcationOrder;
        }

        /// <summary>
        /// Get the width of the columns as specied before, whether this is possible or not.
        /// If the sum of the relative width is less than the totalAvailableWidth, 
        /// space between the columns will be given so that the column sum is equal.
        /// </summary>
        /// <param name="totalAvailableWidth">Desired width of the table</param>
        IEnumerable<Length> GetRelativeColumnWidths(Length totalAvailableWidth)
        {
            if (ColumnWidthsRelative == null)
                return GetEquidistantColumnWidths(totalAvailableWidth);
            return GetRelativeColumnWidths(totalAvailableWidth, ColumnWidthsRelative);
        }

        /// <summary>
        /// Get the width of the columns as specied before, whether this is possible or not.
        /// If the sum of the relative width is less than the totalAvailableWidth, 
        /// space between the columns will be given so that the column sum is equal.
        /// </summary>
        /// <param name="totalAvailableWidth">Desired width of the table</param>
        IEnumerable<Length> GetRelativeColumnWidths(Length totalAvailableWidth, double[] rowWidthRelative)
        {
            // If all shares are zero the sum is zero and the division gives NaN widths.
            var sumColumnWidths = rowWidthRelative.Sum();
            var columnWidths = new Length[NumberOfColumns];
            for (int i = 0; i < NumberOfColumns; i++)
            {
                // Truncation can leave the total a few twips short. Example: shares 1,1,1 over
                // 1000 twips give 333 each, 999 in all.
                var width = (int)((rowWidthRelative[i] / sumColumnWidths) * totalAvailableWidth.InTwips);
                columnWidths[i] = Length.FromTwips(width);
            }

            var currentWidth = columnWidths.Sum(l => l.InTwips);
            var index = 0;
            // Hands out the missing twips one at a time, starting at column 0, until the sum
            // equals the total; 333,333,333 becomes 334,333,333.
            while (currentWidth < totalAvailableWidth.InTwips)
            {
                columnWidths[index].InTwips += 1;
                currentWidth = columnWidths.Sum(l => l.InTwips);
                index = (index + 1) % NumberOfColumns;
            }
            return columnWidths.AsEnumerable();
        }

        /// <summary>
        /// Get the width of the columns, so that all are equal to totalAvailableWidth / NumberOfColumns.
        /// </summary>
        /// <param name="totalAvailableWidth">Desired width of the table</param>
        IEnumerable<Length> GetEquidistantColumnWidths(Length totalAvailableWidth)
        {
            // Integer division; the remainder goes one twip at a time to the leftmost columns, so
            // 1000 over 3 gives 334,333,333.
            var smallWidth = totalAvailableWidth.InTwips / NumberOfColumns;
            var columnWidths = new Length[NumberOfColumns];
            for (int i = 0; i < NumberOfColumns; i++)
            {
                columnWidths[i] = Length.FromTwips(smallWidth);
            }
            var currentWidth = columnWidths.Sum(l => l.InTwips);
            var index = 0;
            while (currentWidth < totalAvailableWidth.InTwips)
            {
                columnWidths[index].InTwips += 1;
                currentWidth = columnWidths.Sum(l => l.InTwips);
                index = (index + 1) % NumberOfColumns;
            }
            return columnWidths.AsEnumerable();
        }

        /// <summary> As below, with the table's own ColumnPriorities. </summary>
        public IEnumerable<Length> DetermineColumnWidths(Length totalAvailableWidth)
        {
            return DetermineColumnWidths(totalAvailableWidth, ColumnPriorities);
        }

        /// <summary>
        /// Get the width of the columns, giving the available width to the columns in the order of their priorities
        /// </summary>
        /// <param name="totalAvailableWidth">Desired width of the table</param>
        public IEnumerable<Length> DetermineColumnWidths(Length totalAvailableWidth, int[] columnPriorities)
        {
            Length[] maximalHeaderWidth;
            Length[] minimalHeaderWidth;
            Length[] maximalContentWidth;
            Length[] minimalContentWidth;
            GetDesiredColumnInformation(out maximalHeaderWidth, out minimalHeaderWidth, out maximalContentWidth, out minimalContentWidth);

            int[] minimalWidths = new int[NumberOfColumns];
            int[] maximalWidths = new int[NumberOfColumns];
            for (int i = 0; i < NumberOfColumns; i++)
            {
                minimalWidths[i] = Math.Max(minimalHeaderWidth[i].InTwips, minimalContentWidth[i].InTwips);
                maximalWidths[i] = Math.Max(maximalHeaderWidth[i].InTwips, maximalContentWidth[i].InTwips);
            }

            var tableMinimalWidth = Length.FromTwips(minimalWidths.Sum());
            // special case: the minimal size is too big, so take the relative size of the minimal widths
            if (totalAvailableWidth < tableMinimalWidth)
            {
                return GetRelativeColumnWidths(totalAvailableWidth, minimalWidths.Select(x => (double)x).ToArray());
            }

            // Special case: the maximal size fits, so take the maximal widths
            var tableOptimalWidth = Length.FromTwips(maximalWidths.Sum());
            // Maximal widths are returned even when their sum is below the available width, so the
            // table can be narrower than requested.
            if (tableOptimalWidth < totalAvailableWidth)
            {
                return maximalWidths.Select(x => Length.FromTwips(x));
            }

            // otherwise fit the content
            var widthCalulcationOrder = GetWidthAdjustmentOrder(columnPriorities);

            var widthRemain = totalAvailableWidth.InTwips - tableMinimalWidth.InTwips;

            // Changes minimalWidths in place; the array is not used again after this point.
            var finalWidth = minimalWidths;
            // First pass fills columns only up to their widest body text, so body content is
            // served before header width.
            foreach (var index in widthCalulcationOrder)
            {
                // missing width up to the maximal content width of this column
                var contentWidth = maximalContentWidth[index].InTwips - finalWidth[index];
                if (contentWidth > 0)
                {
                    // if width remains, give it to the current column, correct widthRemain
                    var use = Math.Min(widthRemain, contentWidth);
                    finalWidth[index] += use;
                    widthRemain -= use;

                    // check if we are finished
                    if (widthRemain <= 0)
                        break;
                }
            }

            // if width is still left, give it to the columns up to their maximal width
            if (widthRemain > 0)
            {
                foreach (var index in widthCalulcationOrder)
                {
                    // missing width up to the maximal width of this column
                    var headerWidth = maximalWidths[index] - finalWidth[index];
                    if (headerWidth > 0)
                    {
                        // if width remains, give it to the current column, correct widthRemain
                        var use = Math.Min(widthRemain, headerWidth);
                        finalWidth[index] += use;
                        widthRemain -= use;

                        // check if we are finished
                        if (widthRemain <= 0)
                            break;
                    }
                }
            }


            return finalWidth.Select(x => Length.FromTwips(x));
        }

        /// <summary>
        /// Builds one font per distinct style, taken from each row's style or the default; these
        /// fonts are disposed after measuring.
        /// </summary>
        private Dictionary<Style, Font> GetAllUsedFonts()
        {
            Dictionary<Style, Font> resultingDict = new Dictionary<Style, Font>();
            foreach (var cell in this.Rows)
            {
                var theStyle = cell.Style ?? this.DefaultCellStyle;
                if (!resultingDict.ContainsKey(theStyle))
                {
                    resultingDict.Add(theStyle, theStyle.GetFont());
                }
            }
            return resultingDict;
        }

        /// <summary>
        /// Measures every single-span, non-blank cell. The widest unwrapped text gives the maximal
        /// width; the text with every space turned into a line break gives the minimal width, which
        /// is the longest word. Both are converted to Length and have the half gap added.
        /// </summary>
        private void GetDesiredColumnInformation(out Length[] maximalHeaderWidth, out Length[] minimalHeaderWidth, out Length[] maximalContentWidth, out Length[] minimalContentWidth)
        {
            var fonts = this.GetAllUsedFonts();

            var bmp = new Bitmap(2000, 2000);
            Graphics g = Graphics.FromImage(bmp);

            double[] maximalHeaderWidthPixel = new double[NumberOfColumns];
            double[] minimalHeaderWidthPixel = new double[NumberOfColumns];
            double[] maximalContentWidthPixel = new double[NumberOfColumns];
            double[] minimalContentWidthPixel = new double[NumberOfColumns];

            foreach (var row in Rows)
            {
                var font = fonts[row.Style ?? DefaultCellStyle];
                for (int j = 0; j < NumberOfColumns; j++)
                {
                    var cell = row.GetCellFromPosition(j);
                    // Cells spanning several columns are skipped, so they never affect any
                    // column's width.
                    if (cell != null && cell.ColumnSpan == 1 && !string.IsNullOrWhiteSpace(cell.Content))
                    {
                        var text = cell.Content;
                        var maximal = g.MeasureString(text, font).Width;
                        var minimal = g.MeasureString(text.Replace(" ", Environment.NewLine), font).Width;
                        if (row.IsHeader)
                        {
                            maximalHeaderWidthPixel[j] = Math.Max(maximalHeaderWidthPixel[j], maximal);
                            minimalHeaderWidthPixel[j] = Math.Max(minimalHeaderWidthPixel[j], minimal);
                        }
                        else
                        {
                            maximalContentWidthPixel[j] = Math.Max(maximalContentWidthPixel[j], maximal);
                            minimalContentWidthPixel[j] = Math.Max(minimalContentWidthPixel[j], minimal);
                        }
                    }
                }
            }

            var usedFonts = fonts.Values;
            foreach (var usedFont in usedFonts)
            {
                usedFont.Dispose();
            }

            // The DPI of the bitmap's Graphics is used to convert measured pixels to Length.
            double dpi = g.DpiX;
            maximalHeaderWidth = maximalHeaderWidthPixel.Select(w => Length.FromPixel(w, dpi) + HalfHorizontalGap).ToArray();
            minimalHeaderWidth = minimalHeaderWidthPixel.Select(w => Length.FromPixel(w, dpi) + HalfHorizontalGap).ToArray();
            maximalContentWidth = maximalContentWidthPixel.Select(w => Length.FromPixel(w, dpi) + HalfHorizontalGap).ToArray();
            minimalContentWidth = minimalContentWidthPixel.Select(w => Length.FromPixel(w, dpi) + HalfHorizontalGap).ToArray();
        }

    }
}
