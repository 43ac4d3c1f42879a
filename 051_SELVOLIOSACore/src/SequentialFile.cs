/*
 * Treats a text file as a list of line entries. It can append one line, read every line, test for
 * or find lines ignoring case, and remove matching lines by rewriting the file. Every lookup and
 * removal first reads the whole file through ReadAllEntries. Each overload without an encoding
 * passes null, which the private factories turn into the reader or writer defaults.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Text;

namespace SELVOLIO.SA.Core
{
    public static class SequentialFile
    {
        public static bool AppendEntry(string file, string text)
        {
            return SequentialFile.AppendEntry(file, text, null);
        }

        /// <summary>
        /// FileMode.Append creates the file when it is missing and writes at its end, and
        /// FileShare.Read lets others read meanwhile. Returns true once the line is written; a
        /// failure to open or write throws instead of returning false.
        /// </summary>
        public static bool AppendEntry(string file, string text, Encoding encoding)
        {
            bool retVal = false;
            using (FileStream fs = new FileStream(file, FileMode.Append, FileAccess.Write, FileShare.Read))
            {
                if (fs != null)
                {
                    using (StreamWriter sw = SequentialFile.GetStreamWriter(fs, encoding))
                    {
                        sw.WriteLine(text);
                        sw.Flush();
                        sw.Close();
                        sw.Dispose();

                        retVal = true;
                    } 
                }
            }
            return retVal;
        }

        public static bool ExistEntry(string file, string text)
        {
            return SequentialFile.ExistEntry(file, text, null);
        }

        /// <summary>
        /// Compares whole lines after lowercasing both sides, so "Foo" matches a line "FOO". A
        /// missing or empty file gives false, and a match on an empty line also gives false because
        /// the result is tested with IsNullOrEmpty.
        /// </summary>
        public static bool ExistEntry(string file, string text, Encoding encoding)
        {
            string existEntryValue = "";

            if (File.Exists(file))
            {
                List<string> entries = SequentialFile.ReadAllEntries(file, encoding);
                if (entries != null && entries.Count > 0)
                {
                    text = text.ToLower();
                    //lamda list find
                    existEntryValue = entries.Find(entry => entry.ToLower() == text);
                }
            }

            return !string.IsNullOrEmpty(existEntryValue);
        }

        public static string FindEntry(string file, string entryStartsWith)
        {
            return SequentialFile.FindEntry(file, entryStartsWith, null);
        }

        /// <summary>
        /// Returns the first line whose lowercase form starts with the lowercased prefix. Gives ""
        /// when the file is missing or empty, and null when lines exist but none match, because
        /// List.Find returns null.
        /// </summary>
        public static string FindEntry(string file, string entryStartsWith, Encoding encoding)
        {
            string findEntryValue = "";

            if (File.Exists(file))
            {
                List<string> entries = SequentialFile.ReadAllEntries(file, encoding);
                if (entries != null && entries.Count > 0)
                {
                    entryStartsWith = entryStartsWith.ToLower();
                    //lamda list find
                    findEntryValue = entries.Find(entry => entry.ToLower().StartsWith(entryStartsWith));
                }
            }

            return findEntryValue;
        }

        public static List<string> ReadAllEntries(string file)
        {
            return SequentialFile.ReadAllEntries(file, null);
        }

        /// <summary>
        /// FileShare.ReadWrite lets this read succeed while another stream, such as the one in
        /// AppendEntry, has the file open for writing. A missing or zero-length file gives an empty
        /// list, never null.
        /// </summary>
        public static List<string> ReadAllEntries(string file, Encoding encoding)
        {
            List<string> entries = new List<string>();

            if (File.Exists(file))
            {
                using (FileStream fs = new FileStream(file, FileMode.Open, FileAccess.Read, FileShare.ReadWrite))
                {
                    if (fs != null && fs.Length > 0)
                    {
                        using (StreamReader sr = SequentialFile.GetStreamReader(fs, encoding))
                        {
                            string s;
                            while ((s = sr.ReadLine()) != null)
                            {
                                entries.Add(s);
                            }

                            sr.Close();
                        }
                    }
                }
            }

            return entries;
        }

        public static void RemoveEntry(string file, string text)
        {
            SequentialFile.RemoveEntry(file, text, null);
        }

        /// <summary>
        /// Drops every line equal to text ignoring case, so all duplicates go. The remaining lines
        /// are written to file + ".tmp", and File.Replace then swaps that file in and keeps the
        /// previous contents as file + ".bak". A missing or empty file is left untouched.
        /// </summary>
        public static void RemoveEntry(string file, string text, Encoding encoding)
        {
            string tmp_file = file + ".tmp";

            if (File.Exists(file))
            {
                List<string> entries = SequentialFile.ReadAllEntries(file, encoding);
                if (entries != null && entries.Count > 0)
                {
                    using (FileStream fs = new FileStream(tmp_file, FileMode.Create, FileAccess.ReadWrite, FileShare.Read))
                    {
                        if (fs != null)
                        {
                            text = text.ToLower();

                            using (StreamWriter sw = SequentialFile.GetStreamWriter(fs, encoding))
                            {
                                foreach (string s in entries)
                                {
                                    if (s.ToLower() != text)
                                        sw.WriteLine(s);
                                }

                                sw.Flush();
                                sw.Close();
                                sw.Dispose();
                            }

                            // Disposing the writer has already closed the temp stream, so the temp
                            // file is complete when it replaces the original.
                            File.Replace(tmp_file, file, file + ".bak", true);
                        }
                    }
                }
            }
        }

        /// <summary>
        /// A null encoding uses StreamReader's default, which reads UTF-8 and detects a byte order
        /// mark.
        /// </summary>
        private static StreamReader GetStreamReader(Stream stream, Encoding encoding)
        {
            if (encoding != null)
                return new StreamReader(stream, encoding);
            else
                return new StreamReader(stream);
        }

        /// <summary>
        /// A null encoding uses StreamWriter's default UTF-8 encoding, which writes no byte order
        /// mark.
        /// </summary>
        private static StreamWriter GetStreamWriter(Stream stream, Encoding encoding)
        {
            if (encoding != null)
                return new StreamWriter(stream, encoding);
            else
                return new StreamWriter(stream);
        }
    }
}
