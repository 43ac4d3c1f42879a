using System;
using System.Collections.Generic;
using System.Linq;
using talrevik.business.epostfach.core.DataLayer.Interfaces;
using talrevik.business.epostfach.core.Framework;
using talrevik.business.epostfach.core.Framework.Helper;
using talrevik.business.epostfach.core.DataLayer.ElementarData;
using talrevik.business.epostfach.core.Framework.Interfaces;

using galvolin.bu.dms.Data;

using TIncomingMessageDataMode = talrevik.business.epostfach.core.Framework.TDefines.TEPFDefines.TIncomingMessageDataMode;
using talrevik.business.epostfach.core.ServiceProvider.Interfaces;

namespace talrevik.business.epostfach.core.DataLayer.Document
{
    public class CEPFAttachments : Dictionary<Guid, CEPFDocument>, IDisposable
    {
        private  static CEPFFrameWork _theFW = CEPFFrameWork.getInstance();

        List<CEPFDocument> __lstRemainingAttrFiles = null;

        private CEPFDocument _theParent = null;

        /// <summary>
        /// This lock object is still required - especially for searching operations.
        /// </summary>
        object _thisLock = new object();

        private IEFDocumentDef.TEFDEventOnInvalidated _theOnInvalidateProc = null;
        private IEFDocFactoryDef.TEFDFEventOnAddDocument _efDocFactory_OnAddDocumentProc = null;

        public event talrevik.business.epostfach.core.DataLayer.Interfaces.IEFDocumentDef.TEFDEventOnNewAttachment OnNewDocument;
        public event talrevik.business.epostfach.core.DataLayer.Interfaces.IEFDocumentDef.TEFDEventOnNewAttachment OnLoadComplete;
        public event talrevik.business.epostfach.core.DataLayer.Interfaces.IEFDocumentDef.TEFDEventOnNewAttachment OnRemoveDocument;

        public CEPFAttachments(CEPFDocument theParent)
        {
            _theOnInvalidateProc = new IEFDocumentDef.TEFDEventOnInvalidated(epfdoc_OnInvalidated);
            _efDocFactory_OnAddDocumentProc = new IEFDocFactoryDef.TEFDFEventOnAddDocument(efDocFactory_OnAddDocument);
            _theParent = theParent;
        }

        ~CEPFAttachments()
        {
        }

        protected CEPFAttachments(): base()
        { }

        /// <summary>
        /// Rekursive loop to determine the amount of all "real" documents inside
        /// quals not to the number of containers.
        /// </summary>
        /// <returns></returns>
        public virtual Int32 underlyingDocCount
        {
            get { return calcSingleDocCounter(); }
        }

        #region Member Access property

        [System.Xml.Serialization.XmlIgnore]
        public virtual CEPFDocument TheParent
        {
            get
            {
                return _theParent;
            }
            set
            {
                setParent(value);
            }
        }

        public object TheLockObject
        {
            get { return _thisLock; }
        }

        #endregion Member Access property

        #region Functionality


        public void setEFach(IEFach ef)
        {
            lock (_thisLock)
            {
                foreach (KeyValuePair<Guid, CEPFDocument> pkp in this)
                    pkp.Value.TheEFach = ef;
            }
        }//setEFach

        /// <summary>
        /// changes the parent target of the complete collection.
        /// </summary>
        /// <param name="parent"></param>
        /// <returns></returns>
        public CEPFDocument setParent(CEPFDocument parent)
        {
            // Returns the previous parent, which may be null. Only the collection's parent is
            // changed, not the parents of the contained documents.
            CEPFDocument tmp = TheParent;
            _theParent = parent;
            return tmp;
        }

        /// <summary>
        /// Reloads the collection from the parent's attachment folder. The finally block always
        /// runs the second pass over attribute files, even when there is no attachment folder, no
        /// factory could be created or loading threw.
        /// </summary>
        public void loadAttachments()
        {
            try
            {
                CEPFFile pFile = TheParent.getFileObject();

                if (!pFile.HasAttachmentDir) return;

                CEPFFactoryMan fm = _theFW.theFactoryMan;
                CXMLTag xTag = new CXMLTag();

                var efDocFactory = fm.autoCreateInstance("EFDocFactory", new string[] { "", "Default" }, xTag) as IEFDocFactory;

                if (efDocFactory != null)
                {
                    // The collection is emptied before the factory reports any document, so a
                    // reload replaces the earlier contents instead of adding to them.
                    Clear();
                    efDocFactory.OnAddDocument += _efDocFactory_OnAddDocumentProc;
                    efDocFactory.init(pFile.sAttachmentDir);
                    efDocFactory.startForeground();

                    efDocFactory.Dispose();

                    efDocFactory = null;

                    // The count is logged after the factory is disposed, so it covers every
                    // document the factory added through the handler.
                    _theFW.logInfo(TheParent, "{0} Attachment/s loaded.", this.Count);

                    _theFW.sendEvent(OnLoadComplete, null, new talrevik.business.epostfach.core.DataLayer.Interfaces.IEFDocumentDef.TEFDEventArgsOnNewAttachment(null));
                }
            }
            catch (Exception exp)
            {
                _theFW.logErr(this, exp);
            }
            finally
            {
                dispatchRemainingAttrFiles();
            }
        }


