// Stand-in for the Infragistics WPF data presenter (Infragistics.Windows.DataPresenter): own code,
// written from what the callers use. Field layouts describe the columns that a XamDataGrid shows.
using System;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Globalization;
using System.Windows;
using System.Windows.Markup;

[assembly: XmlnsDefinition("http://infragistics.com/DataPresenter", "Infragistics.Windows.DataPresenter")]

namespace Infragistics.Windows.DataPresenter
{
    public enum FieldLengthUnitType { Auto, Pixel, Star }

    /// <summary>The width of a field: automatic, in pixels, or a share of the remaining width.</summary>
    [TypeConverter(typeof(FieldLengthConverter))]
    public struct FieldLength
    {
        public FieldLength(double value, FieldLengthUnitType unitType)
        {
            Value = value;
            UnitType = unitType;
        }

        public double Value { get; }
        public FieldLengthUnitType UnitType { get; }

        public static FieldLength Auto => new FieldLength(1, FieldLengthUnitType.Auto);
    }

    /// <summary>Reads a FieldLength from XAML: "Auto", "2*" or a number of pixels.</summary>
    public class FieldLengthConverter : TypeConverter
    {
        public override bool CanConvertFrom(ITypeDescriptorContext context, Type sourceType) =>
            sourceType == typeof(string) || base.CanConvertFrom(context, sourceType);

        public override object ConvertFrom(ITypeDescriptorContext context, CultureInfo culture, object value)
        {
            var text = (value as string)?.Trim();
            if (text == null) return base.ConvertFrom(context, culture, value);
            if (string.Equals(text, "Auto", StringComparison.OrdinalIgnoreCase)) return FieldLength.Auto;
            if (text.EndsWith("*"))
            {
                var share = text.TrimEnd('*');
                return new FieldLength(share.Length == 0 ? 1 : double.Parse(share, CultureInfo.InvariantCulture), FieldLengthUnitType.Star);
            }
            return new FieldLength(double.Parse(text, CultureInfo.InvariantCulture), FieldLengthUnitType.Pixel);
        }
    }

    /// <summary>What clicking a field's label does.</summary>
    public enum LabelClickAction { Default, Nothing, SortByOneFieldOnly }

    /// <summary>Where the group-by area is shown; the stand-in shows none.</summary>
    public enum GroupByAreaLocation { None, AboveDataArea, BelowDataArea }

    /// <summary>Settings of a field, or of all fields of a grid: styles, width, editing.</summary>
    public class FieldSettings
    {
        public Style CellValuePresenterStyle { get; set; }
        public Style LabelPresenterStyle { get; set; }
        public Style EditorStyle { get; set; }
        public bool? AllowEdit { get; set; }
        public FieldLength? Width { get; set; }
        public double CellMinWidth { get; set; }
        public LabelClickAction LabelClickAction { get; set; }
    }

    /// <summary>Settings of the field layouts of a grid.</summary>
    public class FieldLayoutSettings
    {
        public bool? AutoGenerateFields { get; set; }
        public bool? AllowDelete { get; set; }
        public bool? AllowAddNew { get; set; }
    }

    /// <summary>One column: the data item property Name, its label, width and settings.</summary>
    public class Field
    {
        private Visibility _visibility = Visibility.Visible;
        private object _label;
        private FieldLength? _width;

        internal event EventHandler Changed;

        public string Name { get; set; }

        public object Label
        {
            get { return _label ?? Name; }
            set { _label = value; Changed?.Invoke(this, EventArgs.Empty); }
        }

        public Visibility Visibility
        {
            get { return _visibility; }
            set { _visibility = value; Changed?.Invoke(this, EventArgs.Empty); }
        }

        public FieldLength? Width
        {
            get { return _width; }
            set { _width = value; Changed?.Invoke(this, EventArgs.Empty); }
        }

        public FieldSettings Settings { get; set; } = new FieldSettings();

        /// <summary>The position of the field in its layout.</summary>
        public int Index => Owner?.Fields.IndexOf(this) ?? -1;

        public FieldLayout Owner { get; internal set; }
    }

    public class FieldCollection : ObservableCollection<Field>
    {
        public Field this[string name]
        {
            get
            {
                foreach (var field in this)
                    if (field.Name == name) return field;
                return null;
            }
        }
    }

    /// <summary>The fields that the records of a grid show.</summary>
    [ContentProperty(nameof(Fields))]
    public class FieldLayout
    {
        public FieldLayout()
        {
            Fields = new FieldCollection();
            Fields.CollectionChanged += (s, e) =>
            {
                if (e.NewItems != null)
                    foreach (Field f in e.NewItems) { f.Owner = this; f.Changed += (fs, fe) => Changed?.Invoke(this, EventArgs.Empty); }
                Changed?.Invoke(this, EventArgs.Empty);
            };
        }

        internal event EventHandler Changed;

        public FieldCollection Fields { get; }

        /// <summary>The same fields as Fields.</summary>
        public FieldCollection FieldItems => Fields;
    }

    public class FieldLayoutCollection : ObservableCollection<FieldLayout> { }
}
