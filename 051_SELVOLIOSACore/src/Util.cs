/*
 * A static helper toolbox for a Windows Forms program. It covers file and folder copying, moving
 * and deleting, file and folder dialogs, hashing, Base64 and stream conversion, text-to-value
 * parsing, display formatting, and an append-only text log. Most operations come as several thin
 * overloads that fill in default arguments and forward to one full overload. The full overloads
 * share a small core: CopyFile, MoveFile, DeleteFile, CreateDirectory, ExtractPath and AddBS.
 * Process-wide state sits in static fields: a lazily built list of restricted extensions, the
 * default log path (resolved on first use), a lock for log appends, and a flag that diverts
 * default-log writes to the RedirectedWriteLog event. Some helpers catch errors and return "",
 * false or an empty array, while others throw FileNotFoundException, IOException or
 * DirectoryNotFoundException, so each caller must know which contract the member it calls follows.
 */
using Microsoft.Win32;
using System;
using System.Collections;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Diagnostics;
using System.Diagnostics.CodeAnalysis;
using System.Drawing;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Management;
using System.Reflection;
using System.Runtime.InteropServices;
using System.Security.Cryptography;
using System.Security.Principal;
using System.Text;
using System.Threading;
using System.Web;
using System.Windows.Forms;

using ListSortDirection = System.ComponentModel.ListSortDirection;
using Application = System.Windows.Forms.Application;
using Control = System.Windows.Forms.Control;
using File = System.IO.File;
using Path = System.IO.Path;
using Directory = System.IO.Directory;
using FileInfo = System.IO.FileInfo;
using Environment = System.Environment;
using Exception = System.Exception;

namespace SELVOLIO.SA.Core
{
    /// <summary>
    /// Every member is static and no instance state exists, so the class is used through its type
    /// name. Anything shared between calls lives in the four static fields below and is seen by
    /// every caller in the process.
    /// </summary>
    public class Util
    {
        #region (private) static Fields
        /// <summary>
        /// Stays null until GetRestrictedExtensionInfos first runs and then holds the one list that
        /// call builds. The same list instance is handed to every later caller, so a caller that
        /// adds or removes entries changes what all other callers see.
        /// </summary>
        private static List<FileExtensionInfo> _restrictedExtensions = null;
        /// <summary>
        /// An empty value means "not resolved yet". WriteLogIf and DeleteLog replace it with
        /// GetDefaultLogFile() on first use, and SetDefaultLogFile overwrites it at any time.
        /// WriteLogIf compares target paths against this exact string to decide whether redirection
        /// applies.
        /// </summary>
        private static string _defaultLogFile = "";
        /// <summary>
        /// Used by WriteLogIf so that only one thread at a time opens the log file for appending.
        /// Without it, two threads writing concurrently could collide on opening the same file or
        /// mix their output. It does not coordinate with other processes.
        /// </summary>
        private static object _lockObject = new object();
        /// <summary>
        /// When true, a WriteLogIf call whose target resolves to the default log path raises
        /// RedirectedWriteLog instead of touching the file. Writes to any other explicitly given
        /// file still go to disk.
        /// </summary>
        private static bool _redirectDefaultWriteLogToEvent = false;
        #endregion

        #region Events
        /// <summary>
        /// Raised by WriteLogIf only while redirection is on. Handlers receive the raw text without
        /// the timestamp prefix, because the method returns before the timestamped line is built.
        /// The sender is null because there is no instance.
        /// </summary>
        public static event EventHandler<RedirectedWriteLogEventArgs> RedirectedWriteLog;

        /// <summary>
        /// Hands the subscribers of RedirectedWriteLog to EventHelper.FireEvent, passing a null
        /// sender and new event args that wrap the log text.
        /// </summary>
        private static void FireRedirectedWriteLog(string text)
        {
            EventHelper.FireEvent(RedirectedWriteLog, new object[] { null, new RedirectedWriteLogEventArgs(text) });
        }
        #endregion

        #region Properties
        /// <summary>
        /// Can be toggled at any time. The next WriteLogIf call reads the backing field directly,
        /// so the switch applies from the following log write onward.
        /// </summary>
        public static bool RedirectDefaultWriteLogToEvent
        {
            get { return _redirectDefaultWriteLogToEvent; }
            set { _redirectDefaultWriteLogToEvent = value; }
        }
        #endregion

        #region Methods
        /// <summary>
        /// Guarantees exactly one trailing backslash: "C:\Temp" and "C:\Temp\\\" both become
        /// "C:\Temp\". Null or empty input gives "" instead of "\", so a missing path never
        /// silently turns into the drive root. Many callers rely on this to append a file name by
        /// plain concatenation.
        /// </summary>
        public static string AddBS(string path)
        {
            return string.IsNullOrEmpty(path) ? "" : path.TrimEnd('\\') + "\\";
        }

        /// <summary>
        /// The Assert overloads do nothing when the condition is true and otherwise throw through
        /// AssertThrow. They do not depend on Debug or Trace, so they act in every build
        /// configuration.
        /// </summary>
        public static void Assert(bool condition)
        {
            if (!condition)
                AssertThrow(null, null);
        }

        public static void Assert(bool condition, string message)
        {
            if (!condition)
                AssertThrow(message, null);
        }

        public static void Assert(bool condition, string message, string detailMessage)
        {
            if (!condition)
                AssertThrow(message, detailMessage);
        }

        /// <summary>
        /// The AssertNotNull overloads are Assert with the condition "value != null". The message
        /// arguments are passed through unchanged.
        /// </summary>
        public static void AssertNotNull(object value)
        {
            Util.Assert(value != null);
        }

        public static void AssertNotNull(object value, string message)
        {
            Util.Assert(value != null, message);
        }

        public static void AssertNotNull(object value, string message, string detailMessage)
        {
            Util.Assert(value != null, message, detailMessage);
        }

        /// <summary>
        /// Builds the exception text. The caller's message is used when present; otherwise the
        /// current stack trace is used, so the failing location is still visible. A detail message
        /// is appended after a blank line. The thrown type is plain System.Exception.
        /// </summary>
        private static void AssertThrow(string message, string detailMessage)
        {
            StringBuilder sb = new StringBuilder();

            if (!string.IsNullOrEmpty(message))
            {
                sb.Append(message);
            }
            else {
                // Environment.StackTrace is captured here, so its top frames are AssertThrow and
                // the Assert overload that called it, followed by the caller being checked.
                sb.Append(Environment.StackTrace);
            }

            if (!string.IsNullOrEmpty(detailMessage))
            {
                sb.Append("\r\n\r\n");
                sb.Append(detailMessage);
            }

            throw new Exception(sb.ToString());
        }

        /// <summary>
        /// The backup is a sibling file named after the full original name plus ".backup", e.g.
        /// "data.xml" becomes "data.xml.backup". A missing original returns false without touching
        /// the disk. Otherwise the result comes from CopyFile, which throws IOException when an old
        /// backup exists and overwriteOldBackup is false.
        /// </summary>
        public static bool Backup_Create(string originalFile, bool overwriteOldBackup, bool copyAsTempThenRename)
        {
            bool result = false;

            if (File.Exists(originalFile))
            {
                result = CopyFile(originalFile, originalFile + ".backup", overwriteOldBackup, copyAsTempThenRename, false);
            }

            return result;
        }

        /// <summary>
        /// Man kann mit dieser Funktion die letzte Sicherung zurückspielen
        /// </summary>
        /// <param name="originalFile"></param>
        /// <returns></returns>
        public static bool Backup_Restore(string originalFile, bool copyAsTempThenRename)
        {
            bool result = false;

            // Restoring always overwrites the original file (overwrite is passed as true). If no
            // ".backup" file exists, the method returns false and the original is left as it is.
            if (File.Exists(originalFile + ".backup"))
            {
                result = CopyFile(originalFile + ".backup", originalFile, true, copyAsTempThenRename, false);
            }

            return result;
        }

        /// <summary>
        /// Deletion goes through DeleteFile, which clears a read-only attribute first. A missing
        /// backup returns false rather than true.
        /// </summary>
        public static bool Backup_Delete(string originalFile)
        {
            bool result = false;

            if (File.Exists(originalFile + ".backup"))
            {
                result = DeleteFile(originalFile + ".backup");
            }

            return result;
        }

        /// <summary>
        /// Both bounds are inclusive, so Between(10, 1, 10) is true. Reversed bounds always give
        /// false instead of being swapped: Between(5, 10, 1) is false.
        /// </summary>
        public static bool Between(int value, int minValue, int maxValue)
        {
            return (maxValue < minValue) ? false : value >= minValue && value <= maxValue;
        }

        public static string BrowseForDirectory(string initialDirectory)
        {
            // An empty root directory selects the FolderBrowserDialog branch of the full overload.
            return BrowseForDirectory(initialDirectory, "");
        }

        /// <summary>
        /// Uses two different mechanisms. Without a root, a WinForms FolderBrowserDialog is shown.
        /// With a root, the shell's BrowseForFolder is called through late-bound COM so browsing
        /// starts at that root. The return contracts differ: the dialog branch gives "" on cancel
        /// and a backslash-terminated path on OK, while the shell branch gives null on cancel and
        /// the path exactly as the shell reports it.
        /// </summary>
        public static string BrowseForDirectory(string initialDirectory, string rootDirectory)
        {
            string strTitle = "Select directory";

            if (string.IsNullOrEmpty(rootDirectory))
            {
                FolderBrowserDialog v = new FolderBrowserDialog();
                string myDocuments = AddBS(Environment.GetFolderPath(Environment.SpecialFolder.Personal));
                string result = "";

                v.Description = strTitle;
                // A missing or invalid initial directory falls back to the user's Documents
                // folder, so the dialog never opens on a nonexistent path.
                v.SelectedPath = Directory.Exists(initialDirectory) ? initialDirectory : myDocuments;
                v.ShowNewFolderButton = true;

                DialogResult dlgResult = FolderBrowserLauncher.ShowFolderBrowser(v, null);

                if (dlgResult == DialogResult.OK)
                {
                    // AddBS makes the chosen path end with a backslash, so callers can append file
                    // names directly.
                    result = AddBS(v.SelectedPath);
                }

                // The dialog is disposed explicitly, since it is not wrapped in a using block.
                v.Dispose();
                v = null;

                return result;
            }
            else
            {
                // The shell object is created from its ProgID through reflection, so no COM
                // interop assembly has to be referenced at build time.
                Type TypebShellApp = Type.GetTypeFromProgID("Shell.Application");
                object objShellApp = Activator.CreateInstance(TypebShellApp);

                // Arguments in order: parent window handle 0, dialog title, option flags 0, and
                // the root folder that limits browsing. A cancelled dialog returns null.
                object objFolder = TypebShellApp.InvokeMember("BrowseForFolder", BindingFlags.InvokeMethod, null, objShellApp, new object[] { 0, strTitle, 0, rootDirectory });

                if (objFolder == null)
                    return null;

                // The returned Folder object's Self property yields a FolderItem, and that item's
                // Path property holds the file-system path that is returned.
                object objFolderItem = objFolder.GetType().InvokeMember("Self", BindingFlags.GetProperty, null, objFolder, null);
                return objFolderItem.GetType().InvokeMember("Path", BindingFlags.GetProperty, null, objFolderItem, null) as string;
            }
        }

        public static string BrowseForFile(string filter, int filterIndex, string initialDirectory)
        {
            // Single-selection wrapper. It returns the first selected file, or "" when the dialog
            // was cancelled (the full overload returns null in that case).
            string[] result = BrowseForFile(filter, filterIndex, initialDirectory, false);

            return (result != null && result.Length > 0) ? result[0] : "";
        }

        /// <summary>
        /// Eine oder mehrere Dateien aus eine Verzeichnis auswählen lassen
        /// </summary>
        /// <param name="filter"></param>
        /// <param name="filterIndex"></param>
        /// <param name="initialDirectory"></param>
        /// <param name="multiSelect"></param>
        /// <returns></returns>
        public static string[] BrowseForFile(string filter, int filterIndex, string initialDirectory, bool multiSelect)
        {
            // The dialog is disposed explicitly near the end. The result stays null unless the
            // user confirms with OK.
            OpenFileDialog v = new OpenFileDialog();
            string myDocuments = AddBS(Environment.GetFolderPath(Environment.SpecialFolder.Personal));
            string[] result = null;

            // filter must not be null, because its Length is read directly. An empty filter is
            // replaced by a single "all files" entry.
            if (filter.Length == 0)
            {
                filter = "Alle Dateien (*.*)|*.*";
                filterIndex = 0;
            }

            // Negative filter indexes are raised to 0. Other values are passed to the dialog
            // unchanged.
            if (filterIndex < 0)
                filterIndex = 0;

            v.Filter = filter;
            v.FilterIndex = filterIndex;
            // A missing initial directory falls back to the user's Documents folder.
            v.InitialDirectory = Directory.Exists(initialDirectory) ? initialDirectory : myDocuments;
            v.Multiselect = multiSelect;
            v.SupportMultiDottedExtensions = true;
            v.Title = "Datei(en) auswählen";
            // With CheckFileExists the dialog only accepts names of files that already exist, so
            // every returned path existed when the dialog closed.
            v.CheckFileExists = true;

            DialogResult dlgResult = v.ShowDialog();

            if (dlgResult == DialogResult.OK)
            {
                // FileNames holds every selected path. With Multiselect off it holds exactly one,
                // which the single-selection wrapper then takes.
                result = v.FileNames;
            }

            v.Dispose();
            v = null;

            return result;
        }

        public static string BrowseForSaveFile(string defaultFileName, string initialDirectory)
        {
            // Save dialog with a fixed "all files" filter. The result is "" on cancel, otherwise
            // the full path the user confirmed.
            SaveFileDialog v = new SaveFileDialog();
            string myDocuments = AddBS(Environment.GetFolderPath(Environment.SpecialFolder.Personal));
            string result = "";
            string filter = "Alle Dateien (*.*)|*.*";
            int filterIndex = 0;

            v.AutoUpgradeEnabled = true;
            v.CreatePrompt = false;
            // The default extension is taken from the proposed name, e.g. "report.csv" gives
            // ".csv". A name without an extension gives "".
            v.DefaultExt = Path.GetExtension(defaultFileName);
            v.FileName = defaultFileName;
            v.Filter = filter;
            v.FilterIndex = filterIndex;
            v.InitialDirectory = Directory.Exists(initialDirectory) ? initialDirectory : myDocuments;
            v.SupportMultiDottedExtensions = true;
            v.Title = "Datei speichern";

            DialogResult dlgResult = v.ShowDialog();

            if (dlgResult == DialogResult.OK)
            {
                result = v.FileName;
            }

            v.Dispose();
            v = null;

            return result;
        }

        public static string BrowseForSaveFile(string defaultFileName, string @extension, string filter, int filterIndex, string initialDirectory)
        {
            // Save dialog with a caller-supplied filter. The result is "" on cancel, otherwise the
            // full path the user confirmed.
            SaveFileDialog v = new SaveFileDialog();
            string myDocuments = AddBS(Environment.GetFolderPath(Environment.SpecialFolder.Personal));
            string result = "";

            // Prüfen ob 'extension' mit "*" auch übergeben wurde
            if (string.IsNullOrEmpty(@extension))
                @extension = Path.GetExtension(defaultFileName);

            // Normalises the extension to exactly one leading dot: "txt", ".txt" and "..txt" all
            // become ".txt".
            if (!string.IsNullOrEmpty(@extension))
                @extension = "." + @extension.TrimStart(".".ToCharArray());

            // AddExtension is switched on only when an extension is known. When none is known, the
            // dialog leaves a typed name without an extension as it is.
            v.AddExtension = !string.IsNullOrEmpty(@extension);
            v.AutoUpgradeEnabled = true;
            v.CreatePrompt = false;
            v.DefaultExt = @extension;
            v.FileName = defaultFileName;
            v.Filter = filter;
            v.FilterIndex = filterIndex;
            v.InitialDirectory = Directory.Exists(initialDirectory) ? initialDirectory : myDocuments;
            v.SupportMultiDottedExtensions = true;
            v.Title = "Datei speichern";

            DialogResult dlgResult = v.ShowDialog();

            if (dlgResult == DialogResult.OK)
            {
                result = v.FileName;
            }

            v.Dispose();
            v = null;

            return result;
        }

        public static string CalculateFileHash(string file, HashType type)
        {
            // A missing file returns "" instead of throwing, so callers must treat "" as "no
            // hash".
            if (!File.Exists(file))
                return string.Empty;

            HashAlgorithm alg = GetHashAlgorithm(type);
            StringBuilder result = new StringBuilder();

            // Opens the file read-only with FileShare.Read and a 16 KB buffer. Other processes may
            // keep reading it during hashing, but a writer holding it open makes the open fail.
            using (FileStream fs = new FileStream(file, FileMode.Open, FileAccess.Read, FileShare.Read, 16384))
            {
                // ComputeHash reads the stream to its end. The digest is then taken from the
                // algorithm's Hash property rather than from the return value.
                alg.ComputeHash(fs);

                byte[] hash = alg.Hash;

                foreach (byte v in hash)
                {
                    // "x2" pads each byte to two lowercase hex digits, so 0x0A becomes "0a" and
                    // the text length is always twice the digest size, e.g. 64 characters for
                    // SHA-256.
                    result.Append(string.Format("{0:x2}", v));
                }
            }

            return result.ToString();
        }

        /// <summary>
        /// Hashes the UTF-8 bytes of the string, so the same text gives the same digest regardless
        /// of the current code page. A null value throws from GetBytes.
        /// </summary>
        public static string CalculateHash(string value, HashType type, bool lowerCase)
        {
            StringBuilder result = new StringBuilder();
            byte[] hash = null;
            HashAlgorithm alg = GetHashAlgorithm(type);

            alg.ComputeHash(Encoding.UTF8.GetBytes(value));
            hash = alg.Hash;

            for (int i = 0; i < hash.Length; i++)
            {
                // "x2" or "X2" chooses lowercase or uppercase hex. For example, byte 0xAB becomes
                // "ab" or "AB", and each byte always takes two characters.
                result.Append(hash[i].ToString(lowerCase ? "x2" : "X2"));
            }

            return result.ToString();
        }

        /// <summary>
        /// Allocates the combined length once and copies the arrays in argument order: {1,2} and
        /// {3} give {1,2,3}. A null element among the arrays throws in Sum before anything is
        /// copied.
        /// </summary>
        public static byte[] CombineArrays(params byte[][] arrays)
        {
            var ret = new byte[arrays.Sum(a => a.Length)];
            var offset = 0;

            foreach (var data in arrays)
            {
                Buffer.BlockCopy(data, 0, ret, offset, data.Length);
                offset += data.Length;
            }

            return ret;
        }

