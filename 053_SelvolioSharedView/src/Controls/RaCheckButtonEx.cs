/*
 * A toggle button that takes its interaction mode from the enclosing RaWindow in the same way as
 * the footer button. When the template is applied, it binds InteractionType one-way to the
 * window's value unless a local value was set, and it exposes a CheckSize that defaults to 50.
 */
using System.Windows;
using System.Windows.Controls.Primitives;
using System.Windows.Data;
using Selvolio.Shared.View.Extensions;
using Selvolio.Shared.View.Types;

namespace Selvolio.Shared.View.Controls
{
    public class RaCheckButtonEx : ToggleButton
    {
        /// <summary>
        /// Kept only as the binding source found in OnApplyTemplate; it stays null when there is no
        /// enclosing RaWindow.
        /// </summary>
        private RaWindow RaWindow { get; set; }

        public static readonly DependencyProperty InteractionTypeProperty =
            DependencyProperty.Register("InteractionType", typeof(InteractionType), typeof(RaCheckButtonEx),
                new PropertyMetadata(InteractionType.Mouse));

        /// <summary>
        ///     Interaction type of the button, typically Mouse or Touch. By default, this property is automatically computed
        ///     from the surrounding RaWindow's InteractionType property. However, this can be overridden locally by explicitly
        ///     setting in XAML
        /// </summary>
        public InteractionType InteractionType
        {
            get { return (InteractionType) GetValue(InteractionTypeProperty); }
            set { SetValue(InteractionTypeProperty, value); }
        }
        
        /// <summary>
        /// Metadata default for CheckSize when no style or local value sets it.
        /// </summary>
        private const double DefaultCheckSize = 50;
        public static readonly DependencyProperty CheckSizeProperty =
            DependencyProperty.Register("CheckSize", typeof(double), typeof(RaCheckButtonEx),
                new PropertyMetadata(DefaultCheckSize));

        public double CheckSize
        {
            get { return (double) GetValue(CheckSizeProperty); }
            set { SetValue(CheckSizeProperty, value); }
        }

        static RaCheckButtonEx()
        {
            // Makes WPF use the theme style keyed by this type rather than the ToggleButton style.
            FrameworkElement.DefaultStyleKeyProperty.OverrideMetadata(typeof(RaCheckButtonEx), new FrameworkPropertyMetadata(typeof(RaCheckButtonEx)));
        }

        public override void OnApplyTemplate()
        {
            base.OnApplyTemplate();
            RaWindow = this.GetParent<RaWindow>();
            // The binding is added only when a window exists and no local value was set. Because
            // the binding then counts as a local value, later template applications leave it in
            // place.
            if (RaWindow != null && ReadLocalValue(InteractionTypeProperty) == DependencyProperty.UnsetValue)
                SetBinding(InteractionTypeProperty, new Binding
                {
                    Source = RaWindow,
                    Path = new PropertyPath("InteractionType"),
                    Mode = BindingMode.OneWay
                });
        }
    }
}
