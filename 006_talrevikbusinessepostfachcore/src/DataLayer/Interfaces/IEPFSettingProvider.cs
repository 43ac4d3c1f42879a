using System;
using talrevik.business.epostfach.core.Framework;
using talrevik.business.epostfach.core.ServiceProvider.Interfaces;
using talrevik.business.epostfach.core.Framework.Helper;
using talrevik.business.epostfach.core.Framework.Interfaces;

namespace talrevik.business.epostfach.core.DataLayer.Interfaces
{
    /// <summary>
    /// Holds the mailbox-wide settings. These are the root, INI and data paths, the POP3 account
    /// manager, the implementation names for eFach and per-eFach setting providers, the default
    /// storage and printing services, and the forwarding target. init takes an optional XML
    /// parameter, and getEFSettingProvider returns the per-eFach settings.
    /// </summary>
    public interface IEPFSettingProvider : IFactorySupport, IDisposable
    {
        string EPFRootPath { get; }
        string EPFIniPath { get; }
        string EPFDatPath { get; }
        string EPFMainIniPathName { get; }

        CRAPop3AccountMan TheRAPop3AccountMan {get;}

        string WebAkteImportIn { get; set; }

        /// <summary>
        /// These are implementation names as strings, the kind IFactorySupport.Implementation
        /// reports.
        /// </summary>
        string EFachImplementation { get; set; }
        string EFSettingProviderImplementation { get; set; }

        IDataStorage DefaultDataStorage { get; set; }
        IPrintingService DefaultPrintingService { get; set; }

        string AutomatischeWeiterleitungTarget { get; set; }

        void init (CXMLTag xmlParam = null);
        IEFSettingProvider getEFSettingProvider (IEFach ef);

        void setWebAkteIn (IEFach ef);

    }

}
