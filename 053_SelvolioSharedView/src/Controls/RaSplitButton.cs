/*
 * A templated split button that pairs a toggle button with a drop-down list of items.
 * OnApplyTemplate finds the toggle button, popup and items control by part name and wires their
 * events. Checking the toggle opens the drop-down and captures the mouse, and unchecking closes it
 * and releases the capture. Clicking an item stores it in SelectedItem, which raises
 * SelectedItemChanged, and then closes the drop-down.
 */
using Selvolio.Shared.View.ControlsInternal;
using System;
using System.Collections;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Controls.Primitives;
using System.Windows.Input;

namespace Selvolio.Shared.View.Controls
{
    public class RaSplitButton : Control
    {
        /// <summary>
        /// OnApplyTemplate looks up these part names, so a template must use them. A part that is
        /// missing, or is not of the expected type, leaves its field null and its wiring is
        /// skipped.
        /// </summary>
        private const string PartRaToggleButton = "PART_RaToggleButton";
        private const string PartPopup = "PART_Popup";
        private const string PartItemsControl = "PART_RaSplitButtonItemsControl";

        /// <summary>
        /// These fields stay null until OnApplyTemplate runs.
        /// </summary>
        private RaToggleButton _raToggleButton = null;
        private Popup _popup = null;
        private RaSplitButtonItemsControl _raSplitButtonItemsControl = null;

        public static readonly DependencyProperty ItemsPanelProperty = DependencyProperty.Register(nameof(ItemsPanel), typeof(ItemsPanelTemplate), typeof(RaSplitButton), new PropertyMetadata(null));

        public static readonly DependencyProperty ItemTemplateProperty = DependencyProperty.Register(nameof(ItemTemplate), typeof(DataTemplate), typeof(RaSplitButton), new PropertyMetadata(null));

        public static readonly DependencyProperty ItemsSourceProperty = DependencyProperty.Register(nameof(ItemsSource), typeof(IEnumerable), typeof(RaSplitButton), new PropertyMetadata(null));

        /// <summary>
        /// A change callback raises SelectedItemChanged, but only when the stored value actually
        /// changes. Setting the value it already holds fires nothing.
        /// </summary>
        public static readonly DependencyProperty SelectedItemProperty = DependencyProperty.Register(nameof(SelectedItem), typeof(object), typeof(RaSplitButton), new PropertyMetadata(null, OnSelectedItemPropertyChanged));
        public event EventHandler SelectedItemChanged;
        /// <summary>
        /// The event carries EventArgs.Empty, so handlers must read SelectedItem to get the new
        /// value.
        /// </summary>
        private void RaiseSelectedItemChanged() { if (SelectedItemChanged != null) { SelectedItemChanged(this, EventArgs.Empty); } }

        /// <summary>
        /// The default of -1 means no index.
        /// </summary>
        public static readonly DependencyProperty SelectedIndexProperty = DependencyProperty.Register(nameof(SelectedIndex), typeof(int), typeof(RaSplitButton), new PropertyMetadata(-1));

        public static readonly DependencyProperty IsDropDownOpenProperty = DependencyProperty.Register(nameof(IsDropDownOpen), typeof(bool), typeof(RaSplitButton), new PropertyMetadata(false));

        /// <summary>
        /// The default height is 300 device-independent units.
        /// </summary>
        public static readonly DependencyProperty MaxDropDownHeightProperty = DependencyProperty.Register(nameof(MaxDropDownHeight), typeof(double), typeof(RaSplitButton), new PropertyMetadata(300d));

        public static readonly DependencyProperty ContentTemplateProperty = DependencyProperty.Register(nameof(ContentTemplate), typeof(DataTemplate), typeof(RaSplitButton), new PropertyMetadata(null));

        static RaSplitButton()
        {
            // Makes the control look up its default template under the RaSplitButton type key.
            DefaultStyleKeyProperty.OverrideMetadata(typeof(RaSplitButton), new FrameworkPropertyMetadata(typeof(RaSplitButton)));
        }

        public ItemsPanelTemplate ItemsPanel
        {
            get { return (ItemsPanelTemplate)GetValue(ItemsPanelProperty); }
            set { SetValue(ItemsPanelProperty, value); }
        }

