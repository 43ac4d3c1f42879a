/*
 * Drives an Outlook session through MSOutlookWrapper to list the folder tree, export mail items
 * from a folder to .msg files, and attach files to a folder as document items. Some export paths
 * also write an envelope XML, saved attachments and a PDF preview next to the .msg through
 * CEPFFile. The folder-based operations follow one sequence: getApplication, getNamespace (which
 * logs on to MAPI), resolve a backslash path with findFolderObject, work on the items, then Logoff
 * and Dispose. The only shared state is the static framework object used for tracing and logging.
 * Exceptions are mostly caught and logged rather than rethrown, so callers get an empty list,
 * false, an empty string or the previous value instead.
 */
using talrevik.business.epostfach.core.DataLayer.ElementarData;
using galvolin.common.@out;
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text;



namespace talrevik.business.epostfach.core.Framework.Helper
{
  /// <summary>
  /// Holds no per-instance state. Every public method creates and releases its own Outlook wrapper,
  /// so calls do not depend on each other.
  /// </summary>
  public class COutlookApplication
  {
    /// <summary>
    /// Static, so it is shared by all instances and fetched once when the type initializes. It is
    /// used for funcIn/funcOut tracing and for logInfo/logErr.
    /// </summary>
    private static CEPFFrameWork _theFW = CEPFFrameWork.getInstance();

    /// <summary>
    /// Written by extractEnvelope into the "X-JSF-ContentType" entry of every envelope it builds.
    /// </summary>
    public const string ISOXML_OUTLOOK_CONTENTTYPE = "message/outlook";
    /// <summary>
    /// Written by extractEnvelope into the "X-JSIF-MsgType" entry.
    /// </summary>
    public const string ISOXML_OUTLOOK_MSGTYPE = "OutlookPostMimeMessage";
    /// <summary>
    /// Default preview name. exportToEPFConvention lowercases the name and swaps ".rtf" for ".pdf",
    /// so this value passes through unchanged.
    /// </summary>
    public const string DEF_PREVIEW_FILENAME = "preview.pdf";
    /// <summary>
    /// Length limit passed to CStaticMisc.cutOffFileName when building .msg file names in
    /// exportToFile and exportToEPFConvention.
    /// </summary>
    public const short DEF_MAX_FILENAME_LENGTH = 100;

    public COutlookApplication()
    {

    }


    /// <summary>
    /// Builds one TOLFolderStructure per top-level folder of the session, and grabFolders fills in
    /// its subtree. If an exception occurs, the method returns whatever was collected before it,
    /// which may be an empty list.
    /// </summary>
    public List<TOLFolderStructure> getFolders()
    {
      List<COutlookApplication.TOLFolderStructure> outlookFolders = new List<COutlookApplication.TOLFolderStructure>();

      _theFW.funcIn(this);

      try
      {
        MSOutlookWrapper outlookApp = this.getApplication();
        MSOutlookWrapper.NameSpace nameSpace = this.getNamespace(outlookApp);

        MSOutlookWrapper.Folders outlookFolderCollection = nameSpace.Session.Folders;
        int fldCount = outlookFolderCollection.Count;

        // Outlook collections are indexed from 1, so the loop runs from 1 to Count inclusive.
        for (int fldIdx = 1; fldIdx <= fldCount; fldIdx++)
        {
          MSOutlookWrapper.MAPIFolder outlookFolder = outlookFolderCollection[fldIdx];

          COutlookApplication.TOLFolderStructure subFolder = new COutlookApplication.TOLFolderStructure();
          subFolder.TheFolderName = outlookFolder.Name.ToString();
          subFolder.TheFolderPath = outlookFolder.FolderPath.ToString();

          // Recursion fills TheUnderlyingFolders. A folder with no children keeps that list null.
          this.grabFolders(outlookFolder, ref subFolder);
          outlookFolders.Add(subFolder);
        }

        // Logs off the session opened in getNamespace before disposing the wrapper that owns it.
        nameSpace.Session.Logoff();
        nameSpace = null;

        outlookApp.Dispose();
        outlookApp = null;
      }
      catch (Exception ex)
      {
        _theFW.logErr(this, ex);
      }

      _theFW.funcOut(this);

      return outlookFolders;
    }

