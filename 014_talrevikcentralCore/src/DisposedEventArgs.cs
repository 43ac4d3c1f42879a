/*
 * Carries no data; receiving it only signals that the sender was disposed.
 */
using System;

namespace talrevik.central.Core
{
    public class DisposedEventArgs : EventArgs
    {

    }
}
