/*
 * Declares a logging service for function entry and exit tracing, info and error messages, each
 * tagged with the calling object and function name.
 */
using talrevik.business.epostfach.core.Framework.Exceptions;
using talrevik.business.epostfach.core.Framework.Interfaces;
using System;

namespace talrevik.business.epostfach.core.ServiceProvider.Interfaces
{
    public interface ILoggerService:IFactorySupport, IDisposable
    {
        /// <summary>
        /// Lets callers test a log level first, so they can skip building text that would be
        /// dropped.
        /// </summary>
        bool    wouldBeLogged( ILoggerServiceDef.TLoggerServiceEnum logServiceEnum );

        void funcIn( object obj, string sFunc, string sText );
        void funcOut( object obj, string sFunc, string sText );
        void logInfo( object obj, string sFunc, string sText );
        void logErr( object obj, string sFunc, string sText );
        void logErr( object obj, string sFunc, Exception e );
    }
}
