/*
 * Extends TextBox with an InteractionType dependency property, default Mouse, which
 * OnApplyTemplate binds one way to the RaWindow returned by FrameworkElementExtension.GetParent.
 * The static constructor registers that property and makes the control use its own default style.
 */
using System.Windows;
using System.Windows.Controls;
using System.Windows.Controls.Primitives;
using System.Windows.Markup;
using System.Windows.Threading;
using Infragistics;
using Infragistics.Controls.Editors;
using Infragistics.Windows;
using Binding = System.Windows.Data.Binding;
using System.Windows.Data;
using Process = System.Diagnostics.Process;
using System.Windows.Input;
using Selvolio.Shared.View.Extensions;
using Selvolio.Shared.View.Types;

namespace Selvolio.Shared.View.Controls
{
    public class RaTextBox : TextBox
    {
        public static readonly DependencyProperty InteractionTypeProperty;

        static RaTextBox()
        {
            InteractionTypeProperty = DependencyProperty.Register(
                "InteractionType", typeof(Types.InteractionType), typeof(RaTextBox),
                new PropertyMetadata(InteractionType.Mouse));

            DefaultStyleKeyProperty.OverrideMetadata(typeof(RaTextBox),
                new FrameworkPropertyMetadata(typeof(RaTextBox)));
        }
        /// <summary>
        /// Protected so that subclasses can reach the window found in OnApplyTemplate; it is null
        /// when none was found.
        /// </summary>
        protected RaWindow RaWindow { get; set; }
        public InteractionType InteractionType
        {
            get { return (InteractionType)GetValue(InteractionTypeProperty); }
            set { SetValue(InteractionTypeProperty, value); }
        }
        public override void OnApplyTemplate()
        {
            base.OnApplyTemplate();

            RaWindow = FrameworkElementExtension.GetParent<RaWindow>(this);
            if (RaWindow != null)
            {
                // Window changes flow into this control but not back; without a window the
                // property keeps its own value.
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
