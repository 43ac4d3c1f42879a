using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using System.Windows.Media;
using Selvolio.Shared.View.Controls;

namespace Selvolio.Shared.View.Controls
{
    /// <summary>
    /// Button whose ToolTip opens on click or touch as well as on hover. Its DataContext is set to
    /// the button so the tooltip template can bind to the ToolTip* properties.
    /// </summary>
    public class RaToolTipButton : Button
    {
        #region DependencyProperties
        /// <summary>
        /// ToolTip width
        /// </summary>
        public static readonly DependencyProperty ToolTipWidthProperty =
                DependencyProperty.Register("ToolTipWidth", typeof(int), typeof(RaToolTipButton), new PropertyMetadata(325));

        /// <summary>
        /// ToolTip caption
        /// </summary>
        public static readonly DependencyProperty ToolTipCaptionProperty =
                DependencyProperty.Register("ToolTipCaption", typeof(string), typeof(RaToolTipButton), new PropertyMetadata(string.Empty));

        /// <summary>
        /// ToolTip Caption Right
        /// </summary>
        public static readonly DependencyProperty ToolTipCaptionRightProperty =
                DependencyProperty.Register("ToolTipCaptionRight", typeof(string), typeof(RaToolTipButton), new PropertyMetadata(string.Empty));

        /// <summary>
        /// ToolTip Image
        /// </summary>
        public static readonly DependencyProperty ToolTipImageProperty =
                DependencyProperty.Register("ToolTipImage", typeof(ImageSource), typeof(RaToolTipButton), new PropertyMetadata(null));

        /// <summary>
        /// ToolTip Placement
        /// </summary>
        public static readonly DependencyProperty ToolTipPlacementProperty =
                DependencyProperty.Register("ToolTipPlacement", typeof(System.Windows.Controls.Primitives.PlacementMode), typeof(RaToolTipButton), new PropertyMetadata(System.Windows.Controls.Primitives.PlacementMode.Mouse));

        /// <summary>
        /// Image shown on the button itself, separate from ToolTipImage, which belongs to the
        /// tooltip.
        /// </summary>
        public static readonly DependencyProperty ImageProperty =
                DependencyProperty.Register("Image", typeof(ImageSource), typeof(RaToolTipButton), new PropertyMetadata(null));

        public static readonly DependencyProperty ButtonContentProperty =
                DependencyProperty.Register("ButtonContent", typeof(object), typeof(RaToolTipButton), new PropertyMetadata(null));

        /// <summary>
        /// Bereite for size of TolTip
        /// </summary>
        public int ToolTipWidth
        {
            get { return (int)GetValue(ToolTipWidthProperty); }
            set { SetValue(ToolTipWidthProperty, value); }
        }

        /// <summary>
        /// Caption of ToolTip
        /// </summary>
        public string ToolTipCaption
        {
            get { return (string)GetValue(ToolTipCaptionProperty); }
            set { SetValue(ToolTipCaptionProperty, value); }
        }

        /// <summary>
        /// Preview value of ToolTip. On the right hand side of the companion
        /// </summary>
        public string ToolTipCaptionRight
        {
            get { return (string)GetValue(ToolTipCaptionRightProperty); }
            set { SetValue(ToolTipCaptionRightProperty, value); }
        }

        /// <summary>
        /// Bild des Tooltips
        /// </summary>
        public ImageSource ToolTipImage
        {
            get { return (ImageSource)GetValue(ToolTipImageProperty); }
            set { SetValue(ToolTipImageProperty, value); }
        }

        /// <summary>
        /// Defaults to Mouse, so the tooltip appears at the pointer.
        /// </summary>
        public System.Windows.Controls.Primitives.PlacementMode ToolTipPlacement
        {
            get { return (System.Windows.Controls.Primitives.PlacementMode)GetValue(ToolTipPlacementProperty); }
            set { SetValue(ToolTipPlacementProperty, value); }
        }

        public ImageSource Image
        {
            get { return (ImageSource)GetValue(ImageProperty); }
            set { SetValue(ImageProperty, value); }
        }

        public object ButtonContent
        {
            get { return GetValue(ButtonContentProperty); }
            set { SetValue(ButtonContentProperty, value); }
        }

        #endregion

