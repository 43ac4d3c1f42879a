using System;

namespace Selvolio.Common.Settings.Exceptions
{
    /// <summary>
    /// Thrown when there is an invalid key by a method
    /// </summary>
    public class InvalidKeyException : Exception
    {
        /// <summary>
        /// Default constructor
        /// </summary>
        public InvalidKeyException()
        {

        }

        /// <summary>
        /// Custom overloaded constructor
        /// </summary>
        /// <param name="message"></param>
        public InvalidKeyException(string message) : base(message)
        {

        }
    }
}