    /// <summary>
    /// Exportiert Mails in ein Verzeichnis gemäß den Erfordernissen einer Datenverarbeitungsanlage. 
    /// Extrahierte Mails werden im Outlook-Ordner gelöscht.
    /// </summary>
    /// <param name="sOutlookFolderPath"> der auszulesende Outlook-Ordner </param>
    /// <param name="sDestinationPath"> Verzeichnis im Dateisystem für die exportierten Mails </param>
    /// <param name="bDeleteAfter"> nach dem Export im Outlook die Mails löschen? </param>
    /// <returns> Liste der exportierten Dateien im Dateisystem </returns>
    public List<string> importFromFolderEx(string sOutlookFolderPath, string sDestinationPath, bool bDeleteAfter, int iMaxItems = 0)
    {
      // Each item that exports successfully is deleted and disposed at once, inside the loop,
      // rather than after the loop ends.
      _theFW.funcIn(this, sOutlookFolderPath);

      List<string> exportedFiles = new List<string>();

      try
      {
        MSOutlookWrapper outlookApp = this.getApplication();
        MSOutlookWrapper.NameSpace nameSpace = this.getNamespace(outlookApp);

        MSOutlookWrapper.Folders outlookFolderCollection = nameSpace.Folders.Session.Folders;

        MSOutlookWrapper.MAPIFolder outlookFolderToHandle = findFolderObject(outlookFolderCollection, sOutlookFolderPath);

        if (outlookFolderToHandle != null)
        {
          List<MSOutlookWrapper.MailItem> mailItems = new List<MSOutlookWrapper.MailItem>();

          // A value of zero or less means no limit: it is replaced by the folder's current item
          // count.
          if (iMaxItems <= 0)
          {
            iMaxItems = outlookFolderToHandle.MailItems.Count;
          }

          // Counts successful exports, starting at 1. With iMaxItems 2, two exports raise it to 3,
          // and the next item triggers the break. Items whose export returns an empty path do not
          // count.
          int itemValid = 1;

          foreach (MSOutlookWrapper.MailItem olItem in outlookFolderToHandle.MailItems)
          {
            if (itemValid > iMaxItems)
            {
              break;
            }

            if (olItem != null)
            {
              // Returns an empty string when the target .msg already exists. Such an item is
              // neither deleted nor counted, so it stays in Outlook.
              string outputFilePath = this.exportToEPFConvention(olItem, sDestinationPath, outlookFolderToHandle.Name, DEF_PREVIEW_FILENAME);
                
              if (!string.IsNullOrEmpty(outputFilePath))
              {
                _theFW.logInfo(this, "Outlook: {0}", sOutlookFolderPath);
                _theFW.logInfo(this, outputFilePath);

                exportedFiles.Add(outputFilePath);

                olItem.Delete();
                olItem.Dispose();

                itemValid++;
              }

              // Runs for every non-null item, whether or not its export succeeded.
              System.Threading.Thread.Sleep(100);
            }
          }

          mailItems.Clear();
          mailItems = null;

          nameSpace.Session.Logoff();
          nameSpace = null;

          outlookApp.Dispose();
          outlookApp = null;
        }

      }
      catch (Exception ex)
      {
        _theFW.logErr(this, ex);
      }

      _theFW.funcOut(this, sOutlookFolderPath);

      return exportedFiles;
    }

    /// <summary>
    /// Exportiert Mails in ein Verzeichnis gemäß den Erfordernissen einer Datenverarbeitungsanlage. 
    /// Extrahierte Mails werden im Outlook-Ordner gelöscht.
    /// </summary>
    /// <param name="sOutlookFolderPath"> der auszulesende Outlook-Ordner </param>
    /// <param name="sDestinationPath"> Verzeichnis im Dateisystem für die exportierten Mails </param>
    /// <param name="bDeleteAfter"> nach dem Export im Outlook die Mails löschen? </param>
    /// <param name="blackListedMailSenders"> Blacklist der sender die ignoriert werden </param>
    /// <returns> Liste der exportierten Dateien im Dateisystem </returns>
    public List<string> importFromFolderEx(string sOutlookFolderPath, string sDestinationPath, bool bDeleteAfter, string[] blackListedMailSenders, int iMaxItems = 0)
    {
      // Works like the overload above, but checks the sender against the blacklist before
      // exporting.
      _theFW.funcIn(this, sOutlookFolderPath);

      List<string> exportedFiles = new List<string>();

      try
      {
        MSOutlookWrapper outlookApp = this.getApplication();
        MSOutlookWrapper.NameSpace nameSpace = this.getNamespace(outlookApp);

        MSOutlookWrapper.Folders outlookFolderCollection = nameSpace.Folders.Session.Folders;

        MSOutlookWrapper.MAPIFolder outlookFolderToHandle = findFolderObject(outlookFolderCollection, sOutlookFolderPath);

        if (outlookFolderToHandle != null)
        {
          List<MSOutlookWrapper.MailItem> mailItems = new List<MSOutlookWrapper.MailItem>();

          if (iMaxItems <= 0)
          {
            iMaxItems = outlookFolderToHandle.MailItems.Count;
          }

          int itemValid = 1;

          foreach (MSOutlookWrapper.MailItem olItem in outlookFolderToHandle.MailItems)
          {
            if (itemValid > iMaxItems)
            {
              break;
            }

            if (olItem != null)
            {
              // Returns an SMTP address where it can be resolved. Otherwise it may return the
              // sender's display name or an empty string.
              string senderEmailAddress = getSMTPSenderAddress(olItem);

              // An item is skipped only when its sender is non-empty, non-whitespace, the list is
              // non-null and non-empty, and some entry equals the sender ignoring letter case. A
              // skipped item stays in Outlook, is not counted, and gets no pause.
              if ((!string.IsNullOrEmpty(senderEmailAddress)) && (!string.IsNullOrWhiteSpace(senderEmailAddress)) && (blackListedMailSenders != null) && (blackListedMailSenders.Length > 0) && blackListedMailSenders.Any(sender => sender.Equals(senderEmailAddress, StringComparison.OrdinalIgnoreCase)))
              {
                _theFW.logInfo(this, "BlackListed: {0} - {1}", senderEmailAddress, olItem.Subject);
              }
              else
              {
                string outputFilePath = this.exportToEPFConvention(olItem, sDestinationPath, outlookFolderToHandle.Name, DEF_PREVIEW_FILENAME);

                if (!string.IsNullOrEmpty(outputFilePath))
                {
                  _theFW.logInfo(this, "Outlook: {0}", sOutlookFolderPath);
                  _theFW.logInfo(this, outputFilePath);

                  exportedFiles.Add(outputFilePath);

                  olItem.Delete();
                  olItem.Dispose();

                  itemValid++;

                }
                System.Threading.Thread.Sleep(100);
              }
            }
          }

          mailItems.Clear();
          mailItems = null;

          nameSpace.Session.Logoff();
          nameSpace = null;

          outlookApp.Dispose();
          outlookApp = null;
        }

      }
      catch (Exception ex)
      {
        _theFW.logErr(this, ex);
      }

      _theFW.funcOut(this, sOutlookFolderPath);

      return exportedFiles;
    }

