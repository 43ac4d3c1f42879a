/*
 * Shows each item of its list as a Button and reports clicks through a single ItemClick event that
 * carries the clicked item, so consumers never handle individual buttons.
 */
using System;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Controls.Primitives;

namespace Selvolio.Shared.View.ControlsInternal
{
    public class RaSplitButtonItemsControlEventArgs : EventArgs
    {
        public object Item { get; private set; }

        public RaSplitButtonItemsControlEventArgs(object item)
        {
            Item = item;
        }
    }

    public class RaSplitButtonItemsControl : ItemsControl
    {
        public delegate void RaSplitButtonItemsControlEventHandler(object sender, RaSplitButtonItemsControlEventArgs e);

        public event RaSplitButtonItemsControlEventHandler ItemClick;

        private void RaiseItemClick(Button button)
        {
            // The container's DataContext is the item it was generated for, so that item is what
            // the event passes on.
            ItemClick?.Invoke(this, new RaSplitButtonItemsControlEventArgs(button.DataContext));
        }

        protected override DependencyObject GetContainerForItemOverride()
        {
            var newButton = new Button();

            // Attach a single 'Click' event handler for all current and future buttons.
            newButton.Click += (o, e) => RaiseItemClick((Button) o);

            return newButton;
        }

        private void newButton_Click(object sender, RoutedEventArgs e)
        {
            // Intentionally left blank.
        }

        /// <summary>
        /// Always false, so every item, even one that is itself a Button, gets its own generated
        /// Button with the click wiring.
        /// </summary>
        protected override bool IsItemItsOwnContainerOverride(object item)
        {
            return false;
        }
    }
}