        /// <summary>
        /// Same layout as CombineArrays, but uses Array.Copy because Buffer.BlockCopy only accepts
        /// arrays of primitive types, and string is not one.
        /// </summary>
        public static string[] CombineStringArrays(params string[][] arrays)
        {
            var ret = new string[arrays.Sum(a => a.Length)];
            var offset = 0;

            foreach (var data in arrays)
            {
                Array.Copy(data, 0, ret, offset, data.Length);
                offset += data.Length;
            }

            return ret;
        }

        public static bool CopyAllFiles(string srcFile, string dstPath)
        {
            // The CopyAllFiles overloads down to the full one only supply defaults: no overwrite,
            // the original names, no temp-then-rename, and a fresh result list when none is passed
            // in.
            List<System.IO.FileInfo> filesCopied = null;

            return CopyAllFiles(srcFile, dstPath, false, "", ref filesCopied, false);
        }

        public static bool CopyAllFiles(string srcFile, string dstPath, bool overwrite)
        {
            List<System.IO.FileInfo> filesCopied = null;

            return CopyAllFiles(srcFile, dstPath, overwrite, "", ref filesCopied, false);
        }

        public static bool CopyAllFiles(string srcFile, string dstPath, bool overwrite, bool copyAsTempThenRename)
        {
            List<System.IO.FileInfo> filesCopied = null;

            return CopyAllFiles(srcFile, dstPath, overwrite, "", ref filesCopied, copyAsTempThenRename);
        }

        /// <summary>
        /// The caller's list receives the FileInfo of every copied file. Passing null is allowed;
        /// the full overload then creates a list and returns it through the ref parameter.
        /// </summary>
        public static bool CopyAllFiles(string srcFile, string dstPath, bool overwrite, ref List<FileInfo> filesCopied)
        {
            return CopyAllFiles(srcFile, dstPath, overwrite, "", ref filesCopied, false);
        }

        public static bool CopyAllFiles(string srcFile, string dstPath, bool overwrite, ref List<FileInfo> filesCopied, bool copyAsTempThenRename)
        {
            return CopyAllFiles(srcFile, dstPath, overwrite, "", ref filesCopied, copyAsTempThenRename);
        }

        public static bool CopyAllFiles(string srcFile, string dstPath, bool overwrite, string newDstFileName)
        {
            List<System.IO.FileInfo> filesCopied = null;

            return CopyAllFiles(srcFile, dstPath, overwrite, newDstFileName, ref filesCopied, false);
        }

        public static bool CopyAllFiles(string srcFile, string dstPath, bool overwrite, string newDstFileName, bool copyAsTempThenRename)
        {
            List<System.IO.FileInfo> filesCopied = null;

            return CopyAllFiles(srcFile, dstPath, overwrite, newDstFileName, ref filesCopied, copyAsTempThenRename);
        }

        public static bool CopyAllFiles(string srcFile, string dstPath, bool overwrite, string newDstFileName, ref List<FileInfo> filesCopied)
        {
            return CopyAllFiles(srcFile, dstPath, overwrite, newDstFileName, ref filesCopied, false);
        }

        /// <summary>
        /// Kompletten Satz der anhängenden Dateien kopieren
        /// Ein Datei mit den gleichen Namen (aber unterschiedlicher Extension)
        /// Beispiele:
        /// *.ivr = *.ivr, *.wave, *.act, *.ansi, *.ascii, *.ru, *.tts
        /// *.wvl = *.wvl, *.act, *.ansi, *.ascii, *.ru, *.tts
        /// </summary>
        /// <param name="srcFile"></param>
        /// <param name="dstPath"></param>
        public static bool CopyAllFiles(string srcFile, string dstPath, bool overwrite, string newDstFileName, ref List<FileInfo> filesCopied, bool copyAsTempThenRename)
        {
            bool result = false;
            // ExtractPath keeps the trailing backslash, e.g. "C:\Rec\call.ivr" gives "C:\Rec\",
            // which is then used as the search folder for the sibling files.
            string srcPath = ExtractPath(srcFile);
            string fileName = System.IO.Path.GetFileName(srcFile);

            dstPath = AddBS(dstPath);

            // Both checks throw instead of returning false: a missing source gives
            // FileNotFoundException, and an uncreatable target gives DirectoryNotFoundException.
            if (!File.Exists(srcFile))
                throw new FileNotFoundException("File not found", srcFile);

            if (!CreateDirectory(dstPath))
                throw new DirectoryNotFoundException("Create directory failed: " + dstPath);

            if (filesCopied == null)
                filesCopied = new List<FileInfo>();

            // The search pattern is the source name with its extension replaced by ".*", e.g.
            // "call.ivr" gives "call.*". This matches every file in the same folder that shares
            // the base name, including the source itself.
            string[] filesList = FileAndDirSearcher.FindFiles_S(srcPath, System.IO.Path.ChangeExtension(fileName, ".*"), false);
            string dstFile = "";
            string newFileName = "";

            foreach (string sourceFile in filesList)
            {
                newFileName = string.IsNullOrEmpty(newDstFileName) ? System.IO.Path.GetFileName(sourceFile) : newDstFileName;
                // The new base name keeps each source's own extension. With newDstFileName
                // "new.xyz", "call.ivr" becomes "new.ivr" and "call.wav" becomes "new.wav", so the
                // whole set stays together under the new name.
                dstFile = dstPath + System.IO.Path.ChangeExtension(newFileName, System.IO.Path.GetExtension(sourceFile));
                // result holds the outcome of the most recent file only. If CopyFile throws, for
                // instance IOException for an existing target without overwrite, the loop stops,
                // and the files copied so far stay on disk and in filesCopied.
                result = CopyFile(sourceFile, dstFile, overwrite, copyAsTempThenRename);

                if (result)
                    filesCopied.Add(new FileInfo(dstFile));
            }

            return result;
        }

        public static bool CopyFile(string srcFile, string dstFile)
        {
            // The three short CopyFile overloads pass false for every option they do not take, so
            // by default nothing is overwritten, no temp file is used and no folder is created.
            return CopyFile(srcFile, dstFile, false, false, false);
        }

        public static bool CopyFile(string srcFile, string dstFile, bool overwrite)
        {
            return CopyFile(srcFile, dstFile, overwrite, false, false);
        }

        public static bool CopyFile(string srcFile, string dstFile, bool overwrite, bool copyAsTempThenRename)
        {
            return CopyFile(srcFile, dstFile, overwrite, copyAsTempThenRename, false);
        }

        /// <summary>
        /// Kopiert eine Datei
        /// </summary>
        /// <param name="srcFile"></param>
        /// <param name="dstFile"></param>
        /// <param name="overwrite"></param>
        /// <param name="copyAsTempThenRename"></param>
        /// <param name="createDestPath">Ziel-Verzeichnis automatisch erstellen</param>
        public static bool CopyFile(string srcFile, string dstFile, bool overwrite, bool copyAsTempThenRename, bool createDestPath)
        {
            // Copying a file onto itself (same path ignoring case), or passing a null or empty
            // path, skips all work and falls through to the final return.
            if (!string.IsNullOrEmpty(srcFile) && !string.IsNullOrEmpty(dstFile) &&
                !srcFile.Equals(dstFile, StringComparison.OrdinalIgnoreCase))
            {
                if (!File.Exists(srcFile))
                    throw new FileNotFoundException("File not found", srcFile);

                // An existing target throws IOException unless overwrite is set. With overwrite it
                // is deleted through DeleteFile first, which also clears a read-only attribute
                // that would otherwise block the copy.
                if (File.Exists(dstFile))
                {
                    if (!overwrite)
                        throw new IOException("File already exists: " + dstFile);

                    DeleteFile(dstFile);
                }

                // The only early false return: the target's folder was requested but could not be
                // created.
                if (createDestPath && !CreateDirectory(Util.ExtractPath(dstFile)))
                    return false;

                // Writes "<target>.tmp" first and renames it afterwards, so the final name appears
                // only once the whole content has been copied. File.Move needs the target to be
                // absent, which the deletion above ensures.
                if (copyAsTempThenRename)
                {
                    File.Copy(srcFile, dstFile + ".tmp", true);
                    File.Move(dstFile + ".tmp", dstFile);
                }
                else
                {
                    // Up to five attempts, 50 ms apart, give a short-lived failure such as a brief
                    // sharing lock about a quarter of a second to clear. Exceptions are caught on
                    // every attempt, including the fifth.
                    int i = 1;

                    while (i <= 5)
                    {
                        try
                        {
                            File.Copy(srcFile, dstFile, overwrite);
                            break;
                        }
                        catch
                        {
                            System.Threading.Thread.Sleep(50);
                        }

                        i += 1;
                    }
                }
            }

            return true;
        }

        /// <summary>
        /// Alle Dateien kopieren
        /// </summary>
        /// <param name="srcPath">Quell-Verzeichnis</param>
        /// <param name="dstPath">Ziel-Verzeichnis</param>
        /// <param name="pattern">Filter (*.txt)</param>
        /// <param name="overwrite">Überschreiben erlauben</param>
        /// <param name="move">Verschieben</param>
        /// <param name="includeSubFolders">Unterverzeichnisse einbeziehen</param>
        /// <returns></returns>
        public static string[] CopyFiles(string srcPath, string dstPath, string pattern, bool overwrite, bool move, bool includeSubFolders, bool excludeHiddenDirectories)
        {
            // Wraps the single pattern in a one-element array for the multi-pattern overload.
            return CopyFiles(srcPath, dstPath, new string[] { pattern }, overwrite, move, includeSubFolders, excludeHiddenDirectories);
        }

        /// <summary>
        /// Alle Dateien kopieren
        /// </summary>
        /// <param name="srcPath">Quell-Verzeichnis</param>
        /// <param name="dstPath">Ziel-Verzeichnis</param>
        /// <param name="patterns">Filter (*.txt)</param>
        /// <param name="overwrite">Überschreiben erlauben</param>
        /// <param name="move">Verschieben</param>
        /// <param name="includeSubFolders">Unterverzeichnisse einbeziehen</param>
        /// <returns></returns>
        public static string[] CopyFiles(string srcPath, string dstPath, string[] patterns, bool overwrite, bool move, bool includeSubFolders, bool excludeHiddenDirectories)
        {
            List<string> copiedFiles = new List<string>();
            string[] sourceFiles = new string[] { };
            string destPath = "";
            // The source length is used to cut the source folder off each found file, so the
            // remainder is appended to dstPath. For example, with srcPath "C:\In\" (6 characters),
            // "C:\In\sub\a.txt" yields "sub\a.txt", which becomes "D:\Out\sub\a.txt". This works
            // as long as found paths start with srcPath exactly as given.
            int srcPathLength = (srcPath ?? "").Length;

            // Invalid input returns an empty array rather than throwing. The same-folder test
            // compares lowercased strings, so "C:\In" and "c:\in" count as the same folder.
            if (string.IsNullOrEmpty(srcPath) ||
               string.IsNullOrEmpty(dstPath) ||
               !Directory.Exists(srcPath) ||
               srcPath.ToLower() == dstPath.ToLower())
                return sourceFiles;

            sourceFiles = FileAndDirSearcher.FindFiles_S(srcPath, patterns, includeSubFolders, excludeHiddenDirectories);

            if (sourceFiles != null && sourceFiles.Length > 0)
            {
                // AddBS is applied only here, after files were found, so the relative part from
                // Substring can be appended directly.
                dstPath = AddBS(dstPath);

                foreach (string sourceFile in sourceFiles)
                {
                    try
                    {
                        destPath = string.Format("{0}{1}", dstPath, sourceFile.Substring(srcPathLength));

                        if (move)
                        {
                            // Moves are done as copy-to-temp, rename, then delete the source, with
                            // target folders created as needed. A destination is listed only when
                            // MoveFile reports success.
                            if (Util.MoveFile(sourceFile, destPath, overwrite, true, true, true))
                                copiedFiles.Add(destPath);
                        }
                        else
                        {
                            // Copies also use the temp-then-rename path and create missing target
                            // folders, so subfolder structure is rebuilt under dstPath.
                            if (Util.CopyFile(sourceFile, destPath, overwrite, true, true))
                                copiedFiles.Add(destPath);
                        }
                    }
                    catch
                    {
                    }
                }
            }

            return copiedFiles.ToArray();
        }


        /// <summary>
        /// Datei kopieren
        /// Falls die Zieldatei nicht kopiert werden konnte, wird "" zurückgegeben
        /// </summary>
        /// <param name="file"></param>
        /// <param name="path"></param>
        /// <returns></returns>
        public static string CopyFileTo(string file, string path)
        {
            // The CopyFileTo overloads keep the source's own file name unless a new one is passed.
            return CopyFileTo(file, path, ExtractFileName(file, true), false, false);
        }

        /// <summary>
        /// Datei kopieren
        /// Falls die Zieldatei nicht kopiert werden konnte, wird "" zurückgegeben
        /// </summary>
        /// <param name="file"></param>
        /// <param name="path"></param>
        /// <param name="overwrite">Vorhandene Dateien überschreiben</param>
        /// <returns></returns>
        public static string CopyFileTo(string file, string path, bool overwrite)
        {
            return CopyFileTo(file, path, ExtractFileName(file, true), overwrite, false);
        }

        /// <summary>
        /// Datei kopieren
        /// Falls die Zieldatei nicht kopiert werden konnte, wird "" zurückgegeben
        /// </summary>
        /// <param name="file"></param>
        /// <param name="path"></param>
        /// <param name="overwrite">Vorhandene Dateien überschreiben</param>
        /// <returns></returns>
        public static string CopyFileTo(string file, string path, bool overwrite, bool copyAsTempThenRename)
        {
            return CopyFileTo(file, path, ExtractFileName(file, true), overwrite, copyAsTempThenRename);
        }

        /// <summary>
        /// Datei kopieren
        /// Falls die Zieldatei nicht kopiert werden konnte, wird "" zurückgegeben
        /// </summary>
        /// <param name="file"></param>
        /// <param name="path"></param>
        /// <param name="newFileName">Neuer Name der Datei im Zielverzeichnis</param>
        /// <returns></returns>
        public static string CopyFileTo(string file, string path, string newFileName)
        {
            return CopyFileTo(file, path, newFileName, false, false);
        }

        /// <summary>
        ///  Datei kopieren
        /// Falls die Zieldatei nicht kopiert werden konnte, wird "" zurückgegeben
        /// </summary>
        /// <param name="file"></param>
        /// <param name="path"></param>
        /// <param name="newFileName">Neuer Name der Datei im Zielverzeichnis</param>
        /// <param name="overwrite">Vorhandene Dateien überschreiben</param>
        /// <returns></returns>
        public static string CopyFileTo(string file, string path, string newFileName, bool overwrite)
        {
            return CopyFileTo(file, path, newFileName, overwrite, false);
        }

        /// <summary>
        /// Datei kopieren
        /// Falls die Zieldatei nicht kopiert werden konnte, wird "" zurückgegeben
        /// </summary>
        /// <param name="file"></param>
        /// <param name="path"></param>
        /// <param name="overwrite">Vorhandene Dateien überschreiben</param>
        /// <param name="newFileName">Neuer Name der Datei im Zielverzeichnis</param>
        /// <returns></returns>
        public static string CopyFileTo(string file, string path, string newFileName, bool overwrite, bool copyAsTempThenRename)
        {
            // An empty newFileName falls back to the source name. For example, ("C:\a\x.txt",
            // "D:\b") gives "D:\b\x.txt", which is returned when CopyFile reports success and ""
            // otherwise.
            string name = string.IsNullOrEmpty(newFileName) ? ExtractFileName(file, true) : newFileName;
            string dstFile = AddBS(path) + name;

            return CopyFile(file, dstFile, overwrite, copyAsTempThenRename) ? dstFile : "";
        }

        /// <summary>
        /// Kopiert einen Stream in einen anderen
        /// </summary>
        /// <param name="source"></param>
        /// <param name="destination"></param>
        public static void CopyStream(System.IO.Stream source, System.IO.Stream destination)
        {
            // The default buffer is 65535 bytes, well above the 1024-byte minimum that the full
            // overload enforces.
            Util.CopyStream(source, destination, 65535);
        }

        /// <summary>
        /// Kopiert einen Stream in einen anderen
        /// </summary>
        /// <param name="source"></param>
        /// <param name="destination"></param>
        /// <param name="bufferSize">Größe des Buffers für die Kopieraktion</param>
        public static void CopyStream(System.IO.Stream source, System.IO.Stream destination, int bufferSize)
        {
            if (source == null)
                throw new ArgumentNullException("source");

            if (destination == null)
                throw new ArgumentNullException("destination");

            // Buffers smaller than 1024 bytes are rejected before anything is read.
            if (bufferSize < 1024)
                throw new ArgumentOutOfRangeException("Argument 'bufferSize' value must be >= 1024.");

            byte[] buffer = new byte[bufferSize];
            // Reads in chunks until Read returns 0 and writes exactly the number of bytes read
            // each time. Copying starts at both streams' current positions, and neither stream is
            // rewound, flushed or closed.
            int bytes = source.Read(buffer, 0, buffer.Length);

            while (bytes > 0)
            {
                destination.Write(buffer, 0, bytes);
                bytes = source.Read(buffer, 0, buffer.Length);
            }
        }

        public static bool CreateDirectory(string path)
        {
            bool result = false;

            // AddBS turns null into "", so every caller path is normalised with a trailing
            // backslash before the existence check.
            path = AddBS(path);
            result = Directory.Exists(path);

            if (!result)
            {
                // Directory.CreateDirectory creates all missing intermediate folders in one call.
                // A failure is logged instead of thrown, so callers only see false.
                try
                {
                    Directory.CreateDirectory(path);
                }
                catch (System.Exception ex)
                {
                    // The inner try keeps a failure inside the logging itself from escaping this
                    // method.
                    try
                    {
                        Util.WriteLog("ERROR (CreateDirectory): " + ex.Message);
                        Util.WriteLog("        Directory: " + path);
                    }
                    catch { }
                }

                // Checks again afterwards, so a folder created by someone else in the meantime
                // still counts as success, and a silent failure counts as false.
                result = Directory.Exists(path);
            }

            return result;
        }

        public static bool CreateDirectory(string path, out System.Exception exception)
        {
            bool result = false;
            // This overload reports a creation error through exception instead of the log.
            // exception stays null when the folder already existed or was created.
            exception = null;

            path = AddBS(path);
            result = Directory.Exists(path);

            if (!result)
            {
                try
                {
                    Directory.CreateDirectory(path);
                }
                catch (System.Exception ex)
                {
                    exception = ex;
                }

                result = Directory.Exists(path);
            }

            return result;
        }

        public static bool CreateFile(string file, string content)
        {
            // Default is no overwrite: an existing file makes CreateFile return false and keeps
            // its content.
            return CreateFile(file, false, content);
        }

