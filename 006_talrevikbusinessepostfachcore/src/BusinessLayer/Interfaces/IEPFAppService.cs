/*
 * This is the application-level entry point to the electronic mailbox. One of three start
 * overloads starts it, and stop ends it. It then offers the eFach compartments by logical name
 * list, id, directory name or index, opens and closes them, and returns each one's documents as a
 * bindable list of IEPFAppDataRepresentation. The OnEF events use the same delegate types as the
 * events on IEFach.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using talrevik.business.epostfach.core.DataLayer.Document;
using talrevik.business.epostfach.core.DataLayer.Interfaces;
using talrevik.business.epostfach.core.Framework.Interfaces;
using talrevik.business.epostfach.core.Framework.Helper;

namespace talrevik.business.epostfach.core.BusinessLayer.Interfaces
{
    public interface IEPFAppService : IFactorySupport, IDisposable
    {
        event IEPFAppServiceDef.TEPFASEventOnInit OnInit;
        event IEPFAppServiceDef.TEPFASEventOnInit OnInitComplete;
        event CEventGenericDefs.TEventOnState OnDispatchState;

        event ListChangedEventHandler OnEPFListChanged;

        event CEventGenericDefs.TEFEventOnProgress OnDocumentProgress;

        // eFach events
        event IEFachDef.TEFEventOnPreOpen OnEFPreOpen;
        event IEFachDef.TEFEventGeneralProc OnEFPostOpen;
        event IEFachDef.TEFEventGeneralProc OnEFPostClose;
        event IEFachDef.TEFEventOnException OnEFException;
        event IEFachDef.TEFEventOnOpenRejected OnEFOpenRejected;
        event IEFachDef.TEFEventOnProgress OnEFProgress;

        /// <summary>
        /// The three start overloads take a setting provider object, the setting implementation
        /// name alone, or a mailbox implementation name plus a setting name and an optional XML
        /// parameter.
        /// </summary>
        void start (IEPFSettingProvider epfSettingProvider = null);
        void start (string sEPFSettingImplName);
        void start (string sEPFImplName, string sEPFSettingImplName, CXMLTag xmlparam = null);

        void stop();

        IEPostfach TheEPF { get; }
        List<string> EFachLogicalNameList { get; }

        /// <summary>
        /// A string argument may be either an id or a directory name; the other overload takes a
        /// position.
        /// </summary>
        IEFach getEFach (string sIDOrDirName);
        IEFach getEFach (int index);

        IEFach openEFach (int index);
        IEFach openEFach (IEFach ef);

        void closeEFach (int index);
        void closeEFach (IEFach ef);

        /// <summary>
        /// Both overloads return the same bindable row type that the layout helpers below also
        /// return.
        /// </summary>
        BindingList<IEPFAppDataRepresentation> getDocumentList (int efIndex);
        BindingList<IEPFAppDataRepresentation> getDocumentList (IEFach ef);

        BindingList<IEPFAppDataRepresentation> getDummyDocumentListForLayout();
        BindingList<IEPFAppDataRepresentation> getEmptyDocumentListForLayout();

        bool NeedPropertyChangedEvents { get; set; }

    }

}
