using System;

namespace Selvolio.Common.Settings.Exceptions
{
    /// <summary>
    /// Thrown when a given key is not found in an IniFile
    /// </summary>
    public class KeyNotFoundException:Exception
    {
        /// <summary>
        /// Default Constructor
        /// </summary>
        public KeyNotFoundException()
        {

        }

        /// <summary>
        /// Custom override for a Constructor with Message
        /// </summary>
        /// <param name="message"></param>
        public KeyNotFoundException( string message )
            :base( message )
        {
            
        }
    }
}
