/*
 * Describes a table part with rows that are added and removed through the table, an optional
 * header row, and border, alignment and stretch settings. Column widths are set up per column, and
 * defaults for cell content alignment, margins and padding apply to its cells.
 */
using System;
using System.Collections.Generic;

namespace Selvolio.Common.Document.Document
{
    public interface ITable : IWriteableDocumentPart
    {
        int ColumnCount { get; }

        bool ShowHeader { get; set; }

        Core.BorderLocations Border { get; set; }

        Core.Color BorderColor { get; set; }

        Core.Length BorderThickness { get; set; }

        IEnumerable<ITableRow> Rows { get; }

        IEnumerable<ITableCell> Cells { get; }

        ITableRow Header { get; }

        ITableRow AddRow();

        void RemoveRow(ITableRow row);

        /// <summary>
        /// Obsolete with the error flag set to true, so any use is a compile error and callers must
        /// use BorderThickness.
        /// </summary>
        [Obsolete("Use BorderThickness instead!", true)]
        Core.Length LineThickness { get; set; }

        Core.Alignment TableAlignment { get; set; }

        bool StretchToFullWidth { get; set; }

        int? IndexToStretch { get; set; }

        /// <summary>
        /// Obsolete only as a warning; ColumnSetup is the named replacement for column width
        /// settings.
        /// </summary>
        [Obsolete("Use ColumnSetup to setup column widths related settings")]
        Core.ColumnWidthStyle ColumnWidthStyle { get; set; }

        [Obsolete("Use ColumnSetup to setup column widths related settings")]
        double[] ColumnWidthsProperties { get; }


        /// <summary>
        /// A read-only list, so callers cannot add or remove column entries through this property.
        /// </summary>
        IReadOnlyList<Core.ColumnSetup> ColumnSetup { get; }

        Core.Alignment DefaultVerticalContentAlignment { get; set; }
        Core.Alignment DefaultHorizontalContentAlignment { get; set; }

        /// <summary>
        /// Getter only, so callers change the object returned here rather than replace it with
        /// another.
        /// </summary>
        Core.Margins DefaultCellMargins { get; }

        Core.Margins DefaultCellPadding { get; }

        IEnumerable<ITableCell> GetAllCells(int columnIndex);
    }
}