    /// <summary>
    /// Exportiert Mails in ein Verzeichnis gemäß den Erfordernissen einer Datenverarbeitungsanlage. 
    /// Extrahierte Mails werden (bDeleteAfter=true) im Outlook-Ordner gelöscht.
    /// </summary>
    /// <param name="sOutlookFolderPath"> der auszulesende Outlook-Ordner </param>
    /// <param name="sDestinationPath"> Verzeichnis im Dateisystem für die exportierten Mails </param>
    /// <param name="bDeleteAfter"> nach dem Export im Outlook die Mails löschen? </param>
    /// <returns> Liste der exportierten Dateien im Dateisystem </returns>
    public List<string> importFromFolder(string sOutlookFolderPath, string sDestinationPath, bool bDeleteAfter, int iMaxItems = 0)
    {
      // Saves plain .msg files through exportToFile, with no envelope, attachments or preview.
      // Deletion is deferred until the loop ends and happens only when bDeleteAfter is true.
      _theFW.funcIn(this, sOutlookFolderPath);

      List<string> exportedFiles = new List<string>();

      try
      {
        MSOutlookWrapper outlookApp = this.getApplication();
        MSOutlookWrapper.NameSpace nameSpace = this.getNamespace(outlookApp);

        MSOutlookWrapper.Folders outlookFolderCollection = nameSpace.Folders.Session.Folders;

        MSOutlookWrapper.MAPIFolder outlookFolderToHandle = findFolderObject(outlookFolderCollection, sOutlookFolderPath);

        if (outlookFolderToHandle != null)
        {
          List<MSOutlookWrapper.MailItem> mailItems = new List<MSOutlookWrapper.MailItem>();

          if (iMaxItems <= 0)
          {
            iMaxItems = outlookFolderToHandle.MailItems.Count;
          }

          // Unlike the Ex variants, this counter increases for every non-null item visited,
          // exported or not, so iMaxItems limits the number of items examined.
          int itemValid = 1;

          foreach (MSOutlookWrapper.MailItem olItem in outlookFolderToHandle.MailItems)
          {
            if (itemValid > iMaxItems)
            {
              break;
            }

            if (olItem != null)
            {
              string outputFilePath = this.exportToFile(olItem, sDestinationPath, outlookFolderToHandle.Name);

              if (!string.IsNullOrEmpty(outputFilePath))
              {
                _theFW.logInfo(this, "Outlook: {0}", sOutlookFolderPath);
                _theFW.logInfo(this, outputFilePath);

                exportedFiles.Add(outputFilePath);
                // The item is kept so it can be deleted and disposed after the enumeration of the
                // folder's items has finished.
                mailItems.Add(olItem);
              }
              System.Threading.Thread.Sleep(100);

              itemValid++;
            }
          }

          // Each delete has its own empty catch, so one failing item does not stop the rest from
          // being deleted.
          if (bDeleteAfter)
          {
            foreach (MSOutlookWrapper.MailItem olItem in mailItems)
            {
              try
              {
                olItem.Delete();
              }
              catch
              {
              }
            }
          }

          // Disposal runs for every collected item, whether or not it was deleted.
          foreach (MSOutlookWrapper.MailItem olItem in mailItems)
          {
            try
            {
              olItem.Dispose();
            }
            catch
            {
            }
          }

          mailItems.Clear();
          mailItems = null;

          nameSpace.Session.Logoff();
          nameSpace = null;

          outlookApp.Dispose();
          outlookApp = null;
        }

      }
      catch (Exception ex)
      {
        _theFW.logErr(this, ex);
      }

      _theFW.funcOut(this, sOutlookFolderPath);

      return exportedFiles;
    }

    /// <summary>
    /// Adds the file as an attachment to a new "IPM.Document" item in the target folder, marked
    /// high importance. Returns true only after Save completes. If the folder path is not found,
    /// the lookup returns null, the chained DocumentItems access throws, and the method logs the
    /// error and returns false.
    /// </summary>
    public bool exportToFolder(string sFilepath, string sOutlookFolderPath, string sSubject)
    {
      _theFW.funcIn(this, "{0} <-- to --> {1}", sFilepath, sOutlookFolderPath);

      bool retVal = false;

      try
      {
        MSOutlookWrapper outlookApp = this.getApplication();
        MSOutlookWrapper.NameSpace nameSpace = this.getNamespace(outlookApp);

        MSOutlookWrapper.Folders outlookFolders = nameSpace.Folders.Session.Folders;

        MSOutlookWrapper.DocumentItem newOutlookItem = findFolderObject(outlookFolders, sOutlookFolderPath).DocumentItems.Add("IPM.Document");
        if (newOutlookItem != null)
        {
          newOutlookItem.Attachments.Add(sFilepath);

          // An empty subject falls back to the file name with its extension; for example, a path
          // ending in "scan.pdf" gives the subject "scan.pdf".
          if (string.IsNullOrEmpty(sSubject))
          {
            sSubject = System.IO.Path.GetFileName(sFilepath);
          }

          newOutlookItem.Subject = sSubject;
          newOutlookItem.Importance = MSOutlookWrapper.OlImportance.ImportanceHigh;
          newOutlookItem.Save();

          retVal = true;
        }

        nameSpace.Session.Logoff();
      }
      catch (Exception ex)
      {
        _theFW.logErr(this, ex);
        retVal = false;
      }

      _theFW.funcOut(this);

      return retVal;
    }

