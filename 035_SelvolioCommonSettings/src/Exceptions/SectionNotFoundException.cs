using System;

namespace Selvolio.Common.Settings.Exceptions
{
    /// <summary>
    /// Thrown when a given Section Name is not found in an IniFile
    /// </summary>
    public class SectionNotFoundException : Exception
    {
        /// <summary>
        /// Default Constructor
        /// </summary>
        public SectionNotFoundException()
        {}

        /// <summary>
        /// Custom Constructor with Message set
        /// </summary>
        /// <param name="message"></param>
        public SectionNotFoundException( string message ) : base( message )
        {}
    }
}
