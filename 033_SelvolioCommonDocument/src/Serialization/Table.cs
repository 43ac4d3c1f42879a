/*
 * Serializable form of a table. It holds the layout and border settings, the default cell
 * alignment, margins and padding, the per-column setup, an optional header row and the body rows.
 * The ITable constructor captures all of it and converts rows, margins and column setups into
 * their serializable types. Build runs the other way: it creates a table with the stored column
 * count and applies the shared part state and the table settings, then the column setups, and
 * finally the header and body rows.
 */
using System.Collections.Generic;
using System.Linq;
using System.Runtime.Serialization;

using Doc = Selvolio.Common.Document.Document;
using Core = Selvolio.Common.Document.Core;

namespace Selvolio.Common.Document.Serialization
{
    [DataContract()]
    internal class Table : DocumentPart
    {
        [DataMember(Name = "columnCount", EmitDefaultValue = false)]
        public int ColumnCount { get; set; }

        [DataMember(Name = "showHeader", EmitDefaultValue = false)]
        public bool ShowHeader { get; set; }

        [DataMember(Name = "border", EmitDefaultValue = false)]
        public Core.BorderLocations Border { get; set; }

        [DataMember(Name = "borderColor", EmitDefaultValue = false)]
        public Color BorderColor { get; set; }

        [DataMember(Name = "borderThickness", EmitDefaultValue = false)]
        public Length BorderThickness { get; set; }

        [DataMember(Name = "header", EmitDefaultValue = false)]
        public TableRow Header { get; set; }

        [DataMember(Name = "rows", EmitDefaultValue = false)]
        public List<TableRow> Rows { get; set; }

        [DataMember(Name = "tableAlignment", EmitDefaultValue = false)]
        public Core.Alignment TableAlignment { get; set; }

        [DataMember(Name = "stretchToFullWidth", EmitDefaultValue = false)]
        public bool StretchToFullWidth { get; set; }

        [DataMember(Name = "columnWidthStyle", EmitDefaultValue = false)]
        public Core.ColumnWidthStyle ColumnWidthStyle { get; set; }

        [DataMember(Name = "columnWidthsProperties", EmitDefaultValue = false)]
        public double[] ColumnWidthsProperties { get; set; }

        [DataMember(Name = "defaultVerticalContentAlignment", EmitDefaultValue = false)]
        public Core.Alignment DefaultVerticalContentAlignment { get; set; }

        [DataMember(Name = "defaultHorizontalContentAlignment", EmitDefaultValue = false)]
        public Core.Alignment DefaultHorizontalContentAlignment { get; set; }

        [DataMember(Name = "defaultCellMargins", EmitDefaultValue = false)]
        public Margins DefaultCellMargins { get; set; }

        [DataMember(Name = "defaultCellPadding", EmitDefaultValue = false)]
        public Margins DefaultCellPadding { get; set; }

        public Table()
        {
        }

        [DataMember(Name = "columnSetup", EmitDefaultValue = false)]
        public List<ColumnSetup> ColumnSetup { get; set; }

        public Table(Doc.ITable table) : base(table)
        {
            ColumnCount = table.ColumnCount;
            ShowHeader = table.ShowHeader;
            Border = table.Border;
            BorderColor = new Color(table.BorderColor);
            BorderThickness = new Length(table.BorderThickness);
            // The header is converted even when ShowHeader is false, so Build restores it whenever
            // it was stored.
            Header = new TableRow(table.Header);
            Rows = table.Rows.Select(r => new TableRow(r)).ToList();
            TableAlignment = table.TableAlignment;
            StretchToFullWidth = table.StretchToFullWidth;
            ColumnWidthStyle = table.ColumnWidthStyle;
            ColumnWidthsProperties = table.ColumnWidthsProperties;
            DefaultVerticalContentAlignment = table.DefaultVerticalContentAlignment;
            DefaultHorizontalContentAlignment = table.DefaultHorizontalContentAlignment;
            // Zero sides are left out here; each TableCell compares its own margins and padding
            // against these defaults.
            DefaultCellMargins = new Margins(table.DefaultCellMargins);
            DefaultCellPadding = new Margins(table.DefaultCellPadding);
            ColumnSetup = table.ColumnSetup.Select(c => new ColumnSetup(c)).ToList();
        }

        /// <summary>
        /// The table defaults are set before the rows, because the rows restore the cell margins
        /// and padding that were left out as equal to them.
        /// </summary>
        public Doc.ITable Build()
        {
            // The column count is passed to CreateTable instead of being set as a property
            // afterwards.
            Doc.ITable table = Doc.Implementation.DocumentFactory.CreateTable(ColumnCount);
            this.ApplyTo(table);
            table.ShowHeader = ShowHeader;
            table.Border = Border;
            table.BorderColor = BorderColor.AsCoreColor();
            table.BorderThickness = BorderThickness.AsCoreLength();
            table.TableAlignment = TableAlignment;
            table.StretchToFullWidth = StretchToFullWidth;
            table.ColumnWidthStyle = ColumnWidthStyle;
            // Copies into the array the new table already owns, starting at index 0. Array.CopyTo
            // throws if the stored array is longer than the target array, and a missing array
            // leaves the table's widths as they are.
            ColumnWidthsProperties?.CopyTo(table.ColumnWidthsProperties, 0);
            table.DefaultVerticalContentAlignment = DefaultVerticalContentAlignment;
            table.DefaultHorizontalContentAlignment = DefaultHorizontalContentAlignment;
            // A null DefaultCellMargins or DefaultCellPadding sets all four sides to 0 mm through
            // the extension ApplyTo.
            DefaultCellMargins.ApplyTo(table.DefaultCellMargins);
            DefaultCellPadding.ApplyTo(table.DefaultCellPadding);
            // Each stored setup goes onto the entry at the same index of the table's existing
            // ColumnSetup list, so index 2 configures the third column; a null list skips this
            // step.
            for (int i = 0; i < (ColumnSetup?.Count ?? 0); i++)
            {
                ColumnSetup[i].ApplyTo(table.ColumnSetup[i]);
            }
            Header?.ApplyTo(table.Header);
            // Each stored row is appended with AddRow in stored order and then filled; a null list
            // adds no rows.
            Rows?.ForEach(r => r.ApplyTo(table.AddRow()));
            return table;
        }
    }
}
