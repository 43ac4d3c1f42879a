/*
 * Declares a single operation that maps a string to a key string.
 */
using System;

namespace talrevik.central.Core.Phonetics
{
    [Obsolete( "moved to Selvolio.Central.dll" )]
    public interface IPhonetic
    {
        string GetKey( string value );
    }
}
