/*
 * Builds an RTF document from paragraphs, tables and empty rows added in order, then writes it out
 * as one string. Each Add method takes the next number from one shared counter, and rendering
 * walks those numbers from zero, so the output keeps insertion order across the three collections.
 * RenderToString first gathers every referenced style into a font table and a color table, then
 * writes the header with page size and margins, then the body; style strings look up their font
 * and color indices in those tables, so the tables must be filled before any content is written.
 * Page size and margins default to A4 portrait with margins of about 2 cm.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using Selvolio.Common.Document.Core;

namespace Selvolio.Common.Document.Rtf
{
    public class RtfDocument
    {
        public enum PageStyle
        {
            None,
            A4Portrait,
            A4Landscape
        }

        private static int _codePage = 1200;

        private const int _defaultPageWidthInTwips = 11906;
        private const int _defaultPageHeighthInTwips = 16838;
        private const int _defaultMarginInTwips = 1134;

        /// <summary>
        /// Starts at -1 so the first added entry gets position 0; one counter serves all three
        /// collections, so each position belongs to exactly one of them.
        /// </summary>
        private int _entryCount = -1;

        private const string _fallbackFont = "Times New Roman";

        private Dictionary<int, Paragraph> _paragraphs;
        private Dictionary<int, Table> _tables;
        private List<int> _emptyRows;

        private Dictionary<string, string> _fontTable;
        private Dictionary<Color, int> _colorTable;

        /// <summary>
        /// Null means unset; the matching properties then return a freshly created default on every
        /// read, so changing a returned default instance is not kept.
        /// </summary>
        private Length? _pageWidth;
        private Length? _pageHeight;
        private Length? _leftMargin;
        private Length? _rightMargin;
        private Length? _topMargin;
        private Length? _bottomMarigin;
        private Style? _defaultStyleToUse;

        private Encoding _encoding = Encoding.GetEncoding(1252);

        public Length PageWidth { get => _pageWidth ?? Length.FromTwips(_defaultPageWidthInTwips); set => _pageWidth = value; }
        public Length PageHeight { get => _pageHeight ?? Length.FromTwips(_defaultPageHeighthInTwips); set => _pageHeight = value; }
        public Length LeftMargin { get => _leftMargin ?? Length.FromTwips(_defaultMarginInTwips); set => _leftMargin = value; }
        public Length RightMargin { get => _rightMargin ?? Length.FromTwips(_defaultMarginInTwips); set => _rightMargin = value; }
        public Length TopMargin { get => _topMargin ?? Length.FromTwips(_defaultMarginInTwips); set => _topMargin = value; }
        public Length BottomMargin { get => _bottomMarigin ?? Length.FromTwips(_defaultMarginInTwips); set => _bottomMarigin = value; }

        public Length PrintableWidth { get => PageWidth - LeftMargin - RightMargin; }

        /// <summary>
        /// When unset, each read creates a new Style with no own values, which resolves every
        /// property from the built-in default style.
        /// </summary>
        public Style? DefaultStyleToUse { get => _defaultStyleToUse ?? new Style(); set => _defaultStyleToUse = value; }

        public IEnumerable<Paragraph> AllParapraphs => _paragraphs.Values.AsEnumerable();

        public IEnumerable<Table> AllTables => _tables.Values.AsEnumerable();

        public RtfDocument() : this(PageStyle.A4Portrait)
        {
        }

        public RtfDocument(PageStyle pageStyle)
        {
            Init();

            // Only landscape changes anything: it swaps the default width and height and stores
            // them as explicit values.
            switch (pageStyle)
            {
                case PageStyle.None:
                    break;

                case PageStyle.A4Portrait:
                    break;

                case PageStyle.A4Landscape:
                    {
                        // Swap page width and height
                        Length tmp = PageWidth;
                        PageWidth = PageHeight;
                        PageHeight = tmp;
                        break;
                    }

                default:
                    break;
            }
        }

        private void Init()
        {
            _paragraphs = new Dictionary<int, Paragraph>();
            _tables = new Dictionary<int, Table>();
            _emptyRows = new List<int>();

            _fontTable = new Dictionary<string, string>();
            _colorTable = new Dictionary<Color, int>();
        }

        public void AddParagraph(Paragraph paragraph)
        {
            // Dictionary.Add cannot collide here because the counter only grows.
            this._paragraphs.Add(++this._entryCount, paragraph);
        }

        public void AddTable(Table table)
        {
            this._tables.Add(++this._entryCount, table);
        }

        public void AddEmptyRow()
        {
            this._emptyRows.Add(++this._entryCount);
        }

        public string RenderToString()
        {
            var documentBuilder = new StringBuilder();

            AddHeader(documentBuilder);
            AddBody(documentBuilder);
            AddClosing(documentBuilder);

            string documentAsContent = documentBuilder.ToString();
            return documentAsContent;
        }

        private void AddHeader(StringBuilder documentBuilder)
        {
            FillFontAndColorTable();

            // \deff0 makes font f0 the default, and FillFontAndColorTable always gives f0 to the
            // fallback font.
            documentBuilder.AppendLine($"{{\\rtf1\\ansi\\ansicpg{_codePage}\\deff0");

            documentBuilder.AppendLine(GetColorTableString());
            documentBuilder.AppendLine(GetFontTableString());
            documentBuilder.AppendLine(GetMarginString());
        }

        private void AddBody(StringBuilder documentBuilder)
        {
            // Visits every position up to the last one handed out and writes \par before all but
            // the first, so entries are separated by paragraph breaks; an empty-row entry writes
            // nothing itself and so adds just that break.
            for (var position = 0; position <= this._entryCount; position++)
            {
                if (position != 0)
                {
                    documentBuilder.AppendLine("\\par");
                }

                if (this._paragraphs.ContainsKey(position))
                {
                    AppendParagraph(documentBuilder, this._paragraphs[position]);
                    continue;
                }

                if (this._tables.ContainsKey(position))
                {
                    AppendTable(documentBuilder, this._tables[position]);
                    continue;
                }

                if (this._emptyRows.Contains(position))
                {
                    AppendEmptyRow(documentBuilder);
                    continue;
                }
            }
        }

        private void AppendParagraph(StringBuilder documentBuilder, Paragraph paragraph)
        {
            // \pard resets paragraph properties before the style is applied; a paragraph without
            // its own style uses DefaultStyleToUse.
            documentBuilder.AppendLine(@"\pard" + GetParagraphStyleString(paragraph.Style ?? DefaultStyleToUse!) + " " + EscapeString(paragraph.Content));
        }

        private void AppendTable(StringBuilder documentBuilder, Table table)
        {
            // The table derives its column widths from the printable width, the page width minus
            // both side margins.
            Length[] columnWidths = table.GetColumnWidth(this.PageWidth - LeftMargin - RightMargin).ToArray();

            string rowDefinition = @"\trowd" + @"\trgaph0" + @"\trleft0" + @"\trrh0" + @"\trkeep";
            // Half of the table's gap value is used as indent on each side of the cell text: 101
            // twips give \li50\ri50 after integer division.
            int halfHorizontalGap = table.HalfHorizontalGap.InTwips / 2;
            string leftRightIndentation = $@"\li{halfHorizontalGap}\ri{halfHorizontalGap}";

            documentBuilder.Append("{");
            foreach (var row in table.Rows)
            {
                documentBuilder.AppendLine((rowDefinition ?? ""));
                documentBuilder.Append(GetCellDefinitions(table, row, columnWidths));
                
                // A row without its own style falls back to the table's default cell style.
                Style rowStyle = row.Style ?? table.DefaultCellStyle;

                documentBuilder.AppendLine(@"\pard\intbl" + GetParagraphStyleString(rowStyle));

                // Steps by each cell's span so a spanned cell is written once; a position with no
                // cell gets an empty \cell and advances by one. GetCellDefinitions walks positions
                // the same way, which keeps the number of \cell entries equal to the number of
                // \cellx definitions.
                for (int position = 0; position < table.NumberOfColumns;)
                {
                    var cell = row.GetCellFromPosition(position);

                    // A cell's own alignment is added in front of its text unless it is None, in
                    // which case nothing is added.
                    string alignment = (cell != null) && (cell.Alignment != Style.TextAlignment.None) ? GetAlignmentString(cell.Alignment) : "";
                    documentBuilder.AppendLine(leftRightIndentation + alignment + " " + (cell != null ? EscapeString(cell.Content) : "") + @"\cell");

                    position += cell != null ? cell.ColumnSpan : 1;
                }

                documentBuilder.AppendLine(@"\row");
            }

            documentBuilder.AppendLine("}");
        }

        /// <summary>
        /// Writes the border words and the right edge for each cell of a row, walking column
        /// positions exactly as AppendTable does.
        /// </summary>
        private string GetCellDefinitions(Table table, Row row, Length[] columnWidths)
        {
            string borderDefinition = $@"\brdrs\brdrw{table.BorderWidth.InTwips}";
            // Row does not overload ==, so the first and last rows are recognised by instance.
            bool isFirstRow = row == table.Rows.FirstOrDefault();
            bool isLastRow = row == table.Rows.LastOrDefault();

            var cellDefinition = new StringBuilder();
            
            int position = 0;
            // A row's own Border replaces the table's setting entirely. Without it, the top edge
            // uses the table's Top flag on the first row and its Horizontal flag on the others,
            // and the bottom edge mirrors this with Bottom on the last row.
            var border = row.Border != null ? row.Border.Value : table.Border;
            bool showTopBorder = row.Border != null ? row.Border.Value.HasFlag(BorderLocations.Top) :
                isFirstRow && table.Border.HasFlag(BorderLocations.Top) || !isFirstRow && table.Border.HasFlag(BorderLocations.Horizontal);
            bool showBottomBorder = row.Border != null ? row.Border.Value.HasFlag(BorderLocations.Bottom) :
                isLastRow && table.Border.HasFlag(BorderLocations.Bottom) || !isLastRow && table.Border.HasFlag(BorderLocations.Horizontal);
            
            for (Cell? cell; position < table.NumberOfColumns;)
            {
                cell = row.GetCellFromPosition(position);

                int nextPosition = position + (cell != null ? cell.ColumnSpan : 1);

                bool isFirstColumn = position == 0;
                bool isLastColumn = nextPosition >= table.NumberOfColumns;

                // Left edges use the Left flag on the first cell and Vertical between cells; right
                // edges likewise use Right on the last cell, so an inner border is set on both
                // adjoining cells.
                if (isFirstColumn && border.HasFlag(BorderLocations.Left) ||
                    !isFirstColumn && border.HasFlag(BorderLocations.Vertical))
                {
                    cellDefinition.Append(@"\clbrdrl" + borderDefinition);
                }

                if (showTopBorder)
                {
                    cellDefinition.Append(@"\clbrdrt" + borderDefinition);
                }

                if (isLastColumn && border.HasFlag(BorderLocations.Right) ||
                    !isLastColumn && border.HasFlag(BorderLocations.Vertical))
                {
                    cellDefinition.Append(@"\clbrdrr" + borderDefinition);
                }

                if (showBottomBorder)
                {
                    cellDefinition.Append(@"\clbrdrb" + borderDefinition);
                }

                // \cellx takes the cell's right edge measured from the row start, so the widths of
                // all columns up to the cell's end are summed: widths 2000, 3000 and 1500 with a
                // cell spanning columns 0 and 1 give \cellx5000.
                int currentColumnWidth = columnWidths.Take(nextPosition).Sum(x => x.InTwips);
                cellDefinition.AppendLine($@"\cellx{currentColumnWidth}");

                position = nextPosition;
            }

            return cellDefinition.ToString();
        }

        private void AppendEmptyRow(StringBuilder documentBuilder)
        {
        }

        private void AddClosing(StringBuilder documentBuilder)
        {
            documentBuilder.AppendLine("}");
        }

        private string EscapeString(string incoming)
        {
            string result = EscapeControlCharacters(incoming);
            result = ReplaceNewLines(result);
            result = ReplaceCharsWithCodeLargerThan127(result);

            return result;
        }

        private string EscapeControlCharacters(string incoming)
        {
            return incoming.Replace(@"\", @"\\").Replace("{", @"\{").Replace("}", @"\}");
        }

        private string ReplaceNewLines(string incoming)
        {
            // \r\n is replaced before \n so a Windows line break does not leave a stray \r in
            // front of the \line.
            return incoming.Replace("\r\n", @"\line ").Replace("\n", @"\line ");
        }

        private string ReplaceCharsWithCodeLargerThan127(string incoming)
        {
            bool isChanged = false;
            var targetEncoding = Encoding.GetEncoding(_codePage);
            var resultBuilder = new StringBuilder();

            foreach (var ch in incoming)
            {
                var bytes = targetEncoding.GetBytes(new[] { ch });
                int charCode = 0;

                for (int i = 0; i < bytes.Length; i++)
                {
                    charCode += bytes[i] << 8 * i;
                }

                if (charCode <= 127)
                {
                    resultBuilder.Append(ch);
                }
                else
                {
                    isChanged = true;
                    resultBuilder.Append(@"\uc1\u" + charCode + ch);
                }
            }

            if (isChanged == false)
            {
                return incoming;
            }

            return resultBuilder.ToString();
        }

        private void FillFontAndColorTable()
        {
            // Both tables are rebuilt on every render, so styles added or changed since an earlier
            // render are picked up.
            _fontTable = new Dictionary<string, string>();
            _colorTable = new Dictionary<Color, int>();

            // Use a hashset to prevent doubled entries
            var allStyles = new HashSet<Style>();

            if (DefaultStyleToUse != null)
            {
                allStyles.Add(DefaultStyleToUse);
            }

            foreach(var paragraph in this._paragraphs.Values)
            {
                if(paragraph.Style != null)
                {
                    allStyles.Add(paragraph.Style);
                }
            }

            foreach(var table in this._tables.Values)
            {
                if(table.DefaultCellStyle != null)
                {
                    allStyles.Add(table.DefaultCellStyle);
                }

                foreach(var row in table.Rows)
                {
                    if (row.Style != null)
                    {
                        allStyles.Add(row.Style);
                    }
                }
            }

            // The fallback font is entered first and so always gets f0, the default font named in
            // the header.
            _fontTable.Add(_fallbackFont, "f" + _fontTable.Count.ToString());

            // Style does not override equality, so the set only drops repeated instances; repeated
            // font names and colors are filtered by the dictionary checks below.
            foreach (var style in allStyles)
            {
                // Font ids follow first appearance, and a style whose font is already listed
                // reuses its id. Later lookups go by font name and color, so a fresh default style
                // created while writing still finds the entries made for another default instance.
                if (!_fontTable.ContainsKey(style.FontName))
                {
                    _fontTable.Add(style.FontName, "f" + _fontTable.Count.ToString());
                }

                if (!_colorTable.ContainsKey(style.ForegroundColor))
                {
                    _colorTable.Add(style.ForegroundColor, _colorTable.Count);
                }
            }
        }

        private string GetFontTableString()
        {
            // FillFontAndColorTable always adds the fallback font before this runs in
            // RenderToString, so that path never reaches the throw.
            if (_fontTable.Count == 0)
            {
                throw new InvalidOperationException("No fonts given");
            }

            var fontTableBuilder = new StringBuilder();

            fontTableBuilder.Append(@"{\fonttbl");
            foreach (var entry in _fontTable)
            {
                fontTableBuilder.Append(@"{\" + entry.Value + @"\fnil\fcharset1 " + EscapeControlCharacters(entry.Key) + ";}");
            }

            fontTableBuilder.Append(@"}");

            return fontTableBuilder.ToString();
        }

        private string GetColorTableString()
        {
            var colorTableBuilder = new StringBuilder();

            colorTableBuilder.Append(@"{\colortbl");

            if (_colorTable.Count == 0)
            {
                colorTableBuilder.Append(";");
            }
            else
            {
                // The \cf index of each color is its value in _colorTable, so the written order
                // has to match those indices.
                foreach (var entry in _colorTable)
                {
                    colorTableBuilder.Append($@"\red{entry.Key.R}\green{entry.Key.G}\blue{entry.Key.B};");
                }
            }
            
            colorTableBuilder.Append("}");

            return colorTableBuilder.ToString();
        }

        private string GetMarginString()
        {
            return $@"\paperh{PageHeight.InTwips}\paperw{PageWidth.InTwips}\margl{LeftMargin.InTwips}\margr{RightMargin.InTwips}\margt{TopMargin.InTwips}\margb{BottomMargin.InTwips}";
        }

        private string GetParagraphStyleString(Style style)
        {
            if (style is null)
            {
                return @"\plain";
            }

            string alignment = GetAlignmentString(style.Alignment);
            return $@"{alignment}\sb0\sba\widctlpar\li0\ri0\slmult1\{_fontTable[style.FontName]}\fs{(int)Math.Round(2 * (style.FontSize))}\b{(style.Bold ? "" : "0")}\i{(style.Italic ? "" : "0")}\ul{(style.Underline ? "" : "none")}\cf{_colorTable[style.ForegroundColor]}";
        }

        private string GetAlignmentString(Style.TextAlignment alignment)
        {
            // None, and any value not listed, yields no control word, leaving the surrounding
            // alignment in effect.
            switch (alignment)
            {
                case Style.TextAlignment.Left:
                    return @"\ql";

                case Style.TextAlignment.Right:
                    return @"\qr";

                case Style.TextAlignment.Centered:
                    return @"\qc";

                case Style.TextAlignment.Justified:
                    return @"\qj";

                case Style.TextAlignment.None:
                default:
                    return "";
            }
        }
    }
}