        /// <summary>
        /// Specific loader, if this attachment represents a completely loaded EPOST object.
        /// the specific loading loop is issued, but only if this object has no incoming envelope.xml
        /// </summary>
        public void loadAttachmentsOnInit()
        {
            try
            {
                loadAttachments();

                lock (TheLockObject)
                {
                    // Obwohl der Anlagenordner eine originale Elektronische Post enthält und daher
                    // der Zauberpuffertransfer nicht mehr erforderlich ist (in welchem der Absender
                    // Akten und Pool mitgeschickt hat), fehlen die Informationen über den Pool, die Akte
                    // und den Absender im _object_. Daher wird dies hier nach dem Einlesen aus der 
                    // Anlage nachgeholt.
                    //
                    // Diese Aktion muss aber nur durchgeführt werden, wenn nicht schon durch das
                    // Handling der Bedarfsdeserialisierung die Metadaten bereits übertragen wurden
                    foreach (KeyValuePair<Guid, CEPFDocument> pkp in this)
                    {
                        if (!pkp.Value.bAktePoolPreset && !pkp.Value.IsDeserialized && !pkp.Value.getFileObject().HasEnvelopeXmlFile)
                        {
                            pkp.Value.bAktePoolPreset = TheParent.bAktePoolPreset;
                            pkp.Value.sPool = TheParent.sPool;
                            pkp.Value.sAkte = TheParent.sAkte;
                            pkp.Value.sAbsender = TheParent.sAbsender;
                            pkp.Value.sRAEPost_EmpfName = TheParent.sRAEPost_EmpfName;
                            pkp.Value.sRAEPost_EmpfAdresse = TheParent.sRAEPost_EmpfAdresse;
                            pkp.Value.sPosteing = TheParent.sPosteing;
                            pkp.Value.sUnterordner = TheParent.sUnterordner;
                        }
                    }//foreach
                }
            }
            catch (Exception)
            {

            }
        }//loadAttachments



        /// <summary>
        /// Eine Elektronische Post ist im Allgemeinen ein
        /// verlinkter Containerbehälter. Diese Methode erlaubt
        /// es, eine komplette Anlage als neuem Parent zu kopieren
        /// aber mit geänderten Dateinamen.
        /// 
        /// Der Umschlag ist generell ausgenommen!
        /// </summary>
        /// <param name="theTargetParent"></param>
        /// <param name="bWithAttachment"></param>
        /// <remarks>
        /// The intention is not only to copy the underlying structure into a new one, but to
        /// update the files firmly. It may be a business requirement to get to know which documents
        /// were pointing/linked to an EPOST.
        /// </remarks>
        /// <returns></returns>
        public CEPFAttachments fullClone(CEPFDocument theTargetParent, bool bWithAttachment = false)
        {
            _theFW.funcIn(this);

            try
            {
                CEPFFile theParent = theTargetParent.getFileObject();

                foreach (KeyValuePair<Guid, CEPFDocument> pkp in this)
                {
                    // Each clone is placed in the target parent's attachment folder, not in this
                    // collection's folder.
                    IEFDocument doc = pkp.Value.fullCloneWithoutProtocol(theParent.sAttachmentDir, bWithAttachment);
                    theTargetParent.TheAttachments.addDocument(doc.AsEPFDocument);
                    // Only valid clones get a journal entry. Invalid ones are still added to the
                    // target.
                    if (!doc.DocInvalid)
                        _theFW.logToJournal(doc, "Anlage eingefügt", 0x00);
                }

                // The mailbox is set after all clones are added so that every clone receives it,
                // including clones the target held before.
                theTargetParent.TheAttachments.setEFach(TheParent.TheEFach);

                if (TheParent != null)
                    TheParent.getFileObject().copyDescriptionDataTo(theParent);
            }
            catch (Exception exp)
            {
                _theFW.logErr(this, exp);
            }
            _theFW.funcOut(this);

            // The target's collection is returned even when cloning threw partway, so it may hold
            // only part of the documents.
            return theTargetParent.TheAttachments;
        }


