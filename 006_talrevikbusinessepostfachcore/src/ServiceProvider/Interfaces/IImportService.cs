/*
 * Declares the contract for an import worker: init supplies a setting provider, a source name and
 * a target path, and start runs it synchronously or startAsync in the background. stop or
 * ShouldStop ends it. Callers learn of results, errors and keep-alive signals only through its
 * events, so they should subscribe before starting.
 */
using talrevik.business.epostfach.core.DataLayer.Interfaces;
using talrevik.business.epostfach.core.Framework.Exceptions;
using talrevik.business.epostfach.core.Framework.Helper;
using talrevik.business.epostfach.core.Framework.Interfaces;
using System;

namespace talrevik.business.epostfach.core.ServiceProvider.Interfaces
{
    public interface IImportService: IFactorySupport, IDisposable
    {
        event IImportServiceDef.TISEventGeneralProc OnStart;
        event IImportServiceDef.TISEventGeneralProc OnStop;
        event IImportServiceDef.TISEventGeneralProc OnInternalStop;
        event IImportServiceDef.TISEventGeneralProc OnKeepAlive;
        event IImportServiceDef.TISEventOnDataImported OnDataImported;
        event IImportServiceDef.TISEventOnException OnException;

        Guid    uniqueID            {get;}
        string  ImporterName        {get;}

        /// <summary>
        /// The interval defaults to 0 and the XML parameter to null, so callers may pass just the
        /// first three arguments.
        /// </summary>
        void init( IEFSettingProvider efSettingProvider, string sSourceName, string sTargetPath, int iAsyncCallIntervallInSec = 0, CXMLTag optXmlParam = null );
        bool    start();
        void    startAsync();
        void    stop();

        int		    AsyncCallIntervall	    {get;set;}

        bool		IsRunning               {get;}
        /// <summary>
        /// ShouldStop has a setter, unlike IsRunning.
        /// </summary>
        bool		ShouldStop		        {get;set;}

        string		FilenamePrefix		    {get;}
        string		SourceName			    {get;}
        string		TargetPath			    {get;}
        IEFSettingProvider  TheEFSettingProvider   {get;}
    }
}
