using System;
using System.Collections.Generic;
using talrevik.business.epostfach.core.Framework.Interfaces;

namespace talrevik.business.epostfach.core.DataLayer.Interfaces
{
    /// <summary>
    /// The root container starts with a setting provider and stops with stopEPF. It lists its
    /// compartments as Guids or objects, opens and closes them by Guid, and keeps track of the
    /// active ones. Events report progress, exceptions and the loading of each eFach.
    /// </summary>
    public interface IEPostfach : IFactorySupport, IDisposable
    {
        event IEPostfachDef.TEPFEventOnProgress OnProgress;
        event IEPostfachDef.TEPFEventOnException OnException;
        event IEPostfachDef.TEPFEventOnLoadingEFach OnLoadingEFach;


        //-----------------------------------------------
        bool Initialized { get; }

        //-----------------------------------------------
        bool startEPF (IEPFSettingProvider settingProvider);
        bool stopEPF ();

        //-----------------------------------------------
        List<Guid> getExitingEFaecherIDs ();
        List<IEFach> getExistingEFaecherObjs ();

        // - - - - eFach explicit open/ close - - - - 

        IEFach openEFach (Guid efachID);
        void closeEFach (Guid efachID);

        List<IEFach> getActiveEFaecher ();
        /// <summary>
        /// Unlike closeEFach, this needs no id and acts on every compartment that getActiveEFaecher
        /// would return.
        /// </summary>
        void closeAllActiveEFaecher ();


        IEPFSettingProvider TheSettingProvider { get; }

    }
}
