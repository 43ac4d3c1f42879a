/*
 * Builds an in-memory document tree whose root Document owns a header and a footer made of
 * floating cells, a body holding an ordered list of parts, and an optional signet image. Every
 * node derives from WriteableDocumentPart, which gives it a Parent link, margins, padding and one
 * formatting property object per attribute from PropertyFactory. Parts are either created already
 * attached, through the Add methods of a body, floating container or table row, or created
 * detached by the static Create methods and attached later, when the adopting container sets their
 * Parent. Table rows stay fully covered by cells: columns without explicit content hold implicit
 * empty cells, explicit cells replace them, and removing an explicit cell restores them.
 */
namespace Selvolio.Common.Document.Document.Implementation
{
    using System;
    using System.Collections.Generic;
    using System.Drawing;
    using System.Drawing.Imaging;
    using System.IO;
    using System.Linq;

    using Core;
    using Properties;

    using Color = Core.Color;
    using FontStyle = Core.FontStyle;

    /// <summary>
    /// Public entry point for building parts from outside the nested private types; apart from
    /// CreateDocument, each Create method returns a part whose Parent is null until a container
    /// adopts it.
    /// </summary>
    internal static class DocumentFactory
    {
        /// <summary>
        /// Values that SetDefaultProperties writes with ValueSource.Absolute into the root
        /// document's own property objects.
        /// </summary>
        private const float _defaultFontSize = 10;
        private const string _defaultFontName = "Arial";
        private const FontStyle _defaultFontStyle = FontStyle.Regular;
        private const LineStyle _defaultUnderlineStyle = LineStyle.Single;
        private const LineStyle _defaultStrikeoutStyle = LineStyle.Single;
        private const TextAlignment _defaultTextAlignment = TextAlignment.Left;
        private const double _defaultLineSpacing = 1;

        private static readonly Color _defaultForeground = Color.Black;
        private static readonly Color _defaultBackground = default(Color);
        /// <summary>
        /// Half of one inch, that is 12.7 mm.
        /// </summary>
        private static readonly Length _defaultDefaultTabulator = 0.5 * Length.FromInch(1);

        /// <summary>
        /// Table border defaults: a 0.2 mm black line with BorderLocations.None, which is the value
        /// a new table's Border starts with.
        /// </summary>
        private static readonly Length _defaultBorderThickness = Length.FromMillimeter(0.2);
        private static readonly Color _defaultBorderColor = Color.Black;
        private static readonly BorderLocations _defaultBorderLocation = BorderLocations.None;

        /// <summary>
        /// Initial watermark text and size for DocumentSettings; ShowWatermark itself starts false.
        /// </summary>
        private const string _defaultWatermark = "Abschrift";
        private const float _defaultWatermarkFontSize = 100f;

        /// <summary>
        /// Initial value of MaximalFontsizeReduction; the companion flag PerformFontsizeCorrection
        /// starts true.
        /// </summary>
        private const float _defaultMaximalFontsizeReduction = 10;

        /// <summary>
        /// The returned root already has its default properties, header, footer and body in place.
        /// </summary>
        public static IDocument CreateDocument()
        {
            return new Document();
        }

        /// <summary>
        /// Detached container; FloatContainer.Add and TableRow.Add attach it and set its Parent
        /// through Cell.SetContent.
        /// </summary>
        public static ITextContainer CreateTextContainer()
        {
            return new TextContainer(null);
        }

        public static IParagraph CreateParagraph()
        {
            return new Paragraph(null);
        }

        /// <summary>
        /// The file is loaded and re-encoded as PNG; desiredSize must be positive on both axes or
        /// the Image constructor throws.
        /// </summary>
        public static IImage CreateImage(string file, Length2D desiredSize)
        {
            return new Image(file, desiredSize, null);
        }

        public static IImage CreateImage(System.Drawing.Image image, Length2D desiredSize)
        {
            return new Image(image, desiredSize, null);
        }

        /// <summary>
        /// Keeps a copy of the bytes exactly as given, with no decoding or re-encoding.
        /// </summary>
        public static IImage CreateImage(byte[] rawData, Length2D desiredSize)
        {
            return new Image(rawData, desiredSize, null);
        }

        public static IPageNumber CreatePageNumber()
        {
            return new PageNumber(null);
        }

        /// <summary>
        /// A columnCount below 1 makes the Table constructor throw ArgumentException.
        /// </summary>
        public static ITable CreateTable(int columnCount)
        {
            return new Table(columnCount, null);
        }

        public static IEmpty CreateEmpty()
        {
            return new Empty(null);
        }

        /// <summary>
        /// Base of floating and table cells: wraps exactly one content part of type TContent
        /// together with its alignment inside the cell. Content starts null and is set once through
        /// SetContent; IsEmpty reads Content.IsEmpty, so it needs SetContent to have run first.
        /// </summary>
        private abstract class Cell<TContent> : WriteableDocumentPart, ICell<TContent>
            where TContent : IDocumentPart
        {
            public Cell(IDocumentPartBase parent)
                : base(parent)
            { }

            /// <summary>
            /// Only SetContent writes this, through the private setter.
            /// </summary>
            public TContent Content { get; private set; }

            public Alignment VerticalContentAlignment { get; set; }

            public Alignment HorizontalContentAlignment { get; set; }

            public override bool IsEmpty
            {
                get
                {
                    return Content.IsEmpty;
                }
            }

            public override IEnumerable<IDocumentPartBase> Children
            {
                get
                {
                    // The single content part is the cell's only child.
                    return new IDocumentPart[] { Content };
                }
            }

            /// <summary>
            /// Explicit implementation that exposes the typed content through the non-generic ICell
            /// view.
            /// </summary>
            IDocumentPart ICell.Content
            {
                get
                {
                    return Content;
                }
            }

            /// <summary>
            /// Stores the content and points its Parent at this cell, which matters for parts built
            /// elsewhere and handed in through Add&lt;TContent&gt;. A second call throws, so a
            /// cell's content is never swapped; replacing it means removing the cell and adding a
            /// new one.
            /// </summary>
            internal void SetContent(TContent content)
            {
                if (Content != null)
                {
                    throw new InvalidOperationException("content can only be set once");
                }

                Content = content;
                content.Parent = this;
            }

            public override string ToString()
            {
                return string.Format("Cell({0})", Content);
            }
        }

