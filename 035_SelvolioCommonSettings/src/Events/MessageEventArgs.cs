using System;

namespace Selvolio.Common.Settings.Events
{
    /// <summary>
    /// Provides a Message to a setting's event.
    /// </summary>
    public class MessageEventArgs : EventArgs
    {
        /// <summary>
        /// Contains the senders Message.
        /// </summary>
        public string Message { get; }

        /// <summary>
        /// Constructor with message set.
        /// </summary>
        /// <param name="message">Any type of message.</param>
        public MessageEventArgs( string message )
        {
            // The message is stored unchanged, and null is allowed.
            Message = message;
        }
    }
}
