/*
 * A WPF templated control that holds an AddressM and an item template and items panel as
 * dependency properties. When its template is applied, it looks up three named parts: a text box,
 * a popup and an items control. If the text box part is present, the control subscribes to its
 * TextChanged event.
 */
using Selvolio.MasterData.DataProvider.Model;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Controls.Primitives;

namespace Selvolio.MasterData.View.Controls
{
    public class RaAddressBox2 : Control
    {
        /// <summary>
        /// The template must use these part names. A part that is missing or of another type leaves
        /// its field null, because the lookups cast with as.
        /// </summary>
        private const string PartRaTextBox = "PART_RaTextBox";
        private const string PartPopup = "PART_Popup";
        private const string PartItemsControl = "PART_ItemsControl";

        private Shared.View.Controls.RaTextBox _raTextBox;
        private Popup _popup;
        private ItemsControl _itemsControl;

        /// <summary>
        /// The default is null, and there is no change callback, so setting Address runs no code in
        /// this class.
        /// </summary>
        public static readonly DependencyProperty AddressProperty =
            DependencyProperty.Register("Address", typeof(AddressM), typeof(RaAddressBox2), new PropertyMetadata(null));

        public static readonly DependencyProperty ItemTemplateProperty =
            DependencyProperty.Register("ItemTemplate", typeof(DataTemplate), typeof(RaAddressBox2), new PropertyMetadata(null));

        public static readonly DependencyProperty ItemsPanelProperty =
            DependencyProperty.Register("ItemsPanel", typeof(ItemsPanelTemplate), typeof(RaAddressBox2), new PropertyMetadata(null));

        static RaAddressBox2()
        {
            // This makes the control take its template from a style keyed by its own type rather
            // than from the base Control style.
            DefaultStyleKeyProperty.OverrideMetadata(typeof(RaAddressBox2), new FrameworkPropertyMetadata(typeof(RaAddressBox2)));
        }

        public AddressM Address
        {
            get { return (AddressM)GetValue(AddressProperty); }
            set { SetValue(AddressProperty, value); }
        }

        public DataTemplate ItemTemplate
        {
            get { return (DataTemplate)GetValue(ItemTemplateProperty); }
            set { SetValue(ItemTemplateProperty, value); }
        }

        public ItemsPanelTemplate ItemsPanel
        {
            get { return (ItemsPanelTemplate)GetValue(ItemsPanelProperty); }
            set { SetValue(ItemsPanelProperty, value); }
        }

        public override void OnApplyTemplate()
        {
            base.OnApplyTemplate();

            _raTextBox = GetTemplateChild(PartRaTextBox) as Shared.View.Controls.RaTextBox;
            // The null check lets the control work with a template that has no text box part.
            if (_raTextBox != null)
            {
                _raTextBox.TextChanged += _raTextBox_TextChanged;
            }

            _popup = GetTemplateChild(PartPopup) as Popup;
            _itemsControl = GetTemplateChild(PartItemsControl) as ItemsControl;
        }

        private void _raTextBox_TextChanged(object sender, System.Windows.Controls.TextChangedEventArgs e)
        {
        }
    }
}