    /// <summary>
    /// Creates one document item per list entry in a single folder. Returns true once at least one
    /// item has been saved, and false for an empty list. An exception partway through returns false
    /// even though earlier items were already saved.
    /// </summary>
    public bool exportToFolder(List<COutlookApplication.TOLExportToFolder> etfList, string sOutlookFolderPath)
    {
      _theFW.funcIn(this, "<-- to --> {0}", sOutlookFolderPath);

      bool retVal = false;

      try
      {
        MSOutlookWrapper outlookApp = this.getApplication();
        MSOutlookWrapper.NameSpace nameSpace = this.getNamespace(outlookApp);

        MSOutlookWrapper.Folders outlookFolders = nameSpace.Folders.Session.Folders;

        // If this lookup returns null, the loop throws on its first entry. An empty list never
        // reaches that point and returns false without an error.
        MSOutlookWrapper.MAPIFolder outlookFolderToHandle = findFolderObject(outlookFolders, sOutlookFolderPath);

        foreach (TOLExportToFolder etf in etfList)
        {
          MSOutlookWrapper.DocumentItem newOutlookItem = outlookFolderToHandle.DocumentItems.Add("IPM.Document");
          if (newOutlookItem != null)
          {
            newOutlookItem.Attachments.Add(etf.TheFilePath);

            string subject = etf.TheSubject;
            if (string.IsNullOrEmpty(subject))
            {
              subject = System.IO.Path.GetFileName(etf.TheFilePath);
            }

            newOutlookItem.Subject = subject;
            newOutlookItem.Importance = MSOutlookWrapper.OlImportance.ImportanceHigh;
            newOutlookItem.Save();
            newOutlookItem = null;

            retVal = true;
          }
        }

        nameSpace.Session.Logoff();
        nameSpace = null;

        outlookApp.Dispose();
        outlookApp = null;
      }
      catch (Exception ex)
      {
        _theFW.logErr(this, ex);
        retVal = false;
      }

      _theFW.funcOut(this);

      return retVal;
    }

    /// <summary>
    /// Shows Outlook's folder picker and rebuilds a backslash path by walking Parent links upwards.
    /// The returned format, such as "\Mailbox\Inbox", is what findFolderObject splits. If the
    /// dialog is cancelled or an error occurs, the previous folder is returned unchanged.
    /// </summary>
    public string pickFolderDlg(string sPreviousFolder)
    {
      _theFW.funcIn(this);

      // This call sits outside the try, so a null argument throws NullReferenceException to the
      // caller.
      string sFolderPath = sPreviousFolder.ToString();

      try
      {
        MSOutlookWrapper outlookApp = this.getApplication();
        MSOutlookWrapper.NameSpace nameSpace = this.getNamespace(outlookApp);

        MSOutlookWrapper.MAPIFolder pickedFolder = nameSpace.PickFolder();

        if (pickedFolder != null)
        {
          sFolderPath = "\\" + pickedFolder.Name.ToString();

          MSOutlookWrapper.MAPIFolder pc = pickedFolder.Parent;
          // The walk ends when Parent is null or when reading it throws. Each step prepends one
          // segment; for example, picking "Inbox" under a parentless "Mailbox" gives
          // "\Mailbox\Inbox".
          while (pc != null)
          {
            try
            {
              sFolderPath = "\\" + pc.Name + sFolderPath;
              pc = pc.Parent;
            }
            catch (Exception)
            {
              pc = null;
            }
          }
        }

        nameSpace.Session.Logoff();
        nameSpace = null;

        outlookApp.Dispose();
        outlookApp = null;
      }
      catch (Exception ex)
      {
        _theFW.logErr(this, ex);
      }

      _theFW.funcOut(this);

      return sFolderPath;
    }

    /// <summary>
    /// Creates the CEPFFile for the .msg path together with its extended directory, then delegates
    /// to the overload that takes an existing CEPFFile. Afterwards it discards the envelope the
    /// CEPFFile holds.
    /// </summary>
    public bool extractToEPFConvention(string sMsgFile, string sPreviewFile = DEF_PREVIEW_FILENAME)
    {
      _theFW.funcIn(this, sMsgFile);

      bool retVal = false;

      try
      {
        CEPFFile epfFile = this.createEPFAttachmentDir(sMsgFile);
        if (epfFile == null)
        {
          _theFW.logErr(this, "cannot create attachment directory!");
          // The return happens inside the try, so the finally still writes the funcOut trace.
          return false;
        }

        retVal = this.extractToEPFConvention(sMsgFile, epfFile, DEF_PREVIEW_FILENAME);

        epfFile.discardIsoEnvelope();
        epfFile = null;
      }
      catch (Exception ex)
      {
        _theFW.logErr(this, ex);
      }
      finally
      {
        _theFW.funcOut(this, sMsgFile);
      }

      return retVal;
    }

