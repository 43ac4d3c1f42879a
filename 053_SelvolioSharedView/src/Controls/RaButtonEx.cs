/*
 * A button that carries an InteractionType dependency property, defaulting to Mouse. Once its
 * template is applied, it binds that property one-way to the InteractionType of the nearest
 * RaWindow found by GetParent. With no such ancestor, the property keeps its default or local
 * value.
 */
using System.Windows;
using System.Windows.Data;
using System.Windows.Input;
using Selvolio.Shared.View.Extensions;
using Selvolio.Shared.View.Types;

namespace Selvolio.Shared.View.Controls
{
    public class RaButtonEx : System.Windows.Controls.Button
    {
        #region Fields

        public static readonly DependencyProperty InteractionTypeProperty = DependencyProperty.Register("InteractionType", typeof(InteractionType), typeof(RaButtonEx), new PropertyMetadata(InteractionType.Mouse));

        #endregion Fields
        #region Constructors

        static RaButtonEx()
        {
            // Points default style lookup at a style keyed by RaButtonEx instead of the one for
            // Button.
            DefaultStyleKeyProperty.OverrideMetadata(typeof(RaButtonEx), new FrameworkPropertyMetadata(typeof(RaButtonEx)));
        }

        #endregion Constructors
        #region Properties

        private RaWindow RaWindow { get; set; }

        public InteractionType InteractionType
        {
            get { return (InteractionType)GetValue(InteractionTypeProperty); }
            set { SetValue(InteractionTypeProperty, value); }
        }

        #endregion Properties
        #region Methods

        public override void OnApplyTemplate()
        {
            base.OnApplyTemplate();

            // The lookup runs on each template application, so the binding is set again whenever
            // the template is re-applied.
            this.RaWindow = this.GetParent<RaWindow>();
            if (this.RaWindow != null)
            {
                // One-way, so window changes flow into the button; a later local set of
                // InteractionType on the button replaces this binding.
                SetBinding(InteractionTypeProperty, new Binding {Source = this.RaWindow, Path = new PropertyPath("InteractionType", null), Mode = BindingMode.OneWay});
            }
        }

        #endregion Methods
    }
}
