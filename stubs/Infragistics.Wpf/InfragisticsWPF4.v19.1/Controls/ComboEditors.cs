// Stand-in for the Infragistics WPF combo editors (XamComboEditor, XamMultiColumnComboEditor): own
// code, written from what the callers use.
using System;
using System.Collections.ObjectModel;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Data;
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

        internal abstract ComboColumnContentProviderBase GenerateContentProvider();
    }

    public class TextComboColumn : ComboColumn
    {
        internal override ComboColumnContentProviderBase GenerateContentProvider() => new TextComboColumnContentProvider();
    }

    public class ImageComboColumn : ComboColumn
    {
        internal override ComboColumnContentProviderBase GenerateContentProvider() => new ImageComboColumnContentProvider();
    }

    /// <summary>What a combo cell shows its value with; one kind per kind of column.</summary>
    public abstract class ComboColumnContentProviderBase { }

    public class TextComboColumnContentProvider : ComboColumnContentProviderBase { }

    public class ImageComboColumnContentProvider : ComboColumnContentProviderBase { }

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

        /// <summary>Before the drop-down shows, each row gets one cell per visible column.</summary>
        protected override void OnDropDownOpened(EventArgs e)
        {
            var row = new FrameworkElementFactory(typeof(ComboCellsPanel));
            row.SetValue(StackPanel.OrientationProperty, Orientation.Horizontal);
            foreach (var column in Columns.Where(c => c.Visibility == Visibility.Visible))
            {
                var cell = new FrameworkElementFactory(typeof(ComboCellControl));
                cell.SetValue(ComboCellControl.ColumnProperty, column);
                if (column.Key != null) cell.SetBinding(ContentControl.ContentProperty, new Binding(column.Key));
                if (column.CellStyle != null) cell.SetValue(StyleProperty, column.CellStyle);
                if (column.Width?.WidthType == ComboColumnWidthType.Pixel) cell.SetValue(WidthProperty, column.Width.Value.Value);
                cell.SetValue(MinWidthProperty, column.MinimumWidth);
                row.AppendChild(cell);
            }
            var style = new Style(typeof(ComboBoxItem), ItemContainerStyle);
            style.Setters.Add(new Setter(ContentControl.ContentTemplateProperty, new DataTemplate { VisualTree = row }));
            ItemContainerStyle = style;
            base.OnDropDownOpened(e);
        }
    }
}