    /// <summary>
    /// Loads a .msg file from disk as a mail item, then writes its envelope XML and attachments
    /// into the directories of epfFile. Returns true when these steps complete without throwing.
    /// extractEnvelope and extractAttachments catch their own errors, so a failure inside them does
    /// not change the result.
    /// </summary>
    public bool extractToEPFConvention(string sMsgFile, CEPFFile epfFile, string sPreviewFile = DEF_PREVIEW_FILENAME)
    {
      _theFW.funcIn(this, sMsgFile);

      bool retVal = false;

      try
      {
        MSOutlookWrapper olApp = this.getApplication();
        // getApplication returns null when creating the wrapper failed.
        if (olApp == null)
        {
          _theFW.logErr(this, "Outlook nicht gefunden! --> {0} kann nicht extrahiert werden!", sMsgFile);
          return false;
        }

        _theFW.logInfo(this, "loading mail file...");
        MSOutlookWrapper.MailItem olItem = olApp.CreateItemFromTemplate(sMsgFile);

        epfFile.createFileExtendedDir();

        this.extractEnvelope(olItem, epfFile);
        this.extractAttachments(olItem, epfFile);

        olItem.Dispose();
        olItem = null;

        olApp.Dispose();
        olApp = null;

        retVal = true;
      }
      catch (Exception ex)
      {
        _theFW.logErr(this, ex);
      }
      finally
      {
        _theFW.funcOut(this, sMsgFile);
      }

      return retVal;
    }

    /// <summary>
    /// Returns null instead of throwing when creating the wrapper fails. Callers that skip the null
    /// check then fail on their next member access, and their own catch logs the exception.
    /// </summary>
    private MSOutlookWrapper getApplication()
    {
      _theFW.funcIn(this);

      MSOutlookWrapper olWrap = null;

      try
      {
        olWrap = new MSOutlookWrapper();
      }
      catch (Exception ex)
      {
        _theFW.logErr(this, ex);
      }

      _theFW.funcOut(this);

      return olWrap;
    }

    /// <summary>
    /// Gets the MAPI namespace and logs on with profile "outlook", an empty password, no dialog and
    /// a new session. If GetNamespace succeeds but Logon throws, the namespace is returned without
    /// a logged-on session. If GetNamespace itself throws, the method returns null.
    /// </summary>
    private MSOutlookWrapper.NameSpace getNamespace(MSOutlookWrapper olApp)
    {
      MSOutlookWrapper.NameSpace nsp = null;

      try
      {
        nsp = olApp.GetNamespace("MAPI");
        nsp.Session.Logon("outlook", "", false, true);
      }
      catch (Exception ex)
      {
        _theFW.logErr(this, ex);
      }

      return nsp;
    }

    /// <summary>
    /// Has no exception handling, so failures here surface in the caller's catch.
    /// </summary>
    private CEPFFile createEPFAttachmentDir(string sMsgFile)
    {
      CEPFFile epfFile = new CEPFFile(sMsgFile);

      epfFile.createFileExtendedDir();

      return epfFile;
    }

    /// <summary>
    /// Fills a new envelope with the type headers, From/To, Subject and dates. It then overlays any
    /// envelope XML that already exists for the file and saves the result. Because the merge runs
    /// after the values are set, existing file values win. Errors are logged, and no envelope is
    /// written in that case.
    /// </summary>
    private void extractEnvelope(MSOutlookWrapper.MailItem olItem, CEPFFile epfFile)
    {
      _theFW.funcIn(this);

      try
      {
        CIsoEnvelope isoEnv = new CIsoEnvelope();
        isoEnv.setValue("X-JSF-ContentType", ISOXML_OUTLOOK_CONTENTTYPE);
        isoEnv.setValue("X-JSIF-MsgType", ISOXML_OUTLOOK_MSGTYPE);

        this.extractEmailAddr(olItem, isoEnv);

        isoEnv.setValue("Subject", olItem.Subject);

        // The format follows the current culture's long date and long time patterns. "Date" and
        // "X-JSF-DateReceived" receive the same string.
        string dteReceived = olItem.ReceivedTime.ToLongDateString() + " " + olItem.ReceivedTime.ToLongTimeString();
        isoEnv.setValue("X-JSF-DateReceived", dteReceived);
        isoEnv.setValue("Date", dteReceived);

        // A SentOn more than one year in the future is treated as unusable, and the received time
        // is reused as the delivered date.
        if (olItem.SentOn > DateTime.Now.AddYears(1))
        {
          dteReceived = isoEnv.getValue("X-JSF-DateReceived", "");
        }
        else
        {
          dteReceived = olItem.SentOn.ToLongDateString() + " " + olItem.SentOn.ToLongTimeString();
        }

        isoEnv.setValue("X-JSF-DateDelivered", dteReceived);

        this.mergeIsoEnvelopeIfNecessary(isoEnv, epfFile);
        isoEnv.saveToFile(epfFile.sEnvelopeXmlFile);

        isoEnv.Dispose();
        isoEnv = null;
      }
      catch (Exception ex)
      {
        _theFW.logErr(this, ex);
      }

      _theFW.funcOut(this);
    }

    private void extractAttachments(MSOutlookWrapper.MailItem olItem, CEPFFile epfFile)
    {
      _theFW.funcIn(this);

      try
      {
        // Attachments are saved only for non-HTML body formats. For HTML mail, no files and no
        // list are written.
        if (olItem.BodyFormat != MSOutlookWrapper.OlBodyFormat.olFormatHTML)
        {
          if (olItem.Attachments.Count > 0)
          {
            string attachmentListFile = System.IO.Path.Combine(epfFile.sDescriptionDir, "attachments.lst");
            string attachmentList = "";

            foreach (MSOutlookWrapper.Attachment olAnlage in olItem.Attachments)
            {
              // An attachment whose file name appears after "cid:" in the HTML body
              // (case-insensitive) is treated as inline and skipped.
              if (olItem.HTMLBody.IndexOf("cid:" + olAnlage.FileName, StringComparison.CurrentCultureIgnoreCase) < 0)
              {
                // The returned path can differ from the attachment's own name, so the list records
                // the name actually used.
                string destFile = CStaticMisc.makeTargetFileNameEx(epfFile.sAttachmentDir, olAnlage.FileName, 50);
                string destFileName = System.IO.Path.GetFileName(destFile);

                olAnlage.SaveAsFile(destFile);

                attachmentList += destFileName + System.Environment.NewLine;
              }
            }

            // attachments.lst is written only when at least one attachment was saved, one name per
            // line, in the system default encoding.
            if (attachmentList.Length > 0)
            {
              System.IO.File.WriteAllText(attachmentListFile, attachmentList, Encoding.Default);
            }
          }
        }
      }
      catch (Exception ex)
      {
        _theFW.logErr(this, ex);
      }

      _theFW.funcOut(this);
    }