        public static bool CreateFile(string file, bool overwrite, string content)
        {
            bool result = false;
            string path = ExtractPath(file);

            // The parent folder is created first. If that fails, nothing is written and the method
            // returns false.
            if (CreateDirectory(path))
            {
                try
                {
                    // An existing file is kept when overwrite is false. When overwrite is true,
                    // the file is deleted and then rewritten.
                    if (File.Exists(file))
                    {
                        if (!overwrite)
                            return false;

                        File.Delete(file);
                    }

                    // WriteAllText without an explicit encoding writes UTF-8 without a byte-order
                    // mark.
                    File.WriteAllText(file, content);
                }
                catch (System.Exception ex)
                {
                    try
                    {
                        Util.WriteLog("ERROR (CreateFile): " + ex.Message);
                        Util.WriteLog("        File: " + file);
                    }
                    catch { }
                }

                // The return value is whether the file exists after the attempt; write errors
                // above are only logged.
                result = File.Exists(file);
            }

            return result;
        }

        public static bool CreateEmptyFile(string file, bool overwrite)
        {
            // An empty content string produces a zero-length file, subject to the same overwrite
            // rule as CreateFile.
            return CreateFile(file, overwrite, "");
        }

        /// <summary>
        /// Löscht alle Unterverzeichnisse und Dateien aus einem Verzeichnis
        /// </summary>
        /// <param name="path"></param>
        [Obsolete("Bitte eine der neueren 'CleanDirectory' Funktionen verwenden", true)]
        [Description("Löscht alle Unterverzeichnisse und Dateien aus einem Verzeichnis")]
        public static void ClearDirectory(string path)
        {
            // The Obsolete attribute passes true for error, so any call fails to compile. The body
            // deletes top-level subfolders first, then the files in the folder itself, and ignores
            // every individual failure.
            try
            {
                path = AddBS(path);

                if (Directory.Exists(path))
                {
                    string[] subDirectories = Directory.GetDirectories(path, "*", SearchOption.TopDirectoryOnly);
                    string[] files;

                    foreach (string subDirectory in subDirectories)
                    {
                        try
                        {
                            Util.DeleteDirectory(subDirectory);
                        }
                        catch { }
                    }

                    files = FileAndDirSearcher.FindFiles_S(path, "*.*", false);

                    foreach (string file in files)
                    {
                        try
                        {
                            Util.DeleteFile(file);
                        }
                        catch { }
                    }
                }
            }
            catch
            { }
        }

        /// <summary>
        /// Löscht alle Unterverzeichnisse und Dateien aus einem Verzeichnis
        /// </summary>
        /// <param name="path"></param>
        [Description("Löscht alle Unterverzeichnisse und Dateien aus einem Verzeichnis")]
        public static void CleanDirectory(string path)
        {
            // With no options: every file in the folder and all subfolders is deleted, folders
            // starting with "_" are included, subfolders are removed, and there is no age limit.
            CleanDirectory(path, "*.*", true, true, true, 0);
        }

        /// <summary>
        /// Löscht alle Unterverzeichnisse und Dateien aus einem Verzeichnis
        /// </summary>
        /// <param name="path"></param>
        [Description("Löscht alle Unterverzeichnisse und Dateien aus einem Verzeichnis")]
        public static void CleanDirectory(string path, bool includeSubFolders)
        {
            // These CleanDirectory overloads leave the pattern at "*.*" and fill the remaining
            // options with the same defaults as the one-argument version.
            CleanDirectory(path, "*.*", includeSubFolders, true, true, 0);
        }

        /// <summary>
        /// Löscht alle Unterverzeichnisse und Dateien aus einem Verzeichnis
        /// </summary>
        /// <param name="path"></param>
        [Description("Löscht alle Unterverzeichnisse und Dateien aus einem Verzeichnis")]
        public static void CleanDirectory(string path, bool includeSubFolders, bool includeUnderscoredSubFolders)
        {
            CleanDirectory(path, "*.*", includeSubFolders, includeUnderscoredSubFolders, true, 0);
        }

        [Description("Löscht alle Unterverzeichnisse und Dateien aus einem Verzeichnis")]
        public static void CleanDirectory(string path, bool includeSubFolders, bool includeUnderscoredSubFolders, bool deleteSubFolders)
        {
            CleanDirectory(path, "*.*", includeSubFolders, includeUnderscoredSubFolders, deleteSubFolders, 0);
        }

        [Description("Löscht alle Unterverzeichnisse und Dateien aus einem Verzeichnis")]
        public static void CleanDirectory(string path, bool includeSubFolders, bool includeUnderscoredSubFolders, bool deleteSubFolders, int preservedDays)
        {
            CleanDirectory(path, "*.*", includeSubFolders, includeUnderscoredSubFolders, deleteSubFolders, preservedDays);
        }

        /// <summary>
        /// Löscht alle Unterverzeichnisse und Dateien aus einem Verzeichnis
        /// </summary>
        /// <param name="path">Pfad</param>
        /// <param name="deleteSubFolders">Unterverzeichnisse auch löschen?</param>
        [Description("Löscht alle Unterverzeichnisse und Dateien aus einem Verzeichnis")]
        public static void CleanDirectory(string path, string pattern, bool includeSubFolders, bool includeUnderscoredSubFolders, bool deleteSubFolders, int preservedDays)
        {
            // The public overload validates its input: a null or empty path throws
            // ArgumentNullException, and a missing folder throws DirectoryNotFoundException. The
            // overload below with deleteOnlyEmptySubfolders goes straight to the worker without
            // these checks.
            if (string.IsNullOrEmpty(path))
                throw new ArgumentNullException("path");

            if (!Directory.Exists(path))
                throw new DirectoryNotFoundException(path);

            CleanDirectoryInternal(path, pattern, includeSubFolders, includeUnderscoredSubFolders, deleteSubFolders, false, preservedDays);
        }

        /// <summary>
        /// Löscht alle Unterverzeichnisse und Dateien aus einem Verzeichnis
        /// </summary>
        /// <param name="path"></param>
        [Description("Löscht alle Unterverzeichnisse und Dateien aus einem Verzeichnis")]
        public static void CleanDirectory(string path, string pattern, bool includeSubFolders, bool includeUnderscoredSubFolders, bool deleteSubFolders, bool deleteOnlyEmptySubfolders, int preservedDays)
        {
            CleanDirectoryInternal(path, pattern, includeSubFolders, includeUnderscoredSubFolders, deleteSubFolders, deleteOnlyEmptySubfolders, preservedDays);
        }

