/*
 * Declares an add-on that init binds to a setting provider. It exposes whether importing is active
 * and which source path is used, and signals changes through OnRefreshSetting.
 */
using talrevik.business.epostfach.core.DataLayer.Interfaces;
using talrevik.business.epostfach.core.Framework.Interfaces;
using System;

namespace talrevik.business.epostfach.core.ServiceProvider.Interfaces
{
    public interface IImportServiceAddOn:IFactorySupport, IDisposable
    {
        event CEventGenericDefs.TEventOnChanged     OnRefreshSetting;
        void init( IEFSettingProvider efSettingProvider );

        bool		    IsImportActive          {get;set;}
        string		    ImportServiceImplementationName           {get;}
        string		    TheImportSourcePath     {get;set;}

        IEFSettingProvider     TheEFSettingProvider        {get;}
        /// <summary>
        /// Returns object, so callers must cast the data source to the type they expect.
        /// </summary>
        object          getSettingDataSource();
    }
}
