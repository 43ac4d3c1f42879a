/*
 * Window for one QuotentabelleViewModel, which is required and becomes the DataContext before the
 * XAML loads. Return moves focus to the next element, with check buttons caught in the preview
 * phase. The footer OK button closes the window.
 */
using System;
using System.Windows;
using System.Windows.Input;
using Selvolio.Shared.View.Controls;

namespace Selvolio.Kostenrisiko.Wpf
{
    using Selvolio.Kostenrisiko.VM.ViewModel;

    public partial class QuotentabelleWindow : RaWindow
    {
        private readonly QuotentabelleViewModel _quotentabelleVM;

        public QuotentabelleWindow(QuotentabelleViewModel quotentabelleVM)
        {
            // A null view model throws here rather than leaving the window with empty bindings.
            _quotentabelleVM = quotentabelleVM ?? throw new ArgumentNullException(nameof(quotentabelleVM));

            DataContext = _quotentabelleVM;

            InitializeComponent();
        }

        protected override void OnKeyDown(KeyEventArgs e)
        {
            if (!e.Handled && e.Key == Key.Return && Keyboard.FocusedElement is UIElement uiElement)
            {
                // Unlike MainWindow, there is no Alt handling here.
                e.Handled = true;

                uiElement.MoveFocus(new TraversalRequest(FocusNavigationDirection.Next));
            }

            base.OnKeyDown(e);
        }

        protected override void OnPreviewKeyDown(KeyEventArgs e)
        {
            if (!e.Handled && e.Key == Key.Return && Keyboard.FocusedElement is UIElement uiElement)
            {
                if (uiElement is RaCheckButton)
                {
                    e.Handled = true;

                    uiElement.MoveFocus(new TraversalRequest(FocusNavigationDirection.Next));
                }
            }

            base.OnPreviewKeyDown(e);
        }

        private void RaWindowFooter_ButtonOkClick(object sender, EventArgs e)
        {
            Close();
        }
    }
}
