/*
 * Extends RaListBox with a bindable SelectedItemsList dependency property that is refreshed from
 * SelectedItems after each selection change. The flow is one way: the property has no change
 * callback, so a value bound into it does not change the selection and is replaced on the next
 * change.
 */
using Selvolio.Shared.View.Controls;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Interactivity;

namespace Selvolio.Office.Controls
{
    public class MultiSelectListBox : RaListBox
    {
        public static readonly DependencyProperty SelectedItemsListProperty = DependencyProperty.Register(
            "SelectedItemsList",
            typeof(System.Collections.IList),
            typeof(MultiSelectListBox), new PropertyMetadata(null));

        public System.Collections.IList SelectedItemsList
        {
            get
            {
                return (System.Collections.IList)GetValue(SelectedItemsListProperty);
            }
            set
            {
                SetValue(SelectedItemsListProperty, value);
            }
        }

        protected override void OnSelectionChanged(SelectionChangedEventArgs e)
        {
            base.OnSelectionChanged(e);
            // The base handling runs first so SelectedItems already holds the new selection; the
            // property is assigned on every change, including when the selection becomes empty.
            SelectedItemsList = SelectedItems;
        }
    }
}
