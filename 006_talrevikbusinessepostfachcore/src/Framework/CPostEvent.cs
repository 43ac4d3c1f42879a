using System;
using talrevik.business.epostfach.core.Framework.Helper;

namespace talrevik.business.epostfach.core.Framework
{
    /// <summary>
    /// An asynchronous call that raises the given event with paramLst as its arguments in the background.
    /// </summary>
    public class CPostEvent : CAsyncCall<Object>
    {
        public CPostEvent(Delegate theEvent, params object[] paramLst)
            : base(false, theEvent, paramLst)
        {
        }
    }
}
