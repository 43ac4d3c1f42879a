/*
 * Represents one eFach document with its attachments and optional preview file. It is initialised
 * from a file, gets attachments from paths or other documents, and is dispatched, saved, printed
 * or deleted with pluggable storage and printing services. doAction and the property accessors
 * reach implementation-specific behaviour by name. Events cover progress, invalidation,
 * attachments, dispatch state and implementation-specific notices.
 */
using System;
using System.Collections.Generic;

using talrevik.central.generic.output.Interfaces;
using talrevik.business.epostfach.core.DataLayer.Document;
using talrevik.business.epostfach.core.Framework;
using talrevik.business.epostfach.core.Framework.Helper;
using talrevik.business.epostfach.core.Framework.Interfaces;
using talrevik.business.epostfach.core.ServiceProvider.Interfaces;

namespace talrevik.business.epostfach.core.DataLayer.Interfaces
{
    public interface IEFDocument : IDisposable
    {
        event IEFDocumentDef.TEFDEventOnProgress OnProgress;
        event IEFDocumentDef.TEFDEventOnInvalidated OnInvalidated;
        event IEFDocumentDef.TEFDEventOnNewAttachment OnNewAttachment;
        event IEFDocumentDef.TEFDEventOnNewAttachment OnLoadAttachmentComplete;
        event CEventGenericDefs.TEventOnState OnDispatchState;
        event TTypeLessEvent OnImplSpecificEvent;

        /// <summary>
        /// This Guid is the key used by IEFach.getDocumentIDList, getDocument and the Guid-list
        /// batch methods.
        /// </summary>
        Guid TheID { get; }
        IEFach TheEFach { get; set; }


        bool DocInvalid { get; }

        int underlyingDocCount { get; }

        string DocumentTypeName { get; }
        string TheDocumentFile { get; }
        string ThePreviewFile { get; }

        bool AllowedToSave { get; }
        bool CanBeDispatched { get; }

        CEPFDocument AsEPFDocument { get; }

        bool UserAllowsItToSave { get; set; }

        bool isOnCreatingPreviewFile ();
        void createPreviewAsyncIfNeeded ();

        /// <summary>
        /// Together with isOnCreatingPreviewFile and createPreviewAsyncIfNeeded, these expose
        /// whether a preview is needed, whether one was given explicitly, and how many creation
        /// attempts were made.
        /// </summary>
        bool isPreviewFileRequired ();
        bool hasExplicitPreviewFile ();
        int getPreviewCreationAttemptCount ();

        void init (string sDocumentFile);

        void addAttachment (string sFilepath);
        void addAttachment (List<string> fileLst);
        void addAttachment (IEFDocument efdoc);
        void addAttachmentFrom (IEFDocument efDoc, bool bWithAttachment=false);
    
        /// <summary>
        /// Both services are optional; a null argument leaves the choice of service to the
        /// implementation.
        /// </summary>
        bool dispatch (IDataStorage ds = null, IPrintingService ps = null);

        void deleteDoc (bool bAttachmentIncl=false);
        void printDoc (IPrintingService ps = null);
        void saveDoc (IDataStorage ds = null);

        /// <summary>
        /// Unlike saveDoc, this reports its outcome as a bool.
        /// </summary>
        bool autoSaveDoc (IDataStorage ds = null);

        /// <summary>
        /// Both XML parameters are optional.
        /// </summary>
        IEFDocumentDef.TEFDActionResult doAction (string sActionName, CXMLTag xmlParamIN = null, CXMLTag xmlParamOUT = null);

        /// <summary>
        /// setProperty and getProperty come as two pairs, one for string values and one for object
        /// values; each returns a bool and the getters hand the value out through an out parameter.
        /// </summary>
        bool setProperty (string sPropName, string sValue);
        bool getProperty ( string sPropName, out string sValue);

        bool setProperty (string sPropName, object objValue);
        bool getProperty ( string sPropName, out object objValue);

    }

}
