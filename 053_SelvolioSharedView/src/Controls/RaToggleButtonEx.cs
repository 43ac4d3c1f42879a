/*
 * A toggle button with its own default style, brush properties for the checked and unchecked
 * backgrounds, and an InteractionType that follows the hosting window. On template application it
 * finds a RaWindow through GetParent. When one exists, it binds InteractionType one-way to it;
 * without one, the property keeps its Mouse default or a local value.
 */
using System.Windows;
using System.Windows.Controls.Primitives;
using System.Windows.Data;
using System.Windows.Media;
using Selvolio.Shared.View.Extensions;
using Selvolio.Shared.View.Types;

namespace Selvolio.Shared.View.Controls {
    public class RaToggleButtonEx : ToggleButton {
        public static readonly DependencyProperty InteractionTypeProperty =
            DependencyProperty.Register(nameof(InteractionType), typeof(InteractionType), typeof(RaToggleButtonEx),
                new PropertyMetadata(InteractionType.Mouse));

        /// <summary>
        /// The default brushes are white for checked and a light grey of 210, 210, 210 for
        /// unchecked. Each is a single instance shared by every button that does not set its own.
        /// </summary>
        public static readonly DependencyProperty CheckedBackgroundColorProperty =
            DependencyProperty.Register(nameof(CheckedBackgroundColor), typeof(Brush), typeof(RaToggleButtonEx),
                new PropertyMetadata(new SolidColorBrush(Colors.White)));

        public static readonly DependencyProperty UnCheckedBackgroundColorProperty =
            DependencyProperty.Register(nameof(UnCheckedBackgroundColor), typeof(Brush), typeof(RaToggleButtonEx),
                new PropertyMetadata(new SolidColorBrush(Color.FromRgb(210, 210, 210))));

        private RaWindow RaWindow { get; set; }

        public InteractionType InteractionType {
            get => (InteractionType)GetValue(InteractionTypeProperty);
            set => SetValue(InteractionTypeProperty, value);
        }
        public Brush CheckedBackgroundColor {
            get => (Brush)GetValue(CheckedBackgroundColorProperty);
            set => SetValue(CheckedBackgroundColorProperty, value);
        }

        public Brush UnCheckedBackgroundColor {
            get => (Brush)GetValue(UnCheckedBackgroundColorProperty);
            set => SetValue(UnCheckedBackgroundColorProperty, value);
        }

        public override void OnApplyTemplate() {
            base.OnApplyTemplate();

            RaWindow = this.GetParent<RaWindow>();

            // With a OneWay binding, changes on the window reach the button, but setting
            // InteractionType on the button never writes back. SetBinding also replaces any local
            // value set earlier.
            if (RaWindow != null) {
                SetBinding(InteractionTypeProperty, new Binding {
                    Source = RaWindow,
                    Path = new PropertyPath(nameof(RaWindow.InteractionType)),
                    Mode = BindingMode.OneWay
                });
            }
        }

        static RaToggleButtonEx(){
            DefaultStyleKeyProperty.OverrideMetadata(typeof(RaToggleButtonEx), new FrameworkPropertyMetadata(typeof(RaToggleButtonEx)));
        }
    }
}
