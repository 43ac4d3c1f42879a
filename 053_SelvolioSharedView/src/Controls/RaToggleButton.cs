/*
 * Extends ToggleButton with an InteractionType dependency property, default Mouse, that follows an
 * enclosing RaWindow. The static constructor registers it and makes the control use its own
 * default style. OnApplyTemplate sets up the one-way binding to the window.
 */
using System.Windows;
using System.Windows.Controls;
using System.Windows.Controls.Primitives;
using System.Windows.Markup;
using System.Windows.Threading;
using Binding = System.Windows.Data.Binding;
using System.Windows.Data;
using Process = System.Diagnostics.Process;
using System.Windows.Input;
using Selvolio.Shared.View.Extensions;
using Selvolio.Shared.View.Types;

namespace Selvolio.Shared.View.Controls
{
    public class RaToggleButton : ToggleButton
    {
        public static readonly DependencyProperty InteractionTypeProperty;

        static RaToggleButton()
        {
            InteractionTypeProperty = DependencyProperty.Register(
                "InteractionType", typeof(Types.InteractionType), typeof(RaToggleButton),
                new PropertyMetadata(InteractionType.Mouse));

            DefaultStyleKeyProperty.OverrideMetadata(typeof(RaToggleButton),
                new FrameworkPropertyMetadata(typeof(RaToggleButton)));
        }

        private RaWindow RaWindow { get; set; }
        public InteractionType InteractionType
        {
            get { return (InteractionType)GetValue(InteractionTypeProperty); }
            set { SetValue(InteractionTypeProperty, value); }
        }
        public override void OnApplyTemplate()
        {
            base.OnApplyTemplate();

            // Looked up on each template application; without a RaWindow, InteractionType keeps
            // its own value.
            RaWindow = FrameworkElementExtension.GetParent<RaWindow>(this);
            if (RaWindow != null)
            {
                this.SetBinding(InteractionTypeProperty, new Binding()
                {
                    Source = RaWindow,
                    Path = new PropertyPath("InteractionType"),
                    Mode = BindingMode.OneWay
                });
            }

        }
    }
}
