/*
 * A WPF check box with its own default style key and two layout properties, CheckmarkSize and
 * CheckmarkMargin. When its template is applied, it binds its InteractionType one way to the
 * enclosing RaWindow's InteractionType, as the footer button does.
 */
using System.Windows;
using System.Windows.Controls;
using System.Windows.Data;
using Selvolio.Shared.View.Extensions;
using Selvolio.Shared.View.Types;

namespace Selvolio.Shared.View.Controls {
    public class RaCheckBox : CheckBox {
        static RaCheckBox() {
            DefaultStyleKeyProperty.OverrideMetadata(typeof(RaCheckBox),
                                                    new FrameworkPropertyMetadata(typeof(RaCheckBox)));
        }

        /// <summary>
        /// Window returned by GetParent during OnApplyTemplate. It is null when the check box has
        /// no RaWindow above it.
        /// </summary>
        private RaWindow RaWindow { get; set; }

        // types of interaction (mouse, touch, ..)
        public static readonly DependencyProperty InteractionTypeProperty =
            DependencyProperty.Register("InteractionType",
                typeof(InteractionType),
                typeof(RaCheckBox),
                new PropertyMetadata(InteractionType.Mouse));
        public InteractionType InteractionType {
            get => (InteractionType)GetValue(InteractionTypeProperty);
            set => SetValue(InteractionTypeProperty, value);
        }
        
        public static readonly DependencyProperty CheckmarkSizeProperty =
            DependencyProperty.Register("CheckmarkSize",
                typeof(double),
                typeof(RaCheckBox),
                new PropertyMetadata(double.NaN));
        public double CheckmarkSize {
            get => (double)GetValue(CheckmarkSizeProperty);
            set => SetValue(CheckmarkSizeProperty, value);
        }
        
        public static readonly DependencyProperty CheckmarkMarginProperty =
            DependencyProperty.Register("CheckmarkMargin",
                typeof(double),
                typeof(RaCheckBox),
                new PropertyMetadata(5.0));
        public double CheckmarkMargin {
            get => (double)GetValue(CheckmarkMarginProperty);
            set => SetValue(CheckmarkMarginProperty, value);
        }

        /// <summary>
        /// The lookup waits until the template is applied rather than happening in the constructor.
        /// If no RaWindow is found, InteractionType keeps its default of Mouse or any locally set
        /// value. Once bound, later changes to the window's mode flow into this property.
        /// </summary>
        public override void OnApplyTemplate() {
            base.OnApplyTemplate();

            RaWindow = this.GetParent<RaWindow>();
            if (RaWindow != null) {
                this.SetBinding(InteractionTypeProperty, new Binding {
                    Source = this.RaWindow,
                    Path = new PropertyPath("InteractionType"),
                    Mode = BindingMode.OneWay
                });
            }
        }
    }
}
