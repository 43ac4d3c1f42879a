/*
 * Collects the paths of files matching one or more patterns, walking subfolders depth-first when
 * asked. Every public overload ends in the four-argument FindFiles_S, which hands one shared list
 * to the recursive FindInternal. Within each folder, all patterns are applied in order before its
 * subfolders are visited, and the list keeps the order in which paths were found.
 */
using System;
using System.Collections.Generic;
using System.IO;

namespace SELVOLIO.SA.Core
{
    /// <summary>
    /// Sucht Dateien nach Suchmustern (*.txt) in einem Verzeichnis und optional in dessen Unterverzeichnissen.
    /// Ein fehlendes oder nicht lesbares Verzeichnis liefert keine Treffer.
    /// </summary>
    public class FileAndDirSearcher
    {
        /// <summary>
        /// Liefert die erste gefundene Datei oder "".
        /// </summary>
        public static string FindFile_S(string path, string pattern, bool includeSubFolders, bool excludeHiddenDirectories)
        {
            string[] files = FindFiles_S(path, new string[] { pattern }, includeSubFolders, excludeHiddenDirectories);
            return files.Length > 0 ? files[0] : "";
        }

        public static string[] FindFiles_S(string path, string pattern, bool includeSubFolders)
        {
            return FindFiles_S(path, new string[] { pattern }, includeSubFolders, false);
        }

        public static string[] FindFiles_S(string path, string[] patterns, bool includeSubFolders)
        {
            return FindFiles_S(path, patterns, includeSubFolders, false);
        }

        public static string[] FindFiles_S(string path, string[] patterns, bool includeSubFolders, bool excludeHiddenDirectories)
        {
            List<string> result = new List<string>();
            // A null or empty path, or null patterns, yields an empty array instead of an
            // exception.
            if (!string.IsNullOrEmpty(path) && patterns != null)
            {
                // Paths of this library end with a backslash (Util.AddBS); other systems use their own separator.
                FindInternal(path.Replace('\\', Path.DirectorySeparatorChar), patterns, includeSubFolders, excludeHiddenDirectories, result);
            }
            return result.ToArray();
        }

        /// <summary>
        /// Wie FindFiles_S (über die Dateisystem-API des Frameworks).
        /// </summary>
        public static string[] FindFiles_S_API(string path, string pattern, bool includeSubFolders)
        {
            return FindFiles_S(path, pattern, includeSubFolders);
        }

        public static List<FileInfo> FindFiles(string path, string pattern, bool includeSubFolders)
        {
            return new List<string>(FindFiles_S(path, pattern, includeSubFolders)).ConvertAll(f => new FileInfo(f));
        }

        private static void FindInternal(string path, string[] patterns, bool includeSubFolders, bool excludeHiddenDirectories, List<string> result)
        {
            // An unreadable or vanished folder ends only this call: paths already collected stay
            // in the list, and the calling level goes on with its next subfolder.
            try
            {
                if (!Directory.Exists(path)) return;
                foreach (string pattern in patterns)
                {
                    // A null or empty pattern counts as "*", so every file of the folder matches.
                    foreach (string file in Directory.GetFiles(path, string.IsNullOrEmpty(pattern) ? "*" : pattern))
                    {
                        // A file matched by two patterns, e.g. "*.txt" and "a*", is listed once;
                        // the check scans the whole list each time.
                        if (!result.Contains(file)) result.Add(file);
                    }
                }
                if (includeSubFolders)
                {
                    foreach (DirectoryInfo dir in new DirectoryInfo(path).GetDirectories())
                    {
                        // A hidden folder is skipped together with everything it holds; the
                        // starting folder itself is never tested for the hidden flag.
                        if (excludeHiddenDirectories && (dir.Attributes & FileAttributes.Hidden) == FileAttributes.Hidden) continue;
                        FindInternal(dir.FullName, patterns, true, excludeHiddenDirectories, result);
                    }
                }
            }
            catch (UnauthorizedAccessException)
            {
            }
            catch (IOException)
            {
            }
        }
    }
}