        /// <summary>
        /// Root of the tree. Its constructor has no base call, so the parameterless
        /// WriteableDocumentPart constructor runs and Parent stays null. In this file it is the
        /// only part that calls SetDefaultProperties, and its Add methods forward to the body.
        /// </summary>
        private class Document : WriteableDocumentPart, IDocument
        {
            /// <summary>
            /// Each document gets its own margins, settings and metadata objects, created with the
            /// instance.
            /// </summary>
            public PaperMargins PaperMargins { get; } = new PaperMargins();

            public IDocumentSettings Settings { get; } = new DocumentSettings();

            public IMetadata Metadata { get; } = new Metadata();

            public Document()
            {
                // Runs before the children are made; header, footer and body each receive this
                // document as Parent, so GetParentDocument on any attached part ends here.
                SetDefaultProperties();

                Header = new FloatContainer(this);
                Footer = new FloatContainer(this);
                Body = new DocumentBody(this);
            }

            public ShowInDocument ShowHeader { get; set; }

            public IFloatContainer Header { get; }

            public ShowInDocument ShowFooter { get; set; }

            public IFloatContainer Footer { get; }

            public IDocumentBody Body { get; }

            /// <summary>
            /// Pass-through to Settings, so setting either one keeps both in agreement.
            /// </summary>
            public bool UseEvenOddPaging
            {
                get
                {
                    return Settings.UseEvenOddPaging;
                }
                set
                {
                    Settings.UseEvenOddPaging = value;
                }
            }

            /// <summary>
            /// Only the body counts: a document whose header, footer or signet has content but
            /// whose body is empty still reports empty.
            /// </summary>
            public override bool IsEmpty
            {
                get
                {
                    return Body.IsEmpty;
                }
            }

            /// <summary>
            /// Null until an AddSignet overload runs; PrintSignet is derived from it.
            /// </summary>
            public IImage Signet { get; private set; }

            /// <summary>
            /// Replaces any previous signet; the new image is created with the document as Parent.
            /// </summary>
            public IImage AddSignet(string file, Length2D desiredSize)
            {
                Signet = new Image(file, desiredSize, this);
                return Signet;
            }

            public IImage AddSignet(System.Drawing.Image image, Length2D desiredSize)
            {
                Signet = new Image(image, desiredSize, this);
                return Signet;
            }

            /// <summary>
            /// Adopts an image made elsewhere, for example by CreateImage, and makes the document
            /// its Parent.
            /// </summary>
            public void AddSignet (IImage image)
            {
                Signet = image;
                image.Parent = this;
            }

            /// <summary>
            /// Only drops the reference; the image object itself is left as it is.
            /// </summary>
            public void RemoveSignet()
            {
                Signet = null;
            }

            public bool PrintSignet => Signet != null;

            public override IEnumerable<IDocumentPartBase> Children
            {
                get
                {
                    // The signet is a fourth child only while PrintSignet is true; body comes
                    // first, then header and footer.
                    return PrintSignet ? new IDocumentPartBase[] { Body, Header, Footer, Signet } : new IDocumentPartBase[] { Body, Header, Footer };
                }
            }

            /// <summary>
            /// Forwards to the body, so the new paragraph's Parent is the body rather than the
            /// document.
            /// </summary>
            public IParagraph AddParagraph()
            {
                return Body.AddParagraph();
            }

            public ITable AddTable(int columnCount)
            {
                return Body.AddTable(columnCount);
            }

            public IImage AddImage(string file, Length2D desiredSize)
            {
                return Body.AddImage(file, desiredSize);
            }

            public IImage AddImage(System.Drawing.Image image, Length2D desiredSize)
            {
                return Body.AddImage(image, desiredSize);
            }

            public IPageBreak AddPageBreak()
            {
                return Body.AddPageBreak();
            }

            public void Add(IDocumentPart documentPart)
            {
                Body.Add(documentPart);
            }
        }

        /// <summary>
        /// Settings bag in which watermark display and even/odd paging start off and font size
        /// correction starts on.
        /// </summary>
        private class DocumentSettings : IDocumentSettings
        {
            public bool ShowWatermark { get; set; }

            public bool UseEvenOddPaging { get; set; }

            public string Watermark { get; set; } = _defaultWatermark;

            public float WatermarkFontSize { get; set; } = _defaultWatermarkFontSize;

            public bool PerformFontsizeCorrection { get; set; } = true;

            public float MaximalFontsizeReduction { get; set; } = _defaultMaximalFontsizeReduction;
        }

        /// <summary>
        /// Content that always reports empty and has no children; table rows use it for implicit
        /// cells and for AddEmpty.
        /// </summary>
        private class Empty : WriteableDocumentPart, IEmpty
        {
            public Empty(IDocumentPartBase parent)
                : base(parent)
            { }

            public override bool IsEmpty
            {
                get
                {
                    return true;
                }
            }

            public override IEnumerable<IDocumentPartBase> Children
            {
                get
                {
                    return Enumerable.Empty<IDocumentPartBase>();
                }
            }
        }

        /// <summary>
        /// Header or footer content kept as cells in the order they were added. Each Add method
        /// first creates and appends a cell with the requested alignments, then puts content into
        /// it; content built here gets the cell as Parent.
        /// </summary>
        private class FloatContainer : WriteableDocumentPart, IFloatContainer
        {
            private readonly LinkedList<IFloatingCell> _cells = new LinkedList<IFloatingCell>();

            public FloatContainer(IDocumentPartBase parent)
                : base(parent)
            {
                // A container must belong to something; in this file only Document creates them,
                // passing itself.
                if (parent == null)
                {
                    throw new ArgumentNullException("parent");
                }
            }

            public IEnumerable<IFloatingCell> Cells
            {
                get
                {
                    // Select wraps the list so callers get a lazy sequence rather than the
                    // LinkedList itself and cannot add or remove cells through it.
                    return _cells.Select(x => x);
                }
            }

            public override bool IsEmpty
            {
                get
                {
                    // True for a container with no cells, since All over an empty sequence is
                    // true.
                    return _cells.All(c => c.IsEmpty);
                }
            }

            public override IEnumerable<IDocumentPartBase> Children
            {
                get
                {
                    return Cells;
                }
            }

            /// <summary>
            /// The text container is created with the cell as Parent and then receives one text run
            /// holding content; with the default empty string the cell reports IsEmpty.
            /// </summary>
            public IFloatingCell<ITextContainer> AddText(Alignment horiziontalAlignment, Alignment verticalAlignment, string content = "")
            {
                FloatingCell<ITextContainer> cell = AddCellInternal<ITextContainer>(horiziontalAlignment, verticalAlignment);

                cell.SetContent(new TextContainer(cell));
                cell.Content.AddText(content);

                return cell;
            }

