/*
 * Declares a printing service that prints either a file named by its path or an IEFDocument.
 */
using talrevik.business.epostfach.core.DataLayer.Interfaces;
using talrevik.business.epostfach.core.Framework.Interfaces;
using System;

namespace talrevik.business.epostfach.core.ServiceProvider.Interfaces
{
    public interface IPrintingService:IFactorySupport, IDisposable
    {
        string TheServiceName { get; }

        void printFile( string sFilepath );
        void printDocument( IEFDocument efdoc );
    }
}