        /// <summary>
        /// Fügt ein Dokument der Anlagen in den ddata-Pool hinzu.
        /// Dabei werden keine Vernichtungsprüfungen vorgenommen.
        /// </summary>
        /// <param name="epfdoc">Ein Electronical Word Dokument </param>
        /// <remarks>
        /// Der Pool entspricht einer Ebene im Dokumentenbaum. Ob
        /// erforderlich, muss eine Fallunterscheidung oder eine
        /// kontextuelle Zuordnung erfolgen - der Container selbst
        /// ist generell mit Vorsicht zu betrachten.
        /// </remarks>
        public void addDocument(CEPFDocument epfdoc)
        {
            // The parent container is set before any checks, so it is set even on documents that
            // are later disposed as duplicates or taken as attribute files.
            epfdoc.setParentContainer(this);

            lock (this._thisLock)
            {
                // For SignatureFile and AnnotationFile documents this is always true, whether or
                // not a match was found. Such files never enter the dictionary.
                if (autoAssignAttributeFile(epfdoc)) return;

                // Dateinamenvergleiche spielen zumindest an diese Stelle eine Rolle. 
                var files = from doc in Values where
                                doc.sNurDateiname.Equals(epfdoc.sNurDateiname, StringComparison.CurrentCultureIgnoreCase)
                            select doc;

                // Names are compared without regard to case. A second document with the same bare
                // file name is dropped, and the first one stays.
                if (files != null && files.Any())
                {
                    // Serialization is turned off before Dispose, so the dropped duplicate is
                    // disposed with serialization already disabled.
                    epfdoc.getFileObject().CanSerialize = false;
                    // Auflösung von zuvor zugeordneten Daten wird gleich hinterher die Ressourcen entladen
                    epfdoc.Dispose();
                    return;
                }

                if (!this.ContainsKey(epfdoc.TheID))
                {
                    this.Add(epfdoc.uniqueID, epfdoc);
                    epfdoc.OnInvalidated += _theOnInvalidateProc;

                    // Metadaten mitführen, falls der Parents des Container verwendet werden kann
                    if (!epfdoc.IsDeserialized)
                        epfdoc.copyDMSAttrFrom(this.TheParent);

                    _theFW.sendEvent(OnNewDocument, epfdoc,
                        new talrevik.business.epostfach.core.DataLayer.Interfaces.IEFDocumentDef.TEFDEventArgsOnNewAttachment(epfdoc));
                }
            }
        }//addDocument


        public void dispatchAll(IDataStorage ds, IPrintingService ps)
        {
            try
            {
                // Works on a snapshot, because a document can remove itself from this dictionary
                // through its invalidation handler while the loop runs. The first exception ends
                // the loop without any notice, and later documents are not dispatched.
                List<CEPFDocument> newList = ToDocList();

                foreach (CEPFDocument epfdoc in newList)
                {
                    epfdoc.dispatch(ds, ps);
                }
                newList.Clear();
            }
            catch (Exception )
            { }
        }//dispatchAll


        /// <summary>
        /// Löscht alle Anlagen.
        /// </summary>
        /// <param name="bAttachmentIncl">Schlägt die Löschung durch bis in den Anlagenordner hinein?</param>
        public void deleteAll(bool bAttachmentIncl = false)
        {
            try
            {
                // The lock is held while deleting. Invalidation handlers that run on the same
                // thread can enter it again, because Monitor locks are reentrant.
                lock (_thisLock)
                {
                    List<CEPFDocument> newList = ToDocList();

                    foreach (CEPFDocument epfdoc in newList)
                    {
                        epfdoc.deleteDoc(bAttachmentIncl);
                    }

                    newList.Clear();
                }
            }
            catch (Exception )
            { }
        }//deleteAll


        public void printAll(IPrintingService ps)
        {
            try
            {
                // Works on a snapshot, like dispatchAll. A failure stops printing of the remaining
                // documents without any notice.
                List<CEPFDocument> newList = ToDocList();

                foreach (CEPFDocument epfdoc in newList)
                {
                    epfdoc.printDoc(ps);
                }
                newList.Clear();
            }
            catch (Exception )
            { }
        }//printAll

        #endregion Functionality


        /// <summary>
        /// Copies the values under the lock, so callers can loop without holding it.
        /// </summary>
        protected List<CEPFDocument> ToDocList()
        {
            List<CEPFDocument> newList = new List<CEPFDocument>();
            lock (_thisLock)
            {
                newList = Values.ToList<CEPFDocument>();
            }
            return newList;
        }

        #region Event Handlers

