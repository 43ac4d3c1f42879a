// Stand-in for the parts of Infragistics' WPF editors' templates (Infragistics.Controls.Editors.Primitives
// and Infragistics.Controls.Primitives): own code, written from what the callers use.
using System.Windows.Controls;

namespace Infragistics.Controls.Editors.Primitives
{
    using Infragistics.Controls.Editors;

    /// <summary>The text box in an editor's template.</summary>
    public class SpecializedTextBox : TextBox { }

    /// <summary>The panel that lays out a combo editor's drop-down items.</summary>
    public class ItemsPanel : StackPanel { }

    /// <summary>The panel that lays out a multi-column combo's drop-down rows.</summary>
    public class MultiColumnComboItemsPanel : StackPanel { }

    /// <summary>The row of cells of one multi-column combo item.</summary>
    public class ComboCellsPanel : StackPanel { }

    /// <summary>The header cell of a multi-column combo's column.</summary>
    public class ComboHeaderCellControl : ContentControl { }

    /// <summary>One cell of a multi-column combo row.</summary>
    public class ComboCellControl : ContentControl
    {
        public static readonly System.Windows.DependencyProperty ColumnProperty = System.Windows.DependencyProperty.Register(
            nameof(Column), typeof(ComboColumn), typeof(ComboCellControl));

        public ComboColumn Column
        {
            get { return (ComboColumn)GetValue(ColumnProperty); }
            set { SetValue(ColumnProperty, value); }
        }

        /// <summary>What the cell shows its value with, after the kind of its column.</summary>
        public ComboColumnContentProviderBase ContentProvider => Column?.GenerateContentProvider();
    }
}

namespace Infragistics.Controls.Primitives
{
    /// <summary>The grip that resizes a drop-down.</summary>
    public class PopupResizer : ContentControl { }

    /// <summary>The expand/collapse marker of a tree node.</summary>
    public class ExpansionIndicator : System.Windows.Controls.Primitives.ToggleButton { }
}
