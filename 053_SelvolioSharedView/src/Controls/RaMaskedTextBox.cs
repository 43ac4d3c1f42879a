/*
 * Extends the Infragistics numeric input with an InteractionType that follows the enclosing
 * RaWindow. When the template is applied, the nearest RaWindow ancestor found by GetParent becomes
 * the source of a one-way binding. Without such a window, the property keeps its own value, which
 * is Mouse by default.
 */
using System.Windows;
using System.Windows.Controls;
using System.Windows.Data;
using Selvolio.Shared.View.Extensions;
using Selvolio.Shared.View.Types;

namespace Selvolio.Shared.View.Controls
{
    public class RaMaskedTextBox : Infragistics.Controls.Editors.XamNumericInput
    {
        private RaWindow RaWindow { get; set; }

        static RaMaskedTextBox()
        {
            DefaultStyleKeyProperty.OverrideMetadata(typeof(RaMaskedTextBox),
                new FrameworkPropertyMetadata(typeof(RaMaskedTextBox)));
        }

        public static readonly DependencyProperty InteractionTypeProperty = DependencyProperty.Register(
        nameof(InteractionType), typeof(InteractionType), typeof(RaMaskedTextBox),
        new PropertyMetadata(InteractionType.Mouse));

        public InteractionType InteractionType
        {
            get { return (InteractionType)GetValue(InteractionTypeProperty); }
            set { SetValue(InteractionTypeProperty, value); }
        }

        public override void OnApplyTemplate()
        {
            base.OnApplyTemplate();

            RaWindow = this.GetParent<RaWindow>();

            if (RaWindow != null)
            {
                // The one-way binding replaces any locally set InteractionType. Later changes on
                // the window flow into this control but never back.
                this.SetBinding(InteractionTypeProperty, new Binding
                {
                    Source = RaWindow,
                    Path = new PropertyPath(nameof(RaWindow.InteractionType)),
                    Mode = BindingMode.OneWay
                });
            }
        }
    }
}
