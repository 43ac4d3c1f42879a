/*
 * Describes a table row that creates cells holding text, a nested table, an image, nothing, or any
 * document part. Each creation method returns a cell typed by its content and takes an optional
 * column span and column index.
 */
using System.Collections.Generic;
using System.Drawing;

namespace Selvolio.Common.Document.Document
{
        public interface ITableRow : IWriteableDocumentPart
        {
                ITable ParentTable { get; }


                IEnumerable<ITableCell> Cells { get; }


                IEnumerable<ITableCell> ExplicitCells { get; }


                /// <summary>
                /// With the defaults, this adds a cell with empty text spanning one column, and a
                /// null columnIndex leaves the position unspecified by the caller.
                /// </summary>
                ITableCell<ITextContainer> AddText(string content = "", int columnSpan = 1, int? columnIndex = null);

                ITableCell<ITable> AddTable(int numberOfColumns, int columnSpan = 1, int? columnIndex = null);

                /// <summary>
                /// One image overload takes a file path and the other a System.Drawing.Image, and
                /// both take a desired size.
                /// </summary>
                ITableCell<IImage> AddImage(string file, Core.Length2D desiredSize, int columnSpan = 1, int? columnIndex = null);

                ITableCell<IImage> AddImage(Image image, Core.Length2D desiredSize, int columnSpan = 1, int? columnIndex = null);

                ITableCell<IEmpty> AddEmpty(int columnSpan = 1, int? columnIndex = null);

                /// <summary>
                /// The constraint accepts only document parts as content, and the returned cell
                /// keeps their exact type.
                /// </summary>
                ITableCell<TContent> Add<TContent>(TContent content, int columnSpan = 1, int? columnIndex = null) where TContent : IDocumentPart;

                void RemoveCell(ITableCell cell);
        }
}
