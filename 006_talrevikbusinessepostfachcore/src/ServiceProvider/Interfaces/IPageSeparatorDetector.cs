/*
 * Declares a detector tied to an owning CImportServiceBase. Each call to doAnImportCycle runs one
 * pass over the source name and writes into the target path. Results are reported through
 * OnDataImported.
 */
using talrevik.business.epostfach.core.Framework.Helper;
using talrevik.business.epostfach.core.Framework.Interfaces;
using talrevik.business.epostfach.core.ServiceProvider.DataService;
using System;

namespace talrevik.business.epostfach.core.ServiceProvider.Interfaces
{
    public interface IPageSeparatorDetector : IFactorySupport, IDisposable
    {
        event	  IPageSeparatorDetectorDef.TPSDEventOnDataImported	    OnDataImported;

        Guid		uniqueID        {get;}
        bool		ShouldBeUsed	{get;}

        string		FilenamePrefix	{get;set;}
        string		SourceName		{get;set;}
        string		TargetPath		{get;set;}
        /// <summary>
        /// Read-only, unlike the source and target paths, which have setters.
        /// </summary>
        string      TheSplitTempPath {get;}

        CImportServiceBase	TheOwner	{get;set;}

        void init( CXMLTag optXmlParam = null );

        /// <summary>
        /// Returns a success flag and passes an error description out through sErrText.
        /// </summary>
        bool doAnImportCycle( out string sErrText );
    }
}
