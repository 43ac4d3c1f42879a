using System;
using System.Collections.Generic;
using talrevik.business.epostfach.core.DataLayer.Interfaces;
using talrevik.business.epostfach.core.Framework.Interfaces;
using talrevik.business.epostfach.core.Framework.Helper;

namespace talrevik.business.epostfach.core.ServiceProvider.Interfaces
{
    /// <summary>
    /// A storage service stores one document or a list of them and returns an int. It has settable
    /// journal action and return texts, and events for progress and exceptions.
    /// </summary>
    public interface IDataStorage : IFactorySupport, IDisposable
    {
        event CEventGenericDefs.TEFEventOnProgress OnProgress;
        event CEventGenericDefs.TEFEventOnException OnException;

        string TheServiceName { get; }

        string TheJournalActionText { get; set; }
        string TheJournalReturnText { get; set; }

        int storeDocument (IEFDocument efdoc);
        /// <summary>
        /// The list overload returns a single int for the whole list, not one per document.
        /// </summary>
        int storeDocument (List<IEFDocument> docList);

    }

}