            public IFloatingCell<ITable> AddTable(Alignment horiziontalAlignment, Alignment verticalAlignment, int columnCount)
            {
                FloatingCell<ITable> cell = AddCellInternal<ITable>(horiziontalAlignment, verticalAlignment);
                cell.SetContent(new Table(columnCount, cell));
                return cell;
            }

            public IFloatingCell<IImage> AddImage(Alignment horiziontalAlignment, Alignment verticalAlignment,
                                                  string file, Length2D desiredSize)
            {
                FloatingCell<IImage> cell = AddCellInternal<IImage>(horiziontalAlignment, verticalAlignment);
                cell.SetContent(new Image(file, desiredSize, cell));
                return cell;
            }

            public IFloatingCell<IImage> AddImage(Alignment horiziontalAlignment, Alignment verticalAlignment,
                                                  System.Drawing.Image image, Length2D desiredSize)
            {
                FloatingCell<IImage> cell = AddCellInternal<IImage>(horiziontalAlignment, verticalAlignment);
                cell.SetContent(new Image(image, desiredSize, cell));
                return cell;
            }

            public IFloatingCell<IPageNumber> AddPageNumber(Alignment horiziontalAlignment, Alignment verticalAlignment)
            {
                FloatingCell<IPageNumber> cell = AddCellInternal<IPageNumber>(horiziontalAlignment, verticalAlignment);
                cell.SetContent(new PageNumber(cell));

                return cell;
            }

            /// <summary>
            /// Adopts a part built elsewhere; SetContent makes the new cell its Parent.
            /// </summary>
            public IFloatingCell<TContent> Add<TContent>(TContent content, Alignment horiziontalAlignment,
                                                            Alignment verticalAlignment) where TContent : IDocumentPart
            {
                FloatingCell<TContent> cell = AddCellInternal<TContent>(horiziontalAlignment, verticalAlignment);
                cell.SetContent(content);

                return cell;
            }

            /// <summary>
            /// Removes by equality from the list; a cell that is not in this container is ignored.
            /// </summary>
            public void RemoveCell(IFloatingCell cell)
            {
                _cells.Remove(cell);
            }

            /// <summary>
            /// Shared first half of every Add: creates the cell with this container as Parent, sets
            /// both alignments and appends it. The caller sets the content afterwards, so the cell
            /// briefly sits in the list without content.
            /// </summary>
            private FloatingCell<TContent> AddCellInternal<TContent>(Alignment horiziontalAlignment, Alignment verticalAlignment)
                where TContent : IDocumentPart
            {
                FloatingCell<TContent> cell = new FloatingCell<TContent>(this);

                cell.HorizontalContentAlignment = horiziontalAlignment;
                cell.VerticalContentAlignment = verticalAlignment;

                _cells.AddLast(cell);
                return cell;
            }
        }

        private class FloatingCell<TContent> : Cell<TContent>, IFloatingCell<TContent>
            where TContent : IDocumentPart
        {
            public FloatingCell(IDocumentPartBase parent)
                : base(parent)
            { }
        }

        /// <summary>
        /// Stores a picture as a byte array. The file and System.Drawing constructors redraw the
        /// source onto a 32-bit ARGB bitmap of the same pixel size and keep its PNG encoding, while
        /// the byte-array constructor keeps the given bytes unchanged. DesiredSize is fixed at
        /// construction and must be positive on both axes; MinimalSize can be set later within it.
        /// </summary>
        private class Image : WriteableDocumentPart, IImage
        {
            private Length2D _minimalSize;
            private byte[] _rawData;

            public bool ForceAspectRatio { get; set; } = true;

            public Image(string file, Length2D desiredSize, IDocumentPartBase parent)
                : base(parent)
            {
                // Checked before the file is opened, so a bad size throws without reading the
                // file.
                if (desiredSize.X <= Length.Zero || desiredSize.Y <= Length.Zero)
                {
                    throw new ArgumentException("desiredSize must have positive extends");
                }

                DesiredSize = desiredSize;
                // The loaded image is disposed once AddImage has encoded its own copy, releasing
                // the file.
                using (System.Drawing.Image image = System.Drawing.Image.FromFile(file))
                {
                    AddImage(image);
                }
            }

            public Image(System.Drawing.Image image, Length2D desiredSize, IDocumentPartBase parent)
                : base(parent)
            {
                if (image == null)
                {
                    throw new ArgumentNullException("image");
                }

                if (desiredSize.X <= Length.Zero || desiredSize.Y <= Length.Zero)
                {
                    throw new ArgumentException("desiredSize must have positive extends");
                }

                DesiredSize = desiredSize;
                AddImage(image);
            }

            internal Image(byte[] rawData, Length2D desiredSize, IDocumentPartBase parent)
                : base(parent)
            {
                if (rawData == null)
                {
                    throw new ArgumentNullException("rawData");
                }

                if (desiredSize.X <= Length.Zero || desiredSize.Y <= Length.Zero)
                {
                    throw new ArgumentException("desiredSize must have positive extends");
                }

                DesiredSize = desiredSize;

                // Copied so that later changes to the caller's array do not reach this image.
                _rawData = new byte[rawData.Length];
                rawData.CopyTo(_rawData, 0);
            }

            public Length2D DesiredSize { get; }

            public Length2D MinimalSize
            {
                get
                {
                    return _minimalSize;
                }
                // Each axis must be at least zero and at most the matching DesiredSize axis; for a
                // desired size of 50 × 30 mm, 40 × 30 mm is accepted while 60 × 10 mm throws
                // because X is too large.
                set
                {
                    if (value.X < Length.Zero || value.Y < Length.Zero)
                    {
                        throw new ArgumentException("MinimalSize cannot have negative extend.");
                    }
                    if (value.X > DesiredSize.X || value.Y > DesiredSize.Y)
                    {
                        throw new ArgumentException("MinimalSize must not be larger than DesiredSize.");
                    }
                    _minimalSize = value;
                }
            }

            public Alignment HorizontalAlignment { get; set; }

            public override bool IsEmpty
            {
                get
                {
                    return false;
                }
            }

            public override IEnumerable<IDocumentPartBase> Children
            {
                get
                {
                    return Enumerable.Empty<IDocumentPartBase>();
                }
            }

