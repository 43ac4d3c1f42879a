using System;
using System.Collections.Generic;
using System.Text;
using System.IO;
using System.Threading;

namespace SELVOLIO.SA.Core
{
    /// <summary>
    /// Liest INI-Dateien aus dem Netz performant aus ohne dass zu jedem Zugriff das Netz in Anspruch genommen werden muss.
    /// Die angeforderten INI-Daten werden global statisch in der CachedINIReader-Klasse gehalten,
    /// so lange sich die Datei nicht ändert kommt der CachedINIReader ohne Netzzugriff aus.
    /// </summary>
    public class CachedINIReader 
    {
        #region private static fields
        /// <summary>
        /// Both dictionaries are keyed by the lower-cased file path and kept in step: content and
        /// the last-write time it was read at. Access is not locked.
        /// </summary>
        private static Dictionary<string, string> _contents = null;
        private static Dictionary<string, DateTime> _contentDates = null;
        #endregion

        #region static constructor
        static CachedINIReader()
        {
            _contents = null;
            _contentDates = null;
            _contents = new Dictionary<string,string>();
            _contentDates = new Dictionary<string,DateTime>();
        }
        #endregion

        #region public static method
        /// <summary>
        /// Prüft, ob die angegebene INI-Datei einen bestimmten Abschnitt enthält.
        /// </summary>
        /// <param name="iniFile">Die zu prüfende INI-Datei</param>
        /// <param name="section">Name des zu prüfenden Abschnitts.</param>
        /// <returns>True, wenn die INI-Datei den Abschnitt enthält, sonst False. False auch in 3 Fällen:
        /// IniFile == null oder iniFile zeigt auf nichtvorhandene Datei, section == null, keine Section-Namen gefunden.</returns>
        public static bool ContainsSection(string iniFile, string section)
        {
            bool retval = false;
            string[] sections = null;
            // Section names come straight from the file on every call, not from the cache. The
            // match is exact and case-sensitive, unlike Read.
            if (File.Exists(iniFile) && !string.IsNullOrWhiteSpace(section))
            {
                sections = CachedINIReader.GetSectionNames(iniFile);
                retval = (sections != null && Array.IndexOf(sections, section) >= 0);
            }
            return retval;
        }

        /// <summary>
        /// Holt alle Eintragsnamen einer bestimmten Section einer bestimmten INI-Datei.
        /// </summary>
        /// <returns>String-Array</returns>
        public static string[] GetEntryNames(string iniFile, string section)
        {
            string[] retval = null;
            if (CachedINIReader.ContainsSection(iniFile, section))
            {
                // The buffer starts at 500 bytes and doubles until the result fits.
                // GetPrivateProfileString returns size minus 2 when the list was cut off.
                int maxsize = 500;
                while (true)
                {
                    byte[] bytes = new byte[maxsize];
                    int size = NativeMethods.GetPrivateProfileString(section, 0, "", bytes, maxsize, iniFile);
                    if (size < maxsize - 2)
                    {
                        // The list ends with a double null. Dropping one character removes the
                        // separator after the last name, e.g. "a\0b\0\0" with size 4 gives
                        // ["a","b"]. ASCII decoding turns bytes above 127 into '?'.
                        string entries = Encoding.ASCII.GetString(bytes, 0, size - (size>0?1:0));
                        // Returns null when the section is missing, and an empty array when it has
                        // no entries.
                        retval = entries == "" ? new string[0] : entries.Split(new char[] { '\0' });
                        break;
                    }
                    maxsize *= 2;
                }
            }
            return retval;
        }

        /// <summary>
        /// Holt alle Section-Namen der angegebenen INI-Datei.
        /// </summary>
        /// <returns>String-Array</returns>
        public static string[] GetSectionNames(string iniFile)
        {
            string[] retval = null;
            if (File.Exists(iniFile))
            {
                int maxsize = 500;
                while (true)
                {
                    byte[] bytes = new byte[maxsize];
                    int size = NativeMethods.GetPrivateProfileString(0, "", "", bytes, maxsize, iniFile);
                    if (size < maxsize - 2)
                    {
                        string internalretval = Encoding.ASCII.GetString(bytes, 0, size - (size > 0 ? 1 : 0));
                        retval = internalretval == "" ? new string[0] : internalretval.Split(new char[] { '\0' });
                        break;
                    }
                    maxsize *= 2;
                }
            }
            return retval;
        }

        /// <summary>
        /// Liest eine Value aus der INI-Datei.
        /// </summary>
        /// <param name="section">Abschnittsüberschrift</param>
        /// <param name="key">Schlüssel</param>
        /// <param name="defaultValue">Ein Standardwert, der dann zurückgegeben wird, wenn der Schlüssel nicht existiert.</param>
        /// <param name="file">Die zu durchsuchenden Datei</param>
        public static bool Read(string section, string key, bool defaultValue, string file)
        {
            // The null default tells a missing key apart from an empty value. An empty value still
            // goes through Util.ToBoolean.
            string s = Read(section, key, null, file);
            return s != null ? Util.ToBoolean(s) : defaultValue;
        }

        /// <summary>
        /// Liest eine Value aus der INI-Datei.
        /// </summary>
        /// <param name="section">Abschnittsüberschrift</param>
        /// <param name="key">Schlüssel</param>
        /// <param name="defaultValue">Ein Standardwert, der dann zurückgegeben wird, wenn der Schlüssel nicht existiert.</param>
        /// <param name="file">Die zu durchsuchenden Datei</param>
        public static int Read(string section, string key, int defaultValue, string file)
        {
            string s = Read(section, key, null, file);
            return s != null ? Util.ToInt(s) : defaultValue;
        }

