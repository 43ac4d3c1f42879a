/*
 * A WPF ToolBar subclass that keeps a bindable VisibilityOverflow value in step with whether any
 * items sit in the overflow area. The value is recomputed after the template is applied and
 * whenever ToolBar changes HasOverflowItems. When OverFlowButtonShowing is false, each refresh
 * also pins every item with OverflowMode.Never and closes the overflow popup.
 */
using System;
using System.Windows;
using System.Windows.Controls;

namespace Selvolio.Shared.View.Controls
{
    public class RaToolBar : ToolBar
    {
        #region Konstruktoren

        static RaToolBar()
        {
            // Makes the default style lookup use a theme style keyed to RaToolBar rather than the
            // plain ToolBar style.
            FrameworkElement.DefaultStyleKeyProperty.OverrideMetadata(typeof(RaToolBar), new FrameworkPropertyMetadata(typeof(RaToolBar)));
        }

        #endregion

        #region DependencyProperties
        /// <summary>
        /// DependencyProperty für Visibility des Overflow-Buttons
        /// </summary>
        public static readonly DependencyProperty VisibilityOverflowProperty =
                DependencyProperty.Register("VisibilityOverflow", typeof(Visibility), typeof(RaToolBar), new PropertyMetadata(Visibility.Collapsed));

        public static readonly DependencyProperty OverFlowButtonShowingProperty =
                DependencyProperty.Register("OverFlowButtonShowing", typeof(bool), typeof(RaToolBar), new PropertyMetadata(true));

        public Visibility VisibilityOverflow
        {
            get { return (Visibility)GetValue(VisibilityOverflowProperty); }
            set { SetValue(VisibilityOverflowProperty, value); }
        }

        public bool OverFlowButtonShowing
        {
            get { return (bool)GetValue(OverFlowButtonShowingProperty); }
            set { SetValue(OverFlowButtonShowingProperty, value); }
        }

        #endregion
        #region Überschreibungen

        /// <summary>
        /// OnApplyTemplate
        /// </summary>
        public override void OnApplyTemplate()
        {
            base.OnApplyTemplate();
            this.RefreshVisibilityOverflow();
        }

        /// <summary>
        /// OnPropertyChanged
        /// </summary>
        /// <param name="e"></param>
        protected override void OnPropertyChanged(DependencyPropertyChangedEventArgs e)
        {
            base.OnPropertyChanged(e);
            // ToolBar sets HasOverflowItems itself as items move into or out of the overflow panel
            // during layout, so VisibilityOverflow follows each such change.
            if (e.Property == System.Windows.Controls.ToolBar.HasOverflowItemsProperty)
                this.RefreshVisibilityOverflow();
        }

        #endregion

        #region Methoden

        /// <summary>
        /// RefreshVisibilityOverflow
        /// </summary>
        private void RefreshVisibilityOverflow()
        {
            // Any exception from the loop or from closing the popup is caught and ignored, and
            // execution continues with the assignment below.
            if (OverFlowButtonShowing == false)
            {
                try
                {
                    OverflowMode overflowMode = OverflowMode.Never;
                    foreach (var item in Items)
                    {
                        ToolBar.SetOverflowMode(item as DependencyObject, overflowMode);
                    }
                    
                    // Close ToolBar
                    this.IsOverflowOpen = false;
                    this.VisibilityOverflow = Visibility.Collapsed;
                }
                catch (Exception)
                {
                }
            }
            // This runs in every case, after the block above as well, so VisibilityOverflow ends
            // up Visible when at least one item is in the overflow panel and Collapsed otherwise.
            VisibilityOverflow = HasOverflowItems ? Visibility.Visible : Visibility.Collapsed;
        }

        #endregion
    }
}
