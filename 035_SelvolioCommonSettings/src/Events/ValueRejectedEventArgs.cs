using System;

namespace Selvolio.Common.Settings.Events
{
    /// <summary>
    /// Raised when a setting rejects a value. Unless throwsIfNotHandled is set, an unhandled
    /// rejection does not throw.
    /// </summary>
    public class ValueRejectedEventArgs : EventArgs
    {
        /// <summary>
        /// Gives the eventHandler the chance to tell something about whether the Event is handled - otherwise the app isn't robust.
        /// </summary>
        public bool Handled { get; set; }

        /// <summary>
        /// Throw me pls flag.
        /// </summary>
        public bool ThrowsIfNotHandled { get; private set; }

        /// <summary>
        /// Should describe why the value was rejected to the user.
        /// If empty the default message should be shown.
        /// </summary>
        public string Message { get; }

        /// <summary>
        /// Parameterless constructor for backwards compatibility.
        /// Leaves the message empty and turns off throwing.
        /// </summary>
        public ValueRejectedEventArgs() : this("", false)
        {
        }

        /// <summary>
        /// Specifying Constructor which sets all Parameters
        /// </summary>
        /// <param name="message"></param>
        /// <param name="throwsIfNotHandled"></param>
        public ValueRejectedEventArgs(string message, bool throwsIfNotHandled)
        {
            // The parameterless constructor passes an empty message, which means the default
            // message should be shown.
            Message = message;
            ThrowsIfNotHandled = throwsIfNotHandled;
        }
    }
}
