using System;
using talrevik.business.epostfach.core.Framework;
using talrevik.business.epostfach.core.DataLayer.Interfaces;
using talrevik.business.epostfach.core.BusinessLayer.Interfaces;
using talrevik.business.epostfach.core.Framework.Helper;
using talrevik.business.epostfach.core.Framework.Interfaces;

namespace talrevik.business.epostfach.core.ServiceProvider.Interfaces
{
    /// <summary>
    /// Writes journal entries from an eFach document, from an app-level row or from a complete
    /// record. It reads a date range back either as a bindable list of records or as a dataset
    /// object that updateDataSource accepts back. TheFileDir and TheFilenameOnly expose the
    /// directory and file name.
    /// </summary>
    public interface IEPFJournalService : IFactorySupport, IDisposable
    {

        event CEventGenericDefs.TEventOnChanged OnDSChanged;

        string TheFileDir { get; }
        string TheFilenameOnly { get; }


        void logToJournal (IEFDocument efDoc, string sAktionText, int iErgebnisWert);
        void logToJournal (IEPFAppDataRepresentation adrDoc, string sAktionText, int iErgebnisWert);

        void logToJournal (IEPFJournalServiceDef.TJournalRecordRW journalRec);

        /// <summary>
        /// Both queries take a von and bis DateTime range; this one returns record rows, and
        /// getDataSource2 returns a dataset object.
        /// </summary>
        CSimpleBindingList<IEPFJournalServiceDef.TJournalRecordR> getDataSource (System.DateTime von, System.DateTime bis);

        IEPFJournalServiceDef.CEPFJournalDS getDataSource2 (System.DateTime von, System.DateTime bis);
        void updateDataSource (IEPFJournalServiceDef.CEPFJournalDS ds);
    }
}
