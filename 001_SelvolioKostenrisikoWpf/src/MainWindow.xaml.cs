/*
 * Code-behind of the main window. It binds a MainViewModel, trims the view in standalone mode and
 * keeps the view model's SelectedKostensatzVM in step with the selected tab. It owns at most one
 * Quotentabelle window, built on demand from the selected tab's QuotentabelleVM and toggled by two
 * buttons or Alt+Q. Changing tabs or closing the main window closes it, and its Closing handler
 * clears the field so the next toggle builds a fresh one. Return moves focus to the next element.
 */
using System;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using System.Windows.Media;
using System.Windows.Media.Imaging;

namespace Selvolio.Kostenrisiko.Wpf
{
    using System.ComponentModel;
    using Selvolio.Kostenrisiko.VM.ViewModel;
    using Selvolio.Kostenrisiko.Wpf.Helpers;
    using Selvolio.Shared.View.Controls;
    using Selvolio.Kostenrisiko.Wpf.UserControls;
    
    public partial class MainWindow : RaWindow
    {
        /// <summary>
        /// Created by the field initializer, so it exists before the constructor assigns
        /// DataContext.
        /// </summary>
        private MainViewModel _viewModel = new MainViewModel(new ErrorHandler(), new SendToEakte());
        /// <summary>
        /// Null while no Quotentabelle window exists; set by ToggleQuotentabelle and cleared by its
        /// Closing handler.
        /// </summary>
        private Window _quotentabelleWindow;
        private object _quotenWindowLock = new object();


        public MainWindow()
        {
            // DataContext is set before InitializeComponent so XAML bindings resolve against the
            // view model from the start.
            DataContext = _viewModel;

            InitializeComponent();
        }
        protected override void OnInitialized(EventArgs e)
        {
            base.OnInitialized(e);

            if (App.IsStandalone)
            {
                this.OptimizeViewForStandalone();
            }

            // Sets the initial selection once the tab control exists; later changes arrive through
            // TabControl_SelectionChanged.
            TrySetSelectedKostensatz();

            // Template parts of the tab control can only be found once its visual tree is built.
            // So the style tweak waits for the first Activated and then unsubscribes itself.
            this.Activated += this.AdjustTabControlStyle;
        }

        private void OptimizeViewForStandalone()
        {
            ButtonEakte.Visibility = Visibility.Collapsed;
            ButtonEBrief.Visibility = Visibility.Collapsed;
            WindowHeader.ButtonInfoVisibility = Visibility.Collapsed;
            _viewModel.LbMain = "SELVOLIO Kostenrisiko";
            Icon = BitmapFrame.Create(new Uri($"pack://application:,,,/Resources/Kostenrisiko_all-size.ico", UriKind.RelativeOrAbsolute));
        }

        private void AdjustTabControlStyle(object sender, EventArgs e)
        {
            var contentPanel = WpfHelper.GetElementByPredicate<Border>(this.mainTabControl, border => string.Equals(border.Name, "ContentPanel"));
            if (contentPanel !=null)
            {
                contentPanel.BorderBrush = new SolidColorBrush(Colors.Black);
                contentPanel.BorderThickness = new Thickness(1, 0, 0, 0);
            }

            var headerPanel = WpfHelper.GetElementByPredicate<Panel>(this.mainTabControl, panel => string.Equals(panel.Name, "HeaderPanel"));
            if (headerPanel !=null)
            {
                headerPanel.Margin = new Thickness(0, -1, 0, 0);
            }

            this.Activated -= this.AdjustTabControlStyle;
        }

        protected override void OnKeyDown(KeyEventArgs e)
        {
            if (!e.Handled)
            {
                // Return acts like Tab: focus moves to the next element and the key is marked
                // handled.
                if (e.Key == Key.Return)
                {
                    if (Keyboard.FocusedElement is UIElement uiElement)
                    {
                        e.Handled = true;

                        uiElement.MoveFocus(new TraversalRequest(FocusNavigationDirection.Next));
                    }
                }
                else if (Keyboard.IsKeyDown(Key.LeftAlt) || Keyboard.IsKeyDown(Key.RightAlt))
                {
                    // While Alt is held WPF reports e.Key as Key.System, so Q is checked through
                    // the keyboard state instead.
                    if (Keyboard.IsKeyDown(Key.Q))
                    {
                        e.Handled = true;

                        this.ToggleQuotentabelle();
                    }
                }
            }

            base.OnKeyDown(e);
        }