        void epfdoc_OnInvalidated(IEFDocument efd, IEFDocumentDef.TEFDEventArgsOnInvalidated args)
        {
            lock (_thisLock)
            {
                // Unsubscribes before removing, so the same document cannot trigger a second
                // removal from this collection.
                efd.OnInvalidated -= _theOnInvalidateProc;
                this.Remove(efd.TheID);
                _theFW.sendEvent(OnRemoveDocument, efd, new talrevik.business.epostfach.core.DataLayer.Interfaces.IEFDocumentDef.TEFDEventArgsOnNewAttachment(efd));
            }
        }


        void efDocFactory_OnAddDocument(IEFDocFactory efdf, IEFDocFactoryDef.TEFDFEventArgsOnAddDocument args)
        {
            var doc = args.TheEFDoc as CEPFDocument;
            this.addDocument(doc);
        }

        #endregion Event Handlers

        #region Operations

        /// <summary>
        /// Counts every document plus all nested attachments, at any depth. Example: two
        /// attachments, one of which holds three children with no attachments of their own, gives 2
        /// + 3 = 5.
        /// </summary>
        protected virtual int calcSingleDocCounter()
        {
            int docCount = 0;

            foreach (KeyValuePair<Guid, CEPFDocument> kp in this)
            {
                docCount ++;
                docCount += kp.Value.TheAttachments.underlyingDocCount;
            }

            return docCount;
        }


        /// <summary>
        /// enthält der Anlagenordner signature/annotation-fileinfos, werden diese,
        /// falls ein Zuordnung möglich ist entsprechend in die Metadaten eingebracht
        /// </summary>
        /// <param name="epfdoc"></param>
        /// <returns></returns>
        protected bool autoAssignAttributeFile(CEPFDocument epfdoc, bool bAutoDeleteIfNotAssigned=false)
        {
            bool bFollowup = false;
            try
            {
                IFactorySupport fs = epfdoc as IFactorySupport;

                if (!fs.Implementation.Equals("SignatureFile")
                    && !fs.Implementation.Equals("AnnotationFile"))
                    return bFollowup;

                DMSDocument.TAttributeFileInfo afil = DMSDocument.getAttrFileInfo(epfdoc.sNurDateiname);

                // sicherstellen, dass der Dateiname dem Schema !signature oder !annotation entspricht
                if (afil.eType != DMSDocument.TAttributeFileType.None)
                {
                    // 1. Zuordnung direkt - Wenn keine Zuordnung möglich ist, muss eine Liste gepflegt werden
                    // bis alle Dateien - gegebenefalls auch recursive - abgearbeitet wurden sind.
                    if (this.TheParent.isYourAttrFilenameAssignment(epfdoc.sFullpath, afil, true))
                        bFollowup = true;
                    else
                        foreach (KeyValuePair<Guid, CEPFDocument> kpp in this)
                        {
                            if (kpp.Value.isYourAttrFilenameAssignment(epfdoc.sFullpath, afil, true))
                            {
                                bFollowup = true;
                                break;
                            }
                        }
                }
            }
            catch (Exception exp)
            {
                _theFW.logErr(this, exp);
            }


            // auflaufende Attrfiles sammeln, wenn nicht bAutoDeleteIfNotAssigned
            // im Einsatz ist
            if (bAutoDeleteIfNotAssigned==false && bFollowup==false)
            {
                if (__lstRemainingAttrFiles==null)
                    __lstRemainingAttrFiles = new List<CEPFDocument>();

                __lstRemainingAttrFiles.Add(epfdoc);
            }
            else
            {
                // Dokument freigeben, und so Datei wieder zugreifbar machen => das Loch, dass die
                // EPOST hinterlässt
                epfdoc.deleteDoc(false);
            }
            return true;
        }//autoAssignAttributeFile


        /// <summary>
        /// Prüft am angamen die Attributsdateien, die zuvor nicht gelöscht wurden, um im
        /// Anlagenordner wieder nutzbare Datein hinterlässt..
        /// </summary>
        private void dispatchRemainingAttrFiles()
        {
            try
            {
                if (__lstRemainingAttrFiles != null)
                {
                    foreach(var doc in __lstRemainingAttrFiles)
                    {
                        autoAssignAttributeFile(doc,true);
                    }
                }
            }
            catch (Exception exp)
            {
                _theFW.logErr(this, exp);
            }
            finally
            {
                if (__lstRemainingAttrFiles != null)
                    __lstRemainingAttrFiles.Clear();

                __lstRemainingAttrFiles = null;
            }
        }//dispatchRemainingAttrFiles

        #endregion Operations

        #region IDisposable

        /// <summary>
        /// Disposes every contained document but leaves the entries in the dictionary.
        /// </summary>
        public void Dispose()
        {
            foreach (var attk in this)
            {
                attk.Value.Dispose();
            }
        }

        #endregion IDisposable
    }//end class

}//end namespace