            /// <summary>
            /// Returns a fresh copy on each call, so callers cannot alter the stored bytes.
            /// </summary>
            public byte[] AsRawData()
            {
                byte[] rawDataCopy = new byte[_rawData.Length];
                _rawData.CopyTo(rawDataCopy, 0);

                return rawDataCopy;
            }

            /// <summary>
            /// Decodes the stored bytes into a new Bitmap on each call; the caller receives a
            /// separate object every time.
            /// </summary>
            public System.Drawing.Image AsImage()
            {
                using (MemoryStream memoryStream = new MemoryStream(_rawData))
                {
                    return new Bitmap(memoryStream);
                }
            }

            /// <summary>
            /// Draws the source at its own pixel size onto a new ARGB bitmap and saves that as PNG,
            /// so every image built from a file or a System.Drawing.Image ends up with one pixel
            /// format and encoding whatever the source used. The bitmap, graphics and stream are
            /// disposed and only the byte array remains.
            /// </summary>
            private void AddImage(System.Drawing.Image image)
            {
                using (Bitmap result = new Bitmap(image.Width, image.Height, PixelFormat.Format32bppArgb))
                {
                    using (Graphics graphics = Graphics.FromImage(result))
                    {
                        graphics.DrawImage(image, new System.Drawing.Rectangle(0, 0, image.Width, image.Height));
                        using (MemoryStream stream = new MemoryStream())
                        {
                            result.Save(stream, ImageFormat.Png);
                            _rawData = stream.ToArray();
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Title and author start as empty strings, not null.
        /// </summary>
        private class Metadata : IMetadata
        {
            public string Title { get; set; } = "";

            public string Author { get; set; } = "";
        }

        /// <summary>
        /// Reports empty, so a body holding only page breaks makes the document report IsEmpty.
        /// </summary>
        private class PageBreak : WriteableDocumentPart, IPageBreak
        {
            public PageBreak(IDocumentPartBase parent)
                : base(parent)
            { }

            public override bool IsEmpty
            {
                get
                {
                    return true;
                }
            }

            public override IEnumerable<IDocumentPartBase> Children
            {
                get
                {
                    return Enumerable.Empty<IDocumentPartBase>();
                }
            }
        }

        /// <summary>
        /// Leaf part for a page number. PageNumberInFormat and PlaceHolder both return the fixed
        /// _defaultPlaceHolder token, and PageNumberFormat is a free string that starts as null.
        /// </summary>
        private class PageNumber : WriteableDocumentPart, IPageNumber
        {
            private const string _defaultPlaceHolder = "%p";

            public PageNumber(IDocumentPartBase parent) : base(parent)
            { }

            public string PageNumberInFormat => PlaceHolder;

            public string PageNumberFormat { get; set; }

            public override bool IsEmpty => false;

            public override IEnumerable<IDocumentPartBase> Children => Enumerable.Empty<IDocumentPartBase>();

            public string PlaceHolder => _defaultPlaceHolder;
        }

        /// <summary>
        /// Adds no members; it is a TextContainer that also implements IParagraph, and it is what
        /// DocumentBody.AddParagraph creates.
        /// </summary>
        private class Paragraph : TextContainer, IParagraph
        {
            public Paragraph(IDocumentPartBase parent)
                : base(parent)
            { }
        }

        /// <summary>
        /// Table with a column count fixed at construction, a header row and an ordered list of
        /// body rows; every row, header included, is a TableRow that starts with one implicit empty
        /// cell per column. Rows read the alignment, margin and padding defaults here whenever they
        /// create a cell, so a later change to those defaults is not applied by this code to cells
        /// that already exist.
        /// </summary>
        private class Table : WriteableDocumentPart, ITable
        {
            public BorderLocations Border { get; set; } = _defaultBorderLocation;

            public Length BorderThickness { get; set; } = _defaultBorderThickness;

            public Color BorderColor { get; set; } = _defaultBorderColor;

            /// <summary>
            /// Null means no column is chosen; the IndexToStretch setter keeps any other value
            /// within the column range.
            /// </summary>
            private int? _indexToStretch;

            private readonly LinkedList<ITableRow> _rows = new LinkedList<ITableRow>();

            public Margins DefaultCellMargins { get; } = new Margins();

            /// <summary>
            /// Built from half the default border thickness, 0.1 mm.
            /// </summary>
            public Margins DefaultCellPadding { get; } = new Margins(0.5 * _defaultBorderThickness);

            public Table(int columnCount, IDocumentPartBase parent)
                : base(parent)
            {
                // Checked first, since the header row and the per-column collections depend on
                // ColumnCount.
                if (columnCount < 1)
                {
                    throw new ArgumentException("columnCount must be positive.");
                }

                // Must be set before the header row is built, because TableRow reads ColumnCount
                // to create its implicit cells.
                ColumnCount = columnCount;

                // The header is created while the alignment defaults still hold their initial
                // values, so its implicit cells take those values and the freshly initialized cell
                // margins and padding.
                Header = new TableRow(this);

                // One entry per column in both ColumnWidthsProperties and ColumnSetup; the array
                // length and the read-only list size stay fixed at ColumnCount.
                ColumnWidthsProperties = new double[ColumnCount];
                ColumnSetup = Enumerable.Range(0, columnCount).Select(x => new ColumnSetup()).ToList().AsReadOnly();
            }

            public int ColumnCount { get; }

            public bool ShowHeader { get; set; }

            /// <summary>
            /// Obsolete with the error flag set, so any compiled use fails; it only forwards to
            /// BorderThickness.
            /// </summary>
            [Obsolete("Use BorderThickness instead!", true)]
            public Length LineThickness
            {
                get
                {
                    return BorderThickness;
                }
                set
                {
                    BorderThickness = value;
                }
            }

            public IEnumerable<ITableRow> Rows
            {
                get
                {
                    return _rows.Select(x => x);
                }
            }

            /// <summary>
            /// Flattens body rows only; Header cells are not included, and so GetAllCells never
            /// returns them.
            /// </summary>
            public IEnumerable<ITableCell> Cells
            {
                get
                {
                    return Rows.SelectMany(row => row.Cells);
                }
            }

            public ITableRow Header { get; }

            public Alignment TableAlignment { get; set; }

            public bool StretchToFullWidth { get; set; }

            public int? IndexToStretch
            {
                get
                {
                    return _indexToStretch;
                }
                // Lifted comparisons with null are false, so null passes both checks and clears
                // the setting. With 4 columns, 3 is stored and 4 throws.
                set
                {
                    if (value < 0 || ColumnCount <= value)
                    {
                        throw new ArgumentOutOfRangeException("IndexToStretch");
                    }
                    _indexToStretch = value;
                }
            }

            public ColumnWidthStyle ColumnWidthStyle { get; set; }

            public double[] ColumnWidthsProperties { get; }

            public IReadOnlyList<ColumnSetup> ColumnSetup { get; }

            public Alignment DefaultVerticalContentAlignment { get; set; }

            public Alignment DefaultHorizontalContentAlignment { get; set; }

            public override bool IsEmpty
            {
                get
                {
                    // Looks at body rows only, not Header; a table with no rows reports empty.
                    return Rows.All(r => r.IsEmpty);
                }
            }

            public override IEnumerable<IDocumentPartBase> Children
            {
                get
                {
                    // Header comes last in the child list, after every body row.
                    return Rows.Concat(new ITableRow[] { Header });
                }
            }

            /// <summary>
            /// New rows start with ColumnCount implicit empty cells and are appended at the end.
            /// </summary>
            public ITableRow AddRow()
            {
                ITableRow tableRow = new TableRow(this);

                _rows.AddLast(tableRow);
                return tableRow;
            }

            /// <summary>
            /// Returns every cell whose span covers the column, not just the one starting there: a
            /// cell at index 1 with span 2 is returned for both column 1 and column 2.
            /// </summary>
            public IEnumerable<ITableCell> GetAllCells(int columnIndex)
            {
                if (columnIndex < 0 || ColumnCount <= columnIndex)
                {
                    throw new ArgumentOutOfRangeException("columnIndex");
                }

                return Cells.Where(c => c.ColumnIndex <= columnIndex && columnIndex < c.ColumnIndex + c.ColumnSpan);
            }

            /// <summary>
            /// Removes by equality; null throws, while a row not in the table is ignored.
            /// </summary>
            public void RemoveRow(ITableRow row)
            {
                if (row == null)
                {
                    throw new ArgumentNullException("row");
                }

                _rows.Remove(row);
            }
        }

        /// <summary>
        /// Cell placed in a row at ColumnIndex that covers ColumnSpan columns. Its Parent is the
        /// row, and ParentTable is kept alongside for direct access. Border is nullable and starts
        /// as null.
        /// </summary>
        private class TableCell<TContent> : Cell<TContent>, ITableCell<TContent>
            where TContent : IDocumentPart
        {
            public TableCell(ITable parentTable, ITableRow parentRow, int columnIndex, int columnSpan = 1)
                : base(parentRow)
            {
                // The base constructor has already stored parentRow as Parent by the time this
                // check runs.
                if (parentRow == null)
                {
                    throw new ArgumentNullException("parentRow");
                }

                ParentTable = parentTable;
                ColumnIndex = columnIndex;
                ColumnSpan = columnSpan;
                ParentRow = parentRow;
            }

            public ITable ParentTable { get; }

            public int ColumnSpan { get; }

            public int ColumnIndex { get; }

            public BorderLocations? Border { get; set; }

            public ITableRow ParentRow { get; }

            public override string ToString()
            {
                return string.Format("Cell[{0}, {1}]({2})", ColumnIndex, ColumnSpan, Content);
            }
        }

        /// <summary>
        /// Keeps the row fully covered: _cellInfos holds explicit cells added through the Add
        /// methods plus implicit empty cells for every other column. Adding an explicit cell
        /// removes the implicit cells under its span, and removing one puts implicit cells back.
        /// The list stays in insertion order, so the public views sort by ColumnIndex.
        /// </summary>
        private class TableRow : WriteableDocumentPart, ITableRow
        {
            /// <summary>
            /// Pairs a cell with whether a caller added it (explicit) or the row filled it in
            /// (implicit).
            /// </summary>
            private class CellInfo
            {
                public ITableCell Cell { get; }

                public bool IsExplicit { get; }

                public CellInfo(ITableCell cell, bool isExplicit)
                {
                    if (cell == null)
                    {
                        throw new ArgumentNullException("cell");
                    }

                    Cell = cell;
                    IsExplicit = isExplicit;
                }
            }

            /// <summary>
            /// Insertion order, not column order; automatic placement in AddExplicitCellInternal
            /// depends on this order.
            /// </summary>
            private readonly LinkedList<CellInfo> _cellInfos = new LinkedList<CellInfo>();

            public TableRow(ITable parentTable)
                : base(parentTable)
            {
                ParentTable = parentTable;

                // Starts with one implicit cell for each column from 0 to ColumnCount − 1.
                AddImplicitCells(0, ParentTable.ColumnCount);
            }

            public ITable ParentTable { get; }

            public IEnumerable<ITableCell> Cells
            {
                get
                {
                    // Sorting is needed because implicit cells put back by RemoveCell are appended
                    // after the existing entries.
                    return _cellInfos.Select(info => info.Cell).OrderBy(cell => cell.ColumnIndex);
                }
            }

            public IEnumerable<ITableCell> ExplicitCells
            {
                get
                {
                    // Only caller-added cells; IsFree and ToString use this view.
                    return _cellInfos.Where(info => info.IsExplicit).Select(info => info.Cell).OrderBy(cell => cell.ColumnIndex);
                }
            }

            public override bool IsEmpty
            {
                get
                {
                    // A row made only of implicit cells is empty, since each of them holds an
                    // Empty part.
                    return _cellInfos.All(info => info.Cell.IsEmpty);
                }
            }

            public override IEnumerable<IDocumentPartBase> Children
            {
                get
                {
                    return Cells;
                }
            }

            /// <summary>
            /// The placement rules for this and every other Add method live in
            /// AddExplicitCellInternal; the content is built after the cell has been placed.
            /// </summary>
            public ITableCell<IImage> AddImage(string file, Length2D desiredSize, int columnSpan = 1, int? columnIndex = null)
            {
                TableCell<IImage> cell = AddExplicitCellInternal<IImage>(columnSpan, columnIndex);
                cell.SetContent(new Image(file, desiredSize, cell));

                return cell;
            }
            public ITableCell<IImage> AddImage(System.Drawing.Image image, Length2D desiredSize, int columnSpan = 1, int? columnIndex = null)
            {
                TableCell<IImage> cell = AddExplicitCellInternal<IImage>(columnSpan, columnIndex);
                cell.SetContent(new Image(image, desiredSize, cell));

                return cell;
            }

            /// <summary>
            /// The nested table gets the cell as Parent and its own column count, independent of
            /// this table's.
            /// </summary>
            public ITableCell<ITable> AddTable(int numberOfColumns, int columnSpan = 1, int? columnIndex = null)
            {
                TableCell<ITable> cell = AddExplicitCellInternal<ITable>(columnSpan, columnIndex);
                cell.SetContent(new Table(numberOfColumns, cell));

                return cell;
            }

            /// <summary>
            /// With the default empty string the cell reports IsEmpty like an implicit cell, but it
            /// counts as explicit and occupies its columns.
            /// </summary>
            public ITableCell<ITextContainer> AddText(string content = "", int columnSpan = 1, int? columnIndex = null)
            {
                TableCell<ITextContainer> cell = AddExplicitCellInternal<ITextContainer>(columnSpan, columnIndex);
                cell.SetContent(new TextContainer(cell));
                cell.Content.AddText(content);

                return cell;
            }

            /// <summary>
            /// Adopts a part built elsewhere, such as by DocumentFactory's Create methods;
            /// SetContent makes the new cell its Parent.
            /// </summary>
            public ITableCell<TContent> Add<TContent>(TContent content, int columnSpan = 1, int? columnIndex = null)
                where TContent : IDocumentPart
            {
                TableCell<TContent> cell = AddExplicitCellInternal<TContent>(columnSpan, columnIndex);
                cell.SetContent(content);

                return cell;
            }

            /// <summary>
            /// An explicit empty cell differs from an implicit one because it occupies its columns:
            /// automatic placement skips them and overlapping cells are refused.
            /// </summary>
            public ITableCell<IEmpty> AddEmpty(int columnSpan = 1, int? columnIndex = null)
            {
                TableCell<IEmpty> cell = AddExplicitCellInternal<IEmpty>(columnSpan, columnIndex);
                cell.SetContent(new Empty(cell));

                return cell;
            }

            /// <summary>
            /// Only a cell found in this row is removed. The freed columns get one implicit cell
            /// each; removing a cell at index 1 with span 2 adds implicit cells for columns 1 and
            /// 2. Removing an implicit cell also re-adds one for its column.
            /// </summary>
            public void RemoveCell(ITableCell cell)
            {
                if (cell == null)
                {
                    throw new ArgumentNullException("cell");
                }

                CellInfo cellInfo = _cellInfos.FirstOrDefault(info => info.Cell == cell);
                if (cellInfo != null)
                {
                    _cellInfos.Remove(cellInfo);
                    AddImplicitCells(cell.ColumnIndex, cell.ColumnSpan);
                }
            }

            /// <summary>
            /// Each implicit cell has span 1, Empty content and the table's current alignment,
            /// margin and padding defaults, and it is appended as non-explicit.
            /// </summary>
            private void AddImplicitCells(int startIndex, int count)
            {
                for (int index = startIndex; index < startIndex + count; index++)
                {
                    TableCell<IEmpty> cell = new TableCell<IEmpty>(ParentTable, this, index);
                    cell.SetContent(new Empty(cell));

                    cell.VerticalContentAlignment = ParentTable.DefaultVerticalContentAlignment;
                    cell.HorizontalContentAlignment = ParentTable.DefaultHorizontalContentAlignment;

                    cell.Margins.AssignFrom(ParentTable.DefaultCellMargins);
                    cell.Padding.AssignFrom(ParentTable.DefaultCellPadding);

                    _cellInfos.AddLast(new CellInfo(cell, false));
                }
            }

            /// <summary>
            /// Without an index, the column of the first implicit entry in list order is used, and
            /// a row without implicit cells throws. In a 3-column row, AddText() takes column 0;
            /// AddText(columnSpan: 2) then starts at column 1 and covers 1 and 2; a third automatic
            /// add throws because no implicit cells remain. The chosen column is range-checked and
            /// must not overlap an explicit cell over the whole span.
            /// </summary>
            private TableCell<TContent> AddExplicitCellInternal<TContent>(int columnSpan, int? index)
                where TContent : IDocumentPart
            {
                int columnIndex = index ?? (_cellInfos.FirstOrDefault(info => !info.IsExplicit) ?? throw new ArgumentOutOfRangeException("Table row full")).Cell.ColumnIndex;
                if (columnIndex < 0 || ParentTable.ColumnCount <= columnIndex)
                {
                    throw new ArgumentOutOfRangeException("index");
                }
                // Only explicit cells can block; implicit cells under the span are removed further
                // down.
                if (!IsFree(columnIndex, columnSpan))
                {
                    throw new ArgumentOutOfRangeException($"Cannot add cell at {nameof(index)}={columnIndex} with {nameof(columnSpan)}={columnSpan}.");
                }

                // Takes the table's alignment, margin and padding defaults at creation, as
                // implicit cells do.
                TableCell<TContent> newCell = new TableCell<TContent>(ParentTable, this, columnIndex, columnSpan);
                newCell.VerticalContentAlignment = ParentTable.DefaultVerticalContentAlignment;
                newCell.HorizontalContentAlignment = ParentTable.DefaultHorizontalContentAlignment;

                newCell.Margins.AssignFrom(ParentTable.DefaultCellMargins);
                newCell.Padding.AssignFrom(ParentTable.DefaultCellPadding);

                // Remove overlapping implicit cells
                for (int indexToRemove = columnIndex; indexToRemove < columnIndex + columnSpan; indexToRemove++)
                {
                    // Looks up the implicit cell for one column of the span; only implicit span-1
                    // cells qualify, matching what AddImplicitCells creates.
                    CellInfo infoToRemove = _cellInfos.FirstOrDefault(info => !info.IsExplicit && info.Cell.ColumnIndex == indexToRemove && info.Cell.ColumnSpan == 1);

                    _cellInfos.Remove(infoToRemove);
                }

                // Appended after the removals, so the implicit cells for the span are gone before
                // the explicit cell joins the list.
                _cellInfos.AddLast(new CellInfo(newCell, true));

                return newCell;
            }

            /// <summary>
            /// Free means that no explicit cell overlaps the requested span.
            /// </summary>
            private bool IsFree(int columnIndex, int columnSpan)
            {
                return !ExplicitCells.Any(cell => HasOverlap(cell, columnIndex, columnSpan));
            }

            /// <summary>
            /// True if any column from columnIndex to columnIndex + columnSpan − 1 lies inside the
            /// cell's own span. For a cell at 2 with span 2 (columns 2 and 3), a request at 3 with
            /// span 1 overlaps, while one at 0 with span 2 does not.
            /// </summary>
            private bool HasOverlap(ITableCell cell, int columnIndex, int columnSpan)
            {
                return Enumerable.Range(columnIndex, columnSpan).Any(index => cell.ColumnIndex <= index && index < cell.ColumnIndex + cell.ColumnSpan);
            }

            /// <summary>
            /// Lists explicit cells only, ordered by column and separated by "; ".
            /// </summary>
            public override string ToString()
            {
                return string.Join("; ", ExplicitCells.Select(c => c.ToString()));
            }
        }

        /// <summary>
        /// A single run of text; IsEmpty is true for null as well as for the empty string, and
        /// ToString returns the raw content.
        /// </summary>
        private class Text : WriteableDocumentPart, IText
        {
            public string Content { get; set; } = "";

            public Text(IDocumentPart parent)
                : base(parent)
            { }

            public override bool IsEmpty
            {
                get
                {
                    return string.IsNullOrEmpty(Content);
                }
            }

            public override IEnumerable<IDocumentPartBase> Children
            {
                get
                {
                    return Enumerable.Empty<IDocumentPartBase>();
                }
            }

            public override string ToString()
            {
                return Content;
            }
        }

        /// <summary>
        /// Ordered sequence of text runs plus a list of tab stops. Each AddText appends a new Text
        /// whose Parent is this container; the container is empty when it has no runs or when every
        /// run is empty.
        /// </summary>
        private class TextContainer : WriteableDocumentPart, ITextContainer
        {
            private readonly List<TabStop> _tabStops = new List<TabStop>();
            private readonly LinkedList<IText> _texts = new LinkedList<IText>();

            public TextContainer(IDocumentPartBase parent)
                : base(parent) { }

            public IEnumerable<IText> Texts
            {
                get
                {
                    return _texts.Select(x => x);
                }
            }

            public override bool IsEmpty
            {
                get
                {
                    return _texts.All(t => t.IsEmpty);
                }
            }

            public IEnumerable<TabStop> TabStops
            {
                get
                {
                    return _tabStops.Select(x => x);
                }
            }

            public override IEnumerable<IDocumentPartBase> Children
            {
                get
                {
                    return Texts;
                }
            }

            public void AddTabStop(TabStop tabStop)
            {
                if (tabStop == null)
                {
                    throw new ArgumentNullException("tabStop");
                }

                // Duplicates are accepted and kept in insertion order.
                _tabStops.Add(tabStop);
            }

            public IText AddText()
            {
                return AddText("");
            }

            public IText AddText(string content)
            {
                // Created with this container as Parent and appended at the end, so Texts keeps
                // the order of the calls.
                IText newText = new Text(this)
                {
                    Content = content
                };

                _texts.AddLast(newText);

                return newText;
            }

            public void RemoveTabulator(TabStop tabStop)
            {
                // List.Remove drops only the first entry it finds equal; a missing tab stop is
                // ignored.
                _tabStops.Remove(tabStop);
            }

            public void RemoveText(IText text)
            {
                _texts.Remove(text);
            }

            public override string ToString()
            {
                // An empty container prints a marker; otherwise the contents of the runs are
                // joined with no separator.
                if (IsEmpty)
                {
                    return "<Empty>";
                }

                return string.Join("", Texts);
            }
        }

        /// <summary>
        /// Common base of every node. The constructor obtains one property object per formatting
        /// attribute from PropertyFactory, passing this part; the public members expose them as
        /// writable, while the explicit IDocumentPartBase members return the same objects through
        /// the read-only IProperty type. Parent links point upward, and ParentDocument follows them
        /// to the root.
        /// </summary>
        private abstract class WriteableDocumentPart : IWriteableDocumentPart
        {
            public abstract bool IsEmpty { get; }

            public abstract IEnumerable<IDocumentPartBase> Children { get; }
            /// <summary>
            /// Each part owns its own Margins and Padding objects, which table rows fill from the
            /// table defaults.
            /// </summary>
            public Margins Margins { get; } = new Margins();

            public Margins Padding { get; } = new Margins();

            /// <summary>
            /// Runs for every part, also through the parent overload below, so each part has its
            /// own property objects before Parent is assigned.
            /// </summary>
            protected WriteableDocumentPart()
            {
                FontSize = PropertyFactory.GetFontSizeProperty(this);
                FontName = PropertyFactory.GetFontNameProperty(this);
                FontStyle = PropertyFactory.GetFontStyleProperty(this);
                UnderlineStyle = PropertyFactory.GetUnderlineStyleProperty(this);
                StrikeoutStyle = PropertyFactory.GetStrikeoutStyleProperty(this);
                TextAlignment = PropertyFactory.GetTextAlignmentProperty(this);

                Foreground = PropertyFactory.GetForegroundProperty(this);
                Background = PropertyFactory.GetBackgroundProperty(this);

                DefaultTabulator = PropertyFactory.GetDefaultTabulatorProperty(this);

                LineSpacing = PropertyFactory.GetLineSpacingProperty(this);
            }

            /// <summary>
            /// Chains to the parameterless constructor and then sets Parent. A subclass whose
            /// constructor has no base call resolves to the parameterless constructor instead, as
            /// Document does, leaving Parent null.
            /// </summary>
            protected WriteableDocumentPart(IDocumentPartBase parent = null)
                : this()
            {
                Parent = parent;
            }

            /// <summary>
            /// Writes the defaults as absolute values; in this file only Document calls it, so
            /// these values sit on the root.
            /// </summary>
            protected void SetDefaultProperties()
            {
                FontSize.Set(_defaultFontSize, ValueSource.Absolute);
                FontName.Set(_defaultFontName, ValueSource.Absolute);

                FontStyle.Set(_defaultFontStyle, ValueSource.Absolute);
                UnderlineStyle.Set(_defaultUnderlineStyle, ValueSource.Absolute);
                StrikeoutStyle.Set(_defaultStrikeoutStyle, ValueSource.Absolute);
                TextAlignment.Set(_defaultTextAlignment, ValueSource.Absolute);

                Foreground.Set(_defaultForeground, ValueSource.Absolute);
                Background.Set(_defaultBackground, ValueSource.Absolute);

                DefaultTabulator.Set(_defaultDefaultTabulator, ValueSource.Absolute);

                LineSpacing.Set(_defaultLineSpacing, ValueSource.Absolute);
            }

            public IWriteableProperty<float> FontSize { get; }

            public IWriteableProperty<string> FontName { get; }

            public IWriteableProperty<FontStyle> FontStyle { get; }

            public IWriteableProperty<LineStyle> UnderlineStyle { get; }

            public IWriteableProperty<LineStyle> StrikeoutStyle { get; }

            public IWriteableProperty<TextAlignment> TextAlignment { get; }

            public IWriteableProperty<Color> Foreground { get; }

            public IWriteableProperty<Color> Background { get; }

            public IWriteableProperty<Length> DefaultTabulator { get; }

            public IWriteableProperty<double> LineSpacing { get; }

            /// <summary>
            /// Settable so that containers can adopt parts created detached or elsewhere.
            /// </summary>
            public IDocumentPartBase Parent { get; set; }

            /// <summary>
            /// Computed on each read by walking the Parent chain.
            /// </summary>
            public IDocument ParentDocument
            {
                get
                {
                    return GetParentDocument();
                }
            }

            IProperty<float> IDocumentPartBase.FontSize
            {
                get
                {
                    return FontSize;
                }
            }

            IProperty<string> IDocumentPartBase.FontName
            {
                get
                {
                    return FontName;
                }
            }

            IProperty<FontStyle> IDocumentPartBase.FontStyle
            {
                get
                {
                    return FontStyle;
                }
            }

            IProperty<LineStyle> IDocumentPartBase.UnderlineStyle
            {
                get
                {
                    return UnderlineStyle;
                }
            }

            IProperty<LineStyle> IDocumentPartBase.StrikeoutStyle
            {
                get
                {
                    return StrikeoutStyle;
                }
            }

            IProperty<TextAlignment> IDocumentPartBase.TextAlignment
            {
                get
                {
                    return TextAlignment;
                }
            }

            IProperty<Color> IDocumentPartBase.Foreground
            {
                get
                {
                    return Foreground;
                }
            }

            IProperty<Color> IDocumentPartBase.Background
            {
                get
                {
                    return Background;
                }
            }

            IProperty<Length> IDocumentPartBase.DefaultTabulator
            {
                get
                {
                    return DefaultTabulator;
                }
            }

            IProperty<double> IDocumentPartBase.LineSpacing
            {
                get
                {
                    return LineSpacing;
                }
            }

            /// <summary>
            /// Returns null for a part without a Parent, which covers detached parts and the
            /// Document itself; otherwise it returns the parent when that is a document, or asks
            /// the parent, recursing once per level. A text inside a paragraph in the body resolves
            /// as text, paragraph, body, document.
            /// </summary>
            private IDocument GetParentDocument()
            {
                if (Parent == null)
                {
                    return null;
                }

                IDocument parentDocument = Parent as IDocument;
                if (parentDocument != null)
                {
                    return parentDocument;
                }

                return Parent.ParentDocument;
            }
        }

        /// <summary>
        /// Ordered list of the document's flowing parts. The typed views filter that one list by
        /// interface, and every Add goes through AddInternal, which appends the part and sets its
        /// Parent.
        /// </summary>
        private class DocumentBody : WriteableDocumentPart, IDocumentBody
        {
            /// <summary>
            /// Insertion order is the order reported by DocumentParts, Children and the typed
            /// views.
            /// </summary>
            private LinkedList<IDocumentPart> _documentParts = new LinkedList<IDocumentPart>();

            public DocumentBody(IDocument parentDocument)
                : base(parentDocument)
            { }

            public IEnumerable<IParagraph> Paragraphs
            {
                get
                {
                    return _documentParts.OfType<IParagraph>();
                }
            }

            public IEnumerable<ITable> Tables
            {
                get
                {
                    return _documentParts.OfType<ITable>();
                }
            }

            public IEnumerable<IImage> Images
            {
                get
                {
                    return _documentParts.OfType<IImage>();
                }
            }

            public IEnumerable<IDocumentPart> DocumentParts
            {
                get
                {
                    return _documentParts.Select(x => x);
                }
            }

            /// <summary>
            /// Page breaks and empty paragraphs count as empty, and a body with no parts is empty.
            /// </summary>
            public override bool IsEmpty
            {
                get
                {
                    return _documentParts.All(x => x.IsEmpty);
                }
            }

            public override IEnumerable<IDocumentPartBase> Children
            {
                get
                {
                    return DocumentParts;
                }
            }

            public IImage AddImage(string file, Length2D desiredSize)
            {
                return AddInternal(new Image(file, desiredSize, this));
            }

            public IImage AddImage(System.Drawing.Image image, Length2D desiredSize)
            {
                return AddInternal(new Image(image, desiredSize, this));
            }

            public IParagraph AddParagraph()
            {
                return AddInternal(new Paragraph(this));
            }

            public ITable AddTable(int columnCount)
            {
                return AddInternal(new Table(columnCount, this));
            }

            /// <summary>
            /// This entry point checks for null; the part is then made a child of this body.
            /// </summary>
            public void Add(IDocumentPart documentPart)
            {
                if (documentPart == null)
                {
                    throw new ArgumentNullException("documentPart");
                }

                AddInternal(documentPart);
            }

            public void RemoveImage(IImage image)
            {
                // Each Remove method drops the first equal entry from the same list; a part that
                // is not present is ignored.
                _documentParts.Remove(image);
            }

            public void RemoveParagraph(IParagraph paragraph)
            {
                _documentParts.Remove(paragraph);
            }

            public void RemoveTable(ITable table)
            {
                _documentParts.Remove(table);
            }

            public void Remove(IDocumentPart documentPart)
            {
                _documentParts.Remove(documentPart);
            }

            /// <summary>
            /// Parent is assigned even for parts already built with this body as parent, so parts
            /// created detached or elsewhere are attached here as well.
            /// </summary>
            private TAdded AddInternal<TAdded>(TAdded toAdd)
                where TAdded : IDocumentPart
            {
                _documentParts.AddLast(toAdd);
                toAdd.Parent = this;

                return toAdd;
            }

            /// <summary>
            /// Appended like any other part; its position in the list marks where the break sits
            /// among the body's parts.
            /// </summary>
            public IPageBreak AddPageBreak()
            {
                return AddInternal(new PageBreak(this));
            }
        }
    }
}
