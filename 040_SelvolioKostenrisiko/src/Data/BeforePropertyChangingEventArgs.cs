using System;
using System.CodeDom.Compiler;
using System.Runtime.CompilerServices;

namespace Selvolio.Kostenrisiko.Data
{
    /// <summary>
    /// Event args for <see cref="BeforePropertyChanging"> event</see>.
    /// Supports cancellation.
    /// </summary>
    [GeneratedCode("ClassGeneratorForNotification", "19.9.3.0")]
    public class BeforePropertyChangingEventArgs : EventArgs
    {
        private object? _newValue;
        private string _propertyName;
        private bool _cancel;
        public BeforePropertyChangingEventArgs(string propertyName, object? newValue)
        {
            PropertyName = propertyName ?? throw new ArgumentNullException(nameof(propertyName));
            NewValue = newValue;
        }

        public object? NewValue { get => _newValue; private set { if (!object.Equals(_newValue, value)) { _newValue = value; } } }
        public string PropertyName { get => _propertyName; private set { if (!Equals(_propertyName, value)) { _propertyName = value; } } }
        public bool Cancel { get => _cancel; set { if (!Equals(_cancel, value)) { _cancel = value; } } }
    }
}
