/*
 * Gives items a settable key that keyed collections compare with Equals.
 */
using System;
using System.Runtime.InteropServices;

namespace talrevik.central.Core
{
    [Obsolete( "moved to Selvolio.Central.dll" )]
    [ComVisible(false)]
    public interface IKeyedObject<T>
    {
        T Key { get; set; }
    }
}
