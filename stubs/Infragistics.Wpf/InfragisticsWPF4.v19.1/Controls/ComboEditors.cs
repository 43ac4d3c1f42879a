// Stand-in for the Infragistics WPF combo editors (XamComboEditor, XamMultiColumnComboEditor): own
// code, written from what the callers use.
using System.Collections.ObjectModel;
using System.Windows;
using System.Windows.Controls;
using Infragistics.Controls.Editors.Primitives;

namespace Infragistics.Controls.Editors
{
    /// <summary>The control that shows one item of a XamComboEditor's list.</summary>
    public class ComboEditorItemControl : ContentControl { }

    /// <summary>One data item of a XamComboEditor.</summary>
    public class ComboEditorItem : ComboEditorItemBase<ComboEditorItemControl> { }

    /// <summary>Single- or multi-select combo box over an items source.</summary>
    public class XamComboEditor : ComboEditorBase<ComboEditorItem, ComboEditorItemControl> { }

    /// <summary>One data item of a XamMultiColumnComboEditor, shown as a row of cells.</summary>
    public class ComboRow : ComboEditorItemBase<ComboCellsPanel> { }

    /// <summary>Width of a combo column: fixed, as wide as its cells, or a share of the rest.</summary>
    public struct ComboColumnWidth
    {
        public ComboColumnWidth(double value, ComboColumnWidthType type)
        {
            Value = value;
            WidthType = type;
        }

        public double Value { get; }
        public ComboColumnWidthType WidthType { get; }

        public static ComboColumnWidth SizeToCells => new ComboColumnWidth(1, ComboColumnWidthType.SizeToCells);
        public static ComboColumnWidth Star => new ComboColumnWidth(1, ComboColumnWidthType.Star);
    }

    public enum ComboColumnWidthType { Pixel, SizeToCells, Star }

    /// <summary>A column of a multi-column combo: the data item property it shows and its cell style.</summary>
    public abstract class ComboColumn : DependencyObject
    {
        public string Key { get; set; }
        public Visibility Visibility { get; set; } = Visibility.Visible;
        public Style CellStyle { get; set; }
        public ComboColumnWidth? Width { get; set; }
        public double MinimumWidth { get; set; }
    }

    public class TextComboColumn : ComboColumn { }

    public class ImageComboColumn : ComboColumn { }

    /// <summary>Combo box whose drop-down shows the data items in columns.</summary>
    public class XamMultiColumnComboEditor : ComboEditorBase<ComboRow, ComboCellsPanel>
    {
        public static readonly DependencyProperty FilterModeProperty = DependencyProperty.Register(
            nameof(FilterMode), typeof(FilterMode), typeof(XamMultiColumnComboEditor),
            new PropertyMetadata(FilterMode.FilterOnAllColumns));

        public ObservableCollection<ComboColumn> Columns { get; } = new ObservableCollection<ComboColumn>();

        public FilterMode FilterMode
        {
            get { return (FilterMode)GetValue(FilterModeProperty); }
            set { SetValue(FilterModeProperty, value); }
        }
    }
}
