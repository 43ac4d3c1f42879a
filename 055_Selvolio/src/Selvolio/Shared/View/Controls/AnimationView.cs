using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;
using Selvolio.Shared.View.Controls.Enums;

namespace Selvolio.Shared.View.Controls
{
    /// <summary>
    /// Shows one item of its ItemsSource at a time, each in its own container laid over the others
    /// by an AnimationViewPanel. Changing SelectedIndex while SwipeDirection is Left or Right slides
    /// the new item in (from the right for Left, from the left for Right); otherwise it is shown at
    /// once. The neighbouring containers stay in the layout, hidden, so their viewers exist.
    /// </summary>
    internal class AnimationView : ItemsControl
    {
        public static readonly DependencyProperty SelectedIndexProperty = DependencyProperty.Register("SelectedIndex", typeof(int), typeof(AnimationView), new PropertyMetadata(0, OnSelectedIndexChanged));

        public static readonly DependencyProperty SwipeDirectionProperty = DependencyProperty.Register("SwipeDirection", typeof(PreviewSwipeDirections), typeof(AnimationView), new PropertyMetadata(PreviewSwipeDirections.None));

        private int _runningAnimations;

        public AnimationView()
        {
            ItemsPanel = new ItemsPanelTemplate(new FrameworkElementFactory(typeof(AnimationViewPanel)));
            ClipToBounds = true;
            ItemContainerGenerator.StatusChanged += (o, e) => UpdateVisibility();
        }

        public int SelectedIndex
        {
            get { return (int)GetValue(SelectedIndexProperty); }
            set { SetValue(SelectedIndexProperty, value); }
        }

        public PreviewSwipeDirections SwipeDirection
        {
            get { return (PreviewSwipeDirections)GetValue(SwipeDirectionProperty); }
            set { SetValue(SwipeDirectionProperty, value); }
        }

        public bool IsAnimating => _runningAnimations > 0;

        public DependencyObject CurrentDocumentControl => ContainerAt(SelectedIndex);

        public DependencyObject NextDocumentControl => ContainerAt(SelectedIndex + 1);

        public DependencyObject PreviousDocumentControl => ContainerAt(SelectedIndex - 1);

        /// <summary>
        /// The panel that holds the containers, once they are generated.
        /// </summary>
        public UIElement RootVisual => CurrentDocumentControl == null ? null : VisualTreeHelper.GetParent(CurrentDocumentControl) as UIElement;

        private DependencyObject ContainerAt(int index)
        {
            int count = Items.Count;
            return count == 0 ? null : ItemContainerGenerator.ContainerFromIndex(((index % count) + count) % count);
        }

        private static void OnSelectedIndexChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            var view = (AnimationView)d;
            var oldContainer = view.ContainerAt((int)e.OldValue) as UIElement;
            var newContainer = view.CurrentDocumentControl as UIElement;

            view.UpdateVisibility();

            if (oldContainer == null || newContainer == null || ReferenceEquals(oldContainer, newContainer) || view.ActualWidth <= 0)
            {
                return;
            }

            double width = view.ActualWidth;

            switch (view.SwipeDirection)
            {
                case PreviewSwipeDirections.Left:
                    view.Slide(oldContainer, 0, -width, true);
                    view.Slide(newContainer, width, 0, false);
                    break;
                case PreviewSwipeDirections.Right:
                    view.Slide(oldContainer, 0, width, true);
                    view.Slide(newContainer, -width, 0, false);
                    break;
            }
        }

        private void Slide(UIElement container, double from, double to, bool hideWhenDone)
        {
            container.RenderTransform = new TranslateTransform(from, 0);
            container.Visibility = Visibility.Visible;

            var storyboard = AnimationFactory.Instance.GetAnimation(container, to, from);
            _runningAnimations++;
            storyboard.Completed += (o, e) =>
            {
                _runningAnimations--;
                if (hideWhenDone && !ReferenceEquals(container, CurrentDocumentControl))
                {
                    container.Visibility = Visibility.Hidden;
                }
            };
            storyboard.Begin();
        }

        /// <summary>
        /// The selected container is visible, the others are hidden (but still measured).
        /// </summary>
        private void UpdateVisibility()
        {
            var current = CurrentDocumentControl;

            for (int i = 0; i < Items.Count; i++)
            {
                if (ItemContainerGenerator.ContainerFromIndex(i) is UIElement container)
                {
                    container.Visibility = ReferenceEquals(container, current) ? Visibility.Visible : Visibility.Hidden;
                }
            }
        }
    }
}