        public DataTemplate ItemTemplate
        {
            get { return (DataTemplate)GetValue(ItemTemplateProperty); }
            set { SetValue(ItemTemplateProperty, value); }
        }

        public IEnumerable ItemsSource
        {
            get { return (IEnumerable)GetValue(ItemsSourceProperty); }
            set { SetValue(ItemsSourceProperty, value); }
        }


        public object SelectedItem
        {
            get { return GetValue(SelectedItemProperty); }
            set { SetValue(SelectedItemProperty, value); }
        }

        /// <summary>
        /// The callback is static, so it casts the sender back to RaSplitButton and raises the
        /// instance event.
        /// </summary>
        private static void OnSelectedItemPropertyChanged(DependencyObject d, DependencyPropertyChangedEventArgs e) { ((RaSplitButton)d).RaiseSelectedItemChanged(); }

        public int SelectedIndex
        {
            get { return (int)GetValue(SelectedIndexProperty); }
            set { SetValue(SelectedIndexProperty, value); }
        }

        public bool IsDropDownOpen
        {
            get { return (bool)GetValue(IsDropDownOpenProperty); }
            set { SetValue(IsDropDownOpenProperty, value); }
        }

        public double MaxDropDownHeight
        {
            get { return (double)GetValue(MaxDropDownHeightProperty); }
            set { SetValue(MaxDropDownHeightProperty, value); }
        }

        public DataTemplate ContentTemplate
        {
            get { return (DataTemplate)GetValue(ContentTemplateProperty); }
            set { SetValue(ContentTemplateProperty, value); }
        }

        public RaSplitButton()
        {
        }

        public override void OnApplyTemplate()
        {
            base.OnApplyTemplate();

            // The `as` cast yields null if the template part is of another type, and then none of
            // the toggle handlers are attached.
            _raToggleButton = GetTemplateChild(PartRaToggleButton) as RaToggleButton;
            if (_raToggleButton != null)
            {
                // When the toggle is checked, the drop-down opens. SubTree capture routes mouse
                // input to this control and its descendants, and the outside-capture handler
                // catches clicks anywhere else.
                _raToggleButton.Checked += (object o, RoutedEventArgs e) =>
                {
                    IsDropDownOpen = true;
                    Mouse.Capture(this, CaptureMode.SubTree);
                    Mouse.AddPreviewMouseDownOutsideCapturedElementHandler(this, OnPreviewMouseDownOutsideCaptured);
                };

                // Undoes the Checked steps: closes the drop-down, releases the capture and removes
                // the outside-click handler.
                _raToggleButton.Unchecked += (object o, RoutedEventArgs e) =>
                {
                    IsDropDownOpen = false;
                    Mouse.Capture(null);
                    Mouse.RemovePreviewMouseDownOutsideCapturedElementHandler(this, OnPreviewMouseDownOutsideCaptured);
                };
            }
            _popup = GetTemplateChild(PartPopup) as Popup;
            _raSplitButtonItemsControl = GetTemplateChild(PartItemsControl) as RaSplitButtonItemsControl;

            if (_raSplitButtonItemsControl != null)
            {
                // Item clicks are the path by which a selection reaches SelectedItem.
                _raSplitButtonItemsControl.ItemClick += _raSplitButtonItemsControl_ItemClick;
            }
        }

        /// <summary>
        /// Only sets IsDropDownOpen to false. Releasing the capture and removing this handler
        /// happen in the toggle's Unchecked handler.
        /// </summary>
        private void OnPreviewMouseDownOutsideCaptured(object sender, MouseButtonEventArgs e)
        {
            IsDropDownOpen = false;
        }

        /// <summary>
        /// The clicked item is assigned first, which raises SelectedItemChanged if it differs from
        /// the current value, and only then is the drop-down closed.
        /// </summary>
        private void _raSplitButtonItemsControl_ItemClick(object sender, RaSplitButtonItemsControlEventArgs e)
        {
            SelectedItem = e.Item;
            IsDropDownOpen = false;
        }
    }
}
