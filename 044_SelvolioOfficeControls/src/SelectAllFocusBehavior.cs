/*
 * Provides an attached Enable property. When it is true on an element, focus landing on an
 * RaTextBox or PasswordBox inside that element selects all of its text. The first mouse press on
 * the element, while it does not yet hold keyboard focus, only moves focus to it. The press is
 * marked handled so the text box's own mouse handling cannot change the selection made on focus.
 */
using System.Windows;
using System.Windows.Controls;
using System.Windows.Controls.Primitives;

using Selvolio.Shared.View.Controls;
using System.Windows.Input;

namespace Selvolio.Office.Controls
{
    public class SelectAllFocusBehavior
    {
        public static readonly DependencyProperty EnableProperty = DependencyProperty.RegisterAttached(
            "Enable",
            typeof(bool),
            typeof(SelectAllFocusBehavior),
            new FrameworkPropertyMetadata(false, OnEnableChanged));

        public static bool GetEnable(FrameworkElement frameworkElement)
            => (bool)frameworkElement.GetValue(EnableProperty);

        public static void SetEnable(FrameworkElement frameworkElement, bool value)
            => frameworkElement.SetValue(EnableProperty, value);

        /// <summary>
        /// Targets that are not FrameworkElements, and values that are not bool, are ignored.
        /// </summary>
        private static void OnEnableChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            if (d is not FrameworkElement frameworkElement)
            {
                return;
            }

            if (e.NewValue is not bool enable)
            {
                return;
            }

            // The callback runs only when the value actually changes, so setting true twice does
            // not attach the handlers twice.
            if (enable)
            {
                frameworkElement.GotFocus += SelectAll;
                frameworkElement.PreviewMouseDown += IgnoreMouseButton;
            }
            else
            {
                frameworkElement.GotFocus -= SelectAll;
                frameworkElement.PreviewMouseDown -= IgnoreMouseButton;
            }
        }

        private static void SelectAll(object sender, RoutedEventArgs e)
        {
            // OriginalSource is used because GotFocus bubbles: a text box nested inside the
            // element is still found, and other element types are left alone.
            if (e.OriginalSource is FrameworkElement element)
            {
                if (element is RaTextBox textBox)
                {
                    textBox.SelectAll();
                }
                else if(element is PasswordBox passwordBox)
                {
                    passwordBox.SelectAll();
                }
            }
        }

        private static void IgnoreMouseButton(object sender, MouseButtonEventArgs e)
        {
            var frameworkElement = sender as FrameworkElement;
            // Once keyboard focus is within the element, clicks pass through normally, so the
            // caret can be placed and text selected with the mouse.
            if (frameworkElement is null || frameworkElement.IsKeyboardFocusWithin)
            {
                return;
            }

            e.Handled = true;
            frameworkElement.Focus();
        }

    }
}
