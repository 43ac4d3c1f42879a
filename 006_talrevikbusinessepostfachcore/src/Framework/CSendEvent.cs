/*
 * Packages a delegate and its arguments for the base asynchronous call, always passing true as the
 * base's first argument.
 */
using System;
using talrevik.business.epostfach.core.Framework.Helper;

namespace talrevik.business.epostfach.core.Framework
{
    public class CSendEvent : CAsyncCall<Object>
    {
        public CSendEvent(Delegate theEvent, params object[] paramLst)
            : base(true, theEvent, paramLst)
        {
        }
    }
}
