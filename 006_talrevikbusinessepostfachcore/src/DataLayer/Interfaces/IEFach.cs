/*
 * Represents one compartment of the mailbox, tied to its owning IEPostfach and a directory. It is
 * set up with preInit and init, then opened, closed and refreshed. Its documents are addressed by
 * Guid for lookup and for batch dispatch, save, print and delete, each with optional services.
 * Events report lifecycle steps, rejections, progress and documents added or removed.
 */
using System;
using System.Collections.Generic;
using System.IO;

using talrevik.business.epostfach.core.Framework.Interfaces;
using talrevik.business.epostfach.core.Framework.Helper;
using talrevik.business.epostfach.core.ServiceProvider.Interfaces;

namespace talrevik.business.epostfach.core.DataLayer.Interfaces
{
    public interface IEFach : IFactorySupport, IDisposable
    {
        event IEFachDef.TEFEventOnPreOpen OnPreOpen;
        event IEFachDef.TEFEventGeneralProc OnPostOpen;
        event IEFachDef.TEFEventGeneralProc OnPostClose;
        event IEFachDef.TEFEventOnException OnException;
        event IEFachDef.TEFEventOnOpenRejected OnOpenRejected;
        event IEFachDef.TEFEventOnProgress OnProgress;

        event IEFachDef.TEFEventOnDocument OnNewDocument;
        event IEFachDef.TEFEventOnDocument OnRemoveDocument;
        event IEFachDef.TEFEventGeneralProc OnReleasedDocumentList;


        /// <summary>
        /// Guid keys for compartments are handled by IEPostfach.openEFach and closeEFach.
        /// </summary>
        Guid TheID { get; }

        string sLogicalName { get; }

        string sDirName { get; }
        string sPathName { get; }

        bool bIsOpen { get; }

        bool IsOnBlockingOP { get; }

        int iDocCount { get; }

        int iWholeDocCount { get; }

        void open();
        void close();
        void refresh();

        List<Guid> getDocumentIDList();
        IEFDocument getDocument (Guid id);

        void dispatchSingle (Guid docID, IDataStorage ds = null, IPrintingService ps = null);
        void dispatch (IDataStorage ds = null, IPrintingService ps = null);

        void saveDocs (List<Guid> lst, IDataStorage ds = null);
        void saveDocs (IDataStorage ds = null);

        void printDocs (List<Guid> lst, IPrintingService ps = null);

        /// <summary>
        /// The list defaults to null, while saving uses a separate overload without a list.
        /// </summary>
        void deleteDocs (List<Guid> lst = null);

        void addDoc (string sFilepath);
        void addDoc (IEFDocument efdoc);
        /// <summary>
        /// Returns a Guid, the key type that getDocument accepts.
        /// </summary>
        Guid addDocFrom (IEFDocument efDoc, bool bWithAttachment = false);

        void sendDocsTo ();

        // internal stuff, however must be declared public also as base for implementations
        void preInit (IEPostfach theEPF, string sFullPath);
        /// <summary>
        /// init has no parameters, so the owning mailbox and the location reach an eFach only
        /// through one of the preInit overloads.
        /// </summary>
        void preInit (IEPostfach theEPF, DirectoryInfo dirInfo);

        void init ();

        IEPostfach TheEPF { get; }
        IEFSettingProvider TheSettingProvider { get; }

    }

}