        #region Konstruktoren
        /// <summary>
        /// Initializes a new instance of the <see cref="RaToolTipButton"/> class.
        /// </summary>
        public RaToolTipButton()
        {
            // Instance handlers for the click and touch open, and the focus-loss and mouse-leave
            // close. They act only when the ToolTip property holds a ToolTip object, not plain
            // content.
            this.Click += RaToolTipButton_Click;
            this.LostFocus += RaToolTipButton_LostFocus;
            this.MouseLeave += RaToolTipButton_MouseLeave;
            this.TouchEnter += RaToolTipButton_TouchEnter;
        }

        static RaToolTipButton()
        {
            FrameworkElement.DefaultStyleKeyProperty.OverrideMetadata(typeof(RaToolTipButton), new FrameworkPropertyMetadata(typeof(RaToolTipButton)));
        }
        #endregion
        #region Event-Handler

        /// <summary>
        /// Overrides when the tooltip is opened the data context
        /// <see cref="System.Windows.FrameworkElement.ToolTipOpening"/> with the button.
        /// </summary>
        /// <param name="e">The <see cref="ToolTipEventArgs "/> instance containing the event data.</param>
        protected override void OnToolTipOpening(ToolTipEventArgs e)
        {
            // Sets the DataContext before hover opening proceeds, so bindings resolve to the
            // element that raised the event.
            if (e.Source is DependencyObject)
            {
                ToolTip t = ToolTipService.GetToolTip(e.Source as DependencyObject) as ToolTip;
                if (t != null)
                {
                    t.DataContext = e.Source;
                }
            }

            base.OnToolTipOpening(e);
        }

        /// <summary>
        /// Transfers the context menu bound the button if the button has been clicked
        /// <see cref="System.Windows.Controls.Primitives.ButtonBase.Click"/> in the data context.
        /// </summary>
        /// <param name="sender">The sender.</param>
        /// <param name="e">The <see cref="RoutedEventArgs"/> instance containing the event data.</param>
        private void RaToolTipButton_Click(object sender, RoutedEventArgs e)
        {
            if (sender is DependencyObject)
            {
                ToolTip t = ToolTipService.GetToolTip(sender as DependencyObject) as ToolTip;
                if (t != null)
                {
                    t.DataContext = sender;
                    // Opening it directly makes the tooltip appear on click, not only after the
                    // hover delay.
                    t.IsOpen = true;             // This is important!
                }
            }
        }

        /// <summary>
        /// Hides the local information if the button loses focus.
        /// </summary>
        /// <param name="sender">The sender.</param>
        /// <param name="e">The <see cref="RoutedEventArgs"/> instance containing the event data.</param>
        private void RaToolTipButton_LostFocus(object sender, RoutedEventArgs e)
        {
            // Closes a tooltip opened by click or touch; without this it could stay open after
            // focus moves.
            if (sender is DependencyObject)
            {
                ToolTip t = ToolTipService.GetToolTip(sender as DependencyObject) as ToolTip;
                if (t != null)
                {
                    t.IsOpen = false;
                }
            }
        }

        /// <summary>
        /// Hides the ToolTip if the mouse if the button "Leaving
        /// <see cref="FrameworkElement.MouseLeave"/>, the button is left with the mouse pointer off".
        /// </summary>
        /// <param name="sender">The sender.</param>
        /// <param name="e">The <see cref="RoutedEventArgs"/> instance containing the event data.</param>
        private void RaToolTipButton_MouseLeave(object sender, MouseEventArgs e)
        {
            if (sender is DependencyObject)
            {
                ToolTip t = ToolTipService.GetToolTip(sender as DependencyObject) as ToolTip;
                if (t != null)
                {
                    // Without this, a tooltip opened by click could stay open after the pointer
                    // leaves.
                    t.IsOpen = false;
                }
            }
        }


        /// <summary>
        /// Touches the enter.
        /// </summary>
        /// <param name="sender">Der Auslöser des Event</param>
        /// <param name="e">The <see cref="RoutedEventArgs"/> instance containing the event data.</param>
        private void RaToolTipButton_TouchEnter(object sender, TouchEventArgs e)
        {
            if (sender is DependencyObject)
            {
                ToolTip t = ToolTipService.GetToolTip(sender as DependencyObject) as ToolTip;
                if (t != null)
                {
                    // Marked handled only when a ToolTip exists, so the touch does not route
                    // further to ancestors; otherwise touch routing is untouched.
                    e.Handled = true;
                    t.DataContext = sender;
                    t.IsOpen = true;
                }

            }
        }
        #endregion
    }
}
