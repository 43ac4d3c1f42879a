/*
 * A toggle button with its own default style, whose InteractionType follows the window that hosts
 * it. When its template is applied, it looks up a RaWindow ancestor. If one is found, it binds
 * InteractionType one-way to that window's property; otherwise the value stays at its Mouse
 * default or at a locally set value.
 */
using System.Windows;
using System.Windows.Controls.Primitives;
using System.Windows.Data;
using Selvolio.Shared.View.Extensions;
using Selvolio.Shared.View.Types;

namespace Selvolio.Shared.View.Controls {
    public class RaCheckButton : ToggleButton {
        public static readonly DependencyProperty InteractionTypeProperty =
            DependencyProperty.Register(nameof(InteractionType), typeof(InteractionType), typeof(RaCheckButton),
                new PropertyMetadata(InteractionType.Mouse));

        private RaWindow RaWindow { get; set; }

        public InteractionType InteractionType {
            get => (InteractionType)GetValue(InteractionTypeProperty);
            set => SetValue(InteractionTypeProperty, value);
        }

        public override void OnApplyTemplate() {
            base.OnApplyTemplate();

            // The lookup runs on each template application, so a re-templated button rebinds to
            // the window that GetParent returns at that point.
            RaWindow = this.GetParent<RaWindow>();

            if (RaWindow != null) {
                SetBinding(InteractionTypeProperty, new Binding {
                    Source = RaWindow,
                    Path = new PropertyPath(nameof(RaWindow.InteractionType)),
                    Mode = BindingMode.OneWay
                });
            }
        }

        static RaCheckButton() {
            DefaultStyleKeyProperty.OverrideMetadata(typeof(RaCheckButton), new FrameworkPropertyMetadata(typeof(RaCheckButton)));
        }
    }
}
