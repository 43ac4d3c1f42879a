// Stand-in for Infragistics' ValueEditor (Infragistics.Windows.Editors): own code, written from what
// the callers use. A text box that shows a value and takes edits only while in edit mode.
using System.Windows;
using System.Windows.Controls;
using System.Windows.Data;

namespace Infragistics.Windows.Editors
{
    public class ValueEditor : TextBox
    {
        public static readonly DependencyProperty ValueProperty = DependencyProperty.Register(
            nameof(Value), typeof(object), typeof(ValueEditor),
            new FrameworkPropertyMetadata(null, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault,
                (d, e) => ((ValueEditor)d).Text = System.Convert.ToString(e.NewValue)));

        public ValueEditor()
        {
            IsReadOnly = true;
        }

        public object Value
        {
            get { return GetValue(ValueProperty); }
            set { SetValue(ValueProperty, value); }
        }

        /// <summary>False keeps the editor read-only whatever is asked.</summary>
        public bool IsEditingAllowed { get; set; } = true;

        public bool IsInEditMode => !IsReadOnly;

        public event System.EventHandler<Events.EditModeEndedEventArgs> EditModeEnded;

        public bool StartEditMode()
        {
            if (!IsEditingAllowed) return false;
            IsReadOnly = false;
            Focus();
            SelectAll();
            return true;
        }

        /// <summary>Leaves edit mode; with acceptChanges the typed text becomes the value.</summary>
        public void EndEditMode(bool acceptChanges, bool force)
        {
            if (!IsInEditMode) return;
            if (acceptChanges) Value = Text;
            else Text = System.Convert.ToString(Value);
            IsReadOnly = true;
            EditModeEnded?.Invoke(this, new Events.EditModeEndedEventArgs());
        }

        protected override void OnLostFocus(RoutedEventArgs e)
        {
            base.OnLostFocus(e);
            EndEditMode(true, false);
        }
    }
}
