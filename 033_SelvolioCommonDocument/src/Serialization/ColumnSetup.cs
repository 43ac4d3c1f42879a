using System.Runtime.Serialization;

using Core = Selvolio.Common.Document.Core;

namespace Selvolio.Common.Document.Serialization
{
    /// <summary>
    /// Data-contract mirror of <see cref="Core.ColumnSetup"/>; a missing width limit stays null.
    /// </summary>
    [DataContract()]
    internal class ColumnSetup
    {
        [DataMember(Name = "columnWidthStyle", EmitDefaultValue = false)]
        public Core.ColumnWidthStyle ColumnWidthStyle { get; set; }

        [DataMember(Name = "minWidth", EmitDefaultValue = false)]
        public Length MinWidth { get; set; }

        [DataMember(Name = "maxWidth", EmitDefaultValue = false)]
        public Length MaxWidth { get; set; }

        [DataMember(Name = "width", EmitDefaultValue = false)]
        public Length Width { get; set; }

        [DataMember(Name = "priority", EmitDefaultValue = false)]
        public double Priority { get; set; }

        [DataMember(Name = "relativeRatio", EmitDefaultValue = false)]
        public double RelativeRatio { get; set; }

        [DataMember(Name = "ignoreContentForMeasurementMinimum", EmitDefaultValue = false)]
        public bool IgnoreContentForMeasurementMinimum { get; set; }

        public ColumnSetup()
        {
        }

        public ColumnSetup(Core.ColumnSetup columnSetup)
        {
            ColumnWidthStyle = columnSetup.ColumnWidthStyle;
            MinWidth = columnSetup.MinWidth.HasValue ? new Length(columnSetup.MinWidth.Value) : null;
            MaxWidth = columnSetup.MaxWidth.HasValue ? new Length(columnSetup.MaxWidth.Value) : null;
            Width = new Length(columnSetup.Width);
            Priority = columnSetup.Priority;
            RelativeRatio = columnSetup.RelativeRatio;
            IgnoreContentForMeasurementMinimum = columnSetup.IgnoreContentForMeasurementMinimum;
        }

        public void ApplyTo(Core.ColumnSetup columnSetup)
        {
            columnSetup.ColumnWidthStyle = ColumnWidthStyle;
            columnSetup.MinWidth = MinWidth?.AsCoreLength();
            columnSetup.MaxWidth = MaxWidth?.AsCoreLength();
            columnSetup.Width = Width.AsCoreLength();
            columnSetup.Priority = Priority;
            columnSetup.RelativeRatio = RelativeRatio;
            columnSetup.IgnoreContentForMeasurementMinimum = IgnoreContentForMeasurementMinimum;
        }
    }
}
