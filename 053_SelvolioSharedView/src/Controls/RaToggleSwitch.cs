/*
 * A toggle button styled as a switch, with OnText and OffText labels and an InteractionType taken
 * from the hosting window. OnApplyTemplate looks up a RaWindow through GetParent and binds
 * InteractionType one-way to it when one is found. From then on, the switch tracks that window's
 * value.
 */
using System.Windows;
using System.Windows.Controls;
using System.Windows.Controls.Primitives;
using System.Windows.Data;
using Selvolio.Shared.View.Extensions;
using Selvolio.Shared.View.Types;

namespace Selvolio.Shared.View.Controls {
    public class RaToggleSwitch : ToggleButton {
        public static readonly DependencyProperty InteractionTypeProperty =
            DependencyProperty.Register(nameof(InteractionType), typeof(InteractionType), typeof(RaToggleSwitch),
                new PropertyMetadata(InteractionType.Mouse));

        /// <summary>
        /// The labels default to "An" and "Aus". They have no change callback, and this class reads
        /// neither of them.
        /// </summary>
        public static readonly DependencyProperty OnTextProperty =
            DependencyProperty.Register(nameof(OnText), typeof(string), typeof(RaToggleSwitch),
                                        new PropertyMetadata("An"));

        public static readonly DependencyProperty OffTextProperty =
            DependencyProperty.Register(nameof(OffText), typeof(string), typeof(RaToggleSwitch),
                                        new PropertyMetadata("Aus"));

        private RaWindow RaWindow { get; set; }

        public InteractionType InteractionType
        {
            get => (InteractionType)GetValue(InteractionTypeProperty);
            set => SetValue(InteractionTypeProperty, value);
        }

        public string OnText
        {
            get => (string)GetValue(OnTextProperty);
            set => SetValue(OnTextProperty, value);
        }

        public string OffText
        {
            get => (string)GetValue(OffTextProperty);
            set => SetValue(OffTextProperty, value);
        }

        public override void OnApplyTemplate()
        {
            base.OnApplyTemplate();

            // This runs on every template application, so a new template reconnects the binding.
            // When no window is found, any earlier binding is left in place.
            RaWindow = this.GetParent<RaWindow>();

            if (RaWindow != null)
            {
                SetBinding(InteractionTypeProperty, new Binding
                {
                    Source = RaWindow,
                    Path = new PropertyPath(nameof(RaWindow.InteractionType)),
                    Mode = BindingMode.OneWay
                });
            }
        }

        static RaToggleSwitch()
        {
            DefaultStyleKeyProperty.OverrideMetadata(typeof(RaToggleSwitch), new FrameworkPropertyMetadata(typeof(RaToggleSwitch)));
        }
    }
}
