/*
 * Holds the settings of one eFach and is obtained from IEPFSettingProvider.getEFSettingProvider.
 * It carries the logical name, lock file and its info text, and the mask and INI paths. For each
 * import source there is a switch and, where a source needs one, a path. It also gives the default
 * storage and printing services, the document factory and the import service manager. init binds
 * it to an eFach, and mayOpen and mustClose decide on opening and closing.
 */
using System;
using System.ComponentModel;
using talrevik.business.epostfach.core.Framework.Interfaces;
using talrevik.business.epostfach.core.ServiceProvider.Interfaces;
using talrevik.business.epostfach.core.BusinessLayer.Interfaces;

namespace talrevik.business.epostfach.core.DataLayer.Interfaces
{
    public interface IEFSettingProvider : IFactorySupport, IDisposable
    {
        string EFLogicalName { get; }

        string EFLockFileName { get; }
        string EFLockInfoText { get; }

        string RAMaskenPathName { get; }
        string INIPathName { get; }


        //--------- DOWNLOAD -------------------
        BindingList<IEPFAppPop3Account> Pop3AccountList { get; }

        bool bWebAkteImport { get; set; }

        bool bScanImport { get; set; }
        string sScanImportPath { get; set; }

        bool bFaxImport { get; set; }
        string sFaxImportPath { get; set; }

        bool bEGVPImport { get; set; }
        string sEGVPImportPath { get; set; }

        bool bMailImport { get; set; }
        bool bPop3Import { get; set; }
        bool bOutlookImport { get; set; }
        string sOutlookImportPath { get; set; }

        IDataStorage DefaultDataStorage { get; set; }

        IPrintingService DefaultPrintingService { get; set; }

        IEFach TheEFach { get; }
        IEFDocFactory TheDocumentFactory { get; }

        IImportServiceMan TheImportServiceMan { get; }


        void init (IEFach ef);

        /// <summary>
        /// Returns a bool and passes a text out through sErrInfo.
        /// </summary>
        bool mayOpen (out string sErrInfo);
        void mustClose ();

        /// <summary>
        /// Looks up an external importer's add-on settings by importer name.
        /// </summary>
        IImportServiceAddOn getExtImportSettingFor (string sExtImporterName);
    }
}