    /// <summary>
    /// The same recipient string is used for both "To" and "X-JSF-ReceivingAccount".
    /// </summary>
    private void extractEmailAddr(MSOutlookWrapper.MailItem olItem, CIsoEnvelope isoEnv)
    {
      string emailFrom = "";
      string emailTo = "";

      emailFrom = this.getSMTPSenderAddress(olItem);
      emailTo = this.getSMPTRecipientAddresses(olItem);

      isoEnv.setValue("From", emailFrom);
      isoEnv.setValue("To", emailTo);
      isoEnv.setValue("X-JSF-ReceivingAccount", emailTo);
    }

    /// <summary>
    /// A null SenderEmailType returns an empty string. For other non-"EX" types, SenderEmailAddress
    /// is returned as it is. For Exchange senders, the method first tries the ExchangeUser's
    /// primary SMTP address. If that throws, it reads a MAPI property through a recipient built
    /// from the address. If that also throws, it falls back to SenderName.
    /// </summary>
    private string getSMTPSenderAddress(MSOutlookWrapper.MailItem olItem)
    {
      string emailFrom = string.Empty;

      try
      {
        if (olItem.SenderEmailType == null) return "";

        emailFrom = olItem.SenderEmailAddress.ToString();

        if (olItem.SenderEmailType == "EX")
        {
          emailFrom = olItem.Application.GetNamespace("MAPI").CreateRecipient(emailFrom).AddressEntry.GetExchangeUser().PrimarySmtpAddress.ToString();
        }
      }
      catch (Exception)
      {
        try
        {
          if (olItem.SenderEmailType == "EX")
          {
            // This is reached for any exception in the first block. For non-"EX" senders nothing
            // happens here, so the value set before the failure, possibly empty, is returned.
            emailFrom = olItem.Application.GetNamespace("MAPI").CreateRecipient(emailFrom).PropertyAccessor.GetProperty("http://schemas.microsoft.com/mapi/proptag/0x39FE001E").ToString();
          }
        }
        catch (Exception)
        {
          _theFW.logInfo(this, "SMTP-Adresse kann nicht ermittelt werden: {0}", emailFrom);
          _theFW.logInfo(this, "Ersatzweise wird nur der Sendername verwendet: \"{0}\"", olItem.SenderName);

          emailFrom = olItem.SenderName;
        }
      }

      return emailFrom;
    }

    /// <summary>
    /// Starts from the To display string, then collects a MAPI property from every entry in
    /// Recipients (not only the To line), joined with ";". For example, two resolved recipients
    /// give "first;second". Entries that yield an empty value are skipped. If nothing is collected,
    /// the To string stays. Any exception discards the partial list and tries To() instead.
    /// </summary>
    private string getSMPTRecipientAddresses(MSOutlookWrapper.MailItem olItem)
    {
      string emailsTo = string.Empty;

      try
      {
        emailsTo = olItem.TheTo.ToString();

        string allSMTPAddresses = "";
        foreach (MSOutlookWrapper.Recipient olRecip in olItem.Recipients)
        {
          string currentSMTPAddress = olRecip.PropertyAccessor.GetProperty("http://schemas.microsoft.com/mapi/proptag/0x39FE001E").ToString();
          if (!string.IsNullOrEmpty(currentSMTPAddress))
          {
            if (string.IsNullOrEmpty(allSMTPAddresses))
            {
              allSMTPAddresses = currentSMTPAddress;
            }
            else
            {
              allSMTPAddresses = allSMTPAddresses + ";" + currentSMTPAddress;
            }
          }
        }

        if (!string.IsNullOrEmpty(allSMTPAddresses))
        {
          emailsTo = allSMTPAddresses;
        }
      }
      catch (Exception)
      {
        _theFW.logInfo(this, "SMTP-Adresse kann nicht ermittelt werden: {0}", emailsTo);

        try
        {
          emailsTo = olItem.To().ToString();
        }
        catch
        {
        }

        _theFW.logInfo(this, "Ersatzweise wird nur der Sendername verwendet: \"{0}\"", emailsTo);
      }

      return emailsTo;
    }

    /// <summary>
    /// Generierung eines eindeutigen Suchwerts (Primärschlüssel) zur Identifizierung von Mails im Outlook-Ordner
    /// </summary>
    /// <param name="olItem"> Outlook-Mailobjekt aus dem Outlook-Ordner, der ausgelesen wird </param>
    /// <returns> der eindeutige Suchwert / Primärschlüsselwert </returns>
    private string getUniqueSearchKey(MSOutlookWrapper.MailItem olItem)
    {
      // Returns the decimal text of the EntryID string's hash code. It can be negative and carry a
      // leading minus sign. exportToEPFConvention uses it as a file name prefix.
      return olItem.EntryID.GetHashCode().ToString();
    }

