using System.Collections.Generic;
using System.Runtime.Serialization;

using Doc = Selvolio.Common.Document.Document;
using Core = Selvolio.Common.Document.Core;

namespace Selvolio.Common.Document.Serialization
{
    /// <summary>
    /// Table layout, header row and rows; default cell margins and padding let cells store only
    /// what differs.
    /// </summary>
    [DataContract()]
    internal class Table : DocumentPart
    {
        [DataMember(Name = "columnCount", EmitDefaultValue = false)]
        public int ColumnCount { get; set; }

        [DataMember(Name = "showHeader", EmitDefaultValue = false)]
        public bool ShowHeader { get; set; }

        [DataMember(Name = "border", EmitDefaultValue = false)]
        public Core.BorderLocations Border { get; set; }

        /// <summary>
        /// Default is null, so no border colour is written.
        /// </summary>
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

        /// <summary>
        /// Column width values; how they are read depends on ColumnWidthStyle.
        /// </summary>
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

        /// <summary>
        /// Always throws, so a document containing a table cannot be serialized yet.
        /// </summary>
        public Table(Doc.ITable table) : base(table)
        {
            throw new System.NotImplementedException("Implement ColumnSetup Serialization!");
        }

        /// <summary>
        /// Always throws, so tables cannot be rebuilt from serialized data.
        /// </summary>
        public Doc.ITable Build()
        {
            throw new System.NotImplementedException("Implement ColumnSetup Serialization!");
        }
    }
}