        /// <summary>
        /// Liest eine Value aus der INI-Datei.
        /// </summary>
        /// <param name="section">Abschnittsüberschrift</param>
        /// <param name="key">Schlüssel</param>
        /// <param name="defaultValue">Ein Standardwert, der dann zurückgegeben wird, wenn der Schlüssel nicht existiert.</param>
        /// <param name="file">Die zu durchsuchenden Datei</param>
        public static string Read(string section, string key, string defaultValue, string file)
        {
            string retval = "";
            // Lower-casing makes paths that differ only in case share one cache entry.
            string internalFile = (file == null ? "" : file).ToLower();
            string content = "";
            // An empty string throws too, not only null.
            if (String.IsNullOrEmpty(section)) throw new ArgumentNullException("section");
            if (String.IsNullOrEmpty(key)) throw new ArgumentNullException("key");
            // Every read checks the file's last-write time and reloads the whole file only when it
            // changed. If the file no longer exists, content cached earlier is still returned.
            CachedINIReader.AddOrUpdateInternal(file);
            // Versuch im Cache zu finden.
            if (_contents.TryGetValue(internalFile, out content))
            {
                return ReadInternal(content, section, key, out retval) == true ? retval : defaultValue;
            }
            return defaultValue;
        }
        #endregion

        /// <summary>
        /// Setzt den Cache zurück / leert den Cache.
        /// Die INI wird beim nächsten Zugriff frisch geladen.
        /// </summary>
        public static void Reset()
        {
            // New dictionaries replace the old ones, so the next read of every file goes to disk.
            _contents = new Dictionary<string, string>();
            _contentDates = new Dictionary<string, DateTime>();
        }

        #region private static methods
        private static void AddOrUpdateInternal(string file)
        {
            if (File.Exists(file) == false) return;
            string internalfile = (file == null ? "" : file).ToLower();
            string content = "";
            DateTime currentContentDate = DateTime.MinValue;
            if (ShouldReload(file) == true)
            {
                content = ReadAllTextInternal(file);
                currentContentDate = Util.GetDateTime_LastWrite(file);
                if (_contents.ContainsKey(internalfile) == true)
                {
                    _contents[internalfile] = content;
                    _contentDates[internalfile] = currentContentDate;
                }
                else
                {
                    _contents.Add(internalfile, content);
                    _contentDates.Add(internalfile, currentContentDate);
                }
            }
        }

        /// <summary>
        /// A text search, not a parser. The key has to start a line as "\r\nkey=" with nothing
        /// between key and "=". The value is the rest of the line, untrimmed. For example,
        /// "[Main]\r\nPort=8080\r\n" read with ("main","port") gives "8080". Files with bare "\n"
        /// line ends never match.
        /// </summary>
        private static bool ReadInternal(string content, string section, string key, out string value)
        {
            string section2 = String.Format("[{0}]", section.ToLower());
            string key2 = String.Format("\r\n{0}=", key.ToLower());
            bool retval = false;
            string internalretval = "";
            value = "";
            if (string.IsNullOrEmpty(content) == false)
            {
                int sectionStart = content.IndexOf(section2, StringComparison.OrdinalIgnoreCase);
                if (sectionStart >= 0)
                {
                    int nextSection = content.IndexOf("\r\n[", sectionStart, StringComparison.OrdinalIgnoreCase);
                    int keyStart = content.IndexOf(key2, sectionStart + 1, StringComparison.OrdinalIgnoreCase);
                    // A key found after the next "\r\n[" belongs to a later section and is
                    // ignored.
                    if (keyStart > 0 && (keyStart < nextSection || nextSection == -1))
                    {
                        int keyStart2 = content.IndexOf("=", keyStart);
                        int keyStart3 = content.IndexOf("\r\n", keyStart2);
                        if (keyStart3 == -1)
                        {
                            keyStart3 = content.Length;
                        }
                        retval = true;
                        // The value runs to the next "\r\n", or to the end of the file on the last
                        // line.
                        internalretval = content.Substring(keyStart2 + 1, keyStart3 - keyStart2 - 1);
                    }
                }
            }
            value = internalretval;
            return retval;
        }

        private static string ReadAllTextInternal(string file)
        {
            string s = "";
            int counter = 0;
            if (File.Exists(file) == true)
            {
                do 
                {
                    try
                    {
                        // Encoding.Default is the system ANSI code page.
                        s = File.ReadAllText(file, Encoding.Default);
                    }
                    catch
                    {
                        // At most 13 attempts with a 250 ms pause after each failure (about 3.25
                        // s), to wait out a file held open by a writer. If all attempts fail, ""
                        // is cached.
                        Thread.Sleep(250);
                        continue;
                    }
                    break;

                } while (++counter <= 12);
            }
            return s;
        }

        private static bool ShouldReload(string file)
        {
            bool retval = true;
            string internalfile = (file == null ? "" : file).ToLower();
            DateTime dtnow = DateTime.MinValue;
            DateTime dtlastload = DateTime.MinValue;
            if (_contents.ContainsKey(internalfile))
            {
                dtlastload = (_contentDates.ContainsKey(internalfile)) ? _contentDates[internalfile] : DateTime.MinValue;
                dtnow = Util.GetDateTime_LastWrite(file);
                // Any difference reloads, even a time earlier than the stored one. A file not yet
                // cached always loads.
                retval = (dtlastload != dtnow);
            }
            return retval;
        }
        #endregion
    }
}
