/*
 * Serializable table cell that adds column span, column index and border to the inherited cell
 * state. It leaves out values that can be restored elsewhere.
 */
using System.Runtime.Serialization;
using Newtonsoft.Json;

using Doc = Selvolio.Common.Document.Document;
using Core = Selvolio.Common.Document.Core;

namespace Selvolio.Common.Document.Serialization
{
    [DataContract()]
    internal class TableCell : Cell
    {
        [JsonProperty("span"), DataMember(Name = "columnSpan", EmitDefaultValue = false)] 
        public int? ColumnSpan { get; set; }

        [JsonProperty("index"), DataMember(Name = "columnIndex", EmitDefaultValue = false)]
        public int ColumnIndex { get; set; }
        
        [DataMember(Name = "border", EmitDefaultValue = false)]
        public Core.BorderLocations? Border { get; set; }

        public TableCell()
        {
        }

        public TableCell(Doc.ITableCell tableCell) : base(tableCell)
        {
            // A span of 1 is stored as null and left out, and TableRow.ApplyTo reads null as 1
            // again. A span of 3 is kept as 3.
            ColumnSpan = (tableCell.ColumnSpan == 1) ? (int?)null : tableCell.ColumnSpan;
            ColumnIndex = tableCell.ColumnIndex;
            Border = tableCell.Border;

            // Uses Core.Margins.Equals against the parent table's default margins, and likewise
            // for padding below; only values that differ are stored.
            if (!Core.Margins.Equals(tableCell.Margins, tableCell.ParentTable.DefaultCellMargins))
            {
                this.Margins = new Margins(tableCell.Margins);
            }
            else
            {
                this.Margins = null;
            }
            if (!Core.Margins.Equals(tableCell.Padding, tableCell.ParentTable.DefaultCellPadding))
            {
                this.Padding = new Margins(tableCell.Padding);
            }
            else
            {
                this.Padding = null;
            }
        }

        /// <summary>
        /// Applies the inherited cell state through the ICell overload first. It then overwrites
        /// the border, with null when none was stored.
        /// </summary>
        public void ApplyTo(Doc.ITableCell tableCell)
        {
            this.ApplyTo((Doc.ICell)tableCell);
            tableCell.Border = this.Border;
        }
    }
}