        [Description("Löscht alle Unterverzeichnisse und Dateien aus einem Verzeichnis")]
        private static void CleanDirectoryInternal(string path, string pattern, bool includeSubFolders, bool includeUnderscoredSubFolders, bool deleteSubFolders, bool deleteOnlyEmptySubfolders, int preservedDays)
        {
            // Handles the files of this folder first, then recurses into subfolders. Clearing each
            // subfolder before its DeleteDirectory call is what lets the onlyEmpty check succeed
            // once matching files are gone.
            string[] files = FileAndDirSearcher.FindFiles_S_API(path, pattern, false);
            long expiredFileTicks;

            // The cutoff is local midnight today minus preservedDays, converted to UTC ticks. For
            // example, with 7 days, files last written before midnight seven days ago are deleted.
            DateTime dt = DateTime.Today;
            dt = dt.Subtract(TimeSpan.FromDays(preservedDays));
            dt = dt.ToUniversalTime();
            expiredFileTicks = dt.Ticks;

            foreach (string file in files)
            {
                bool deleteFile;

                // With preservedDays 0 or negative, the age test is skipped and every matching
                // file is deleted.
                if (preservedDays > 0)
                {
                    dt = Util.GetDateTime_LastWrite(file);
                    deleteFile = dt.Ticks < expiredFileTicks;
                }
                else
                    deleteFile = true;

                if (deleteFile)
                {
                    // DeleteFile reports failure as false, and that value is ignored here, so
                    // locked files are skipped without stopping the sweep.
                    Util.DeleteFile(file);
                }
            }

            if (includeSubFolders)
            {
                foreach (string dir in Directory.GetDirectories(path))
                {
                    // A folder whose name starts with "_" is neither cleaned nor deleted unless
                    // includeUnderscoredSubFolders is true. Its whole subtree is left alone.
                    if (includeUnderscoredSubFolders || !Util.ExtractFolderName(dir).StartsWith("_"))
                    {
                        CleanDirectoryInternal(dir, pattern, includeSubFolders, includeUnderscoredSubFolders, deleteSubFolders, deleteOnlyEmptySubfolders, preservedDays);

                        if (deleteSubFolders)
                        {
                            // With deleteOnlyEmptySubfolders false, DeleteDirectory removes the
                            // subfolder together with everything still in it, including files that
                            // the pattern or age test kept above.
                            Util.DeleteDirectory(dir, deleteOnlyEmptySubfolders);
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Löscht ein Verzeichnis mit allen Dateien und Unterverzeichnissen
        /// </summary>
        /// <param name="path">Pfad</param>
        [Description("Löscht ein Verzeichnis mit allen Dateien und Unterverzeichnissen")]
        public static void DeleteDirectory(string path)
        {
            // Deletes the folder whatever it contains.
            DeleteDirectory(path, false);
        }

        /// <summary>
        /// Löscht ein Verzeichnis mit allen Dateien und Unterverzeichnissen. Optional nur wenn keine Dateien enthalten sind (auch nicht in Unterverzeichnissen).
        /// </summary>
        /// <param name="path"></param>
        [Description("Löscht ein Verzeichnis mit allen Dateien und Unterverzeichnissen. Optional nur wenn keine Dateien enthalten sind (auch nicht in Unterverzeichnissen).")]
        public static void DeleteDirectory(string path, bool onlyEmpty)
        {
            string[] files = null;

            try
            {
                // AddBS makes the later CleanDirectory and Directory.Delete calls receive a
                // backslash-terminated path.
                path = AddBS(path);

                if (Directory.Exists(path))
                {
                    // In onlyEmpty mode, any file found by the recursive search keeps the folder.
                    // A tree made only of empty subfolders still counts as empty and is deleted.
                    if (onlyEmpty)
                    {
                        files = FileAndDirSearcher.FindFiles_S_API(path, "*.*", true);

                        if (files != null && files.Length > 0)
                            return;
                    }

                    // CleanDirectory removes the files first through DeleteFile, which clears
                    // read-only attributes that would otherwise make the recursive
                    // Directory.Delete fail. Every error is caught below, so the caller gets no
                    // signal.
                    CleanDirectory(path);
                    Directory.Delete(path, true);
                }
            }
            catch
            { }
        }

        /// <summary>
        /// Löscht eine Datei
        /// </summary>
        /// <param name="file"></param>
        /// <returns></returns>
        public static bool DeleteFile(string file)
        {
            // Returns true when the file is gone afterwards or never existed, and false only when
            // an exception occurred.
            try
            {
                if (File.Exists(file))
                {
                    FileAttributes attributes = System.IO.File.GetAttributes(file);

                    // File.Delete refuses read-only files, so the ReadOnly bit is cleared first
                    // while all other attributes are kept.
                    if ((attributes & FileAttributes.ReadOnly) != 0)
                    {
                        attributes = attributes & ~FileAttributes.ReadOnly;
                        System.IO.File.SetAttributes(file, attributes);
                    }

                    System.IO.File.Delete(file);
                }
            }
            catch
            {
                return false;
            }

            return true;
        }

        /// <summary>
        /// Löscht eine Datei mehrere Dateien, liefert true wenn ALLE Dateien gelöscht wurden
        /// </summary>
        /// <param name="file"></param>
        /// <returns></returns>
        public static bool DeleteFiles(IEnumerable<string> files)
        {
            // result records whether any deletion failed and is inverted at the end. Every file is
            // attempted. For three files where the second fails, the method returns false. Null or
            // empty input returns true.
            bool result = false;

            if (files != null && files.Count() > 0)
            {
                foreach (string file in files)
                {
                    result |= !DeleteFile(file);
                }
            }

            return !result;
        }

        public static string EncodeHtml(string text)
        {
            if (string.IsNullOrEmpty(text))
            {
                return "";
            }
            else
            {
                int charValue = 0;
                string encoded = "";

                // HtmlEncode first escapes markup characters such as "<", ">", "&" and quotes, and
                // the loop then turns the remaining non-ASCII characters into numeric entities.
                char[] encodedCharArray = HttpUtility.HtmlEncode(text).ToCharArray();
                // Reserves about 10 % extra capacity on top of the input length for the added
                // entity text.
                StringBuilder final = new StringBuilder(text.Length + (int)(text.Length * 0.1));

                foreach (char c in encodedCharArray)
                {
                    charValue = Convert.ToInt32(c);

                    // After HTML encoding, every character above 127 is written as a decimal
                    // entity, e.g. 'ä' becomes "&#228;", so the output is pure ASCII. Characters
                    // outside the BMP are handled per UTF-16 unit, as two entities.
                    if (charValue > 127)
                        final.AppendFormat("&#{0};", charValue);
                    else
                        final.Append(c);
                }

                encoded = final.ToString();

                // CRLF is replaced before lone LF so that a Windows line break becomes one "<br
                // />" instead of a leftover "\r" followed by a break. A lone CR is left unchanged.
                encoded = encoded.Replace("\r\n", "<br />");
                encoded = encoded.Replace("\n", "<br />");

                return encoded;
            }
        }

        public static bool ExistStringInList(List<string> list, string value, bool ignoreCase)
        {
            // Defaults to comparing without trimming.
            return ExistStringInList(list, value, ignoreCase, false);
        }

        /// <summary>
        /// Prüft ob ein Wert in der übergebenen Liste enthalten ist
        /// </summary>
        /// <param name="list"></param>
        /// <param name="value"></param>
        /// <param name="ignoreCase">Gross-Kleinschreibung ignorieren</param>
        /// <returns></returns>
        public static bool ExistStringInList(List<string> list, string value, bool ignoreCase, bool trimValues)
        {
            return ExistStringInList((IList<string>)list, value, ignoreCase, trimValues);
        }

        /// <summary>
        /// Prüft ob ein Wert in der übergebenen Liste enthalten ist
        /// </summary>
        /// <param name="list"></param>
        /// <param name="value"></param>
        /// <param name="ignoreCase">Gross-Kleinschreibung ignorieren</param>
        /// <returns></returns>
        public static bool ExistStringInList(IList<string> list, string value, bool ignoreCase, bool trimValues)
        {
            bool result = false;

            // A null list returns false. A null value, or a null entry reached during the search,
            // throws inside the try block and also ends as false.
            if (list == null)
                return result;

            try
            {
                if (trimValues)
                {
                    // With trimValues, both the searched value and each list entry are trimmed, so
                    // " abc " matches "abc".
                    value = value.Trim();

                    if (ignoreCase)
                    {
                        // ToLower uses the current culture, so case-insensitive matches follow
                        // that culture's casing rules.
                        result = list.FirstOrDefault(n => n.Trim().ToLower() == value.ToLower()) != null;
                    }
                    else
                    {
                        result = list.FirstOrDefault(n => n.Trim() == value) != null;
                    }
                }
                else
                {
                    if (ignoreCase)
                    {
                        result = list.FirstOrDefault(n => n.ToLower() == value.ToLower()) != null;
                    }
                    else
                    {
                        result = list.FirstOrDefault(n => n == value) != null;
                    }
                }
            }
            catch
            {
            }

            return result;
        }

        /// <summary>
        /// Pfad einer Datei extrahieren
        /// </summary>
        /// <param name="file"></param>
        /// <returns></returns>
        public static string ExtractPath(string file)
        {
            string result = "";

            // The file must not be null, because its Length is read directly. The result keeps the
            // trailing backslash: "C:\a\b.txt" gives "C:\a\". A name without any backslash gives
            // "", and forward slashes are not treated as separators.
            if (file.Length > 0)
            {
                int pos = file.LastIndexOf("\\");

                if (pos != -1)
                    result = Util.Left(file, pos + 1);
            }

            return result;
        }

        /// <summary>
        /// Extension einer Datei extrahieren
        /// </summary>
        /// <param name="file"></param>
        /// <returns></returns>
        public static string ExtractExtension(string file)
        {
            string result = "";

            try
            {
                // GetExtension includes the dot, e.g. "a.tar.gz" gives ".gz". Null, empty or
                // invalid paths give "".
                if (!string.IsNullOrEmpty(file))
                {
                    result = System.IO.Path.GetExtension(file);
                }
            }
            catch
            {
            }

            return result;
        }

        /// <summary>
        /// Dateinamen einer Datei extrahieren
        /// </summary>
        /// <param name="file"></param>
        /// <returns></returns>
        public static string ExtractFileName(string file)
        {
            // Defaults to keeping the extension.
            return ExtractFileName(file, true);
        }

        /// <summary>
        /// Dateinamen einer Datei extrahieren
        /// </summary>
        /// <param name="file"></param>
        /// <returns></returns>
        public static string ExtractFileName(string file, bool withExtension)
        {
            string result = "";

            try
            {
                if (!string.IsNullOrEmpty(file))
                {
                    // With withExtension false, "C:\a\b.txt" gives "b". With true it gives
                    // "b.txt".
                    result = withExtension ? System.IO.Path.GetFileName(file) : System.IO.Path.GetFileNameWithoutExtension(file);
                }
            }
            catch
            {
            }

            return result;
        }

        /// <summary>
        /// Ordnernamen eines Pfads extrahieren
        /// </summary>
        /// <param name="file"></param>
        /// <returns></returns>
        public static string ExtractFolderName(string path)
        {
            string result = "";

            try
            {
                if (!string.IsNullOrEmpty(path))
                {
                    // Trailing backslashes are removed first, so "C:\a\b\" gives "b" instead of an
                    // empty name.
                    result = System.IO.Path.GetFileName(path.TrimEnd('\\'));
                }
            }
            catch
            {
            }

            return result;
        }

        /// <summary>
        /// Liest den Inhalt einer Date in ein Bytearray
        /// </summary>
        /// <param name="fileData"></param>
        /// <param name="file"></param>
        /// <returns></returns>
        public static bool FileData_Read(out byte[] fileData, string file)
        {
            bool result = false;
            fileData = null;

            // A missing file sets fileData to null and returns false. Read errors on an existing
            // file are not caught and reach the caller.
            if (File.Exists(file))
            {
                fileData = File.ReadAllBytes(file);
                result = true;
            }

            return result;
        }

        /// <summary>
        /// Bytearray in eine Datei schreiben
        /// </summary>
        /// <param name="fileData"></param>
        /// <param name="file"></param>
        /// <param name="overwrite"></param>
        /// <returns></returns>
        public static bool FileData_Write(byte[] fileData, string file, bool overwrite)
        {
            bool result = false;

            try
            {
                // An existing file without overwrite returns false and is left untouched. With
                // overwrite it is deleted before writing.
                if (System.IO.File.Exists(file))
                {
                    if (!overwrite)
                        return false;

                    File.Delete(file);
                }

                if (fileData != null)
                {
                    System.IO.File.WriteAllBytes(file, fileData);
                    result = true;
                }
            }
            catch (System.IO.IOException ex)
            {
                // The HRESULT of the IOException is compared with the sharing-violation code named
                // in the comment below.
                var hr = System.Runtime.InteropServices.Marshal.GetHRForException(ex);

                // Sharing violation
                // Beispiel: 
                // with new System.IO.FileStream(..., System.IO.FileAccess.Read) as fs
                // Util.FileData_Write(...)
                if (hr == -2147024864)
                {
                    // On a sharing violation, the write counts as tolerated when the file on disk
                    // already has the same length as the data. The method then returns false
                    // without throwing. Any other error, or a length mismatch, is thrown again.
                    long n1 = Util.GetFileSize(file);
                    long n2 = fileData.Length;

                    if (n1 != n2)
                        throw ex;
                }
                else
                    throw ex;
            }

            return result;
        }

        public static string FixAmpersand(string value)
        {
            // WinForms labels and menus treat "&" as a mnemonic marker, and "&&" displays a
            // literal ampersand: "A & B" becomes "A && B". Null gives "".
            return (value ?? "").Replace("&", "&&");
        }

        /// <summary>
        /// Fokus auf ein Control setzen
        /// </summary>
        /// <param name="control"></param>
        public static void FocusTo(System.Windows.Forms.Control control)
        {
            // Moves focus without selecting any text.
            FocusTo(control, false);
        }

        /// <summary>
        /// Fokus auf ein Control setzen
        /// </summary>
        /// <param name="control"></param>
        public static void FocusTo(System.Windows.Forms.Control control, bool selectText)
        {
            try
            {
                control.Focus();

                // SelectAll is found by reflection, so any control with a public method of that
                // name, such as a text box, gets its content selected. Errors, including a null
                // control, are swallowed.
                if (selectText && control != null)
                {
                    Type typ = control.GetType();
                    System.Reflection.MethodInfo selectAllMethod = typ.GetMethod("SelectAll");

                    if (selectAllMethod != null)
                    {
                        selectAllMethod.Invoke(control, null);
                    }
                }
            }
            catch
            { }
        }

        public static void FocusToNextControl(bool forward)
        {
            System.Windows.Forms.Control control = null;
            // Starts from the native focus handle. FromHandle finds a WinForms control directly;
            // FromChildHandle also finds the WinForms control that contains a foreign child
            // window. With no focused window, nothing happens.
            IntPtr hwnd = NativeMethods.GetFocus();
            System.Windows.Forms.Form parentForm = null;

            System.Diagnostics.Debug.WriteLine("SetFocusToNextControl...");

            if (hwnd != IntPtr.Zero)
            {
                control = System.Windows.Forms.Control.FromHandle(hwnd);

                if (control == null)
                    control = System.Windows.Forms.Control.FromChildHandle(hwnd);

                parentForm = control.FindForm();

                if (parentForm != null)
                {
                    // The three true flags mean: tab stops only, descend into nested containers,
                    // and wrap around from the last control to the first.
                    parentForm.SelectNextControl(control, forward, true, true, true);
                }
            }

            System.Diagnostics.Debug.WriteLine("SetFocusToNextControl...OK");
        }

        /// <summary>
        /// Bytes formatieren
        /// </summary>
        /// <param name="bytes"></param>
        /// <returns></returns>
        public static string FormatBytes(long bytes)
        {
            // Defaults to binary units (1 KB = 1024 bytes) and no rounding up.
            return FormatBytes(bytes, false, false);
        }

        /// <summary>
        /// Bytes formatieren
        /// </summary>
        /// <param name="bytes"></param>
        /// <returns></returns>
        public static string FormatBytes(long bytes, bool useDecimal)
        {
            return FormatBytes(bytes, useDecimal, false);
        }

        /// <summary>
        /// Bytes formatieren
        /// </summary>
        /// <param name="bytes"></param>
        /// <returns></returns>
        public static string FormatBytes(long bytes, bool useDecimal, bool roundup)
        {
            // Chooses the largest unit the value reaches. "##.##" prints up to two decimals in the
            // current culture and drops trailing zeros, e.g. binary 1536 gives 1.5 KB and 2048
            // gives "2 KB". Zero or negative input gives "0 Bytes".
            decimal value = 0;
            string result = "";

            if (useDecimal)
            {
                if (bytes >= 1000000000)
                {
                    // GB
                    bytes = bytes + (roundup ? 1000000 - (bytes % 1000000) : 0);
                    // With roundup, bytes is first raised by the remainder to the next full
                    // million, so in decimal mode both the GB and the MB branch round to whole
                    // megabytes before dividing.
                    value = (decimal)bytes / (decimal)1000000000;
                    result = String.Format("{0:##.##} GB", value);
                }
                else if (bytes >= 1000000)
                {
                    // MB
                    bytes = bytes + (roundup ? 1000000 - (bytes % 1000000) : 0);
                    value = (decimal)bytes / (decimal)1000000;
                    result = String.Format("{0:##.##} MB", value);
                }
                else if (bytes >= 1000)
                {
                    // KB
                    bytes = bytes + (roundup ? 1000 - (bytes % 1000) : 0);
                    value = (decimal)bytes / (decimal)1000;
                    result = String.Format("{0:##.##} KB", value);
                }
                else if (bytes > 0 & bytes < 1000)
                {
                    // Bytes
                    value = (decimal)bytes;
                    // "Byte" is singular only for exactly 1; every other count from 2 to 999 uses
                    // "Bytes".
                    result = String.Format("{0:##.##} {1}", value, value == 1 ? "Byte" : "Bytes");
                }
                else
                {
                    result = "0 Bytes";
                }
            }
            else
            {
                if (bytes >= 1073741824)
                {
                    // GB
                    bytes = bytes + (roundup ? 1073741824 - (bytes % 1073741824) : 0);
                    value = (decimal)bytes / (decimal)1073741824;
                    result = String.Format("{0:##.##} GB", value);
                }
                else if (bytes >= 1048576)
                {
                    // MB
                    bytes = bytes + (roundup ? 1048576 - (bytes % 1048576) : 0);
                    value = (decimal)bytes / (decimal)1048576;
                    result = String.Format("{0:##.##} MB", value);
                }
                else if (bytes >= 1024)
                {
                    // KB
                    bytes = bytes + (roundup ? 1024 - (bytes % 1024) : 0);
                    value = (decimal)bytes / (decimal)1024;
                    result = String.Format("{0:##.##} KB", value);
                }
                else if (bytes > 0 & bytes < 1024)
                {
                    // Bytes
                    value = (decimal)bytes;
                    result = String.Format("{0:##.##} {1}", value, value == 1 ? "Byte" : "Bytes");
                }
                else
                {
                    result = "0 Bytes";
                }
            }

            return result;
        }

        /// <summary>
        /// Wandelt die Anzahl der Sekunden in eine Zeitangabe um (ca. x Tage, y Stunden, z Minuten, etc.)
        /// </summary>
        /// <param name="seconds"></param>
        /// <returns></returns>
        public static string FormatDuration(int seconds)
        {
            // The seconds are turned into a TimeSpan, so values of 60 and above carry into
            // minutes, hours and days.
            return FormatDuration(new TimeSpan(0, 0, seconds));
        }

        /// <summary>
        /// Wandelt die Anzahl der Sekunden in eine Zeitangabe um (ca. x Tage, y Stunden, z Minuten, etc.)
        /// </summary>
        /// <param name="seconds"></param>
        /// <returns></returns>
        public static string FormatDuration(long seconds)
        {
            // The long is cast to int, so the value must fit into an int to keep its meaning.
            return FormatDuration(new TimeSpan(0, 0, (int)seconds));
        }

        /// <summary>
        /// Wandelt die Anzahl der Sekunden in eine Zeitangabe um (ca. x Tage, y Stunden, z Minuten, etc.)
        /// </summary>
        /// <param name="seconds"></param>
        /// <returns></returns>
        public static string FormatDuration(TimeSpan duration)
        {
            string result = "";
            string days = "";
            string hours = "";
            string minutes = "";
            string seconds = "";

            // Zero or negative durations return "".
            if (duration.Ticks <= 0)
            {
                // Keine Angabe möglich, es konnte keine Dauer ermittelt werden
            }
            else
            {
                // Zeitangaben ohne Bruchteile notieren
                days = duration.Days > 0 ? string.Format("{0} {1}", duration.Days, duration.Days == 1 ? "Tag" : "Tage") : "";
                // Once a larger unit is present, every smaller unit is also formatted even when it
                // is zero. So 3600 seconds gives "1 Stunde" and "0 Minuten".
                hours = !string.IsNullOrEmpty(days) || duration.Hours > 0 ? string.Format("{0} {1}", duration.Hours, duration.Hours == 1 ? "Stunde" : "Stunden") : "";
                minutes = !string.IsNullOrEmpty(hours) || duration.Minutes > 0 ? string.Format("{0} {1}", duration.Minutes, duration.Minutes == 1 ? "Minute" : "Minuten") : "";
                seconds = !string.IsNullOrEmpty(minutes) || duration.Seconds > 0 ? string.Format("{0} {1}", duration.Seconds, duration.Seconds == 1 ? "Sekunde" : "Sekunden") : "";

                // At most the three largest units are shown, and seconds are dropped whenever
                // hours are present. For example, 90061 s gives "ca. 1 Tag, 1 Stunde und 1
                // Minute", and 3725 s gives "ca. 1 Stunde und 2 Minuten".
                if (!string.IsNullOrEmpty(days) && !string.IsNullOrEmpty(hours) && !string.IsNullOrEmpty(minutes))
                {
                    result = string.Format("ca. {0}, {1} und {2}", days, hours, minutes);
                }
                else if (!string.IsNullOrEmpty(hours) && !string.IsNullOrEmpty(minutes))
                {
                    result = string.Format("ca. {0} und {1}", hours, minutes);
                }
                else if (!string.IsNullOrEmpty(minutes) && !string.IsNullOrEmpty(seconds))
                {
                    result = string.Format("ca. {0} und {1}", minutes, seconds);
                }
                else if (!string.IsNullOrEmpty(seconds))
                {
                    // Used for durations under one minute, e.g. 45 seconds gives "ca. 45
                    // Sekunden".
                    result = string.Format("ca. {0}", seconds);
                }
                else
                {
                    // Reached for positive durations under one second, which are shown as one
                    // second.
                    result = "ca. 1 Sekunde";
                }
            }

            return !string.IsNullOrEmpty(result) ? result.Trim() : "";
        }

        /// <summary>
        /// Datum und Uhrzeit formatieren und anzeigen
        /// </summary>
        /// <returns></returns>
        public static string FormatDateTime(DateTime date, string minDateValue)
        {
            // An empty format selects the default short date plus short time.
            return FormatDateTime(date, "", minDateValue);
        }

        /// <summary>
        /// Datum und Uhrzeit formatieren und anzeigen
        /// </summary>
        /// <returns></returns>
        public static string FormatDateTime(DateTime date, string format, string minDateValue)
        {
            // DateTime.MinValue and the fixed lower-bound date checked here both count as "no
            // date" and return minDateValue instead of text.
            if (date != DateTime.MinValue && date != new DateTime(1753, 1, 1, 0, 0, 0))
            {
                if (!string.IsNullOrEmpty(format))
                {
                    return date.ToString(format);
                }
                else
                {
                    // Short date and short time follow the current culture and are joined by a
                    // single space.
                    return date.ToShortDateString() + " " + date.ToShortTimeString();
                }
            }
            else
            {
                return minDateValue;
            }
        }

        public static string FromBase64(string base64String)
        {
            // Defaults to throwing on invalid input.
            return FromBase64(base64String, true);
        }

        public static string FromBase64(string base64String, bool throwOnError)
        {
            string result = "";

            try
            {
                // The Base64 input is decoded and the resulting bytes are read as UTF-8, so
                // ToBase64 and FromBase64 round-trip any string. Invalid or null input throws a
                // FormatException or ArgumentNullException, or yields "" when throwOnError is
                // false.
                result = Encoding.UTF8.GetString(Convert.FromBase64String(base64String));
            }
            catch
            {
                if (throwOnError)
                {
                    throw;
                }
            }

            return result;
        }

        public static System.IO.Stream FromBase64Stream(System.IO.Stream source)
        {
            if (source == null)
                throw new ArgumentNullException("Source stream invalid (null)");

            MemoryStream ms = new MemoryStream();

            // The default FromBase64Transform ignores whitespace, so line-wrapped Base64 decodes
            // too. The whole decoded content is collected in memory.
            using (ICryptoTransform base64Transform = new FromBase64Transform())
            {
                CryptoStream cs = new CryptoStream(source, base64Transform, CryptoStreamMode.Read);
                cs.CopyTo(ms);
            }

            // The returned stream is rewound to position 0 so the caller can read it from the
            // start.
            ms.Position = 0;

            return ms;
        }

        /// <summary>
        /// Erstellt einem MemoryStream aus einem Text
        /// </summary>
        /// <param name="s"></param>
        /// <returns></returns>
        public static MemoryStream GenerateStreamFromString(string s, Encoding encoding)
        {
            MemoryStream stream = new MemoryStream();
            // The writer is flushed but not disposed, because disposing it would also close the
            // MemoryStream being returned. For encodings with a preamble, such as Encoding.UTF8,
            // the byte-order mark is written at the start of the stream.
            StreamWriter writer = new StreamWriter(stream, encoding);

            writer.Write(s);
            writer.Flush();

            stream.Position = 0;

            return stream;
        }

        public static long GetAvailableFreeSpace(string path)
        {
            // Null or empty input returns 0 without creating a DriveInfo.
            if (string.IsNullOrEmpty(path))
                return 0;

            System.IO.DriveInfo dirInfo = new System.IO.DriveInfo(path);

            // AvailableFreeSpace takes disk quotas into account, so it can be smaller than the
            // drive's total free space.
            return dirInfo.AvailableFreeSpace;
        }

        /// <summary>
        /// Erstelldatum einer Datei ermitteln
        /// </summary>
        /// <param name="file"></param>
        /// <returns></returns>
        public static DateTime GetDateTime_Creation(string fileOrPath)
        {
            return DateTimeHelper.AdjustUTC(System.IO.File.GetCreationTimeUtc(fileOrPath));
        }

        /// <summary>
        /// Letztes Änderungsdatum einer Datei ermitteln
        /// </summary>
        /// <param name="file"></param>
        /// <returns></returns>
        public static DateTime GetDateTime_LastWrite(string fileOrPath)
        {
            return DateTimeHelper.AdjustUTC(System.IO.File.GetLastWriteTimeUtc(fileOrPath));
        }

        /// <summary>
        /// Letztes Zugriff-Datum einer Datei ermitteln
        /// </summary>
        /// <param name="file"></param>
        /// <returns></returns>
        public static DateTime GetDateTime_LastAccess(string fileOrPath)
        {
            return DateTimeHelper.AdjustUTC(System.IO.File.GetLastAccessTimeUtc(fileOrPath));
        }

        public static string GetDLLVersionString()
        {
            string version = "0.0.0.0";

            try
            {
                System.Reflection.Assembly assembly = System.Reflection.Assembly.GetExecutingAssembly();
                System.Diagnostics.FileVersionInfo fileInfo = System.Diagnostics.FileVersionInfo.GetVersionInfo(assembly.Location);

                version = fileInfo.FileVersion;
            }
            catch
            { }

            return version;
        }

        public static string GetExceptionText(Exception exception)
        {
            string result = "";
            // For an AggregateException the text is its message, a blank line, and then one line
            // per flattened inner exception, so nested aggregates are expanded.
            AggregateException aggex = exception as AggregateException;
            ReadOnlyCollection<Exception> exceptions = null;

            if (aggex != null)
            {
                result = aggex.Message ?? "";
                exceptions = aggex.Flatten().InnerExceptions;

                if (exceptions != null && exceptions.Count > 0)
                {
                    result += "\r\n";

                    foreach (Exception x in exceptions)
                    {
                        result = result + "\r\n" + x.Message;
                    }
                }
            }
            else if (exception != null)
            {
                // For any other exception, only the message and the message of its first inner
                // exception are included. Deeper inner exceptions are left out. A null exception
                // gives "".
                result = exception.Message;

                if (exception.InnerException != null)
                {
                    result = result + "\r\n\r\n" + exception.InnerException.Message;
                }
            }

            return result;
        }

        public static List<Exception> GetAllExceptions(Exception ex)
        {
            List<Exception> exs = new List<Exception>();

            // The AggregateException itself is not included; only its direct inner exceptions are.
            if (ex is AggregateException)
            {
                exs.AddRange((ex as AggregateException).InnerExceptions);
            }
            else
            {
                exs.Add(ex);
            }

            // Inner chains are collected recursively and appended after the top-level list. For
            // Aggregate[A (inner B), C], the result is [A, C, B].
            var fromInner = exs
                .Where(i => i.InnerException != null)
                .SelectMany(i => GetAllExceptions(i.InnerException)).ToList();

            exs.AddRange(fromInner);

            return exs;
        }

        /// <summary>
        /// The three Obsolete members below pass true for error, so any call fails to compile.
        /// Their bodies match GetDateTime_Creation, GetDateTime_LastWrite and CalculateFileHash.
        /// </summary>
        [Obsolete("Bitte die neue Methode 'GetDateTime_Creation' verwenden", true)]
        public static DateTime GetFileDateTime_Creation(string file)
        {
            return DateTimeHelper.AdjustUTC(System.IO.File.GetCreationTimeUtc(file));
        }

        [Obsolete("Bitte die neue Methode 'GetDateTime_LastWrite' verwenden", true)]
        public static DateTime GetFileDateTime_LastWrite(string file)
        {
            return DateTimeHelper.AdjustUTC(System.IO.File.GetLastWriteTimeUtc(file));
        }

        [Obsolete("Bitte CalculateFileHash verwenden", true)]
        public static string GetFileHash(string file, HashType type)
        {
            return CalculateFileHash(file, type);
        }

        public static string GetFileProductVersionString(string file)
        {
            string version = "0.0.0.0";

            try
            {
                System.Diagnostics.FileVersionInfo fileInfo = System.Diagnostics.FileVersionInfo.GetVersionInfo(file);

                if (fileInfo.ProductVersion != null)
                {
                    version = fileInfo.ProductVersion;
                }
            }
            catch
            { }

            return version;
        }

        public static string GetFileVersionString(string file)
        {
            string version = "0.0.0.0";

            try
            {
                System.Diagnostics.FileVersionInfo fileInfo = System.Diagnostics.FileVersionInfo.GetVersionInfo(file);

                if (fileInfo.FileVersion != null)
                {
                    version = fileInfo.FileVersion;
                }
            }
            catch
            { }

            return version;
        }

        /// <summary>
        /// Gibt die Größe der Datei(en) in Bytes zurück (bei einem Fehler < 0)
        /// </summary>
        /// <param name="file"></param>
        /// <returns></returns>
        public static Int64 GetFileSize(List<string> files)
        {
            // Sizes are added up per file, and missing files count as 0. Null or empty lists give
            // 0, and an exception makes the whole result -1.
            Int64 result = 0;

            if (files == null || files.Count == 0)
                return 0;

            try
            {
                foreach (string file in files)
                {
                    result += GetFileSize(file);
                }
            }
            catch
            {
                result = -1;
            }

            return result;
        }

        /// <summary>
        /// Gibt die Größe der Datei in Bytes zurück
        /// </summary>
        /// <param name="file"></param>
        /// <returns></returns>
        public static Int64 GetFileSize(string file)
        {
            // A missing file and an empty file both give 0, so the two cannot be told apart here.
            if (string.IsNullOrEmpty(file) || !File.Exists(file))
                return 0;

            System.IO.FileInfo fi = new System.IO.FileInfo(file);

            return fi.Length;
        }

        public static string GetKnownFolderPath(KnownFolder folder)
        {
            string result = "";
            // The folder's GUID comes from EnumHelper.GetEnumDescription. An empty description
            // gives Guid.Empty and "" without any native call. Text that is not in GUID format
            // throws from the Guid constructor.
            string folderID = EnumHelper.GetEnumDescription(folder);
            Guid folderGuid = !string.IsNullOrEmpty(folderID) ? new Guid(folderID) : Guid.Empty;

            if (folderGuid != Guid.Empty)
            {
                // Flags 0 and a zero token handle are passed. The path is made
                // backslash-terminated like every other folder result in this class.
                result = Util.AddBS(NativeMethods.SHGetKnownFolderPath(folderGuid, 0, IntPtr.Zero));
            }

            return result;
        }

        public static string GetKnownFolderPath(Environment.SpecialFolder folder)
        {
            // For a special folder that does not exist on this system, GetFolderPath returns "",
            // and AddBS keeps it as "".
            return Util.AddBS(Environment.GetFolderPath(folder));
        }

        /// <summary>
        /// Ermittelt den nächsten Wert in einem Array von exakten Werten
        /// </summary>
        /// <param name="value"></param>
        /// <returns></returns>
        public static float GetNextValue(float value, float[] possibleValues, bool downwards)
        {
            // possibleValues must be sorted ascending, because Array.BinarySearch is used. With
            // {1, 2, 4, 8}: 3 gives 4 upward and 2 downward, 4 gives 8 upward and 2 downward, and
            // 8 upward stays 8. Null or empty arrays return 0.
            float nextValue = 0;
            int index = -1;

            if (possibleValues == null || possibleValues.Length == 0)
            {
                return 0;
            }

            // Wert außerhalb des Array?
            if (value < possibleValues[0])
            {
                // Values outside the range snap to the nearest end regardless of direction: 0.5
                // gives 1, and 9 gives 8.
                index = 0;
            }
            else if (value > possibleValues[possibleValues.Length - 1])
            {
                index = possibleValues.Length - 1;
            }
            else
            {
                // Exakter Treffer?
                index = Array.BinarySearch(possibleValues, value);

                if (index < 0)
                {
                    // Kein exakter Treffer, der Index des nächstgrößeren Werts ergibt sich aus dem Komplement,
                    // die Arraygrenzen wurden oben bereits überprüft
                    index = downwards ? ~index - 1 : ~index;
                }
                else
                {
                    // Exakter Treffer, je nach 'downwards' einen hoch oder runterzählen
                    index = downwards ? Math.Max(index = index - 1, 0) : Math.Min(index = index + 1, possibleValues.Length - 1);
                }
            }

            nextValue = possibleValues[index];

            return nextValue;
        }

        /// <summary>
        /// Liefert eine Pseudo-Zufallszahl zwischen den übergebenen Grenzen
        /// </summary>
        /// <param name="min"></param>
        /// <param name="max"></param>
        /// <returns></returns>
        public static int GetRandom(int min, int max)
        {
            // Seeded from the current millisecond. The 2 ms pause moves the clock on before a
            // following call creates its own generator, so back-to-back calls do not share a seed.
            System.Random rnd = new Random(DateTime.Now.Millisecond);

            Thread.Sleep(2);

            // max + 1 makes the upper bound inclusive: GetRandom(1, 6) returns 1 to 6.
            return rnd.Next(min, max + 1);
        }

        /// <summary>
        /// Liefert einen Pseudo-Zufall-Datum/Zeitwert zwischen den übergebenen Grenzen
        /// </summary>
        public static DateTime GetRandomDateTime(DateTime minDate, DateTime maxDate)
        {
            System.Random rnd = new Random(DateTime.Now.Millisecond);
            // The result is minDate plus a random fraction of the span, so it lies in [minDate,
            // maxDate). If maxDate is earlier, the negative span places the result between maxDate
            // and minDate.
            TimeSpan v = new TimeSpan(maxDate.Ticks - minDate.Ticks);

            return minDate + new TimeSpan((long)(v.Ticks * rnd.NextDouble()));
        }

        /// <summary>
        /// Ermittelt eine zufällige Datei aus einem Pfad (inkl. zufälliger Auswahl des Unterordners, sofern vorhanden)
        /// </summary>
        /// <param name="path"></param>
        /// <returns></returns>
        public static string GetRandomFile(string path)
        {
            string result = "";

            path = Util.AddBS(path);

            if (!Directory.Exists(path))
                return "";

            // Unterordner einbeziehen, wir ermitteln erst eine Datei
            List<System.IO.FileInfo> files = FileAndDirSearcher.FindFiles(path, "*.*", false);

            if (files != null && files.Count > 0)
            {
                int min = 0;
                int max = files.Count - 1;
                int rnd = Util.GetRandom(min, max);

                result = files[rnd].FullName;

                System.Diagnostics.Debug.WriteLine(result);
            }

            return result;
        }

        public static string GetRandomString(int length, bool includeSpecialCharacters, bool includeNumbers)
        {
            string result = "";

            for (int i = 1; i <= length; i++)
            {
                // Every character costs at least 2 ms of sleep, so a 100-character string takes at
                // least about 200 ms. A length of 0 or less gives "".
                Thread.Sleep(2);

                result += Util.GetRandomChar(includeSpecialCharacters, includeNumbers).ToString();
            }

            return result;
        }

        public static char GetRandomChar(bool includeSpecialCharacters, bool includeNumbers)
        {
            bool isOk = true;
            int value = 0;

            // Character codes are drawn as ASCII values. With both flags, 33 to 122 is used ('!'
            // to 'z'); the upper bound 123 is exclusive.
            if (includeNumbers & includeSpecialCharacters)
            {
                value = GetSecureRandom(33, 123);
            }
            else
            {
                if (includeNumbers)
                {
                    // Zahlen berücksichtigen (kleine Wahrscheinlichkeitsberechnung)
                    while (isOk)
                    {
                        // Draws from 48 to 122 and rejects 58 to 64 (':' to '@'). The result is a
                        // digit, an uppercase letter, one of the characters 91 to 96, or a
                        // lowercase letter.
                        value = GetSecureRandom(48, 123);
                        isOk = (value >= 58 && value <= 64);
                    }
                }
                else if (includeSpecialCharacters)
                {
                    // Zahlen nicht einbeziehen (kleine Wahrscheinlichkeitsberechnung)
                    while (isOk)
                    {
                        // Draws from 33 to 122 and rejects only the digits 48 to 57, so letters
                        // and punctuation remain.
                        value = GetSecureRandom(33, 123);
                        isOk = (value >= 48 && value <= 57);
                    }
                }
                else
                {
                    while (isOk)
                    {
                        // Draws from 65 to 122 and rejects 91 to 96, which leaves only A–Z and
                        // a–z.
                        value = GetSecureRandom(65, 123);
                        isOk = (value >= 91 && value <= 96);
                    }
                }
            }

            return Convert.ToChar(char.ConvertFromUtf32(value));
        }

        /// <summary>
        /// Liefert eine kryptographisch sichere Zufallszahl (minValue inklusive, maxValue exklusive)
        /// </summary>
        /// <param name="minValue"></param>
        /// <param name="maxValue"></param>
        /// <returns></returns>
        private static int GetSecureRandom(int minValue, int maxValue)
        {
            // Uses four bytes from the system's cryptographic generator, with a new generator
            // created and disposed on each call.
            byte[] data = new byte[4];

            using (RandomNumberGenerator rng = RandomNumberGenerator.Create())
            {
                rng.GetBytes(data);
            }

            // Maps the 32-bit value into the range by modulo. For (33, 123), range is 90, so the
            // result is 33 + (value % 90), i.e. 33 to 122. maxValue must be greater than minValue,
            // because a range of 0 divides by zero.
            uint range = (uint)(maxValue - minValue);

            return minValue + (int)(BitConverter.ToUInt32(data, 0) % range);
        }

        /// <summary>
        /// Liefert einen Resource-Stream einer Assembly (oder null, wenn die Resource nicht gefunden wurde)
        /// </summary>
        /// <param name="assembly"></param>
        /// <param name="resourceName"></param>
        /// <returns></returns>
        public static System.IO.Stream GetResourceStream(Assembly assembly, string resourceName)
        {
            System.IO.Stream result = null;

            try
            {
                // The name is compared with every manifest resource name, ignoring case. If none
                // matches, null is returned. Errors are logged and also give null.
                string[] res = assembly.GetManifestResourceNames();

                for (int i = 0; i < res.Length; i++)
                {
                    // Prüfen ob der Name stimmt
                    if (res[i].Equals(resourceName, StringComparison.OrdinalIgnoreCase))
                    {
                        result = assembly.GetManifestResourceStream(resourceName);
                    }
                }
            }
            catch (Exception exc)
            {
                Util.WriteLog("Fehler beim Laden einer Resource (" + resourceName + "): " + exc.Message);
            }

            return result;
        }

        /// <summary>
        /// Liest einen eingebetteten Text (oder null, falls die Resource nicht gefunden wurde)
        /// </summary>
        /// <param name="assembly"></param>
        /// <param name="resourceName"></param>
        /// <returns></returns>
        public static string GetResourceText(Assembly assembly, string resourceName)
        {
            string[] resources = assembly.GetManifestResourceNames();

            for (int i = 0; i < resources.Length; i++)
            {
                // Matches ignoring case, then opens the resource using its stored name, so the
                // caller's casing does not matter. The text is read with StreamReader's default
                // UTF-8 decoding, which also detects a byte-order mark.
                if (string.Compare(resourceName, resources[i], StringComparison.OrdinalIgnoreCase) == 0)
                {
                    using (System.IO.StreamReader sr = new System.IO.StreamReader(assembly.GetManifestResourceStream(resources[i])))
                    {
                        if (sr != null)
                        {
                            return sr.ReadToEnd();
                        }
                    }
                }
            }

            return null;
        }

        /// <summary>
        /// Liefert einen Restricted-Extension von einer Extension
        /// </summary>
        /// <returns></returns>
        public static FileExtensionInfo GetRestrictedExtension(string extension)
        {
            if (string.IsNullOrEmpty(extension))
                return null;

            // Adds the leading dot if missing, and the comparison below ignores case, so "exe",
            // ".exe" and ".EXE" all find the same entry. No match gives null.
            if (!extension.StartsWith("."))
                extension = "." + extension;

            List<FileExtensionInfo> restrictedExtInfos = Util.GetRestrictedExtensionInfos();

            return restrictedExtInfos.Find(delegate (FileExtensionInfo extInfo)
            {
                return extInfo.Extension.ToLower() == extension.ToLower();
            });
        }

        /// <summary>
        /// Liefert eine Liste aller Blockierten Dateierweiterungen
        /// </summary>
        /// <returns></returns>
        public static List<FileExtensionInfo> GetRestrictedExtensionInfos()
        {
            // The list is built on the first call and cached in the static field. Every later call
            // returns that same instance.
            if (_restrictedExtensions == null)
            {
                _restrictedExtensions = new List<FileExtensionInfo>();
                _restrictedExtensions.Add(new FileExtensionInfo(".ade", "Access Project Extension (Microsoft)"));
                _restrictedExtensions.Add(new FileExtensionInfo(".adp", "Access Project (Microsoft)"));
                _restrictedExtensions.Add(new FileExtensionInfo(".app", "Executable Application"));
                _restrictedExtensions.Add(new FileExtensionInfo(".asp", "Active Server Page"));
                _restrictedExtensions.Add(new FileExtensionInfo(".bas", "BASIC Source Code"));
                _restrictedExtensions.Add(new FileExtensionInfo(".bat", "Batch Processing"));
                _restrictedExtensions.Add(new FileExtensionInfo(".cer", "Internet Security Certificate File"));
                _restrictedExtensions.Add(new FileExtensionInfo(".chm", "Compiled HTML Help"));
                _restrictedExtensions.Add(new FileExtensionInfo(".cmd", "DOS CP/M Command File, Command File for Windows NT"));
                _restrictedExtensions.Add(new FileExtensionInfo(".com", "Command"));
                _restrictedExtensions.Add(new FileExtensionInfo(".cpl", "Windows Control Panel Extension (Microsoft)"));
                _restrictedExtensions.Add(new FileExtensionInfo(".crt", "Certificate File"));
                _restrictedExtensions.Add(new FileExtensionInfo(".csh", "csh Script"));
                _restrictedExtensions.Add(new FileExtensionInfo(".exe", "Executable File"));
                _restrictedExtensions.Add(new FileExtensionInfo(".fxp", "FoxPro Compiled Source (Microsoft)"));
                _restrictedExtensions.Add(new FileExtensionInfo(".hlp", "Windows Help File"));
                _restrictedExtensions.Add(new FileExtensionInfo(".hta", "Hypertext Application"));
                _restrictedExtensions.Add(new FileExtensionInfo(".inf", "Information or Setup File"));
                _restrictedExtensions.Add(new FileExtensionInfo(".ins", "IIS Internet Communications Settings (Microsoft)"));
                _restrictedExtensions.Add(new FileExtensionInfo(".isp", "IIS Internet Service Provider Settings (Microsoft)"));
                _restrictedExtensions.Add(new FileExtensionInfo(".its", "Internet Document Set, Internation Translation"));
                _restrictedExtensions.Add(new FileExtensionInfo(".js", "JavaScript Source Code"));
                _restrictedExtensions.Add(new FileExtensionInfo(".jse", "JScript Encoded Script File"));
                _restrictedExtensions.Add(new FileExtensionInfo(".ksh", "UNIX Shell Script"));
                _restrictedExtensions.Add(new FileExtensionInfo(".lnk", "Windows Shortcut File"));
                _restrictedExtensions.Add(new FileExtensionInfo(".mad", "Access Module Shortcut (Microsoft)"));
                _restrictedExtensions.Add(new FileExtensionInfo(".maf", "Access (Microsoft)"));
                _restrictedExtensions.Add(new FileExtensionInfo(".mag", "Access Diagram Shortcut (Microsoft)"));
                _restrictedExtensions.Add(new FileExtensionInfo(".mam", "Access Macro Shortcut (Microsoft)"));
                _restrictedExtensions.Add(new FileExtensionInfo(".maq", "Access Query Shortcut (Microsoft)"));
                _restrictedExtensions.Add(new FileExtensionInfo(".mar", "Access Report Shortcut (Microsoft)"));
                _restrictedExtensions.Add(new FileExtensionInfo(".mas", "Access Stored Procedures (Microsoft)"));
                _restrictedExtensions.Add(new FileExtensionInfo(".mat", "Access Table Shortcut (Microsoft)"));
                _restrictedExtensions.Add(new FileExtensionInfo(".mau", "Media Attachment Unit"));
                _restrictedExtensions.Add(new FileExtensionInfo(".mav", "Access View Shortcut (Microsoft)"));
                _restrictedExtensions.Add(new FileExtensionInfo(".maw", "Access Data Access Page (Microsoft)"));
                _restrictedExtensions.Add(new FileExtensionInfo(".mda", "Access Add-in (Microsoft), MDA Access 2 Workgroup (Microsoft)"));
                _restrictedExtensions.Add(new FileExtensionInfo(".mdb", "Access Application (Microsoft), MDB Access Database (Microsoft)"));
                _restrictedExtensions.Add(new FileExtensionInfo(".mde", "Access MDE Database File (Microsoft)"));
                _restrictedExtensions.Add(new FileExtensionInfo(".mdt", "Access Add-in Data (Microsoft)"));
                _restrictedExtensions.Add(new FileExtensionInfo(".mdw", "Access Workgroup Information (Microsoft)"));
                _restrictedExtensions.Add(new FileExtensionInfo(".mdz", "Access Wizard Template (Microsoft)"));
                _restrictedExtensions.Add(new FileExtensionInfo(".msc", "Microsoft Management Console Snap-in Control File (Microsoft)"));
                _restrictedExtensions.Add(new FileExtensionInfo(".msi", "Windows Installer File (Microsoft)"));
                _restrictedExtensions.Add(new FileExtensionInfo(".msp", "Windows Installer Patch"));
                _restrictedExtensions.Add(new FileExtensionInfo(".mst", "Windows SDK Setup Transform Script"));
                _restrictedExtensions.Add(new FileExtensionInfo(".ops", "Office Profile Settings File"));
                _restrictedExtensions.Add(new FileExtensionInfo(".pcd", "Visual Test (Microsoft)"));
                _restrictedExtensions.Add(new FileExtensionInfo(".pif", "Windows Program Information File (Microsoft)"));
                _restrictedExtensions.Add(new FileExtensionInfo(".prf", "Windows System File"));
                _restrictedExtensions.Add(new FileExtensionInfo(".prg", "Program File"));
                _restrictedExtensions.Add(new FileExtensionInfo(".pst", "MS Exchange Address Book File, Outlook Personal Folder File (Microsoft)"));
                _restrictedExtensions.Add(new FileExtensionInfo(".reg", "Registration Information/Key for W95/98, Registry Data File"));
                _restrictedExtensions.Add(new FileExtensionInfo(".scf", "Windows Explorer Command"));
                _restrictedExtensions.Add(new FileExtensionInfo(".scr", "Windows Screen Saver"));
                _restrictedExtensions.Add(new FileExtensionInfo(".sct", "Windows Script Component, Foxpro Screen (Microsoft)"));
                _restrictedExtensions.Add(new FileExtensionInfo(".shb", "Windows Shortcut into a Document"));
                _restrictedExtensions.Add(new FileExtensionInfo(".shs", "Shell Scrap Object File"));
                _restrictedExtensions.Add(new FileExtensionInfo(".tmp", "Temporary File/Folder"));
                _restrictedExtensions.Add(new FileExtensionInfo(".url", "Internet Location"));
                _restrictedExtensions.Add(new FileExtensionInfo(".vb", "VBScript File or Any VisualBasic Source"));
                _restrictedExtensions.Add(new FileExtensionInfo(".vbe", "VBScript Encoded Script File"));
                _restrictedExtensions.Add(new FileExtensionInfo(".vbs", "VBScript Script File, Visual Basic for Applications Script"));
                _restrictedExtensions.Add(new FileExtensionInfo(".vsmacros", "Visual Studio .NET Binary-based Macro Project (Microsoft)"));
                _restrictedExtensions.Add(new FileExtensionInfo(".vss", "Visio Stencil (Microsoft)"));
                _restrictedExtensions.Add(new FileExtensionInfo(".vst", "Visio Template (Microsoft)"));
                _restrictedExtensions.Add(new FileExtensionInfo(".vsw", "Visio Workspace File (Microsoft)"));
                _restrictedExtensions.Add(new FileExtensionInfo(".ws", "Windows Script File"));
                _restrictedExtensions.Add(new FileExtensionInfo(".wsc", "Windows Script Component"));
                _restrictedExtensions.Add(new FileExtensionInfo(".wsf", "Windows Script File"));
                _restrictedExtensions.Add(new FileExtensionInfo(".wsh", "Windows Script Host Settings File"));
            }

            return _restrictedExtensions;
        }

        public static List<DirectoryInfo> GetSubDirectories(string path)
        {
            return GetSubDirectories(new DirectoryInfo(path));
        }

        public static List<DirectoryInfo> GetSubDirectories(DirectoryInfo directoryInfo)
        {
            try
            {
                // Returns the direct children only. A missing folder or any error, such as denied
                // access, gives an empty list instead of an exception.
                if (directoryInfo == null || !directoryInfo.Exists)
                    return new List<DirectoryInfo>();

                return new List<DirectoryInfo>(directoryInfo.GetDirectories());
            }
            catch
            {
                return new List<DirectoryInfo>();
            }
        }

        public static string GetTempDirectory()
        {
            return GetTempDirectory("", false);
        }

        public static string GetTempDirectory(string tempSubDirectory, bool createTempSubDirectory)
        {
            // The temp path is made backslash-terminated, and an optional subfolder is appended
            // the same way. For example, ("SELVOLIO\Log\", true) gives "<temp>\SELVOLIO\Log\".
            string tempDirectory = Util.AddBS(Path.GetTempPath());

            if (!string.IsNullOrEmpty(tempSubDirectory))
                tempDirectory += Util.AddBS(tempSubDirectory);

            if (createTempSubDirectory)
            {
                Util.CreateDirectory(tempDirectory);
            }

            // When creation was requested but the folder still does not exist, "" is returned.
            // Without that request, the path is returned whether it exists or not.
            return createTempSubDirectory && !Directory.Exists(tempDirectory) ? "" : tempDirectory;
        }

        public static string GetTempFileName(string path)
        {
            string f = Util.AddBS(path);
            string n = "";
            string result = "";

            while (File.Exists(n = string.Format("{0}{1}", f, result = Path.GetRandomFileName()))) ;

            return result;
        }

        public static string GetUNCPath(string originalPath)
        {
            // The buffer holds 1024 characters, and size passes that capacity to the native call.
            StringBuilder sb = new StringBuilder(1024);
            int size = sb.Capacity;

            // look for the {LETTER}: combination ...
            if (originalPath.Length >= 2 && originalPath[1] == ':')
            {
                // don't use char.IsLetter here - as that can be misleading
                // the only valid drive letters are a-z && A-Z.
                char driveLetter = originalPath[0];
                
                if ((driveLetter >= 'A' && driveLetter <= 'Z') || (driveLetter >= 'a' && driveLetter <= 'z'))
                {
                    // Only the drive part such as "Z:" is looked up. A non-zero result, as for a
                    // local drive, leads to the final return of the unchanged input.
                    int error = NativeMethods.WNetGetConnection(originalPath.Substring(0, 2), sb, ref size);
                    
                    if (error == 0)
                    {
                        DirectoryInfo dir = new DirectoryInfo(originalPath);

                        // The path below the drive root is appended to the share name. For
                        // example, with Z: mapped to \\host\share, "Z:\data\a.txt" gives
                        // "data\a.txt" and then "\\host\share\data\a.txt".
                        string path = Path.GetFullPath(originalPath).Substring(Path.GetPathRoot(originalPath).Length);
                        return Path.Combine(sb.ToString().TrimEnd(), path);
                    }
                }
            }

            return originalPath;
        }

        /// <summary>
        /// Liefert unter Berücksichtigung des Pfads einen noch verfügbaren Dateinamen
        /// Die Satz-Endung (z.B. 3GP.VOTEXT) wird beachtet und berücksichtigt (einbezogen)
        /// </summary>
        public static string GetUniqueFileName(string path, string fileName)
        {
            // Only the last extension is split off, so "x.3gp.votext" keeps "x.3gp" as the base.
            // Candidates then become "x.3gp.1.votext", "x.3gp.2.votext" and so on.
            string originalName = System.IO.Path.GetFileNameWithoutExtension(fileName);
            string extension = System.IO.Path.GetExtension(fileName);
            string newName = originalName + extension;
            int i = 1;

            // Pfad zusammensetzen
            path = Util.AddBS(path);

            // Verzeichnis nicht vorhanden, benötigte Dateinamen können verwendet werden
            if (!Directory.Exists(path))
                return newName;

            // Gibt es den Dateinamen mit Satzendung? Nein, bereits fertig!
            if (originalName.Length > 0)
            {
                // The counter starts at 1 and increases until a free name is found. If "a.txt" and
                // "a.1.txt" exist, the result is "a.2.txt".
                while (File.Exists(path + newName))
                {
                    newName = string.Format("{0}.{1}{2}", originalName, i++, extension);
                }
            }

            return newName;
        }

        /// <summary>
        /// Liefert unter Berücksichtigung des Pfads einen noch verfügbaren Dateinamen
        /// Die Satz-Endung (z.B. 3GP.VOTEXT) wird beachtet und berücksichtigt (einbezogen)
        /// </summary>
        public static string GetUniqueFileName(string path, string fileNameFormat, string counterFormat)
        {
            // fileNameFormat must contain a {0} placeholder for the counter. The first candidate
            // fills it with "".
            string fileName = string.Format(fileNameFormat, string.Empty);
            string originalName = System.IO.Path.GetFileNameWithoutExtension(fileName);
            string extension = System.IO.Path.GetExtension(fileName);
            string newName = originalName + extension;
            int i = 1;

            // Pfad zusammensetzen
            path = Util.AddBS(path);

            // Verzeichnis nicht vorhanden, benötigte Dateinamen können verwendet werden
            if (!Directory.Exists(path))
                return newName;

            // Gibt es den Dateinamen mit Satzendung? Nein, bereits fertig!
            if (originalName.Length > 0)
            {
                while (File.Exists(path + newName))
                {
                    // The counter text is formatted with counterFormat and placed into the name.
                    // With "rec{0}.wav" and "_{0}", the candidates are "rec.wav", "rec_1.wav",
                    // "rec_2.wav" and so on.
                    newName = string.Format(fileNameFormat, string.Format(counterFormat, i++.ToString()));
                }
            }

            return newName;
        }

        public static int GetWindows_ScalingFactor()
        {
            int result = 0;

            // A hidden form is created only to obtain a Graphics object. The form is never shown
            // and is disposed together with the Graphics.
            using (Form f = new Form())
            {
                f.AutoScaleMode = AutoScaleMode.Dpi;

                using (Graphics graph = f.CreateGraphics())
                {
                    // 96 DPI counts as 100 %, so 120 DPI gives 125 and 144 DPI gives 150.
                    // Fractions are cut off by the int cast.
                    float v = graph.DpiY / 96f;

                    result = (int)(v * 100f);
                }
            }

            return result;
        }

        #region "IsBitSet"
        /// <summary>
        /// "Flags" auf ein Bit (z.B. in einem Enum) überprüfen
        /// </summary>
        /// <param name="flags"></param>
        /// <param name="flag"></param>
        /// <returns></returns>
        public static bool IsBitSet(uint flags, uint flag)
        {
            // True only when every bit of flag is set in flags. With flags 0b0110, flag 0b0010
            // gives true and flag 0b0011 gives false. A flag of 0 is always true.
            return (flags & flag) == flag;
        }

        #endregion

        public static bool IsCurrentUserInAdministratorRole()
        {
            bool result = false;

            try
            {
                // Checks the token of the running process. Any error gives false.
                WindowsIdentity identity = WindowsIdentity.GetCurrent();
                WindowsPrincipal principal = new WindowsPrincipal(identity);

                result = principal.IsInRole(WindowsBuiltInRole.Administrator);
            }
            catch
            {
            }

            return result;
        }

        /// <summary>
        /// Prüft, ob eine Datei entsprechend des letzten Datums (Systemzeit) (+ numberOfDaysUntilExpired) alt ist.
        /// true = Datei ist abgelaufen oder nicht vorhanden. false = Datei ist aktuell
        /// </summary>
        public static bool IsFileOutOfDate(string file, int numberOfDaysUntilExpired)
        {
            // By default the last write time is used, not the creation time.
            return IsFileOutOfDate(file, numberOfDaysUntilExpired, false);
        }

        /// <summary>
        /// Prüft, ob eine Datei entsprechend des letzten Datums (Systemzeit) (+ numberOfDaysUntilExpired) alt ist.
        /// true = Datei ist abgelaufen oder nicht vorhanden. false = Datei ist aktuell
        /// </summary>
        public static bool IsFileOutOfDate(string file, int numberOfDaysUntilExpired, bool useFileCreationDate)
        {
            bool result = false;
            DateTime lastWriteDate = DateTime.MinValue;

            try
            {
                // A missing file uses DateTime.MinValue, so it always counts as out of date.
                lastWriteDate = File.Exists(file) ? useFileCreationDate ? Util.GetDateTime_Creation(file) : Util.GetDateTime_LastWrite(file) : DateTime.MinValue;
                // Only calendar dates are compared. A file last written on day D with 10 days is
                // out of date from day D + 11 onward. Date arithmetic that goes below MinValue
                // throws and is caught as true.
                result = lastWriteDate.AddDays(numberOfDaysUntilExpired).Date < DateTime.Now.Date;
            }
            catch
            {
                result = true;
            }

            return result;
        }

        /// <summary>
        /// Prüft, ob ein Pfad mit den aktuellen Benutzerrechten erreichbar ist
        /// </summary>
        /// <param name="path"></param>
        /// <returns></returns>
        public static bool IsPathAccessible(string path)
        {
            try
            {
                // Listing files with a name that is not expected to exist forces an access check
                // without returning real data. Only UnauthorizedAccessException gives false; a
                // missing folder or an invalid path throws to the caller.
                Directory.GetFiles(path, "Dummy.Dummy");
                return true;
            }
            catch (System.UnauthorizedAccessException)
            {
                return false;
            }
        }

        public static bool IsPathDescendantFrom(string path1, string path2)
        {
            if (string.IsNullOrEmpty(path1) || string.IsNullOrEmpty(path2))
                return false;

            // Compares the path text only: it is true when either string starts with the other,
            // using the default culture-sensitive, case-sensitive comparison. "C:\a" and "C:\a\b"
            // give true. Paths are not normalised first.
            return path2.StartsWith(path1) || path1.StartsWith(path2);
        }

        /// <summary>
        /// Prüft ob ein Pfad gültig ist
        /// </summary>
        /// <param name="path"></param>
        /// <returns></returns>
        public static bool IsPathValid(string path)
        {
            bool result = false;

            try
            {
                // Relative paths give false. For rooted paths, GetFullPath succeeding is treated
                // as valid, and invalid characters land in the catch and give false.
                if (!string.IsNullOrEmpty(path) && System.IO.Path.IsPathRooted(path))
                {
                    result = !string.IsNullOrEmpty(Path.GetFullPath(path));
                }
            }
            catch
            {
            }

            return result;
        }

        public static bool IsSameFile(string file1, string file2)
        {
            bool result = false;

            // Equal names, ignoring case, count as the same file without checking that it exists.
            // file1 must not be null.
            if (file1.Equals(file2, StringComparison.OrdinalIgnoreCase))
            {
                result = true;
            }
            else if (File.Exists(file1) && File.Exists(file2))
            {
                // Two different files with identical content count as the same, because only their
                // SHA-256 digests are compared. If either file is missing, the result is false.
                string hash1 = CalculateFileHash(file1, HashType.SHA256);
                string hash2 = CalculateFileHash(file2, HashType.SHA256);

                result = hash1 == hash2;
            }

            return result;
        }

        /// <summary>
        /// Vergleicht die Dateiversion zweier Dateien miteinander
        /// Bei einem Fehler oder ungleicher Dateiversion wird false zurückgegeben, ansonsten true
        /// </summary>
        /// <param name="file1"></param>
        /// <param name="file2"></param>
        /// <returns></returns>
        public static bool IsSameFileVersion(string file1, string file2)
        {
            bool result = false;
            string version1 = "";
            string version2 = "";

            try
            {
                version1 = GetFileVersionString(file1);
                version2 = GetFileVersionString(file2);

                result = version1.Equals(version2, StringComparison.OrdinalIgnoreCase);
            }
            catch
            { }

            return result;
        }

        public static bool IsSameFileVersion(string file, string compareToVersion, bool useProductVersion)
        {
            bool result = false;
            string version = "";

            try
            {
                version = useProductVersion ? GetFileProductVersionString(file) : GetFileVersionString(file);
                result = version.Equals(compareToVersion ?? "", StringComparison.OrdinalIgnoreCase);
            }
            catch
            { }

            return result;
        }

        /// <summary>
        /// Extrahiert die ersten x Zeichen eines Strings
        /// </summary>
        /// <param name="s"></param>
        /// <param name="length"></param>
        /// <returns></returns>
        public static string Left(string s, int length)
        {
            // Null or a negative length gives "". A length greater than the string returns the
            // whole string.
            if (s == null || length < 0)
                return string.Empty;

            return length < s.Length ? s.Substring(0, length) : s;
        }

        /// <summary>
        /// Kompletten Satz der anhängenden Dateien verschieben
        /// Ein Datei mit den gleichen Namen (aber unterschiedlicher Extension)
        /// Beispiele:
        /// *.ivr = *.ivr, *.wave, *.act, *.ansi, *.ascii, *.ru, *.tts
        /// *.wvl = *.wvl, *.act, *.ansi, *.ascii, *.ru, *.tts
        /// </summary>
        /// <param name="srcFile"></param>
        /// <param name="dstPath"></param>
        public static bool MoveAllFiles(string srcFile, string dstPath)
        {
            // The MoveAllFiles overloads down to the full one only supply defaults: no overwrite,
            // original names, a direct move instead of copy-and-delete, and a fresh result list.
            List<FileInfo> filesMoved = null;

            return MoveAllFiles(srcFile, dstPath, false, "", ref filesMoved, false, false);
        }

        /// <summary>
        /// Kompletten Satz der anhängenden Dateien verschieben
        /// Ein Datei mit den gleichen Namen (aber unterschiedlicher Extension)
        /// Beispiele:
        /// *.ivr = *.ivr, *.wave, *.act, *.ansi, *.ascii, *.ru, *.tts
        /// *.wvl = *.wvl, *.act, *.ansi, *.ascii, *.ru, *.tts
        /// </summary>
        /// <param name="srcFile"></param>
        /// <param name="dstPath"></param>
        public static bool MoveAllFiles(string srcFile, string dstPath, ref List<FileInfo> filesMoved)
        {
            // The caller's list receives the FileInfo of every moved file. A null list is replaced
            // by a new one that is returned through the ref parameter.
            return MoveAllFiles(srcFile, dstPath, false, "", ref filesMoved, false, false);
        }

        /// <summary>
        /// Kompletten Satz der anhängenden Dateien verschieben
        /// Ein Datei mit den gleichen Namen (aber unterschiedlicher Extension)
        /// Beispiele:
        /// *.ivr = *.ivr, *.wave, *.act, *.ansi, *.ascii, *.ru, *.tts
        /// *.wvl = *.wvl, *.act, *.ansi, *.ascii, *.ru, *.tts
        /// </summary>
        /// <param name="srcFile"></param>
        /// <param name="dstPath"></param>
        public static bool MoveAllFiles(string srcFile, string dstPath, ref List<FileInfo> filesMoved, bool useCopyAndDelete, bool copyAsTempThenRenameWhenCopyAndDelete)
        {
            return MoveAllFiles(srcFile, dstPath, false, "", ref filesMoved, useCopyAndDelete, copyAsTempThenRenameWhenCopyAndDelete);
        }

        /// <summary>
        /// Kompletten Satz der anhängenden Dateien verschieben
        /// Ein Datei mit den gleichen Namen (aber unterschiedlicher Extension)
        /// Beispiele:
        /// *.ivr = *.ivr, *.wave, *.act, *.ansi, *.ascii, *.ru, *.tts
        /// *.wvl = *.wvl, *.act, *.ansi, *.ascii, *.ru, *.tts
        /// </summary>
        /// <param name="srcFile"></param>
        /// <param name="dstPath"></param>
        public static bool MoveAllFiles(string srcFile, string dstPath, string newDstFileName)
        {
            List<FileInfo> filesMoved = null;

            return MoveAllFiles(srcFile, dstPath, false, newDstFileName, ref filesMoved, false, false);
        }

        /// <summary>
        /// Kompletten Satz der anhängenden Dateien verschieben
        /// Ein Datei mit den gleichen Namen (aber unterschiedlicher Extension)
        /// Beispiele:
        /// *.ivr = *.ivr, *.wave, *.act, *.ansi, *.ascii, *.ru, *.tts
        /// *.wvl = *.wvl, *.act, *.ansi, *.ascii, *.ru, *.tts
        /// </summary>
        /// <param name="srcFile"></param>
        /// <param name="dstPath"></param>
        public static bool MoveAllFiles(string srcFile, string dstPath, string newDstFileName, bool useCopyAndDelete, bool copyAsTempThenRenameWhenCopyAndDelete)
        {
            List<FileInfo> filesMoved = null;

            return MoveAllFiles(srcFile, dstPath, false, newDstFileName, ref filesMoved, useCopyAndDelete, copyAsTempThenRenameWhenCopyAndDelete);
        }

        /// <summary>
        /// Kompletten Satz der anhängenden Dateien verschieben
        /// Ein Datei mit den gleichen Namen (aber unterschiedlicher Extension)
        /// Beispiele:
        /// *.ivr = *.ivr, *.wave, *.act, *.ansi, *.ascii, *.ru, *.tts
        /// *.wvl = *.wvl, *.act, *.ansi, *.ascii, *.ru, *.tts
        /// </summary>
        /// <param name="srcFile"></param>
        /// <param name="dstPath"></param>
        public static bool MoveAllFiles(string srcFile, string dstPath, bool overwrite)
        {
            List<FileInfo> filesMoved = null;

            return MoveAllFiles(srcFile, dstPath, overwrite, "", ref filesMoved, false, false);
        }

        /// <summary>
        /// Kompletten Satz der anhängenden Dateien verschieben
        /// Ein Datei mit den gleichen Namen (aber unterschiedlicher Extension)
        /// Beispiele:
        /// *.ivr = *.ivr, *.wave, *.act, *.ansi, *.ascii, *.ru, *.tts
        /// *.wvl = *.wvl, *.act, *.ansi, *.ascii, *.ru, *.tts
        /// </summary>
        /// <param name="srcFile"></param>
        /// <param name="dstPath"></param>
        public static bool MoveAllFiles(string srcFile, string dstPath, bool overwrite, bool useCopyAndDelete, bool copyAsTempThenRenameWhenCopyAndDelete)
        {
            List<FileInfo> filesMoved = null;

            return MoveAllFiles(srcFile, dstPath, overwrite, "", ref filesMoved, useCopyAndDelete, copyAsTempThenRenameWhenCopyAndDelete);
        }

        /// <summary>
        /// Kompletten Satz der anhängenden Dateien verschieben
        /// Ein Datei mit den gleichen Namen (aber unterschiedlicher Extension)
        /// Beispiele:
        /// *.ivr = *.ivr, *.wave, *.act, *.ansi, *.ascii, *.ru, *.tts
        /// *.wvl = *.wvl, *.act, *.ansi, *.ascii, *.ru, *.tts
        /// </summary>
        /// <param name="srcFile"></param>
        /// <param name="dstPath"></param>
        public static bool MoveAllFiles(string srcFile, string dstPath, bool overwrite, string newDstFileName)
        {
            List<FileInfo> filesMoved = null;

            return MoveAllFiles(srcFile, dstPath, overwrite, newDstFileName, ref filesMoved, false, false);
        }

        /// <summary>
        /// Kompletten Satz der anhängenden Dateien verschieben
        /// Ein Datei mit den gleichen Namen (aber unterschiedlicher Extension)
        /// Beispiele:
        /// *.ivr = *.ivr, *.wave, *.act, *.ansi, *.ascii, *.ru, *.tts
        /// *.wvl = *.wvl, *.act, *.ansi, *.ascii, *.ru, *.tts
        /// </summary>
        /// <param name="srcFile"></param>
        /// <param name="dstPath"></param>
        public static bool MoveAllFiles(string srcFile, string dstPath, bool overwrite, string newDstFileName, bool useCopyAndDelete, bool copyAsTempThenRenameWhenCopyAndDelete)
        {
            List<FileInfo> filesMoved = null;

            return MoveAllFiles(srcFile, dstPath, overwrite, newDstFileName, ref filesMoved, useCopyAndDelete, copyAsTempThenRenameWhenCopyAndDelete);
        }

        /// <summary>
        /// Kompletten Satz der anhängenden Dateien verschieben
        /// Ein Datei mit den gleichen Namen (aber unterschiedlicher Extension)
        /// Beispiele:
        /// *.ivr = *.ivr, *.wave, *.act, *.ansi, *.ascii, *.ru, *.tts
        /// *.wvl = *.wvl, *.act, *.ansi, *.ascii, *.ru, *.tts
        /// </summary>
        /// <param name="srcFile"></param>
        /// <param name="dstPath"></param>
        public static bool MoveAllFiles(string srcFile, string dstPath, bool overwrite, string newDstFileName, ref List<FileInfo> filesMoved)
        {
            return MoveAllFiles(srcFile, dstPath, overwrite, newDstFileName, ref filesMoved, false, false);
        }

        /// <summary>
        /// Kompletten Satz der anhängenden Dateien verschieben
        /// Ein Datei mit den gleichen Namen (aber unterschiedlicher Extension)
        /// Beispiele:
        /// *.ivr = *.ivr, *.wave, *.act, *.ansi, *.ascii, *.ru, *.tts
        /// *.wvl = *.wvl, *.act, *.ansi, *.ascii, *.ru, *.tts
        /// </summary>
        /// <param name="srcFile"></param>
        /// <param name="dstPath"></param>
        public static bool MoveAllFiles(string srcFile, string dstPath, bool overwrite, string newDstFileName, ref List<FileInfo> filesMoved, bool useCopyAndDelete, bool copyAsTempThenRenameWhenCopyAndDelete)
        {
            // Finds the same sibling set as CopyAllFiles. Unlike copying, the loop stops at the
            // first move that returns false, and that false is returned. Files moved before then
            // stay at the target and are listed in filesMoved.
            bool result = false;
            string srcPath = ExtractPath(srcFile);
            string fileName = System.IO.Path.GetFileName(srcFile);

            dstPath = AddBS(dstPath);

            if (!File.Exists(srcFile))
                throw new FileNotFoundException("File not found", srcFile);

            if (!CreateDirectory(dstPath))
                throw new DirectoryNotFoundException("Create directory failed: " + dstPath);

            if (filesMoved == null)
                filesMoved = new List<FileInfo>();

            string[] filesList = FileAndDirSearcher.FindFiles_S(srcPath, System.IO.Path.ChangeExtension(fileName, ".*"), false);
            string dstFile = "";
            string newFileName = "";

            foreach (string sourceFile in filesList)
            {
                newFileName = string.IsNullOrEmpty(newDstFileName) ? System.IO.Path.GetFileName(sourceFile) : newDstFileName;
                // Each file keeps its own extension under the new base name, e.g. newDstFileName
                // "new.x" turns "call.wav" into "new.wav".
                dstFile = dstPath + System.IO.Path.ChangeExtension(newFileName, System.IO.Path.GetExtension(sourceFile));
                result = MoveFile(sourceFile, dstFile, overwrite, useCopyAndDelete, copyAsTempThenRenameWhenCopyAndDelete);

                if (result)
                    filesMoved.Add(new FileInfo(dstFile));
                else
                    break;
            }

            return result;
        }

        /// <summary>
        /// Mehrere Dateien in ein Verzeichnis verschieben
        /// </summary>
        /// <param name="srcFiles"></param>
        /// <param name="dstPath"></param>
        /// <returns></returns>
        public static bool MoveFiles(string[] srcFiles, string dstPath)
        {
            // The MoveFiles overloads pass false for every option they do not take.
            return MoveFiles(srcFiles, dstPath, false, false, false);
        }

        /// <summary>
        /// Mehrere Dateien in ein Verzeichnis verschieben
        /// </summary>
        /// <param name="srcFiles"></param>
        /// <param name="dstPath"></param>
        /// <param name="overwrite"></param>
        /// <returns></returns>
        public static bool MoveFiles(string[] srcFiles, string dstPath, bool overwrite)
        {
            return MoveFiles(srcFiles, dstPath, overwrite, false, false);
        }


        /// <summary>
        /// Mehrere Dateien in ein Verzeichnis verschieben
        /// </summary>
        /// <param name="srcFiles"></param>
        /// <param name="dstPath"></param>
        /// <param name="overwrite"></param>
        /// <param name="useCopyAndDelete"></param>
        /// <returns></returns>
        public static bool MoveFiles(string[] srcFiles, string dstPath, bool overwrite, bool useCopyAndDelete)
        {
            return MoveFiles(srcFiles, dstPath, overwrite, useCopyAndDelete, false);
        }

        /// <summary>
        /// Mehrere Dateien in ein Verzeichnis verschieben
        /// </summary>
        /// <param name="srcFiles"></param>
        /// <param name="dstPath"></param>
        /// <param name="overwrite"></param>
        /// <param name="useCopyAndDelete"></param>
        /// <param name="copyAsTempThenRenameWhenCopyAndDelete"></param>
        /// <returns></returns>
        public static bool MoveFiles(string[] srcFiles, string dstPath, bool overwrite, bool useCopyAndDelete, bool copyAsTempThenRenameWhenCopyAndDelete)
        {
            string dstFile = "";
            bool result = false;

            foreach (string srcFile in srcFiles)
            {
                // dstPath is used exactly as given, so it must end with a backslash. For example,
                // "D:\out\" + "a.txt" gives "D:\out\a.txt".
                dstFile = dstPath + System.IO.Path.GetFileName(srcFile);
                result = MoveFile(srcFile, dstFile, overwrite, useCopyAndDelete, copyAsTempThenRenameWhenCopyAndDelete);

                // Stops at the first file MoveFile reports as not moved. An empty srcFiles array
                // returns false.
                if (!result)
                {
                    break;
                }
            }

            return result;
        }

        /// <summary>
        /// Datei verschieben
        /// </summary>
        /// <param name="srcFile"></param>
        /// <param name="dstFile"></param>
        /// <returns></returns>
        public static bool MoveFile(string srcFile, string dstFile)
        {
            // The short MoveFile overloads default to a direct File.Move without creating the
            // target folder.
            return MoveFile(srcFile, dstFile, false, false, false);
        }

        /// <summary>
        /// Datei verschieben
        /// </summary>
        /// <param name="srcFile"></param>
        /// <param name="dstFile"></param>
        /// <param name="overwrite"></param>
        /// <returns></returns>
        public static bool MoveFile(string srcFile, string dstFile, bool overwrite)
        {
            return MoveFile(srcFile, dstFile, overwrite, false, false);
        }

        /// <summary>
        /// Datei verschieben
        /// </summary>
        /// <param name="srcFile"></param>
        /// <param name="dstFile"></param>
        /// <param name="overwrite"></param>
        /// <param name="useCopyAndDelete">True = Datei wird physisch von Source nach Dest kopiert; False = Datei wird an die Dest. verschoben (= Metainfos werden angepasst, aber Datei nur umbenannt)</param>
        /// <returns></returns>
        public static bool MoveFile(string srcFile, string dstFile, bool overwrite, bool useCopyAndDelete)
        {
            return MoveFile(srcFile, dstFile, overwrite, useCopyAndDelete, false);
        }

        /// <summary>
        /// Datei verschieben
        /// </summary>
        /// <param name="srcFile"></param>
        /// <param name="dstFile"></param>
        /// <param name="overwrite"></param>
        /// <param name="useCopyAndDelete">True = Datei wird physisch von Source nach Dest kopiert; False = Datei wird an die Dest. verschoben (= Metainfos werden angepasst, aber Datei nur umbenannt)</param>
        /// <param name="copyAsTempThenRenameWhenCopyAndDelete">Falls Datei kopiert wird, dann zuerst eine temporäre Datei erstellen und diese bei Erfolg umbenennen</param>
        /// <returns></returns>
        public static bool MoveFile(string srcFile, string dstFile, bool overwrite, bool useCopyAndDelete, bool copyAsTempThenRenameWhenCopyAndDelete)
        {
            return MoveFile(srcFile, dstFile, overwrite, useCopyAndDelete, copyAsTempThenRenameWhenCopyAndDelete, false);
        }

        /// <summary>
        /// Datei verschieben
        /// </summary>
        /// <param name="srcFile"></param>
        /// <param name="dstFile"></param>
        /// <param name="overwrite"></param>
        /// <param name="useCopyAndDelete">True = Datei wird physisch von Source nach Dest kopiert; False = Datei wird an die Dest. verschoben (= Metainfos werden angepasst, aber Datei nur umbenannt)</param>
        /// <param name="copyAsTempThenRenameWhenCopyAndDelete">Falls Datei kopiert wird, dann zuerst eine temporäre Datei erstellen und diese bei Erfolg umbenennen</param>
        /// <param name="createDestPath">Ziel-Verzeichnis automatisch erstellen (wenn möglich)</param>
        /// <returns></returns>
        public static bool MoveFile(string srcFile, string dstFile, bool overwrite, bool useCopyAndDelete, bool copyAsTempThenRenameWhenCopyAndDelete, bool createDestPath)
        {
            bool result = false;

            // A missing source throws FileNotFoundException. An existing target throws IOException
            // unless overwrite is set, in which case it is deleted first.
            if (!File.Exists(srcFile))
                throw new FileNotFoundException("File not found", srcFile);

            if (File.Exists(dstFile))
            {
                if (!overwrite)
                    throw new IOException("File already exists: " + dstFile);

                DeleteFile(dstFile);
            }

            // Without createDestPath, a missing target folder is not created, and File.Move then
            // throws.
            if (createDestPath && !CreateDirectory(Util.ExtractPath(dstFile)))
                return false;

            if (useCopyAndDelete)
            {
                // Copy-and-delete copies first and deletes the source only after a successful
                // copy, so the result is DeleteFile's outcome for the source.
                if (CopyFile(srcFile, dstFile, overwrite, copyAsTempThenRenameWhenCopyAndDelete, createDestPath))
                    result = DeleteFile(srcFile);
            }
            else
            {
                // File.Move renames within one volume and copies and deletes across volumes.
                // Exceptions are passed on to the caller.
                System.IO.File.Move(srcFile, dstFile);
                result = true;
            }

            return result;
        }

        /// <summary>
        /// Entfernt den abschliessenden Backslash
        /// </summary>
        /// <param name="path"></param>
        /// <returns></returns>
        public static string RemoveBS(string path)
        {
            // Removes all trailing backslashes: "C:\a\\\" gives "C:\a", and "C:\" gives "C:". Null
            // gives "".
            return string.IsNullOrEmpty(path) || !path.EndsWith("\\") ? path ?? "" : path.TrimEnd('\\');
        }

        /// <summary>
        /// Entfernt die Extension aus einem Dateinamen
        /// </summary>
        /// <param name="file"></param>
        /// <returns></returns>
        public static string RemoveExtension(string file)
        {
            string result = "";

            if (!string.IsNullOrEmpty(file))
            {
                // Only a dot after the last backslash counts as an extension: "C:\a\b.txt" gives
                // "C:\a\b", while "C:\a.b\c" has none and gives "" instead of the input.
                int pos1 = file.LastIndexOf("\\");
                int pos2 = file.LastIndexOf(".");

                if (pos2 != -1 && pos2 > pos1)
                    result = Util.Left(file, pos2);
            }

            return result;
        }

        public static string RemoveLastFolderName(string path)
        {
            // Splits on both slash kinds and joins all segments except the last two with
            // backslashes. So "C:\a\b\" (trailing empty segment) gives "C:\a\", while "C:\a\b"
            // gives "C:\". A path without any separator is returned unchanged.
            string[] split = path.Split(new char[] { '/', '\\' });

            if (split.Length > 1)
            {
                StringBuilder sb = new StringBuilder();

                for (int i = 0; i < split.Length - 2; i++)
                {
                    sb.Append(split[i] + "\\");
                }

                path = sb.ToString();
            }

            return path;
        }

        public static int RemoveStringFromList(List<string> list, string value, bool ignoreCase)
        {
            // Forwards the list through the IList<string> overload.
            return RemoveStringFromList((IList<string>)list, value, ignoreCase);
        }

        /// <summary>
        /// Entfernt einen Wert aus der übergebenen Liste.
        /// Es können auch mehrere Vorkommen (identische Zeichenketten) entfernt werden.
        /// </summary>
        /// <param name="list"></param>
        /// <param name="value"></param>
        /// <param name="ignoreCase"></param>
        public static int RemoveStringFromList(IList<string> list, string value, bool ignoreCase)
        {
            int result = 0;
            string tmp = "";

            try
            {
                // Finds and removes one match at a time until none remains, and counts the
                // removals. Removing "a" with ignoreCase from [A, a, B] returns 2. An error stops
                // the removal and returns the count reached so far.
                if (ignoreCase)
                {
                    while ((tmp = list.FirstOrDefault(n => n.ToLower() == value.ToLower())) != null)
                    {
                        list.Remove(tmp);
                        result++;
                    }
                }
                else
                {
                    while ((tmp = list.FirstOrDefault(n => n == value)) != null)
                    {
                        list.Remove(tmp);
                        result++;
                    }
                }
            }
            catch
            {
            }

            return result;
        }

        /// <summary>
        /// Speichert eine integrierte Resource in eine Datei
        /// </summary>
        /// <param name="resourceName"></param>
        /// <param name="dstFile"></param>
        /// <param name="overwrite"></param>
        public static void SaveEmbeddedResourceAsFile(System.Reflection.Assembly assembly, string resourceName, string dstFile, bool overwrite)
        {
            // An existing target is kept, with no error, unless overwrite is set.
            if (!overwrite && File.Exists(dstFile))
                return;

            if (!CreateDirectory(ExtractPath(dstFile)))
            {
                throw new DirectoryNotFoundException("Verzeichnis konnte nicht erstellt werden: " + ExtractPath(dstFile));
            }

            // GetResourceStream gives null for an unknown name, which is turned into an exception
            // below. FileMode.Create truncates an existing target before copying.
            System.IO.Stream fileDataStream = GetResourceStream(assembly, resourceName);

            if (fileDataStream != null)
            {
                using (FileStream stream = new FileStream(dstFile, FileMode.Create, FileAccess.Write))
                {
                    CopyStream(fileDataStream, stream);
                }
            }
            else
            {
                throw new Exception("Resource konnte nicht gefunden werden (Resourcenstream null): " + resourceName);
            }
        }

        #region "FileDates"

        /// <summary>
        /// Setzt alle Datei-Datumsangaben auf ein Datum
        /// </summary>
        public static bool SetFileDates(string file, DateTime allDates)
        {
            // Sets creation, last write and last access time to the same value.
            return SetFileDates(file, allDates, allDates, allDates);
        }

        /// <summary>
        /// Setzt die Datei-Datumsangaben
        /// </summary>
        /// <param name="creationTime"></param>
        /// <param name="lastWriteTime"></param>
        /// <param name="lastAccessTime"></param>
        public static bool SetFileDates(string file, DateTime creationTime, DateTime lastWriteTime, DateTime lastAccessTime)
        {
            bool result = false;

            if (System.IO.File.Exists(file))
            {
                try
                {
                    FileInfo fi = new FileInfo(file);

                    try
                    {
                        // DateTime.MinValue means "leave this timestamp unchanged". Each timestamp
                        // has its own try block, so one failing setter does not stop the others.
                        // The values are applied as local times.
                        if (creationTime != DateTime.MinValue)
                        {
                            fi.CreationTime = creationTime;
                        }
                    }
                    catch
                    {
                    }

                    try
                    {
                        if (lastWriteTime != DateTime.MinValue)
                        {
                            fi.LastWriteTime = lastWriteTime;
                        }
                    }
                    catch
                    {
                    }

                    try
                    {
                        if (lastAccessTime != DateTime.MinValue)
                        {
                            fi.LastAccessTime = lastAccessTime;
                        }
                    }
                    catch
                    {
                    }

                    // The result is true whenever the file exists, even if individual setters
                    // failed. A missing file gives false.
                    result = true;
                }
                catch
                {
                }
            }

            return result;
        }
        #endregion

        /// <summary>
        /// Zeigt eine Datei mit dem vom System registrierten Tool an
        /// </summary>
        /// <param name="file"></param>
        public static void ShowFileBySystem(string file)
        {
            if (File.Exists(file))
            {
                try
                {
                    // Starting a file path opens it with the program associated with its type. A
                    // missing file throws FileNotFoundException below.
                    System.Diagnostics.Process.Start(file);
                }
                catch (System.ComponentModel.Win32Exception winEx)
                {
                    // If no associated application is found, Win32Exception with this error code is thrown
                    if (winEx.ErrorCode == -2147467259)
                        System.Diagnostics.Process.Start("RunDll32.exe", "Shell32.dll, OpenAs_RunDLL " + file);
                    else
                        throw winEx;
                }
            }
            else
            {
                throw new FileNotFoundException("File not found", file);
            }
        }

        /// <summary>
        /// Sortiert eine generische Liste nach einem Feld
        /// </summary>
        /// <param name="item"></param>
        /// <param name="field"></param>
        /// <param name="sortDirection"></param>
        /// <returns></returns>
        public static IEnumerable<T> SortBy<T>(IEnumerable<T> unsortedList, string propertyName, System.ComponentModel.ListSortDirection sortDirection)
        {
            // Null input or a blank or unknown property name throws. The property is looked up by
            // exact, case-sensitive public name on T.
            if (unsortedList == null)
                throw new ArgumentNullException("unsortedList");

            if (string.IsNullOrWhiteSpace(propertyName))
            {
                throw new ArgumentException("propertyName");
            }

            System.Reflection.PropertyInfo prop = typeof(T).GetProperty(propertyName);

            if (prop == null)
                throw new ArgumentException("propertyName");

            List<T> result = new List<T>();

            // The input is enumerated more than once: once for Count and again for sorting.
            // OrderBy keeps equal keys in their original order. Property values must be
            // comparable, otherwise the sort throws while the result is filled.
            if (unsortedList.Count() > 1)
            {
                switch (sortDirection)
                {
                    case ListSortDirection.Ascending:
                        result.AddRange(unsortedList.OrderBy(x => prop.GetValue(x, null)));
                        break;
                    case ListSortDirection.Descending:
                        result.AddRange(unsortedList.OrderByDescending(x => prop.GetValue(x, null)));
                        break;
                    default:
                        break;
                }
            }
            else
            {
                // Zero or one items are copied into a new list without sorting.
                result.AddRange(unsortedList);
            }

            return result;
        }

        public static string ToBase64(string value)
        {
            // Encodes the UTF-8 bytes of the string: "ä" is bytes C3 A4, which gives "w6Q=". A
            // null value throws.
            return Convert.ToBase64String(Encoding.UTF8.GetBytes(value));
        }

        public static System.IO.Stream ToBase64Stream(System.IO.Stream source)
        {
            if (source == null)
                throw new ArgumentNullException("Source stream invalid (null)");

            // Reserves roughly 4/3 of the source length, the Base64 growth ratio. The source must
            // therefore support Length, i.e. be seekable.
            MemoryStream ms = new MemoryStream((int)(source.Length * 1.34));

            using (ICryptoTransform base64Transform = new ToBase64Transform())
            {
                CryptoStream cs = new CryptoStream(ms, base64Transform, CryptoStreamMode.Write);

                source.CopyTo(cs);
                // FlushFinalBlock writes the last partial block with its padding. The CryptoStream
                // is not disposed, because that would also close the MemoryStream being returned.
                cs.FlushFinalBlock();
            }

            ms.Position = 0;

            return ms;
        }

        /// <summary>
        /// Wandelt einen Textwert in einen Boolwert um (true/false, wahr/falsch, ja/nein, j/n, 1 oder -1/0)
        /// </summary>
        /// <param name="value"></param>
        /// <returns></returns>
        public static bool ToBoolean(string value)
        {
            // Unknown or empty text gives false by default.
            return ToBoolean(value, false);
        }

        /// <summary>
        /// Wandelt einen Textwert in einen Boolwert um (true/false, wahr/falsch, ja/nein, j/n, 1 oder -1/0)
        /// </summary>
        /// <param name="value"></param>
        /// <param name="defaultValue"></param>
        /// <returns></returns>
        public static bool ToBoolean(string value, bool defaultValue)
        {
            bool result = defaultValue;

            if (string.IsNullOrEmpty(value))
                return result;

            try
            {
                // Single letters and the digits "1", "-1" and "0" are matched case-sensitively by
                // the switch. The words below are matched ignoring case.
                switch (value)
                {
                    case "j":
                    case "J":
                    case "1":
                    case "-1":
                        result = true;
                        break;
                    case "n":
                    case "N":
                    case "0":
                        result = false;
                        break;
                    default:
                        if (value.Equals("ja", StringComparison.InvariantCultureIgnoreCase) ||
                            value.Equals("wahr", StringComparison.InvariantCultureIgnoreCase) ||
                            value.Equals("true", StringComparison.InvariantCultureIgnoreCase))
                        {
                            result = true;
                        }
                        else if (value.Equals("nein", StringComparison.InvariantCultureIgnoreCase) ||
                                 value.Equals("falsch", StringComparison.InvariantCultureIgnoreCase) ||
                                 value.Equals("false", StringComparison.InvariantCultureIgnoreCase))
                        {
                            result = false;
                        }
                        else
                        {
                            // Anything else goes to Convert.ToBoolean, which only accepts "true"
                            // or "false" (with surrounding whitespace) and throws otherwise.
                            result = Convert.ToBoolean(value);
                        }
                        break;
                }
            }
            catch
            {
                // After a FormatException, any non-zero integer counts as true, so "2" gives true.
                // Non-numeric text such as "maybe", and also "00", give defaultValue.
                if (!bool.TryParse(value, out result))
                {
                    result = Util.ToInt(value, 0) != 0 ? true : defaultValue;
                }
            }

            return result;
        }

        /// <summary>
        /// Konvertiert einen Stream in ein Byte-Array.
        /// </summary>
        /// <param name="stream">Der Eingabestream.</param>
        /// <returns></returns>
        public static byte[] ToByteArray(System.IO.Stream stream)
        {
            var result = new byte[0];
            bool seekable = false;
            long v = 0;

            // Prüfen, ob der Stream lesbar ist
            if (stream != null && stream.CanRead)
            {
                // Copies from the current position to the end. For seekable streams the position
                // is then restored, so the caller's stream is where it was before the call.
                seekable = stream.CanSeek;

                if (seekable)
                {
                    v = stream.Position;
                }

                using (MemoryStream ms = new MemoryStream())
                {
                    stream.CopyTo(ms);
                    result = ms.ToArray();
                }

                if (seekable)
                {
                    stream.Position = v;
                }
            }

            // Null or unreadable streams give an empty array instead of null.
            return result;
        }

        /// <summary>
        /// Wandelt einen Textwert in einen DateTime-Wert um
        /// </summary>
        /// <param name="value"></param>
        /// <returns></returns>
        public static DateTime ToDateTime(string value)
        {
            // Unparsable text gives DateTime.MinValue by default.
            return DateTimeHelper.ToDateTime(value, DateTime.MinValue);
        }

        /// <summary>
        /// Wandelt einen Textwert in einen DateTime-Wert um
        /// </summary>
        /// <param name="value"></param>
        /// <param name="defaultValue"></param>
        /// <returns></returns>
        public static DateTime ToDateTime(string value, DateTime defaultValue)
        {
            return DateTimeHelper.ToDateTime(value, defaultValue);
        }

        /// <summary>
        /// Wandelt einen Textwert in einen Double-Wert um
        /// </summary>
        /// <param name="value"></param>
        /// <returns></returns>
        public static double ToDouble(string value)
        {
            return ToDouble(value, 0);
        }

        /// <summary>
        /// Wandelt einen Textwert in einen Double-Wert um
        /// </summary>
        /// <param name="value"></param>
        /// <param name="defaultValue"></param>
        /// <returns></returns>
        public static double ToDouble(string value, double defaultValue)
        {
            double result = defaultValue;

            if (string.IsNullOrEmpty(value))
                return result;

            // double.TryParse uses the current culture, including its thousands and decimal
            // separators. Empty or invalid text gives defaultValue.
            return double.TryParse(value, out result) ? result : defaultValue;
        }

        /// <summary>
        /// Wandelt einen Textwert in einen Float-Wert um
        /// </summary>
        /// <param name="value"></param>
        /// <returns></returns>
        public static float ToFloat(string value)
        {
            return ToFloat(value, 0);
        }

        /// <summary>
        /// Wandelt einen Textwert in einen Float-Wert um
        /// </summary>
        /// <param name="value"></param>
        /// <param name="defaultValue"></param>
        /// <returns></returns>
        public static float ToFloat(string value, float defaultValue)
        {
            float result = defaultValue;

            if (string.IsNullOrEmpty(value))
                return result;

            // NumberStyles.Float allows a sign, decimal point and exponent but no thousands
            // separators, interpreted in the current culture.
            return float.TryParse(value, NumberStyles.Float, CultureInfo.CurrentCulture, out result) ? result : defaultValue;
        }

        /// <summary>
        /// Wandelt einen Textwert in einen Guid-Wert um
        /// </summary>
        /// <param name="value"></param>
        /// <returns></returns>
        public static Guid ToGuid(string value)
        {
            return ToGuid(value, Guid.Empty);
        }

        /// <summary>
        /// Wandelt einen Textwert in einen Guid-Wert um
        /// </summary>
        /// <param name="value"></param>
        /// <param name="defaultValue"></param>
        /// <returns></returns>
        public static Guid ToGuid(string value, Guid defaultValue)
        {
            Guid result = defaultValue;

            if (string.IsNullOrEmpty(value))
                return result;

            // Guid.TryParse accepts the standard formats with or without hyphens and braces.
            // Anything else gives defaultValue.
            return Guid.TryParse(value, out result) ? result : defaultValue;
        }

        /// <summary>
        /// Wandelt einen Textwert in einen Int-Wert um
        /// </summary>
        /// <param name="value"></param>
        /// <returns></returns>
        public static int ToInt(string value)
        {
            return ToInt(value, 0);
        }

        /// <summary>
        /// Wandelt einen Textwert in einen Int-Wert um
        /// </summary>
        /// <param name="value"></param>
        /// <param name="defaultValue"></param>
        /// <returns></returns>
        public static int ToInt(string value, int defaultValue)
        {
            int result = defaultValue;

            if (string.IsNullOrEmpty(value))
                return result;

            // Text that is not an integer or lies outside the int range, such as "3000000000",
            // gives defaultValue.
            return int.TryParse(value, out result) ? result : defaultValue;
        }

        /// <summary>
        /// Wandelt einen Textwert in einen Long-Wert um
        /// </summary>
        /// <param name="value"></param>
        /// <returns></returns>
        public static long ToLong(string value)
        {
            return ToLong(value, 0);
        }

        /// <summary>
        /// Wandelt einen Textwert in einen Long-Wert um
        /// </summary>
        /// <param name="value"></param>
        /// <param name="defaultValue"></param>
        /// <returns></returns>
        public static long ToLong(string value, long defaultValue)
        {
            long result = defaultValue;

            if (string.IsNullOrEmpty(value))
                return result;

            // Text that is not an integer or lies outside the long range gives defaultValue.
            return long.TryParse(value, out result) ? result : defaultValue;
        }

        /// <summary>
        /// Wandelt einen Langverzeichnisnamen in einen DOS-Kurznamen um
        /// </summary>
        /// <param name="longName"></param>
        /// <returns></returns>
        public static string ToShortPathName(string longName)
        {
            // The builder provides a 10000-character output buffer for the native call. Only the
            // text written into it is returned.
            StringBuilder result = new StringBuilder(10000);
            uint buffer = (uint)result.Capacity;
            uint retval = NativeMethods.GetShortPathName(longName, result, buffer);

            return result.ToString();
        }

        public static Exception UnwrapSingleTaskAggregatException(Exception exception)
        {
            Exception result = exception;
            AggregateException aggEx = null;

            if (exception is AggregateException)
            {
                aggEx = exception as AggregateException;

                // Flatten unwraps nested aggregates. Aggregate[Aggregate[X]] becomes [X], so X is
                // returned, while two or more inner exceptions leave the original aggregate as it
                // is.
                if (aggEx.Flatten().InnerExceptions.Count == 1)
                {
                    result = aggEx.Flatten().InnerExceptions[0];
                }
            }

            return result;
        }

        /// <summary>
        /// Datei mit dem letzten "X-Datum" löschen (wenn vorhanden)
        /// </summary>
        public static void DeleteLog()
        {
            // Zero days means the log is deleted whenever it exists.
            DeleteLog(0);
        }

        /// <summary>
        /// Datei mit dem letzten "X-Datum" löschen (wenn vorhanden)
        /// </summary>
        /// <param name="numberOfDaysUntilExpired">Datei ist älter als "NumberOfDaysUntilExpired" (+ letztes Schreibdatum: letztes Schreibdatum + numberOfDaysUntilExpired d. h. wenn die Datei am 5.3.06 erstellt wurde und am 15.3.06 ausgeführt wird so dann numberOfDaysUntilExpired = 10) Ist dies nicht der Fall, wird die Datei NIE überschrieben bzw. gelöscht)</param>
        public static void DeleteLog(int numberOfDaysUntilExpired)
        {
            try
            {
                // Resolving the default path can create the log folder under temp as a side
                // effect.
                if (string.IsNullOrEmpty(_defaultLogFile))
                    _defaultLogFile = Util.GetDefaultLogFile();

                // With a positive day count, the file is deleted only when IsFileOutOfDate says it
                // expired, based on its creation date. Every error is ignored.
                if (File.Exists(_defaultLogFile) && (numberOfDaysUntilExpired <= 0 || IsFileOutOfDate(_defaultLogFile, numberOfDaysUntilExpired, true)))
                {
                    File.Delete(_defaultLogFile);
                }
            }
            catch
            {
            }
        }

        /// <summary>
        /// Liefert die Log-Datei, die als Defaultwert festgelegt wurde
        /// </summary>
        /// <returns></returns>
        public static string GetDefaultLogFile()
        {
            // The log name is "rm." plus the executable's name with its extension plus ".log",
            // e.g. "rm.App.exe.log".
            string logFile = "rm." + Util.ExtractFileName(System.Windows.Forms.Application.ExecutablePath, true) + ".log";
            // If the folder cannot be created, GetTempDirectory returns "" and only the bare file
            // name is used, which is then resolved against the current directory.
            string tempDir = Util.GetTempDirectory(@"SELVOLIO\Log\", true);

            return tempDir + logFile;
        }

        /// <summary>
        /// Setzt die Log-Datei, die als Defaultwert verwendet wird
        /// </summary>
        /// <param name="file"></param>
        public static void SetDefaultLogFile(string file)
        {
            // Setting null or "" makes the next log write resolve the default path again.
            _defaultLogFile = file;
        }

        public static void WriteLog(string text)
        {
            // These overloads fill in the default log file and/or a true condition and forward to
            // the full WriteLogIf.
            WriteLogIf(true, text, _defaultLogFile);
        }

        public static void WriteLog(string text, string file)
        {
            WriteLogIf(true, text, file);
        }

        public static void WriteLogIf(bool condition, string text)
        {
            WriteLogIf(condition, text, _defaultLogFile);
        }

        public static void WriteLogIf(bool condition, string text, string file)
        {
            try
            {
                if (condition)
                {
                    // The default path is resolved first, so an empty file argument falls back to
                    // it.
                    if (string.IsNullOrEmpty(_defaultLogFile))
                    {
                        _defaultLogFile = Util.GetDefaultLogFile();
                    }

                    if (string.IsNullOrEmpty(file))
                    {
                        file = _defaultLogFile;
                    }

                    // Der Log wird in eine Datei geschrieben, also zunächst auf Umleitung überprüfen
                    if (_redirectDefaultWriteLogToEvent && file == _defaultLogFile)
                    {
                        FireRedirectedWriteLog(text);
                        return;
                    }

                    lock (_lockObject)
                    {
                        // The file is opened in append mode (created if missing) for every message
                        // and closed right away. It is written as UTF-8 without a byte-order mark.
                        using (StreamWriter sw = new StreamWriter(file, true))
                        {
                            if (sw != null)
                            {
                                // Timestamps use DateTime.Now.ToString() in the current culture.
                                // The Debug copy appears only in builds with DEBUG defined.
                                string msg = string.Format("{0} - {1}", System.DateTime.Now.ToString(), text);

                                sw.WriteLine(msg);
                                Debug.WriteLine(msg);
                            }
                        }
                    }
                }
            }
            catch
            {
            }
        }

        /// <summary>
        /// Schreibt einen Text in eine Datei (im jeweiligen Codepage des aktuellen Prozesses, in welchem die .NET Dll geladen wird)
        /// Im Fehlerfall werden Codepage-abhängige Zeichen durch * ersetzt)
        /// </summary>
        /// <param name="file"></param>
        /// <param name="text"></param>
        public static void WritePlainAnsiText(string file, string text)
        {
            // The code page is the ANSI code page of the application's current culture. The
            // replacement fallbacks substitute "*" instead of throwing on characters the code page
            // lacks.
            System.Text.Encoding ansiCodepageEncoding = System.Text.Encoding.GetEncoding(Application.CurrentCulture.TextInfo.ANSICodePage, new EncoderReplacementFallback("*"), new DecoderReplacementFallback("*"));

            // WriteAllText replaces any existing file.
            File.WriteAllText(file, text, ansiCodepageEncoding);
        }

        /// <summary>
        /// Liefert einen Hashalgorithmus
        /// </summary>
        /// <param name="type"></param>
        /// <returns></returns>
        private static HashAlgorithm GetHashAlgorithm(HashType type)
        {
            HashAlgorithm result = null;

            // Every call returns a new algorithm instance, so concurrent hash calls never share
            // algorithm state. Unrecognised values fall back to SHA-256.
            switch (type)
            {
                case HashType.SHA256:
                    result = new SHA256Managed();
                    break;
                case HashType.SHA384:
                    result = new SHA384Managed();
                    break;
                case HashType.SHA512:
                    result = new SHA512Managed();
                    break;
                case HashType.MD5:
                    result = new MD5CryptoServiceProvider();
                    break;
                case HashType.RIPEMD160:
                    result = new RIPEMD160Managed();
                    break;
                default:
                    result = new SHA256Managed();
                    break;
            }

            return result;
        }

        #endregion
    }
}
