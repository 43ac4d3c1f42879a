/*
 * Serializable table row holding only the row's explicit cells; ApplyTo rebuilds each of those
 * cells inside a target row.
 */
using System.Collections.Generic;
using System.Runtime.Serialization;

using Doc = Selvolio.Common.Document.Document;

namespace Selvolio.Common.Document.Serialization
{
    [DataContract()]
    internal class TableRow : DocumentPart
    {
        [DataMember(Name = "cells", EmitDefaultValue = false)]
        public List<TableCell> Cells { get; set; }

        public TableRow()
        {
        }

        public TableRow(Doc.ITableRow tableRow) : base(tableRow)
        {
            Cells = new List<TableCell>();
            // Only ExplicitCells are captured, so on rebuild the target row receives just these
            // cells, at their stored indexes.
            foreach (Doc.ITableCell tableCell in tableRow.ExplicitCells)
            {
                this.Cells.Add(new TableCell(tableCell));
            }
        }

        public void ApplyTo(Doc.ITableRow tableRow)
        {
            this.ApplyTo((Doc.IWriteableDocumentPart)tableRow);
            foreach (TableCell tableCell in this.Cells)
            {
                // The cell is added with its built content, its span (1 when none was stored) and
                // its stored column index, and then its own state is applied.
                Doc.ITableCell<Doc.IDocumentPart> addedCell
                    = tableRow.Add(tableCell.BuildContent(), tableCell.ColumnSpan ?? 1, tableCell.ColumnIndex);
                tableCell.ApplyTo(addedCell);
                // A null here means the cell matched the table default when it was stored, so that
                // default is copied from the target's ParentTable onto the new cell.
                if (tableCell.Margins == null)
                {
                    addedCell.Margins.AssignFrom(tableRow.ParentTable.DefaultCellMargins);
                }
                if (tableCell.Padding == null)
                {
                    addedCell.Padding.AssignFrom(tableRow.ParentTable.DefaultCellPadding);
                }
            }
        }
    }
}
