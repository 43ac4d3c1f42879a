using System;

namespace Selvolio.Common.Settings.Exceptions
{
    /// <summary>
    /// Is thrown when it is tried to load an info store value into a setting’s inner value,
    /// but the data is invalid.
    /// </summary>
    public class InvalidValueException : Exception
    {
        /// <summary>
        /// Constructor with message
        /// </summary>
        public InvalidValueException(string message) : base(message)
        {
        }

        /// <summary>
        /// Custom overloaded constructor
        /// </summary>
        /// <param name="message"></param>
        /// <param name="innerException"></param>
        public InvalidValueException(string message, Exception innerException) : base(message, innerException)
        {
        }
    }
}