        protected override void OnPreviewKeyDown(KeyEventArgs e)
        {
            if (!e.Handled && e.Key == Key.Return && Keyboard.FocusedElement is UIElement uiElement)
            {
                // Check buttons get Return in the preview phase, before they can consume it, so
                // they too move focus forward.
                if (uiElement is RaCheckButton)
                {
                    e.Handled = true;

                    uiElement.MoveFocus(new TraversalRequest(FocusNavigationDirection.Next));
                }
            }

            base.OnPreviewKeyDown(e);
        }

        private void ToggleQuotentabelle()
        {
            lock (this._quotenWindowLock)
            {
                // The first toggle creates and shows the window. Later toggles restore it when
                // minimized, hide it when visible and show it again when hidden.
                if (this._quotentabelleWindow == null)
                {
                    // Takes the table of the tab selected now. Changing tabs closes the window, so
                    // it never shows another tab's table.
                    this._quotentabelleWindow = new QuotentabelleWindow(this._viewModel.SelectedKostensatzVM.QuotentabelleVM);
                    this._quotentabelleWindow.Icon = this.Icon;
                    this._quotentabelleWindow.Closing += this.QuotentabelleWindow_Closing;
                    this._quotentabelleWindow.Show();
                }
                else
                {
                    if (this._quotentabelleWindow.WindowState == WindowState.Minimized)
                    {
                        this._quotentabelleWindow.WindowState = WindowState.Normal;
                    }
                    else if (this._quotentabelleWindow.Visibility == Visibility.Visible)
                    {
                        this._quotentabelleWindow.Hide();
                    }
                    else
                    {
                        this._quotentabelleWindow.Visibility = Visibility.Visible;
                    }
                }
            }
        }

        private void QuotentabelleWindow_Closing(object sender, CancelEventArgs e)
        {
            lock (this._quotenWindowLock)
            {
                // Clearing the field makes the next toggle build a new window, since a closed WPF
                // window cannot be shown again.
                this._quotentabelleWindow.Closing -= this.QuotentabelleWindow_Closing;
                this._quotentabelleWindow = null;
            }
        }

        protected override void OnClosing(CancelEventArgs e)
        {
            lock (this._quotenWindowLock)
            {
                // Close raises Closing synchronously on this thread, and that handler re-enters
                // this lock, which Monitor allows.
                this._quotentabelleWindow?.Close();
            }

            base.OnClosing(e);
        }

        private void ButtonQuotentabelle_Click(object sender, RoutedEventArgs e)
        {
            this.ToggleQuotentabelle();
        }

        private void ButtonQuotentabelleTab_Click(object sender, RoutedEventArgs e)
        {
            this.ToggleQuotentabelle();
        }

        private void RaWindowFooter_ButtonOKClick(object sender, EventArgs e)
        {
            this.Close();
        }

        private void TabControl_SelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            // Closing here drops the previous tab's table; the next toggle builds one for the new
            // tab.
            _quotentabelleWindow?.Close();

            TrySetSelectedKostensatz();
        }

        private void TrySetSelectedKostensatz()
        {
            // Only a tab whose content is a Kostensatz with a KostensatzViewModel DataContext
            // changes the selection; otherwise the previous view model stays selected.
            if((this.mainTabControl.SelectedItem as TabItem)?.Content is Kostensatz kostensatz && kostensatz.DataContext is KostensatzViewModel kostensatzVM )
            {
                this._viewModel.SelectedKostensatzVM = kostensatzVM;
            }
        }
    }


    public partial class DefaultStlyes : ResourceDictionary
    {
    }
}
