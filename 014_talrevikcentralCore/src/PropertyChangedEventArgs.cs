/*
 * Event data that carries the PropertyChangedInfo chain for one change to ObjectBase handlers.
 */
using System;

namespace talrevik.central.Core
{
    [Obsolete("moved to Selvolio.Central.dll")]
    public class PropertyChangedEventArgs
    {
        public PropertyChangedInfo Info;

        public PropertyChangedEventArgs(PropertyChangedInfo info)
        {
            Info = info;
        }
    }
}
