/*
 * Detects and extracts dropped text and files from a Windows Forms IDataObject. Files come from
 * the FileDrop format when it is present. Otherwise they come from the FileGroupDescriptor format:
 * its names and FileContents streams are paired by index, written into a fresh temporary folder
 * and returned as paths. Each getter rechecks its format first, so a missing format yields null or
 * an empty string.
 */
namespace SELVOLIO.SA.Core
{
    using System;
    using System.Collections.Generic;
    using System.IO;
    using System.Windows.Forms;

    public class DragDropHelper
    {
        public static bool GetDataPresent_Files(IDataObject dataObject)
        {
            return (GetDataPresent_FilesFromExplorer(dataObject) || GetDataPresent_FilesFromOutlookAttachments(dataObject));
        }

        private static bool GetDataPresent_FilesFromExplorer(IDataObject dataObject)
        {
            return ((dataObject != null) && dataObject.GetDataPresent(DataFormats.FileDrop));
        }

        private static bool GetDataPresent_FilesFromOutlookAttachments(IDataObject dataObject)
        {
            return ((dataObject != null) && dataObject.GetDataPresent("FileGroupDescriptor"));
        }

        public static bool GetDataPresent_Text(IDataObject dataObject)
        {
            return ((dataObject != null) && dataObject.GetDataPresent("Text"));
        }

        public static string GetData_Text(IDataObject dataObject)
        {
            string str = "";
            if (GetDataPresent_Text(dataObject))
            {
                // Yields null rather than an empty string when the Text data is not a string.
                str = dataObject.GetData("Text") as string;
            }
            return str;
        }

        public static string[] GetData_DropFiles(IDataObject dataObject)
        {
            // FileDrop is checked first, so when both formats are present the descriptor path is
            // not used.
            if (GetDataPresent_FilesFromExplorer(dataObject))
            {
                return GetData_DropFiles_FromExplorer(dataObject);
            }
            if (GetDataPresent_FilesFromOutlookAttachments(dataObject))
            {
                return GetData_DropFiles_FromOutlookAttachments(dataObject);
            }
            return null;
        }

        private static string[] GetData_DropFiles_FromExplorer(IDataObject dataObject)
        {
            string[] str = null;
            if (GetDataPresent_FilesFromExplorer(dataObject))
            {
                str = (string[])dataObject.GetData(DataFormats.FileDrop);
            }
            return str;
        }

        private static string[] GetData_DropFiles_FromOutlookAttachments(IDataObject dataObject)
        {
            List<string> list = new List<string>();
            Cursor current = Cursor.Current;
            if (GetDataPresent_FilesFromOutlookAttachments(dataObject))
            {
                try
                {
                    string filePath;
                    FileStream stream;
                    Cursor.Current = Cursors.WaitCursor;
                    OutlookDataObject d = new OutlookDataObject(dataObject);
                    string[] str2 = (string[])d.GetData("FileGroupDescriptor");
                    MemoryStream[] streamArray = (MemoryStream[])d.GetData("FileContents");
                    // A random folder under the temp path for each drop keeps these names apart
                    // from earlier drops. Util.CreateDirectory must succeed before any file is
                    // written.
                    string sPATH = Path.GetTempPath() + Util.AddBS(Path.GetRandomFileName());
                    if (((str2 != null) && (str2.Length != 0)) && ((streamArray != null) && ((streamArray.Length != 0) && Util.CreateDirectory(sPATH))))
                    {
                        filePath = "";
                        for (int i = 0; i < str2.Length; i++)
                        {
                            try
                            {
                                // Names are paired with streams by index, and GetFileName drops
                                // any directory part of the descriptor name.
                                string fileName = Path.GetFileName(str2[i]);
                                filePath = string.Format("{0}{1}", sPATH, fileName);
                                // Skips empty names and any path that resolves outside the drop
                                // folder, so a name cannot place a file elsewhere.
                                if (string.IsNullOrEmpty(fileName) || !Path.GetFullPath(filePath).StartsWith(Path.GetFullPath(sPATH), StringComparison.OrdinalIgnoreCase))
                                {
                                    continue;
                                }
                                using (stream = new FileStream(filePath, FileMode.Create, FileAccess.Write))
                                {
                                    // If streamArray is shorter than the name list, the index
                                    // error is caught below and that file is skipped.
                                    streamArray[i].WriteTo(stream);
                                }
                                // Only files that exist after writing are returned. An exception
                                // on one file is swallowed, so the remaining files still proceed.
                                if (File.Exists(filePath))
                                {
                                    list.Add(filePath);
                                }
                            }
                            catch (Exception)
                            {
                            }
                        }
                    }
                }
                catch
                {
                }
            }
            // When no file was written this returns null, not an empty array, which matches
            // GetData_DropFiles when no format is present.
            return ((list.Count > 0) ? list.ToArray() : null);
        }
    }
}