    /// <summary>
    /// If an envelope XML file already exists, each of its entries overwrites the same key in
    /// isoEnv. The cached envelope is discarded in the finally block whether or not the merge
    /// succeeded. retVal only feeds the trace output.
    /// </summary>
    private void mergeIsoEnvelopeIfNecessary(CIsoEnvelope isoEnv, CEPFFile epfFile)
    {
      bool retVal = false;
      _theFW.funcIn(this, epfFile.sEnvelopeXmlFile);

      try
      {
        if (epfFile.HasEnvelopeXmlFile)
        {
          foreach (KeyValuePair<string, string> kvp in epfFile.getIsoEnvelope().TheIsoEntryValueMap)
          {
            isoEnv.setValue(kvp.Key, kvp.Value);
          }

          retVal = true;
        }
      }
      catch (Exception ex)
      {
        _theFW.logErr(this, ex);
      }
      finally
      {
        epfFile.discardIsoEnvelope();
      }

      _theFW.funcOut(this, "Merged: {0}, {1}", retVal, epfFile.sEnvelopeXmlFile);
    }

    /// <summary>
    /// Depth-first recursion. The child list is created only when at least one subfolder exists. An
    /// exception stops the loop over this folder's remaining children, but nodes already added are
    /// kept.
    /// </summary>
    private void grabFolders(MSOutlookWrapper.MAPIFolder fld, ref COutlookApplication.TOLFolderStructure fldNode)
    {
      try
      {
        int subFldCount = fld.Folders.Count;

        for (int subFldIdx = 1; subFldIdx <= subFldCount; subFldIdx++)
        {
          MSOutlookWrapper.MAPIFolder subFolder = fld.Folders[subFldIdx];

          if (fldNode.TheUnderlyingFolders == null)
          {
            fldNode.TheUnderlyingFolders = new List<COutlookApplication.TOLFolderStructure>();
          }

          COutlookApplication.TOLFolderStructure newFld = new COutlookApplication.TOLFolderStructure();
          newFld.TheFolderName = subFolder.Name.ToString();
          newFld.TheFolderPath = subFolder.FolderPath.ToString();

          this.grabFolders(subFolder, ref newFld);

          fldNode.TheUnderlyingFolders.Add(newFld);
        }
      }
      catch (Exception ex)
      {
        _theFW.logErr(this, ex);
      }
    }

    /// <summary>
    /// Tries each top-level folder as the root of the path, and the first match wins. The first
    /// path segment must therefore name a top-level folder. A null collection or no match returns
    /// null.
    /// </summary>
    private MSOutlookWrapper.MAPIFolder findFolderObject(MSOutlookWrapper.Folders flds, string sOutlookFolderPath)
    {
      _theFW.funcIn(this, sOutlookFolderPath);

      MSOutlookWrapper.MAPIFolder foundFolder = null;

      try
      {
        if (flds == null)
        {
          return null;
        }

        int fldCount = flds.Count;

        for (int fldIdx = 1; fldIdx <= fldCount; fldIdx++)
        {
          foundFolder = this.findFolderObject(flds[fldIdx], sOutlookFolderPath);
          if (foundFolder != null)
          {
            break;
          }
        }
      }
      catch (Exception ex)
      {
        _theFW.logErr(this, ex);
      }

      _theFW.funcOut(this, "{0}: {1}", sOutlookFolderPath, (foundFolder != null));

      return foundFolder;
    }

    /// <summary>
    /// Splits the path on backslashes and drops empty segments, so the leading "\" produced by
    /// pickFolderDlg is harmless. The first segment must equal this folder's name exactly,
    /// case-sensitive. If it is the last segment, this folder is returned; otherwise each child is
    /// searched with the rest of the path. For "\Mailbox\Inbox\Sub", this level matches "Mailbox"
    /// and passes "Inbox\Sub" down.
    /// </summary>
    private MSOutlookWrapper.MAPIFolder findFolderObject(MSOutlookWrapper.MAPIFolder fldNode, string sOutlookFolderPath)
    {
      MSOutlookWrapper.MAPIFolder foundFolder = null;

      try
      {
        if (!string.IsNullOrEmpty(sOutlookFolderPath))
        {
          string[] sPathEntries = sOutlookFolderPath.Split(new char[] { '\\' }, StringSplitOptions.RemoveEmptyEntries);
          string sLocalName = "";
          string sRemainingPath = "";

          if (sPathEntries.Length > 0)
          {
            sLocalName = "";
            sRemainingPath = "";

            sLocalName = sPathEntries[0];
            // Rejoins the remaining segments with single backslashes and no trailing separator.
            for (int i = 1; i < sPathEntries.Length; i++)
            {
              sRemainingPath += sPathEntries[i];
              sRemainingPath += (i + 1 < sPathEntries.Length) ? @"\" : "";
            }

            bool isFound = false;
            if (sLocalName.CompareTo(fldNode.Name) == 0)
            {
              if (string.IsNullOrEmpty(sRemainingPath))
              {
                foundFolder = fldNode;
                isFound = true;
              }

              if (!isFound)
              {
                int subFldCount = fldNode.Folders.Count;
                for (int subFldIdx = 1; subFldIdx <= subFldCount; subFldIdx++)
                {
                  MSOutlookWrapper.MAPIFolder subFolder = fldNode.Folders[subFldIdx];

                  foundFolder = this.findFolderObject(fldNode.Folders[subFldIdx], sRemainingPath);
                  if (foundFolder != null)
                  {
                    isFound = true;
                    break;
                  }
                }
              }
            }
          }
        }
      }
      catch (Exception ex)
      {
        _theFW.logErr(this, ex);
      }

      return foundFolder;
    }

