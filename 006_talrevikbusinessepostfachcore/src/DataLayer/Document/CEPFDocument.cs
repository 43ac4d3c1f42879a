/*
 * Models one E-Postfach document around the file object that getFileObject returns, with its own
 * attachment collection, filing fields inherited from CDMSSignificantData, and events for
 * progress, invalidation, new attachments and dispatch. A constructor alone only creates the
 * attachment collection; init (also called by the factory, addAttachment and the cloning code)
 * binds the file and reads its attribute files, attachments and envelope date. Previews are queued
 * on the thread pool and reported through OnProgress. dispatch prints when bDrucken is set, then
 * saves, then deletes when bLoeschen is set. setProperty and getProperty reach any public property
 * of the runtime type by name.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Reflection;
using System.Threading;
using galvolin.bu.dms.Data;
using talrevik.business.epostfach.core.DataLayer.ElementarData;
using talrevik.business.epostfach.core.DataLayer.Interfaces;
using talrevik.business.epostfach.core.Framework;
using talrevik.business.epostfach.core.Framework.Helper;
using talrevik.business.epostfach.core.Framework.Interfaces;
using talrevik.business.epostfach.core.ServiceProvider.Interfaces;

namespace talrevik.business.epostfach.core.DataLayer.Document
{
    /// <summary>
    /// A document of an E-Fach: its file (CEPFFile with description folder and envelope), the filing
    /// fields of CDMSSignificantData, its attachments, and saving, printing and dispatch through the
    /// services handed in.
    /// </summary>
    public class CEPFDocument : CDMSSignificantData, IEFDocument, IFactorySupport
    {
        /// <summary>
        /// Preview states sent as the progress value of OnProgress; sendPreviewCreationEvent gives
        /// any value other than ongoing or complete the "not created" text.
        /// </summary>
        protected const int C_PREVIEWCREATION_ONGOING = 0;
        protected const int C_PREVIEWCREATION_COMPLETE = 100;
        protected const int C_PREVIEWCREATION_FAILED = -1;

        public event IEFDocumentDef.TEFDEventOnProgress OnProgress;
        public event IEFDocumentDef.TEFDEventOnInvalidated OnInvalidated;
        public event IEFDocumentDef.TEFDEventOnNewAttachment OnNewAttachment;
        public event IEFDocumentDef.TEFDEventOnNewAttachment OnLoadAttachmentComplete;
        public event CEventGenericDefs.TEventOnState OnDispatchState;
        public event TTypeLessEvent OnImplSpecificEvent;

        /// <summary>
        /// While true, createPreviewAsyncIfNeeded queues no further preview; it is protected so
        /// derived classes that convert files can set it.
        /// </summary>
        protected bool _bOnCreatingPreviewFile = false;
        /// <summary>
        /// Counts queued preview attempts; it is incremented with Interlocked and read through
        /// getPreviewCreationAttemptCount.
        /// </summary>
        private int _iPreviewCreationAttempts = 0;
        /// <summary>
        /// Fixed for the life of the instance; TheID and uniqueID both return it, and a clone gets
        /// its own.
        /// </summary>
        private readonly Guid _theID = Guid.NewGuid();
        private CEPFAttachments _theAttachments;
        /// <summary>
        /// Null until setParentContainer is called.
        /// </summary>
        private CEPFAttachments _theParentContainer = null;
        /// <summary>
        /// Set only by deleteDoc; once set, AllowedToSave and CanBeDispatched are false for good.
        /// </summary>
        private bool _bDocInvalid = false;

        public CEPFDocument() : base()
        {
            // Every constructor creates the collection with this document as owner, so it is not
            // null after construction; fullCloneWithoutProtocol replaces it on a clone.
            _theAttachments = new CEPFAttachments(this);
        }

        public CEPFDocument(string sFile2Handle) : base(sFile2Handle)
        {
            _theAttachments = new CEPFAttachments(this);
        }

        public CEPFDocument(CEPFFile epfFile) : base(epfFile)
        {
            _theAttachments = new CEPFAttachments(this);
        }

        #region IFactorySupport
        public virtual string Implementation
        {
            get { return IFactorySupportDef.DefaultImpl; }
        }

        /// <summary>
        /// One factory shared by all instances; getFactory hands out this same object.
        /// </summary>
        protected static IFactory _theFactory = new CEPFDocumentFactory();

        public IFactory getFactory()
        {
            return _theFactory;
        }

        /// <summary>
        /// Makes the default document of the file named by the "Filepath" tag.
        /// </summary>
        private class CEPFDocumentFactory : IFactory
        {
            public string Implementation { get { return IFactorySupportDef.DefaultImpl; } }
            public Type ClassType { get { return typeof(CEPFDocument); } }
            public string[] getClassIDs() { return new string[] { IEFDocumentDef.ClassID }; }
            /// <summary>
            /// An absent Implementation tag counts as a match, because getValue falls back to the
            /// default implementation, so only a different explicit tag or another ClassID is
            /// refused.
            /// </summary>
            public bool canHandle(string sClassID, CXMLTag xmlParam)
            {
                return sClassID == IEFDocumentDef.ClassID &&
                       xmlParam.getValue(IFactorySupportDef.ImplTag, Implementation) == Implementation;
            }
            public object createInstance(string sClassID, CXMLTag xmlParam)
            {
                // Returns null rather than throwing for a request this factory cannot handle; a
                // missing FilePathTag gives an empty path.
                if (!canHandle(sClassID, xmlParam)) return null;
                string sFile = xmlParam.getValue(IEFDocumentDef.FilePathTag, "");
                CEPFDocument doc = new CEPFDocument(sFile);
                // The constructor alone reads no attribute files, attachments or envelope; init is
                // needed for that.
                doc.init(sFile);
                return doc;
            }
        }
        #endregion

        #region Properties
        public Guid TheID { get { return _theID; } }
        public Guid uniqueID { get { return _theID; } }
        public IEFach TheEFach { get; set; }
        public bool DocInvalid { get { return _bDocInvalid; } }
        public bool IsDeserialized { get; protected set; }
        public CEPFAttachments TheAttachments { get { return _theAttachments; } }
        public CEPFAttachments TheParentContainer { get { return _theParentContainer; } }
        /// <summary>
        /// This document plus whatever the attachment collection reports, so a collection reporting
        /// 2 gives 3.
        /// </summary>
        public int underlyingDocCount { get { return 1 + _theAttachments.underlyingDocCount; } }
        public virtual string DocumentTypeName { get { return Implementation; } }
        public string TheDocumentFile { get { return getFileObject().sFilePath; } }
        public string ThePreviewFile { get { return getFileObject().getPreviewFile(); } }
        public string sAttachmentDir { get { return getFileObject().sAttachmentDir; } }
        public CEPFDocument AsEPFDocument { get { return this; } }
        public bool UserAllowsItToSave { get; set; }
        /// <summary>
        /// Needs all three: a user who allows it, a document not deleted, and an existing file.
        /// </summary>
        public virtual bool AllowedToSave { get { return UserAllowsItToSave && !DocInvalid && getFileObject().FileExists(); } }
        public virtual bool CanBeDispatched { get { return !DocInvalid && getFileObject().FileExists(); } }
        #endregion

        #region Init and preview
        /// <summary>
        /// Binds the document to sDocumentFile, reads the attribute files of its description folder,
        /// its attachments and its envelope.
        /// </summary>
        public virtual void init(string sDocumentFile)
        {
            CEPFFile f = getFileObject();
            // Rebinds only when the full path differs, ignoring case, so a second init on the same
            // file keeps the current file object.
            if (!string.IsNullOrEmpty(sDocumentFile) &&
                !string.Equals(Path.GetFullPath(sDocumentFile), f.sFilePath, StringComparison.OrdinalIgnoreCase))
                f.setNewFile(sDocumentFile);
            // Set before the attribute files are loaded, taken from the file object's state.
            IsDeserialized = f.CanDeserialize;
            f.loadAttributeFilesOnDocInit(this);
            _theAttachments.loadAttachmentsOnInit();
            initIsoEnvelopeInfo();
        }

        public CIsoEnvelope getIsoEnvelope()
        {
            return getFileObject().getIsoEnvelope();
        }

        /// <summary>
        /// The document date is the receiving date of the envelope, else the time of the file.
        /// </summary>
        protected virtual void initIsoEnvelopeInfo()
        {
            CEPFFile f = getFileObject();
            // The file's write time, or now when the file is missing, is only the fallback for the
            // envelope's receiving date.
            DateTime dtFile = f.FileExists() ? File.GetLastWriteTime(f.sFilePath) : DateTime.Now;
            dtDatum = getIsoEnvelope().getValue("X-JSF-DateReceived", dtFile);
        }

        public bool isOnCreatingPreviewFile()
        {
            return _bOnCreatingPreviewFile;
        }

        /// <summary>
        /// A PDF is its own preview; every other file needs one.
        /// </summary>
        public virtual bool isPreviewFileRequired()
        {
            // A plain string comparison, so it is case-sensitive with ".pdf".
            return getFileObject().sExtension != ".pdf";
        }

        public bool hasExplicitPreviewFile()
        {
            return getFileObject().hasPreviewFile();
        }

        public int getPreviewCreationAttemptCount()
        {
            return _iPreviewCreationAttempts;
        }

        public void createPreviewAsyncIfNeeded()
        {
            // Nothing is queued when no preview is needed, one exists already, or a creation is
            // marked as running.
            if (!isPreviewFileRequired() || hasExplicitPreviewFile() || _bOnCreatingPreviewFile) return;
            Interlocked.Increment(ref _iPreviewCreationAttempts);
            // createPreviewFile runs on a thread-pool thread, so OnProgress handlers are called
            // off the caller's thread.
            ThreadPool.QueueUserWorkItem(o => createPreviewFile());
        }

        /// <summary>
        /// A plain document has no converter of its own: the preview fails where one is required.
        /// </summary>
        protected virtual void createPreviewFile()
        {
            // The base class converts nothing: it reports FAILED when a preview is required but
            // absent, else COMPLETE; derived classes override this to convert.
            sendPreviewCreationEvent(isPreviewFileRequired() && !hasExplicitPreviewFile()
                ? C_PREVIEWCREATION_FAILED : C_PREVIEWCREATION_COMPLETE);
        }

        protected void sendPreviewCreationEvent(int iState)
        {
            string sText = iState == C_PREVIEWCREATION_ONGOING ? "Vorschau wird erstellt"
                         : iState == C_PREVIEWCREATION_COMPLETE ? "Vorschau erstellt" : "Vorschau nicht erstellt";
            OnProgress?.Invoke(this, new IEFDocumentDef.TEFDEventArgsOnProgress(sText, iState, false));
        }
        #endregion

        #region Attachments
        public virtual DMSDocumentFields.EnumQuelle getQuelleForAttachment(CEPFDocument epfdoc)
        {
            return Quelle;
        }

        public void setParentContainer(CEPFAttachments container)
        {
            _theParentContainer = container;
        }

        /// <summary>
        /// Copies the file into the attachment folder and adds it as an attachment document.
        /// </summary>
        public void addAttachment(string sFilepath)
        {
            try
            {
                Directory.CreateDirectory(sAttachmentDir);
                // A free name is chosen, e.g. "brief (2).pdf" when "brief.pdf" already exists, so
                // File.Copy never meets an existing target.
                string sTarget = CStaticMisc.makeTargetFileName(sAttachmentDir, Path.GetFileName(sFilepath));
                File.Copy(sFilepath, sTarget);
                CEPFDocument att = new CEPFDocument(sTarget);
                att.init(sTarget);
                att.TheEFach = TheEFach;
                // The base getQuelleForAttachment returns this document's own Quelle; derived
                // classes can override it.
                att.Quelle = getQuelleForAttachment(att);
                _theAttachments.addDocument(att);
                OnNewAttachment?.Invoke(this, new IEFDocumentDef.TEFDEventArgsOnNewAttachment(att));
            }
            catch (Exception e)
            {
                // Any failure is logged and not rethrown; the caller gets no result, and
                // OnNewAttachment is not raised when the failure comes before it.
                _theFrameWork.logErr(this, e);
            }
        }

        public void addAttachment(List<string> fileLst)
        {
            foreach (string s in fileLst) addAttachment(s);
            // Raised once after all files, with a null attachment, whether or not every copy
            // succeeded.
            OnLoadAttachmentComplete?.Invoke(this, new IEFDocumentDef.TEFDEventArgsOnNewAttachment(null));
        }

        public void addAttachment(IEFDocument efdoc)
        {
            addAttachment(efdoc.TheDocumentFile);
        }

        public void addAttachmentFrom(IEFDocument efDoc, bool bWithAttachment = false)
        {
            addAttachment(efDoc);
            if (!bWithAttachment) return;
            // Only the top-level attachments of efDoc are added, each as a direct attachment of
            // this document.
            foreach (CEPFDocument att in efDoc.AsEPFDocument.TheAttachments.Values)
                addAttachment(att.TheDocumentFile);
        }

        /// <summary>
        /// An attribute file (e.g. "brief.pdf.#3.attr") belongs to this document when its base name
        /// and original extension are this file's; with bAssign it is recorded for the document.
        /// </summary>
        public bool isYourAttrFilenameAssignment(string sAttrFile, DMSDocument.TAttributeFileInfo afil, bool bAssign)
        {
            CEPFFile f = getFileObject();
            string sName = Path.GetFileNameWithoutExtension(f.sNurDateiname);
            // For "brief.pdf" the name is "brief"; an attribute entry matches when its base file
            // name is "brief" and its original extension is "pdf" or ".pdf", ignoring case.
            bool bYours = string.Equals(Path.GetFileName(afil.sARBaseName), sName, StringComparison.OrdinalIgnoreCase) &&
                          string.Equals(afil.sOrgExt.TrimStart('.'), f.sExtension.TrimStart('.'), StringComparison.OrdinalIgnoreCase);
            if (bYours && bAssign) f.addAttributeFile(this, sAttrFile, afil);
            return bYours;
        }
        #endregion

        #region Save, print, dispatch, delete, clone
        public virtual bool dispatch(IDataStorage ds = null, IPrintingService ps = null)
        {
            // Returns false without raising any event when the document was deleted or its file is
            // gone.
            if (!CanBeDispatched) return false;
            OnDispatchState?.Invoke(this, new CEventGenericDefs.TEventArgsOnState("dispatch", true));
            try
            {
                // Prints only when bDrucken is set and a service is given, saves only when a
                // storage is given, and deletes last, so the file still exists for printing and
                // saving.
                if (bDrucken && ps != null) printDoc(ps);
                if (ds != null) saveDoc(ds);
                dispatchbLoeschen();
            }
            finally
            {
                // In finally, so listeners get the closing state even when printing or saving
                // throws; the exception still propagates.
                OnDispatchState?.Invoke(this, new CEventGenericDefs.TEventArgsOnState("dispatch", false));
            }
            return true;
        }

        /// <summary>
        /// A document marked for deletion leaves the E-Fach with its attachments once dispatched.
        /// </summary>
        protected void dispatchbLoeschen()
        {
            if (bLoeschen) deleteDoc(true);
        }

        public void deleteDoc(bool bAttachmentIncl = false)
        {
            // Attachments are removed first, passing true on.
            if (bAttachmentIncl) _theAttachments.deleteAll(true);
            getFileObject().kill();
            // Marked invalid before the journal entry and the event, so handlers already see
            // DocInvalid as true.
            _bDocInvalid = true;
            _theFrameWork.logToJournal(this, "Dokument gelöscht", 0x00);
            OnInvalidated?.Invoke(this, new IEFDocumentDef.TEFDEventArgsOnInvalidated());
        }

        public void printDoc(IPrintingService ps = null)
        {
            if (ps == null) return;
            ps.printDocument(this);
            _theAttachments.printAll(ps);
        }

        public void saveDoc(IDataStorage ds = null)
        {
            // Without a storage the E-Fach's default is used; the call does nothing when there is
            // none or saving is not allowed.
            if (ds == null && TheEFach != null) ds = TheEFach.TheSettingProvider.DefaultDataStorage;
            if (ds == null || !AllowedToSave) return;
            ds.storeDocument(this);
        }

        /// <summary>
        /// A plain document is not saved without the user.
        /// </summary>
        public virtual bool autoSaveDoc(IDataStorage ds = null)
        {
            return false;
        }

        public virtual IEFDocument fullClone(string sTargetPath, bool bWithAttachment = false)
        {
            // The journal entry is written only here; fullCloneWithoutProtocol writes none.
            IEFDocument theClone = fullCloneWithoutProtocol(sTargetPath, bWithAttachment);
            _theFrameWork.logToJournal(this, "Dokument kopiert", 0x00);
            return theClone;
        }

        /// <summary>
        /// Copies file and description data to sTargetPath as a document of the same class with the
        /// same filing fields.
        /// </summary>
        public IEFDocument fullCloneWithoutProtocol(string sTargetPath, bool bWithAttachment = false)
        {
            Directory.CreateDirectory(sTargetPath);
            string sTarget = CStaticMisc.makeTargetFileName(sTargetPath, getFileObject().sNurDateiname);
            File.Copy(getFileObject().sFilePath, sTarget);
            CEPFFile target = new CEPFFile(sTarget);
            getFileObject().copyDescriptionDataTo(target);
            // Creates the same runtime type through its parameterless constructor, non-public
            // allowed, so a derived document clones into its own class.
            CEPFDocument clone = (CEPFDocument)Activator.CreateInstance(GetType(), true);
            // The file is set before init, so init finds the same path and does not rebind it.
            clone.getFileObject().setNewFile(sTarget);
            clone.TheEFach = TheEFach;
            clone.init(sTarget);
            clone.copyDMSAttrFrom(this);
            // Replaces the collection that init filled with a clone of this document's
            // attachments, owned by the clone.
            clone._theAttachments = _theAttachments.fullClone(clone, bWithAttachment);
            return clone;
        }
        #endregion

        #region Actions and properties
        public virtual IEFDocumentDef.TEFDActionResult doAction(string sActionName, CXMLTag xmlParamIN = null, CXMLTag xmlParamOUT = null)
        {
            // The base class answers NotImplemented for every action; derived documents override
            // this.
            return IEFDocumentDef.TEFDActionResult.NotImplemented;
        }

        public bool setProperty(string sPropName, string sValue)
        {
            PropertyInfo pi = GetType().GetProperty(sPropName);
            if (pi == null || !pi.CanWrite) return false;
            // The string is converted to the property's type, e.g. "3" becomes 3 for an int
            // property; an unknown or read-only property gives false.
            return setProperty(sPropName, Convert.ChangeType(sValue, pi.PropertyType));
        }

        public bool getProperty(string sPropName, out string sValue)
        {
            object o;
            bool bRet = getProperty(sPropName, out o);
            // A property whose value is null gives a null string while the result is still true.
            sValue = o == null ? null : o.ToString();
            return bRet;
        }

        public bool setProperty(string sPropName, object objValue)
        {
            try
            {
                // Looked up on the runtime type, so properties of derived document classes are
                // found too.
                PropertyInfo pi = GetType().GetProperty(sPropName);
                if (pi == null || !pi.CanWrite) return false;
                pi.SetValue(this, objValue, null);
                return true;
            }
            catch (Exception e)
            {
                // An exception from the setter is logged and reported as false.
                _theFrameWork.logErr(this, e);
                return false;
            }
        }

        public bool getProperty(string sPropName, out object objValue)
        {
            objValue = null;
            PropertyInfo pi = GetType().GetProperty(sPropName);
            if (pi == null || !pi.CanRead) return false;
            objValue = pi.GetValue(this, null);
            return true;
        }

        /// <summary>
        /// Sets the property on this document and on every attachment.
        /// </summary>
        protected void setPropInclAttachments(string sPropName, object objValue)
        {
            setProperty(sPropName, objValue);
            // Recursion reaches attachments of attachments too; the result of setProperty is
            // ignored, so a document lacking the property is skipped silently.
            foreach (CEPFDocument att in _theAttachments.Values)
                att.setPropInclAttachments(sPropName, objValue);
        }
        #endregion

        public void Dispose()
        {
            // Only the attachment collection is disposed here.
            _theAttachments.Dispose();
        }
    }
}
