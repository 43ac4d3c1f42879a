/*
 * Saves files dropped from a drag-and-drop data object into a destination folder, with one variant
 * for Windows Forms and one for WPF data objects. Each variant wraps the data object, checks for
 * the "FileGroupDescriptor" format, reads a list of names from it, then asks for "FileContents" at
 * each list index and writes that stream to a file built from the name and destination path.
 * Failures are collected into an out string rather than thrown. The remaining methods create a new
 * COutlookApplication on every call and forward to it, so no state is kept between calls.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.IO;
using System.Runtime.InteropServices;

using System.Windows.Forms;
using System.Windows;
using Interop = global::System.Runtime.InteropServices.ComTypes;

using talrevik.business.epostfach;
using talrevik.business.epostfach.core.DataLayer.ElementarData;


namespace talrevik.business.epostfach.core.Framework.Helper
{
    public class COutlookHelper
    {
        public const string ISOXML_OUTLOOK_CONTENTTYPE = "message/outlook";
        public const string ISOXML_OUTLOOK_MSGTYPE = "OutlookPostMimeMessage";

        public const string DEF_PREVIEW_FILENAME = "preview.rtf";
        /// <summary>
        /// Passed to CStaticMisc.cutOffFileName for every saved file name.
        /// </summary>
        public const Int16 DEF_MAX_FILENAME_LENGTH = 30;



        private const string EXPECTED_DATA_OBJECT_FORMAT = "FileGroupDescriptor";         // We expect this format of data here. 
        private const string CONTENT_STREAM_DATA = "FileContents"; // this is the Data we want. The data is in a stream.
        private const int UNDOCUMENTED_FILENAME_START_IDX = 76;
        private const int BUFFER_SIZE = 4096;

        /// <summary>
        /// Returns the paths of the files actually written, or an empty list when the format is
        /// absent. Error messages are concatenated into sLastErrText with no separator, so "" means
        /// no exception was caught.
        /// </summary>
        public List<string> retrieveDroppedFiles(System.Windows.Forms.IDataObject dragNdropData, string sDestPath, out string sLastErrText)
        {
            List<string> attl = new List<string>();

            sLastErrText = "";

            try
            {
                COutlookIDataObject drgndropObj = new COutlookIDataObject(dragNdropData);
                if (!drgndropObj.GetDataPresent(EXPECTED_DATA_OBJECT_FORMAT))
                {
                    return attl;
                }

                // If the data is not a string array, attachments is null and the Length access
                // throws; the outer catch records it and an empty list is returned.
                string[] attachments = drgndropObj.GetData(EXPECTED_DATA_OBJECT_FORMAT) as string[];

                for (int i = 0; i < attachments.Length; i++)
                {
                    string sFileName = attachments[i];
                    MemoryStream contentStream = null;

                    try
                    {
                        // The index i ties the i-th content stream to the i-th name. Any exception
                        // here is swallowed and leaves contentStream null, so that item is skipped
                        // with no message.
                        contentStream = drgndropObj.GetData(CONTENT_STREAM_DATA, i);
                    }
                    catch
                    {
                    }

                    if (contentStream != null)
                    {
                        // Three steps in order: replace characters with "_", cut the name to
                        // DEF_MAX_FILENAME_LENGTH, then combine it with sDestPath; the last result
                        // is the path handed to File.Create.
                        sFileName = CStaticMisc.makeValidFileName(sFileName, "_");
                        sFileName = CStaticMisc.cutOffFileName(sFileName, DEF_MAX_FILENAME_LENGTH);
                        sFileName = CStaticMisc.makeTargetFileName(sDestPath, sFileName);

                        FileStream fileStream = null;
                        try
                        {
                            // File.Create overwrites a file that already exists at that path.
                            fileStream = File.Create(sFileName);
                            // MemoryStream.WriteTo copies the whole buffer regardless of the
                            // stream's current Position.
                            contentStream.WriteTo(fileStream);
                            // Added only after the write succeeded, so the list holds only files
                            // that were created.
                            attl.Add(sFileName);
                        }
                        catch (System.Exception e) 
                        {
                            sLastErrText += e.Message.ToString();//Fehler
                        }
                        finally
                        {
                            if (fileStream != null)
                            {
                                fileStream.Close();
                                fileStream.Dispose();
                                fileStream = null;
                            }
                        }

                        // The content stream is released whether or not the file write failed.
                        if (contentStream != null)
                        {
                            contentStream.Close();
                            contentStream.Dispose();
                            contentStream = null;
                        }
                    }
                }
            }
            catch (System.Exception e) { sLastErrText += e.Message.ToString(); ; }//Fehler

            return attl;
        }



        /// <summary>
        /// Same steps as the Windows Forms overload, but it returns null rather than an empty
        /// result when the format is absent, and an array of paths otherwise.
        /// </summary>
        public string[] retrieveDroppedFiles(System.Windows.IDataObject dragNdropData, string sDestPath, out string sLastErrText)
        {
            List<string> attl = new List<string>();

            sLastErrText = "";

            try
            {
                COutlookIDataObjectWpf drgndropObj = new COutlookIDataObjectWpf(dragNdropData);
                if (!drgndropObj.GetDataPresent(EXPECTED_DATA_OBJECT_FORMAT))
                {
                    return null;
                }

                string[] attachments = drgndropObj.GetData(EXPECTED_DATA_OBJECT_FORMAT) as string[];

                for (int i = 0; i < attachments.Length; i++)
                {
                    string sFileName = attachments[i];
                    MemoryStream contentStream = null;

                    try
                    {
                        contentStream = drgndropObj.GetData(CONTENT_STREAM_DATA, i);
                    }
                    catch
                    {
                    }

                    if (contentStream != null)
                    {
                        sFileName = CStaticMisc.makeValidFileName(sFileName, "_");
                        sFileName = CStaticMisc.cutOffFileName(sFileName, DEF_MAX_FILENAME_LENGTH);
                        sFileName = CStaticMisc.makeTargetFileName(sDestPath, sFileName);

                        FileStream fileStream = null;
                        try
                        {
                            fileStream = File.Create(sFileName);
                            contentStream.WriteTo(fileStream);
                            attl.Add(sFileName);
                        }
                        catch (System.Exception e) 
                        {
                            sLastErrText += e.Message.ToString();//Fehler
                        }
                        finally
                        {
                            if (fileStream != null)
                            {
                                fileStream.Close();
                                fileStream.Dispose();
                                fileStream = null;
                            }
                        }

                        if (contentStream != null)
                        {
                            contentStream.Close();
                            contentStream.Dispose();
                            contentStream = null;
                        }
                    }
                }
            }
            catch (System.Exception e) { sLastErrText += e.Message.ToString(); ; }//Fehler

            // The list already holds strings, so the cast and ToString only turn it into a string
            // array; it is empty if nothing was written.
            return attl.Cast<object>().Select(x => x.ToString()).ToArray();
        }

        /// <summary>
        /// Uses DEF_PREVIEW_FILENAME as the preview file name unless a caller passes another.
        /// </summary>
        public bool extractToEPFConvention(string sMsgFile, string sPreviewFile = DEF_PREVIEW_FILENAME)
        {
            COutlookApplication outlookObj = new COutlookApplication();

            return outlookObj.extractToEPFConvention(sMsgFile, sPreviewFile);
        }

        /// <summary>
        /// Same as the overload above, but also passes the caller's CEPFFile on to
        /// COutlookApplication.
        /// </summary>
        public bool extractToEPFConvention(string sMsgFile, CEPFFile epfFile, string sPreviewFile = DEF_PREVIEW_FILENAME)
        {
            COutlookApplication outlookObj = new COutlookApplication();

            return outlookObj.extractToEPFConvention(sMsgFile, epfFile, sPreviewFile);
        }

        public List<COutlookApplication.TOLFolderStructure> getFolders()
        {
            COutlookApplication outlookObj = new COutlookApplication();

            return outlookObj.getFolders();
        }

        public string pickFolderDlg(string sPreviousFolder)
        {
            COutlookApplication outlookObj = new COutlookApplication();

            return outlookObj.pickFolderDlg(sPreviousFolder);
        }

        /// <summary>
        /// iMaxItems defaults to 0 and is passed on unchanged, as are the folder paths and
        /// bDeleteAfter.
        /// </summary>
        public List<string> importFromFolder(string sOutlookFolderPath, string sDestinationPath, bool bDeleteAfter, int iMaxItems = 0)
        {
            COutlookApplication outlookObj = new COutlookApplication();

            return outlookObj.importFromFolder(sOutlookFolderPath, sDestinationPath, bDeleteAfter, iMaxItems);
        }

    }
}
