/*
 * Declares a manager holding several IImportService instances. Each is reachable by the Guid from
 * addImporter or by its implementation name. The manager relays imported data and exceptions
 * through its own events.
 */
using talrevik.business.epostfach.core.DataLayer.Interfaces;
using talrevik.business.epostfach.core.Framework.Interfaces;
using System;
using System.Collections.Generic;

namespace talrevik.business.epostfach.core.ServiceProvider.Interfaces
{
    public interface IImportServiceMan:IFactorySupport, IDisposable
    {
        event IImportServiceManDef.TISMEventOnDataImported   OnDataImported;
        event IImportServiceManDef.TISMEventOnException      OnException;

        void                init( IEFSettingProvider efSettingProvider );
        /// <summary>
        /// An error description comes back through sErrText. The returned Guid is the key that
        /// removeImporter and getImporter accept.
        /// </summary>
        Guid                addImporter( string sImplName, string sSourceName, string sTargetName, out string sErrText );
        void                removeImporter( Guid impID );
        void                removeImporter( string sImplName );
        IImportService      getImporter( Guid id );
        IImportService      getImporter( string sImplName );
        /// <summary>
        /// This overload takes no key and returns the importers as a list.
        /// </summary>
        List<IImportService> getImporter();

        bool                Activated   { get; set; }

        IEFSettingProvider  TheEFSettingProvider   {get;}
    }
}
