/*
 * Document type for e-message files. It fixes the file type and source markers, and it unpacks a
 * cloned message into its attachment folder when that is needed. It builds a PDF preview from the
 * HTML body, and it can hand the document straight to a data storage instead of using the base
 * save. Preview creation is guarded twice: an instance flag stops re-entry, and a locked flag lets
 * only one caller build the preview at a time. Both are released in a finally block, which also
 * reports whether the preview was completed or failed.
 */
#region Using-Direktiven

using System;
using System.IO;
using System.Linq.Expressions;

using static galvolin.bu.dms.Data.DMSDocumentFields;
using galvolin.common.ramain;
using galvolin.common.@out;

using talrevik.business.epostfach.core.DataLayer.Interfaces;
using talrevik.business.epostfach.core.DataLayer.ElementarData;
using talrevik.business.epostfach.core.DataLayer.Document;
using talrevik.business.epostfach.core.DataLayer;
using talrevik.business.epostfach.core.ServiceProvider.Interfaces;
#endregion // Using-Direktiven

namespace talrevik.business.epostfach.core.Framework.Helper
{
///////////////////////////////////////////////////////////////////////
//
//
//

    public      class CEMessageDocumentBase : CEPFDocument
    {
//
//  Constructor.
//
#region Constructors

protected   CEMessageDocumentBase (string  sFile2Handle) : base (sFile2Handle)
{
        // Documents built from a file path or a file object start with the generic source marker;
        // the parameterless constructor leaves Quelle untouched.
        Quelle    =   EnumQuelle.eqSonstigesProgramm;
}
protected   CEMessageDocumentBase (CEPFFile epfFile) : base (epfFile)
{
        Quelle    =   EnumQuelle.eqSonstigesProgramm;
}

~CEMessageDocumentBase()
{
}

protected   CEMessageDocumentBase ()
{
}

#endregion // Constructors

//
//  Methoden.
//
#region Methoden

public      override CPropDesc  getPropDesc<T> ( Expression<Func<T>> prop )
{
    return base.getPropDesc<T>(prop);
}

/// <summary>
/// Every attachment gets the same source marker, whatever document is passed in.
/// </summary>
public      override EnumQuelle getQuelleForAttachment(CEPFDocument epfdoc)
{
    return     EnumQuelle.eqPostmellQRCodeOutput;
}

public  override  void        init                    ( string sDocumentFile )
{
    // The type is set before base.init, so the file object already carries the e-message type
    // while the base initialisation works on it.
    getFileObject().setRAFileTypeExplicit( FileType.praeTxtEmailEpost );

    base.init( sDocumentFile );
}

public      override IEFDocument      fullClone               ( string sTargetPath, bool bWithAttachment = false)
{
        // funcIn and funcOut bracket the method; the try block keeps them paired even when
        // extraction fails.
        CDMSSignificantData._theFrameWork.funcIn(this);

    IEFDocument   theClone =
        base.fullClone(sTargetPath, bWithAttachment);

        try
        {
            // If the clone is not a CEMessageDocumentBase, the cast yields null, the next line
            // throws and the error is only logged; the clone is returned either way.
            CEMessageDocumentBase theMessageClone = theClone.AsEPFDocument as CEMessageDocumentBase;

            // Makes sure the clone's message is unpacked into its attachment folder and envelope
            // file.
            extractIfNeeded(theMessageClone, theMessageClone.getFileObject());
        }
        catch (Exception e)
        {
            CDMSSignificantData._theFrameWork.logErr(this, e);
        }

        CDMSSignificantData._theFrameWork.funcOut(this);

        return  theClone;
}

protected   override void   createPreviewFile       ()
{
        CDMSSignificantData._theFrameWork.funcIn(this);

        try 
        {
		    // Any exception from preview creation is logged here and does not reach the caller.
		    createPreviewFileInternal();
        }
        catch (Exception  e)
        {
            CDMSSignificantData._theFrameWork.logErr(this, e);
        }
 
        CDMSSignificantData._theFrameWork.funcOut(this);
}

protected override void initIsoEnvelopeInfo()
{
    base.initIsoEnvelopeInfo();

    CIsoEnvelope theIsoEnv = this.getIsoEnvelope();
    
    // The Date entry of the envelope overrides dtDatum; if the entry is missing or is not a
    // readable date, the current value stays.
    dtDatum = theIsoEnv.getValue( "Date", dtDatum );
}

public      override bool   autoSaveDoc             ( IDataStorage ds=null )
        {
                // Subject logic runs only for documents that were not loaded by deserialisation.
                if (! IsDeserialized)
                {
                        CEPFDataConvention.applyBetreffLogik(this);
                }

                // A read-only cloud box never saves and reports false, and this check comes before
                // the forwarding branch.
                if (CIstInEntwicklung.isCloudBoxReadonly)
                {
                    return false;
                }


                if (bPosteingAusBetreffVorbelegt)
                {
                        CDMSSignificantData._theFrameWork.funcIn(this, sNurDateiname);

                    // Without an explicit storage, the default data storage from the settings is
                    // used.
                    if (ds == null)
                    {
                        ds = TheEFach.TheSettingProvider.DefaultDataStorage;
                    }

                // Both journal texts are kept so the finally block can restore them; the action
                // text is changed only for this one store call.
                var sJA = ds.TheJournalActionText;
                var sJR = ds.TheJournalReturnText;

                try 
                {
                    // The save permission is set on the document and its attachments before
                    // storing.
                    setPropInclAttachments( "UserAllowsItToSave", true);
 
                    ds.TheJournalActionText = "Autom. Weiterleitung";
                    ds.storeDocument(this);
                }
                catch (Exception  e)
                {
                    CDMSSignificantData._theFrameWork.logErr(this, e);
                }
                finally
                {
                    ds.TheJournalActionText = sJA;
                    ds.TheJournalReturnText = sJR;
                }

                // This runs after the store attempt even when that attempt failed, and the method
                // then returns true whether or not storeDocument threw.
                dispatchbLoeschen();

                        CDMSSignificantData._theFrameWork.funcOut(this, sNurDateiname);

                    return true;
                }

        return  base.autoSaveDoc(ds);
        }


#endregion // Methoden.

#region Helfer

/// <summary>
/// Extraction runs when the attachment directory is missing or the envelope XML file does not
/// exist. A false result is logged together with the file, and exceptions are logged and swallowed.
/// </summary>
protected    static      void        extractIfNeeded( object callerInst, CEPFFile f)
{
    try 
    {
        if (!f.HasAttachmentDir || !File.Exists(f.sEnvelopeXmlFile))
        {
            CEMessageHelper theEMessageHelper = new CEMessageHelper();

            if (! theEMessageHelper.extractToEPFConvention(f.sFilePath))
            {
                CEPFFrameWork.getInstance().logErr(
                    callerInst, "{0} extraction error!", f);
            }	
        }
	}
    catch (Exception  anyException)
    {
        CEPFFrameWork.getInstance().logErr(callerInst, anyException);
    }
}

/// <summary>
/// Try-acquire for the per-instance preview guard: it sets the flag and returns true only if no
/// other caller holds it. A caller that got true must call exitPreviewCreation.
/// </summary>
protected     bool    entryPreviewCreation    ()
{
    bool    bRetVal = false;

    lock (_LPC_LockObject)
    {
        if (_bLockPreviewCreation)
            return bRetVal;

        _bLockPreviewCreation = true;
        bRetVal = true;
    }

    return bRetVal;
}

protected     void    exitPreviewCreation     ()
{
    lock (_LPC_LockObject)
    {
        _bLockPreviewCreation = false;
    }
}

/// <summary>
/// Source choice, traced: if only preview.html exists, it is copied to preview~withheader~.html,
/// the message header is added and that copy is converted. An existing work file is converted as it
/// is. An existing preview.pdf is only registered, and nothing is converted.
/// </summary>
protected     virtual void    createPreviewFileInternal()
{

    // Re-entry on the same instance while a preview is being built returns at once, before the
    // guard is touched.
    if (_bOnCreatingPreviewFile)
        return;

    if (!entryPreviewCreation())
    {
        return;
    }

    _bOnCreatingPreviewFile = true;

    CEPFFile    ePfFile = getFileObject();

    string      sWorkFile   = Path.Combine(ePfFile.sDescriptionDir,
                                                    "preview~withheader~.html");
    string      sEntryFile  = Path.Combine(ePfFile.sDescriptionDir,
                                                    "preview.html");
    string      sTargetFile = Path.Combine(ePfFile.sDescriptionDir,
                                                    "preview.pdf");

    string sSourceFile = "";

    bool    bOkay = false;

    try
    {
        if (!File.Exists(sTargetFile))
        {
            if (!File.Exists(sWorkFile))
            {
                if (File.Exists(sEntryFile))
                {
                    sSourceFile = sEntryFile;

                    //
                    //  Copy with header.
                    //
                    File.Copy(sEntryFile, sWorkFile);
                    new EMessageWrapper();
                    EMessageWrapper.AddEMessageHeader(ePfFile.sFilePath, sWorkFile);

                    sSourceFile = sWorkFile;
                }
            }
            else
            {
                sSourceFile = sWorkFile;
            }

            _bOnCreatingPreviewFile = true;
            sendPreviewCreationEvent(C_PREVIEWCREATION_ONGOING);

            using (var converter = new FileConversion())
            {
                // The conversion writes to a temp path first, and the result is moved into place
                // only if that file exists, so a failed conversion creates no preview.pdf.
                var tempFile = Path.GetTempFileName() + ".pdf";

                converter.Convert(sSourceFile, tempFile, galvolin.common.contracts.PreviewType.PDF);

                if (File.Exists(tempFile))
                {
                    File.Move(tempFile, sTargetFile);
                    ePfFile.setPreviewFile(sTargetFile);
                    bOkay = true;
                    sSourceFile = sTargetFile;
                }
            }
        }
        else
        {
            sSourceFile = sTargetFile;
            ePfFile.setPreviewFile(sSourceFile);

            bOkay = true;
        }
	}
    catch (Exception  anyException)
    {
        CDMSSignificantData._theFrameWork.logErr(this, anyException);

        // After a failure, the target PDF is deleted if the HTML entry file exists, so the next
        // call converts again instead of registering what is already there.
        if (!string.IsNullOrEmpty(sTargetFile) && File.Exists(sEntryFile))
        {
            try
            {
                File.Delete(sTargetFile);
            }
            catch
            {
            }
        }
    }
    finally
    {
        // This always runs: it clears the re-entry flag, reports complete or failed according to
        // bOkay, and releases the guard taken by entryPreviewCreation.
        _bOnCreatingPreviewFile = false;
        sendPreviewCreationEvent(bOkay ? C_PREVIEWCREATION_COMPLETE : C_PREVIEWCREATION_FAILED);
        exitPreviewCreation();
    }
}


#endregion  // Helfer

   /// <summary>
   /// Lock object and flag of the preview guard; both belong to the instance, so different
   /// documents can build previews in parallel.
   /// </summary>
   private  object    _LPC_LockObject             =   new object    ();
   private  bool      _bLockPreviewCreation       =   false;
    }
}