    /// <summary>
    /// Names the file after the subject, or after sOptionalFileName when the subject is empty, and
    /// appends ".msg". The name is then sanitized with "_", cut to DEF_MAX_FILENAME_LENGTH, and
    /// turned into a path in sDestPath. The method returns that path, or an empty string if a step
    /// before the name was set throws.
    /// </summary>
    private string exportToFile(MSOutlookWrapper.MailItem mailItem, string sDestPath, string sOptionalFileName)
    {
      string outputFile = "";

      try
      {
        outputFile = mailItem.Subject;
        if (string.IsNullOrEmpty(outputFile))
        {
          outputFile = sOptionalFileName;
        }
        outputFile += ".msg";

        outputFile = CStaticMisc.makeValidFileName(outputFile, "_");
        outputFile = CStaticMisc.cutOffFileName(outputFile, DEF_MAX_FILENAME_LENGTH);
        outputFile = CStaticMisc.makeTargetFileName(sDestPath, outputFile);

        mailItem.SaveAs(outputFile);
      }
      catch (Exception ex)
      {
        _theFW.logErr(this, ex);
      }

      return outputFile;
    }

    /// <summary>
    /// Builds the name "&lt;hash&gt;_&lt;subject&gt;.msg"; for example, hash "-42" and subject
    /// "Offer" give "-42_Offer.msg". If that file already exists, the method returns an empty
    /// string. Otherwise it writes the envelope and attachments, renders a PDF preview from a
    /// temporary copy, and places the .msg at the destination. An exception after the path is
    /// assigned still returns that full path.
    /// </summary>
    public string exportToEPFConvention(MSOutlookWrapper.MailItem mailItem, string sDestPath, string sOptionalFileName, string sPreviewFile = DEF_PREVIEW_FILENAME)
    {
      string outputFile = "";

      try
      {
        _theFW.funcIn(this, mailItem.Subject);

        outputFile = getUniqueSearchKey(mailItem) + "_" + mailItem.Subject;
        if (string.IsNullOrEmpty(outputFile))
        {
          outputFile = sOptionalFileName;
        }
        outputFile += ".msg";
        outputFile = CStaticMisc.makeValidFileName(outputFile, "_");

        outputFile = CStaticMisc.cutOffFileName(outputFile, DEF_MAX_FILENAME_LENGTH);
        var destinationFile = Path.Combine(sDestPath, outputFile);

        if (File.Exists(destinationFile))
        {
          _theFW.logInfo(this, "Already exists {0}", mailItem.Subject);
          return string.Empty;
        }

        outputFile = destinationFile;

        CEPFFile epfFile = new CEPFFile(outputFile);
        epfFile.createFileExtendedDir();

        this.extractEnvelope(mailItem, epfFile);
        this.extractAttachments(mailItem, epfFile);

        using (FileConversion fileConversion = new FileConversion())
        {
          // Lowercases the name and maps ".rtf" to ".pdf"; for example, "Preview.RTF" becomes
          // "preview.pdf".
          sPreviewFile = sPreviewFile.ToLower().Replace(".rtf", ".pdf");
          string sPreviewFilePath = Path.Combine(epfFile.sDescriptionDir, sPreviewFile);

          _theFW.logInfo(this, "extract Body to {0}", sPreviewFilePath);
          // Appending ".msg" gives SaveAs a path with the message extension.
          string sTempFilePath = Path.GetTempFileName() + ".msg";
          try
          {
            mailItem.SaveAs(sTempFilePath);// отправить в темп файл как обычно
            // Convert returns the path of the produced file. Any other value counts as a failed
            // conversion, which is logged but does not stop the export.
            if (fileConversion.Convert(sTempFilePath, sPreviewFilePath, galvolin.common.contracts.PreviewType.PDF) != sPreviewFilePath)
            {
              _theFW.logErr(this, "{0} kann nicht ins PDF konvertiert werden!", outputFile);
             
            }
          }
          catch (Exception ex)
          {
            _theFW.logErr(this, ex);
           
          }
          finally
          {
            // Runs in finally, so the .msg reaches the destination even when conversion failed.
            // The destination was checked to be absent earlier, and File.Copy without an overwrite
            // flag throws if it exists.
            File.Copy(sTempFilePath, outputFile); // скопировать в целевую папку файл с именем целевого файла
            galvolin.common.@out.General.FileSystem.KillFile(sTempFilePath, false);// удалить темп файл
          }

        }
        // Fallback for the case where the copy did not produce the destination file.
        if (!File.Exists(outputFile))
        {
          mailItem.SaveAs(outputFile);
        }
      }
      catch (Exception ex)
      {
        _theFW.logErr(this, ex);
      }
      finally
      {
        _theFW.funcOut(this, outputFile);
      }

      return outputFile;
    }


    /// <summary>
    /// One node of the tree returned by getFolders. TheFolderPath holds Outlook's FolderPath
    /// string. TheUnderlyingFolders stays null for folders without children.
    /// </summary>
    public class TOLFolderStructure
    {
      public string TheFolderName { get; set; }
      public string TheFolderPath { get; set; }

      public List<COutlookApplication.TOLFolderStructure> TheUnderlyingFolders;
    }

    /// <summary>
    /// One entry for the list overload of exportToFolder. An empty subject falls back to the file
    /// name.
    /// </summary>
    public class TOLExportToFolder
    {
      public string TheFilePath { get; set; }
      public string TheSubject { get; set; }
    }

  }
}
