/*
 * Every change to ItemsSource, ItemTemplate or SelectedIndex runs UpdateSlots, which refills three
 * fixed ContentPresenter slots. A SelectedIndex change may then start a slide of the current slot,
 * chosen by SwipeDirection and sized by the view's width. The count of running slides backs
 * IsAnimating. The element has one visual child, the panel, and passes measuring and arranging
 * straight to it.
 */
using System.Collections;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;
using Selvolio.Shared.View.Controls.Enums;

namespace Selvolio.Shared.View.Controls
{
    /// <summary>
    /// Shows the item of ItemsSource at SelectedIndex in the current slot, with the items before
    /// and after it (wrapping around) in two hidden slots, all three laid over one another by an
    /// AnimationViewPanel and built from ItemTemplate. The slots keep their elements when the items
    /// move, so the current slot's viewer stays the same. Changing SelectedIndex while
    /// SwipeDirection is Left or Right slides the current slot in from the right or the left.
    /// </summary>
    internal class AnimationView : FrameworkElement
    {
        /// <summary>
        /// Only replacing the whole source refreshes the slots; adding to or removing from the same
        /// collection does not, since nothing else calls UpdateSlots.
        /// </summary>
        public static readonly DependencyProperty ItemsSourceProperty = DependencyProperty.Register("ItemsSource", typeof(IEnumerable), typeof(AnimationView), new PropertyMetadata(null, (d, e) => ((AnimationView)d).UpdateSlots()));

        public static readonly DependencyProperty ItemTemplateProperty = DependencyProperty.Register("ItemTemplate", typeof(DataTemplate), typeof(AnimationView), new PropertyMetadata(null, (d, e) => ((AnimationView)d).UpdateSlots()));

        /// <summary>
        /// Any int is accepted, including negative values or values past the item count, because
        /// UpdateSlots wraps the index.
        /// </summary>
        public static readonly DependencyProperty SelectedIndexProperty = DependencyProperty.Register("SelectedIndex", typeof(int), typeof(AnimationView), new PropertyMetadata(0, OnSelectedIndexChanged));

        /// <summary>
        /// There is no change callback, so a new direction takes effect only at the next
        /// SelectedIndex change; set it before the index.
        /// </summary>
        public static readonly DependencyProperty SwipeDirectionProperty = DependencyProperty.Register("SwipeDirection", typeof(PreviewSwipeDirections), typeof(AnimationView), new PropertyMetadata(PreviewSwipeDirections.None));

        /// <summary>
        /// Clipping keeps the current slot from drawing outside the view while it stands a full
        /// width off to one side.
        /// </summary>
        private readonly AnimationViewPanel _panel = new AnimationViewPanel { ClipToBounds = true };
        private readonly ContentPresenter _previous = new ContentPresenter { Visibility = Visibility.Hidden };
        private readonly ContentPresenter _next = new ContentPresenter { Visibility = Visibility.Hidden };
        private readonly ContentPresenter _current = new ContentPresenter();
        private int _runningAnimations;

        public AnimationView()
        {
            _panel.Children.Add(_previous);
            _panel.Children.Add(_next);
            // Added last, the current slot is drawn above the two hidden slots.
            _panel.Children.Add(_current);
            // Together with VisualChildrenCount and GetVisualChild, this makes the panel the
            // element's one visual child; without them it would not be measured or drawn.
            AddVisualChild(_panel);
        }

        public IEnumerable ItemsSource
        {
            get { return (IEnumerable)GetValue(ItemsSourceProperty); }
            set { SetValue(ItemsSourceProperty, value); }
        }

        public DataTemplate ItemTemplate
        {
            get { return (DataTemplate)GetValue(ItemTemplateProperty); }
            set { SetValue(ItemTemplateProperty, value); }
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

        /// <summary>
        /// Each SlideIn adds one and each Completed removes one, so overlapping slides keep this
        /// true until the last one ends.
        /// </summary>
        public bool IsAnimating => _runningAnimations > 0;

        /// <summary>
        /// Callers get the presenters themselves, whose Content changes with SelectedIndex.
        /// </summary>
        public DependencyObject CurrentDocumentControl => _current;

        public DependencyObject NextDocumentControl => _next;

        public DependencyObject PreviousDocumentControl => _previous;

        public UIElement RootVisual => _panel;

        protected override int VisualChildrenCount => 1;

        protected override Visual GetVisualChild(int index) => _panel;

        protected override Size MeasureOverride(Size availableSize)
        {
            _panel.Measure(availableSize);
            return _panel.DesiredSize;
        }

        protected override Size ArrangeOverride(Size finalSize)
        {
            _panel.Arrange(new Rect(finalSize));
            return finalSize;
        }

        private static void OnSelectedIndexChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            var view = (AnimationView)d;
            view.UpdateSlots();

            double width = view.ActualWidth;

            // Before the first layout ActualWidth is 0. The slots are still refilled, but there is
            // no slide, since an offset of 0 would not move anything.
            if (width <= 0)
            {
                return;
            }

            // None, and any other value, leaves the new item in place without animating.
            switch (view.SwipeDirection)
            {
                case PreviewSwipeDirections.Left:
                    view.SlideIn(width);
                    break;
                case PreviewSwipeDirections.Right:
                    view.SlideIn(-width);
                    break;
            }
        }

        private void SlideIn(double from)
        {
            // Places the current slot at its starting offset, e.g. 400 for a 400-wide view swiping
            // Left, so it starts fully outside the clipped panel.
            _current.RenderTransform = new TranslateTransform(from, 0);

            var storyboard = AnimationFactory.Instance.GetAnimation(_current, 0, from);
            _runningAnimations++;
            storyboard.Completed += (o, e) => _runningAnimations--;
            storyboard.Begin();
        }

        /// <summary>
        /// The slots show the items at SelectedIndex - 1, SelectedIndex and SelectedIndex + 1
        /// (modulo the item count).
        /// </summary>
        private void UpdateSlots()
        {
            // The items are copied into a list for indexed access; a null source gives null.
            var items = ItemsSource?.Cast<object>().ToList();

            foreach (var slot in new[] { _previous, _current, _next })
            {
                // The template is set before the empty check, so it applies even with no items;
                // with no items the slots keep their old Content.
                slot.ContentTemplate = ItemTemplate;
            }

            if (items == null || items.Count == 0)
            {
                return;
            }

            int count = items.Count;
            // C# % keeps the sign of the dividend, so count is added before the second %. With
            // SelectedIndex 0 and 3 items: (-1 % 3 + 3) % 3 = 2. With one item, all three slots
            // show that item.
            _previous.Content = items[((SelectedIndex - 1) % count + count) % count];
            _current.Content = items[(SelectedIndex % count + count) % count];
            _next.Content = items[((SelectedIndex + 1) % count + count) % count];
        }
    }
}
