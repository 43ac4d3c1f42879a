/*
 * Provides a combo box for picking a DKS direction. It registers a bindable list of direction
 * entries and points WPF at a default style keyed by its own type. Once the template is applied,
 * it fills the list with default entries if no list was supplied.
 */
namespace Selvolio.EAkte.Shared.Views.Controls {
    using System.Collections.ObjectModel;
    using System.Windows;
    using Model;
    using galvolin.bu.dms;
    using Selvolio.Shared.View.Controls;

    public class DKSRichtungRaComboBox :
        RaComboBoxEx {

        /// <summary>
        /// Defaults to null, which is what OnApplyTemplate tests to decide whether to build the
        /// default entries.
        /// </summary>
        public static readonly DependencyProperty DksRichtungObjListProperty =
            DependencyProperty.Register(
                nameof(DksRichtungObjList),
                typeof(ObservableCollection<DksRichtungObj>),
                typeof(DKSRichtungRaComboBox),
                new PropertyMetadata(null));


        public ObservableCollection<DksRichtungObj> DksRichtungObjList {
            get => (ObservableCollection<DksRichtungObj>)this.GetValue(DksRichtungObjListProperty);
            set => this.SetValue(DksRichtungObjListProperty, value);
        }

        private static void OnDksRichtungObjListPropertyChanged(DependencyObject d, DependencyPropertyChangedEventArgs e) =>
            ((DKSRichtungRaComboBox)d).OnDksRichtungObjListChanged();

        private void OnDksRichtungObjListChanged() {
            return;
        }

        /// <summary>
        /// Without this override WPF would use the base class's default style instead of one keyed
        /// to this type.
        /// </summary>
        static DKSRichtungRaComboBox() =>
            DefaultStyleKeyProperty.OverrideMetadata(
                typeof(DKSRichtungRaComboBox),
                new FrameworkPropertyMetadata(typeof(DKSRichtungRaComboBox)));

        public override void OnApplyTemplate() {
            base.OnApplyTemplate();

            // A list already supplied from XAML or a binding is kept. The default offers four
            // modes in the order Keine, Eingang, Ausgang, Intern, with no Auto entry.
            if(this.DksRichtungObjList == null) {
                this.DksRichtungObjList = new ObservableCollection<DksRichtungObj> {
                    new DksRichtungObj(EingangAusgangModi.Keine),
                    new DksRichtungObj(EingangAusgangModi.Eingang),
                    new DksRichtungObj(EingangAusgangModi.Ausgang),
                    new DksRichtungObj(EingangAusgangModi.Intern)
                };
            }
        }
    }
}
