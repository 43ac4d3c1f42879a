/*
 * Extends RadioButton with a CheckmarkSize value and an InteractionType that follows an enclosing
 * RaWindow. Both are dependency properties registered in the static constructor, which also makes
 * the control look up its own default style by type. OnApplyTemplate binds InteractionType one way
 * to the window returned by FrameworkElementExtension.GetParent, when there is one.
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
    public class RaRadioButton : RadioButton
    {
        public static readonly DependencyProperty InteractionTypeProperty;

        public static readonly DependencyProperty CheckmarkSizeProperty;

        static RaRadioButton()
        {
            InteractionTypeProperty = DependencyProperty.Register(
                "InteractionType", typeof(Types.InteractionType), typeof(RaRadioButton),
                new PropertyMetadata(InteractionType.Mouse));

            // Defaults to double.NaN; this class only stores the value.
            CheckmarkSizeProperty = DependencyProperty.Register(
                "CheckmarkSize", typeof(double), typeof(RaRadioButton), new PropertyMetadata(double.NaN));

            DefaultStyleKeyProperty.OverrideMetadata(typeof(RaRadioButton),
                new FrameworkPropertyMetadata(typeof(RaRadioButton)));
        }

        private RaWindow RaWindow { get; set; }
        public InteractionType InteractionType
        {
            get { return (InteractionType)GetValue(InteractionTypeProperty); }
            set { SetValue(InteractionTypeProperty, value); }
        }
        public double CheckmarkSize
        {
            get { return (double)GetValue(CheckmarkSizeProperty); }
            set { SetValue(CheckmarkSizeProperty, value); }
        }
        public override void OnApplyTemplate()
        {
            base.OnApplyTemplate();

            // Without a RaWindow, InteractionType keeps its own value, by default Mouse. With one,
            // the OneWay binding replaces any local value and follows the window from then on.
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
