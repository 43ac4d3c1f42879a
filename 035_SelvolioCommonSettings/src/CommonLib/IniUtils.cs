using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Text.RegularExpressions;
using Selvolio.Common.Settings.Exceptions;
using Selvolio.Common.Settings.IO;

namespace Selvolio.CommonLib
{
    /// <summary>
    /// Reads and writes single keys of INI files; section and key names are compared without case.
    /// </summary>
    public static class IniUtils
    {
        public static Encoding Encoding { get; set; } = Encoding.Default;

        /// <summary>
        /// The trimmed value of the key, or null when the file, the section or the key is missing.
        /// </summary>
        public static string Read(string iniFile, string section, string key)
        {
            if (!AbstractFileSystem.FileSystem.File.Exists(iniFile))
            {
                return null;
            }

            string current = null;
            foreach (string line in AbstractFileSystem.FileSystem.File.ReadAllLines(iniFile, Encoding))
            {
                Match m = Regex.Match(line.Trim(), Patterns.IniParsePattern);
                if (m.Groups["section"].Success)
                {
                    current = m.Groups["name"].Value.Trim();
                }
                else if (m.Groups["entry"].Success && Same(current, section) && Same(m.Groups["key"].Value.Trim(), key))
                {
                    return m.Groups["value"].Value.Trim();
                }
            }
            return null;
        }

        /// <summary>
        /// Sets the key to the value (a null value removes the key); the section is added where it is missing.
        /// </summary>
        public static bool Write(string iniFile, string section, string key, string value)
        {
            if (string.IsNullOrWhiteSpace(section) || section.Contains("]"))
            {
                throw new InvalidSectionNameException(section);
            }
            if (key == null || !Regex.IsMatch(key, Patterns.InifileKeyPatternSingle))
            {
                throw new InvalidKeyException(key);
            }

            var file = AbstractFileSystem.FileSystem.File;
            List<string> lines = file.Exists(iniFile) ? file.ReadAllLines(iniFile, Encoding).ToList() : new List<string>();
            string current = null;
            int sectionEnd = -1;
            for (int i = 0; i < lines.Count; i++)
            {
                Match m = Regex.Match(lines[i].Trim(), Patterns.IniParsePattern);
                if (m.Groups["section"].Success)
                {
                    current = m.Groups["name"].Value.Trim();
                }
                else if (m.Groups["entry"].Success && Same(current, section) && Same(m.Groups["key"].Value.Trim(), key))
                {
                    if (value == null) lines.RemoveAt(i);
                    else lines[i] = m.Groups["key"].Value.Trim() + "=" + value;
                    file.WriteAllLines(iniFile, lines, Encoding);
                    return true;
                }
                if (Same(current, section) && lines[i].Trim().Length > 0)
                {
                    sectionEnd = i + 1;
                }
            }

            if (value != null)
            {
                if (sectionEnd < 0)
                {
                    lines.Add("[" + section + "]");
                    sectionEnd = lines.Count;
                }
                lines.Insert(sectionEnd, key + "=" + value);
                file.WriteAllLines(iniFile, lines, Encoding);
            }
            return true;
        }

        private static bool Same(string a, string b) => string.Equals(a, b, StringComparison.OrdinalIgnoreCase);
    }
}
