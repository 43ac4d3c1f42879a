/*
 * Wires the combo's runtime behavior once it is loaded. An implicit collapsed style hides the
 * drop-down's column header cells, and the popup's Opened event is turned into
 * ComboCellsPanelOpened. The inner text box gets the auto-select and Space handlers, and the
 * one-shot select timer is started. Unloaded removes the two text box handlers, and the tree
 * searches walk the visual tree depth-first and return the first match.
 */
using System.Linq;
using Infragistics.Controls.Editors.Primitives;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Controls.Primitives;
using System.Windows.Media;
using Infragistics.Controls.Editors;
using Infragistics.Windows;

namespace Selvolio.Shared.View.Controls
{
    public partial class RaMultiColumnComboBoxEx
    {
        private void RaMultiColumnComboBoxEx_Loaded(object sender, RoutedEventArgs e)
        {
            // A style stored under the ComboHeaderCellControl type key becomes the implicit style
            // for every header cell below this control, so the column headers collapse. The
            // Contains check keeps a repeated Loaded from adding the key twice, which
            // ResourceDictionary.Add rejects.
            if (sender is XamMultiColumnComboEditor multiColumnComboEditor
                && !multiColumnComboEditor.Resources.Contains(typeof(ComboHeaderCellControl)))
            {
                Style hidden = new Style(typeof(ComboHeaderCellControl));
                hidden.Setters.Add(new Setter(VisibilityProperty, Visibility.Collapsed));

                multiColumnComboEditor.Resources.Add(typeof(ComboHeaderCellControl), hidden);
            }

            // When a Popup descendant is found, each time it opens it raises ComboCellsPanelOpened
            // through popup_Opened.
            if (Utilities.GetDescendantFromType(this, typeof(Popup), true) is Popup popup)
            {
                popup.Opened += popup_Opened;
            }

            if (Utilities.GetDescendantFromType(this, typeof(SpecializedTextBox), false) is SpecializedTextBox textBox)
            {
                textBox.TextChanged += AutoSelect_TextChanged;
                textBox.PreviewKeyDown += AutoDropDown_PreviewKeyDown;
            }

            // With a 50 ms interval the tick comes shortly after loading, and selectTimer_Tick
            // stops the timer after that one tick. Tag receives a boxed copy of the current
            // _selectionCompleted value.
            this._selectTimer.Tick += selectTimer_Tick;
            this._selectTimer.Interval = System.TimeSpan.FromMilliseconds(50);
            this._selectTimer.Tag = this._selectionCompleted;
            this._selectTimer.Start();

        }

        /// <summary>
        /// Only the text box handlers are removed. The search must find the same SpecializedTextBox
        /// that Loaded found for the -= to detach them.
        /// </summary>
        private void RaMultiColumnComboBoxEx_Unloaded(object sender, RoutedEventArgs e)
        {

            if (!(Utilities.GetDescendantFromType(this, typeof(SpecializedTextBox), false) is SpecializedTextBox textBox))
                return;
            textBox.TextChanged -= AutoSelect_TextChanged;
            textBox.PreviewKeyDown -= AutoDropDown_PreviewKeyDown;
        }

        private void RaiseComboCellsPanelOpened(MultiColumnComboItemsPanel panel)
        {
            var handle = ComboCellsPanelOpened;

            // The sender is the found items panel, so subscribers get the panel directly rather
            // than the combo.
            handle?.Invoke(panel, new RoutedEventArgs());
        }

        /// <summary>
        /// Searches the opened popup's content for the items panel; when none is found, no event is
        /// raised.
        /// </summary>
        private void popup_Opened(object sender, System.EventArgs e)
        {
            if (!(sender is Popup popup))
                return;

            var panel = FindMultiColumnComboItemsPanel(popup.Child);

            if (panel == null)
                return;

            RaiseComboCellsPanelOpened(panel);
        }

        /// <summary>
        /// Pre-order depth-first search: each child is tested, then its subtree, before the next
        /// sibling. It matches the exact runtime type, so subclasses of MultiColumnComboItemsPanel
        /// are not returned.
        /// </summary>
        private MultiColumnComboItemsPanel FindMultiColumnComboItemsPanel(DependencyObject root)
        {
            for (int i = 0; i < VisualTreeHelper.GetChildrenCount(root); i++)
            {
                DependencyObject child = VisualTreeHelper.GetChild(root, i);

                if (child.GetType() == typeof(MultiColumnComboItemsPanel))
                {
                    return child as MultiColumnComboItemsPanel;
                }

                child = FindMultiColumnComboItemsPanel(child);

                if (child != null)
                {
                    return child as MultiColumnComboItemsPanel;
                }
            }

            return null;
        }

        /// <summary>
        /// Pre-order depth-first search for the first FrameworkElement whose Name equals name
        /// (ordinal, case-sensitive). Children that are not FrameworkElements are still searched
        /// below. Returns null when nothing matches.
        /// </summary>
        private FrameworkElement GetChildFromName(DependencyObject parent, string name)
        {
            //check if the child element is the element you are looking for
            FrameworkElement foundChild = null;

            for (int i = 0; i < VisualTreeHelper.GetChildrenCount(parent); i++)
            {
                var feItem = VisualTreeHelper.GetChild(parent, i) as FrameworkElement;
                if (feItem != null && feItem.Name.Equals(name))
                {
                    return VisualTreeHelper.GetChild(parent, i) as System.Windows.FrameworkElement;
                }
                else
                {
                    //we didnt found the element so go through all the children and sub-children to find
                    //the element we want
                    foundChild = GetChildFromName(VisualTreeHelper.GetChild(parent, i), name);
                    //we found the child element we are looking for so break
                    if (foundChild != null)
                    {
                        break;
                    }
                }
            }
            return foundChild;
        }

    }
}
