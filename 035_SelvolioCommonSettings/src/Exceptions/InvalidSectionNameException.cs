using System;

namespace Selvolio.Common.Settings.Exceptions
{
    /// <summary>
    /// Thrown when there is an invalid Section Name as a parameter to a method
    /// </summary>
    internal class InvalidSectionNameException : Exception
    {
        /// <summary>
        /// Default Constructor
        /// </summary>
        public InvalidSectionNameException()
        {}

        /// <summary>
        /// Custom Constructor with message specifying
        /// </summary>
        /// <param name="message"></param>
        public InvalidSectionNameException( string message ) : base( message )
        {
        }
    }
}
